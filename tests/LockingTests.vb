Public Class LockingTests

    ''' <summary>Makes the E_CT file of the station (after change) and fills its lock columns; returns the E_CT file.</summary>
    Private Shared Function Locked(name As String, Optional change As Action(Of XLWorkbook) = Nothing, Optional changeEct As String = Nothing) As String
        Dim input = Station(change)
        Dim file = PointsAndTracks(input, name)
        If changeEct IsNot Nothing Then
            Using book As New XLWorkbook(file)
                book.Worksheet("E_CT").Cell(changeEct.Split("="c)(0)).Value = changeEct.Split("="c)(1)
                book.Save()
            End Using
        End If
        Assert.Equal({"Locks Routes Generated!!"}, Locking(input, file))
        Return file
    End Function

    <Fact>
    Public Sub TheStationGetsItsLockRoutes()
        Dim file = Locked("LK1")
        ' Indirect locks: the routes that need the other lie of one of the route's points.
        Assert.Equal("1B,4A,8B", Cell(file, "E_CT", "R4"))
        Assert.Equal("1A,3A,8A", Cell(file, "E_CT", "R5"))
        Assert.Equal("1B,4A,8B", Cell(file, "E_CT", "R6"))
        Assert.Equal("_", Cell(file, "E_CT", "R10"))
        ' 3A starts at 1A's exit signal, so it is ahead of 1A on the same move.
        Assert.Equal("3A", Cell(file, "E_CT", "S4"))
        ' 11A's overshoot runs into 1A against 1A's direction.
        Assert.Equal("11A", Cell(file, "E_CT", "W4"))
        Assert.Equal("1A,1B", Cell(file, "E_CT", "W10"))
        ' 1A runs over T2, the overlap of 8A; 3A over T5, the overlap of 1A.
        Assert.Equal("8AOV", Cell(file, "E_CT", "AB4"))
        Assert.Equal("1AOV", Cell(file, "E_CT", "AB6"))
        Assert.Equal("_", Cell(file, "E_CT", "AB10"))
    End Sub

    <Fact>
    Public Sub AnAheadRoutePermittedByLockingDefIsNotLocked()
        Dim file = Locked("LK2", Sub(book) book.Worksheet("LOCKING_DEF").Cell("H5").Value = "P")
        Assert.Equal("_", Cell(file, "E_CT", "S4"))
    End Sub

    <Fact>
    Public Sub AnOppositeOvershootPermittedByLockingDefIsNotLocked()
        ' AN5: a MAIN set route against a SHUNT check route overshooting the other way.
        Dim file = Locked("LK3", Sub(book) book.Worksheet("LOCKING_DEF").Cell("AN5").Value = "P")
        Assert.Equal("_", Cell(file, "E_CT", "W4"))
        Assert.Equal("1A,1B", Cell(file, "E_CT", "W10"))
    End Sub

    <Fact>
    Public Sub AnOverlapIsLockedOnlyWhereTheRouteRunsOverItsTracks()
        Dim file = Locked("LK4", changeEct:="L8=T1")
        Assert.Equal("_", Cell(file, "E_CT", "AB4"))
    End Sub

    <Fact>
    Public Sub NoEctFileAsksForOne()
        Dim said = Locking(Station(), "")
        Assert.Equal({"Please Select E_CT File"}, said)
    End Sub

    <Fact>
    Public Sub ARerunLeavesNoOverlapLockOfTheRunBefore()
        Dim input = Station()
        Dim file = PointsAndTracks(input, "LK5")
        Locking(input, file)
        Using book As New XLWorkbook(file)
            book.Worksheet("E_CT").Cell("L8").Value = "T1"
            book.Save()
        End Using
        Locking(input, file)
        Assert.Equal("_", Cell(file, "E_CT", "AB4"))
    End Sub

    <Fact>
    Public Sub IndirectLocksMatchWholeNames()
        ' Points 1 and 21 lie N or R, route 1B is named 14A, and 11A isolates point 1 normal.
        Dim file = Locked("LK6", Sub(book)
                                     For Each pair In {"P1=1", "P2=21", "P1N=1N", "P1R=1R", "P2N=21N", "P2R=21R", "1B=14A"}
                                         Rename(book, pair.Split("="c)(0), pair.Split("="c)(1))
                                     Next
                                 End Sub, "H10=1N")
        Assert.Equal("14A,4A,8B", Cell(file, "E_CT", "R4"))
        Assert.Equal("14A,8B", Cell(file, "E_CT", "R10"))
    End Sub

    <Fact>
    Public Sub OvershootWalksFollowABranchWhoseConditionFailsBesideOneWhoseHolds()
        ' Past T7, P3 leads to T8 or T9; P5 on T8 leads to T10 or T12, P6 on T9 to T13 or T14.
        ' Route 20A runs S20 to S21 onto T13 and isolates P5 normal, so 3A's overshoot over P5
        ' holds its condition and the one over P6 does not.
        Dim file = Locked("LK7", Sub(book)
                                     book.Worksheet("GEO").Cell("D8").Value = "T8WHENP3N,T9WHENP3R"
                                     book.Worksheet("GEO").Cell("I8").Value = "P3"
                                     book.Worksheet("GEO").Cell("A9").InsertData({New Object() {8, "T8", "T7", "T10WHENP5N,T12WHENP5R", "_", "_", "_", "_", "P5", "_", "_", "_"},
                                                                                 New Object() {9, "T9", "T7", "T13WHENP6N,T14WHENP6R", "_", "_", "_", "_", "P6", "_", "S20", "_"},
                                                                                 New Object() {10, "T10", "T8", "END", "_", "_", "_", "_", "_", "_", "_", "_"},
                                                                                 New Object() {11, "T12", "T8", "END", "_", "_", "_", "_", "_", "_", "_", "_"},
                                                                                 New Object() {12, "T13", "T9", "END", "_", "_", "U13", "_", "_", "_", "S21", "_"},
                                                                                 New Object() {13, "T14", "T9", "END", "_", "_", "_", "_", "_", "_", "_", "_"}})
                                     book.Worksheet("PT").Cell("A4").InsertData({New Object() {3, "P3", "CH3", "", "T7", "P3N", "P3R"}, New Object() {4, "P5", "CH5", "", "T8", "P5N", "P5R"}, New Object() {5, "P6", "CH6", "", "T9", "P6N", "P6R"}})
                                     book.Worksheet("SIG").Cell("A10").InsertData({New Object() {9, "S20", "HOME", "RIGHT", "T13", "RG,DG"}, New Object() {10, "S21", "HOME", "RIGHT", "_", "RG,DG"}})
                                     book.Worksheet("RTE").Cell("A9").InsertData({New Object() {8, "S20", "S21", "U13", "T13", "_", "20A", "_"}})
                                 End Sub, "H11=P5N")
        ' 3A set: its overshoot reaches T13 of 20A. 20A set: 3A's and 4A's overshoots reach T13.
        Assert.Equal("20A", Cell(file, "E_CT", "U6"))
        Assert.Equal("3A,4A", Cell(file, "E_CT", "U11"))
    End Sub
End Class
