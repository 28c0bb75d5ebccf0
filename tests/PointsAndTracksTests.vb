''' <summary>
''' Builds E_CT workbooks from a station input through Ui.PointsAndTracks, which fills TextBox1 and
''' TextBox10 and clicks Button3, then opens the written file with ClosedXML and checks its sheets
''' and cells. Several tests first edit the station through Station's callback, adding GEO, PT and
''' RTE rows for extra points or renaming a track, so that one rule of the generator is reached. The
''' texts returned from Run are the dialogs the program showed, so a refused route is seen both in
''' what was said and in no file being written. Each test passes its own station name, so their
''' output files never share a path.
''' </summary>
Public Class PointsAndTracksTests

    <Fact>
    Public Sub TheStationGivesItsRoutesPointsAndTracks()
        Dim said As List(Of String) = Nothing
        ' said comes back ByRef holding every dialog text of the run, here a single success
        ' message.
        Dim file = PointsAndTracks(Station(), "PT1", said)
        Assert.Equal({"POINTS AND TRACKS GENERATED!!"}, said)
        Using book As New XLWorkbook(file)
            Assert.Equal({"E_CT", "TOC"}, book.Worksheets.Select(Function(w) w.Name))
            Dim sheet = book.Worksheet("E_CT")
            ' Joins columns 1 to 28 (A to AB) of one row with bars, so a whole output row is
            ' compared as one string. GetFormattedString turns numbers such as the serial into
            ' text.
            Dim row = Function(r As Integer) String.Join("|", Enumerable.Range(1, 28).Select(Function(c) sheet.Cell(r, c).GetFormattedString()))
            Assert.Equal("S.NO", sheet.Cell("A1").GetString())
            Assert.Equal("INDIRECT_LOCK", sheet.Cell("R2").GetString())
            Assert.Equal("OVERLAP_ISOLATION", sheet.Cell("I3").GetString())
            ' Routes 1A and 1B both start at S1 and share CH1, CH2 and SD1. They part where P1 and
            ' P2 lie normal or reverse, which takes them onto T3 or T4 and to exit S3 or S4.
            Assert.Equal("1|S1|S3|U3|1A|P1N|P2N|_|_|T2|T3|T5|_|_|CH1|CH2|_|_|_|_|_|_|_|_|_|_|SD1|_", row(4))
            Assert.Equal("2|S1|S4|U4|1B|P1R|P2R|_|_|T2|T4|T5|_|_|CH1|CH2|_|_|_|_|_|_|_|_|_|_|SD1|_", row(5))
            Assert.Equal("3|S3|S6|U6|3A|P2N|_|_|_|T5|T6|_|_|_|CH2|_|_|_|_|_|_|_|_|_|LC1|_|SD1|_", row(6))
            ' Row 10 holds serial 7, route 11A, which has no points and only LC1.
            Assert.Equal("7|S11|S8|U6|11A|_|_|_|_|_|T6|_|_|_|_|_|_|_|_|_|_|_|_|_|LC1|_|_|_", row(10))
            ' Cells hidden under a merged heading hold nothing; every other cell holds a value.
            Assert.DoesNotContain(sheet.Range("A1:AB10").Cells(), Function(c) c.IsEmpty() And Not c.IsMerged())
            ' An empty A11 marks the end, so with serials 1 to 7 in rows 4 to 10, the sheet holds
            ' seven route rows.
            Assert.Equal("", sheet.Cell("A11").GetString())
        End Using
    End Sub

    <Fact>
    Public Sub ARouteThatMetADivergingTrackGetsTheExitSignalsPoint()
        ' T6 holds a third point P3; route 1C runs S1 to S6 over P1 and P2, then S6's point P3.
        Dim file = PointsAndTracks(Station(Sub(book)
                                               ' GEO row 7 is T6's row: it now leads to T7 or T8 by
                                               ' P3's position. The new row 9 adds T8 as a dead end
                                               ' after T6.
                                               book.Worksheet("GEO").Cell("D7").Value = "T7WHENP3N,T8WHENP3R"
                                               book.Worksheet("GEO").Cell("I7").Value = "P3"
                                               book.Worksheet("GEO").Cell("A9").InsertData({New Object() {8, "T8", "T6", "END", "_", "_", "_", "_", "_", "_", "_", "_"}})
                                               ' PT row 4 puts P3 on track T6 with circuit CH3,
                                               ' which is why the 1C rows gain CH3 in column O.
                                               book.Worksheet("PT").Cell("A4").InsertData({New Object() {3, "P3", "CH3", "", "T6", "P3N", "P3R"}})
                                               ' Route 1C, serial 8, has no overlap ("_"), so only
                                               ' its own path brings in P3.
                                               book.Worksheet("RTE").Cell("A9").InsertData({New Object() {8, "S1", "S6", "U6", "T6", "_", "1C", "_"}})
                                           End Sub), "PT4")
        Using book As New XLWorkbook(file)
            Dim sheet = book.Worksheet("E_CT")
            Dim rows = sheet.RowsUsed().Where(Function(r) r.Cell("E").GetString() = "1C").ToList()
            ' Two rows appear for 1C, one for each way through P1 and P2. Both end in P3N, so the
            ' exit signal's point is added normal whichever way the route came.
            Assert.Equal({"P1N,P2N,P3N", "P1R,P2R,P3N"}, rows.Select(Function(r) r.Cell("F").GetString()))
            Assert.All(rows, Sub(r) Assert.Equal("CH1,CH2,CH3", r.Cell("O").GetString()))
        End Using
    End Sub

    <Fact>
    Public Sub ABerthingTrackNoWalkReachesIsAWrongEntry()
        Dim said As List(Of String) = Nothing
        ' RTE E2 becomes T1, a berthing track that the walk from S1 toward S3 never reaches.
        Dim file = PointsAndTracks(Station(Sub(book) book.Worksheet("RTE").Cell("E2").Value = "T1"), "PT2", said)
        Assert.Equal({"Wrong Entry for the Route S1 TO S3"}, said)
        ' After the refusal, no E_CT file exists under the PT2 name.
        Assert.False(IO.File.Exists(file))
    End Sub

    <Fact>
    Public Sub NoInputFileAsksForOne()
        Dim said As List(Of String) = Nothing
        ' An empty input path is refused at once, so the returned path is not looked at.
        PointsAndTracks("", "PT3", said)
        Assert.Equal({"Please Select Input File"}, said)
    End Sub

    <Fact>
    Public Sub ATrackNamedLikeTheStartOfAPointTrackIsNoPointTrack()
        ' T5 is named T31, so T3 starts the name of a point track.
        Dim said As List(Of String) = Nothing
        ' Rename matches whole names only, so T3 itself is untouched while T5 becomes T31.
        Dim file = PointsAndTracks(Station(Sub(book) Rename(book, "T5", "T31")), "PT5", said)
        Assert.Equal({"POINTS AND TRACKS GENERATED!!"}, said)
        ' G8 still holds P1N, which shows that T31 was not taken for the point track T3 whose name
        ' it begins with.
        Assert.Equal("P1N", Cell(file, "E_CT", "G8"))
    End Sub

    <Fact>
    Public Sub TheUsersOwnExcelOutlivesAWrongEntry()
        Dim excel As Diagnostics.Process = Nothing
        Dim input = Station(Sub(book) book.Worksheet("RTE").Cell("E2").Value = "T1")
        Run(Sub()
                Main().TextBox1.Text = input
                ' The Action is the first answer. It starts the fake EXCEL process while the
                ' program's first dialog is open, and that dialog is then answered OK.
                Main().Button3.PerformClick()
            End Sub, New Action(Sub() excel = UsersExcel()))
        ' A process still alive after 300 ms shows that handling the wrong entry did not end the
        ' user's EXCEL. Kill ends it, since it would otherwise sleep for a minute.
        Assert.False(excel.WaitForExit(300))
        excel.Kill()
    End Sub

    <Fact>
    Public Sub RouteAndOverlapOptionsOfEqualCountShareRows()
        ' A second pair of points past T7: P3 on T7 to T8 or T9, and P4 on T10 back to T11.
        ' Route 1C runs S1 to S6 over P1 and P2, its overlap to T11 over P3 and P4.
        Dim file = PointsAndTracks(Station(Sub(book)
                                               ' T7 now splits by P3 into T8 or T9, and T10 joins
                                               ' them again by P4, so the overlap has two ways just
                                               ' as the route has.
                                               book.Worksheet("GEO").Cell("D8").Value = "T8WHENP3N,T9WHENP3R"
                                               book.Worksheet("GEO").Cell("I8").Value = "P3"
                                               book.Worksheet("GEO").Cell("A9").InsertData({New Object() {8, "T8", "T7", "T10", "_", "_", "_", "_", "_", "_", "_", "_"},
                                                                                           New Object() {9, "T9", "T7", "T10", "_", "_", "_", "_", "_", "_", "_", "_"},
                                                                                           New Object() {10, "T10", "T8WHENP4N,T9WHENP4R", "T11", "_", "_", "_", "_", "P4", "_", "_", "_"},
                                                                                           New Object() {11, "T11", "T10", "END", "_", "_", "_", "_", "_", "_", "_", "_"}})
                                               book.Worksheet("PT").Cell("A4").InsertData({New Object() {3, "P3", "CH3", "", "T7", "P3N", "P3R"}, New Object() {4, "P4", "CH4", "", "T10", "P4N", "P4R"}})
                                               ' 1C gets overlap 1COV running to T11, which carries
                                               ' it over P3 and P4.
                                               book.Worksheet("RTE").Cell("A9").InsertData({New Object() {8, "S1", "S6", "U6", "T6", "T11", "1C", "1COV"}})
                                           End Sub), "PT6")
        Using book As New XLWorkbook(file)
            Dim rows = book.Worksheet("E_CT").RowsUsed().Where(Function(r) r.Cell("E").GetString() = "1C")
            ' Each row joins route points F, overlap points G and track columns J and L. Two route
            ' ways and two overlap ways give two rows, the first way of each paired together and
            ' the second with the second, not four combinations.
            Assert.Equal({"P1N,P2N|P3N,P4N|T2,T3,T5|T7,T8,T10", "P1R,P2R|P3R,P4R|T2,T4,T5|T7,T9,T10"}, rows.Select(Function(r) String.Join("|", {"F", "G", "J", "L"}.Select(Function(c) r.Cell(c).GetString()))))
        End Using
    End Sub
End Class
