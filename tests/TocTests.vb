''' <summary>
''' Writes the TOC sheet of an E_CT workbook with Button9 and checks it against that file's route
''' rows. The E_CT file comes from PointsAndTracks. For the full sheet, Locking first fills its lock
''' columns. Toc answers the program's range prompt with A1:I2, and the two template rows then
''' appear at the top of the TOC. The returned texts show whether the TOC was created or which fault
''' stopped it.
''' </summary>
Public Class TocTests

    ''' <summary>Writes the TOC of the E_CT file with Button9, answering the template range; returns what was said.</summary>
    Private Shared Function Toc(input As String, file As String) As List(Of String)
        ' A1:I2 is typed into the range input box the program opens and accepted by the timer. Any
        ' later dialog is answered OK.
        Return Run(Sub()
                       Main().TextBox1.Text = input
                       Main().TextBox5.Text = file
                       Main().Button9.PerformClick()
                   End Sub, "A1:I2")
    End Function

    <Fact>
    Public Sub TheTocHasTheTemplateAndARowPerRoute()
        Dim input = Station()
        Dim file = PointsAndTracks(input, "TOC1")
        Locking(input, file)
        ' "Obtain Range Object" is the input box's own title, recorded before the result message.
        Assert.Equal({"Obtain Range Object", "TOC Created!"}, Toc(input, file))
        Using book As New XLWorkbook(file)
            Dim sheet = book.Worksheet("TOC")
            Dim row = Function(r As Integer) String.Join("|", Enumerable.Range(1, 9).Select(Function(c) sheet.Cell(r, c).GetFormattedString()))
            Assert.Equal("S.NO|ROUTE NO|ENTRY|EXIT|ROUTE|POINTS NORMAL|POINTS REVERSE|LOCKS ROUTES|REMARKS", row(1))
            Assert.Equal("_|_|_|_|_|IN ROUTE, OVERLAP|IN ROUTE|_|_", row(2))
            ' The Main rule: the locks of 3A (on movement), 8A (opposite) and 1B,4A,8B (indirect), in RTE order.
            Assert.Equal("_|1|S1|S3|1A|P1,P2|_|1B,3A,4A,8A,8B|_", row(3))
            ' 1B takes P1 reverse, so P1 appears only under POINTS REVERSE. It locks 1A together
            ' with the same others that 1A locks.
            Assert.Equal("_|2|S1|S4|1B|_|P1|1A,3A,4A,8A,8B|_", row(4))
            ' 11A starts at a shunt signal, so the Shunt rule writes only its indirect locks.
            Assert.Equal("_|7|S11|S8|11A|_|_|_|_", row(9))
            ' With the bars taken out nothing is left, so the TOC ends after the seventh route.
            Assert.Equal("", row(10).Replace("|", ""))
        End Using
    End Sub

    <Fact>
    Public Sub NoEctFileAsksForOne()
        Dim said = Run(Sub()
                           Main().TextBox1.Text = Station()
                           Main().TextBox5.Text = ""
                           Main().Button9.PerformClick()
                       End Sub)
        Assert.Equal({"Please Select E_CT File"}, said)
    End Sub

    <Fact>
    Public Sub ARepeatedRouteStopsTheToc()
        Dim input = Station()
        Dim file = PointsAndTracks(input, "TOC2")
        Using book As New XLWorkbook(file)
            ' E5 is the route cell of the second data row. Setting it to 1A repeats the route of
            ' row 4.
            book.Worksheet("E_CT").Cell("E5").Value = "1A"
            book.Save()
        End Using
        ' The repeat is reported after the range prompt, with the repeated route named.
        Assert.Equal({"Obtain Range Object", "Route 1A is Repeated"}, Toc(input, file))
    End Sub

    <Fact>
    Public Sub TheUsersOwnExcelOutlivesTheToc()
        Dim input = Station()
        Dim file = PointsAndTracks(input, "TOC3")
        Dim excel As Diagnostics.Process = Nothing
        Run(Sub()
                Main().TextBox1.Text = input
                Main().TextBox5.Text = file
                Main().Button9.PerformClick()
            End Sub, "A1:I2", New Action(Sub() excel = UsersExcel()))
        ' Still alive after 300 ms shows that writing the TOC left the user's EXCEL process
        ' running.
        Assert.False(excel.WaitForExit(300))
        excel.Kill()
    End Sub
End Class
