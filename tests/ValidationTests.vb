''' <summary>
''' Validates station workbooks by putting the path in TextBox1 and clicking Button2, then compares
''' the single message the program shows. A fault is also written into the input's own ERRORS sheet
''' as sheet, cell and text, and Cell reads it back after the run.
''' </summary>
Public Class ValidationTests

    Private Function Validate(file As String) As List(Of String)
        Return Run(Sub()
                       Main().TextBox1.Text = file
                       Main().Button2.PerformClick()
                   End Sub)
    End Function

    <Fact>
    Public Sub TheStationValidates()
        Assert.Equal({"Input File is Validated!!"}, Validate(Station()))
    End Sub

    <Fact>
    Public Sub AnUnknownRouteButtonIsWrittenToErrors()
        Dim file = Station(Sub(book) book.Worksheet("RTE").Cell("D3").Value = "U9")
        Assert.Equal({"Please Clear the Errors to Proceed Further"}, Validate(file))
        ' The error row names sheet RTE, the cell D3 changed above, and the message. An empty A3
        ' shows it is the only error row.
        Assert.Equal("RTE", Cell(file, "ERRORS", "A2"))
        Assert.Equal("D3", Cell(file, "ERRORS", "B2"))
        Assert.Equal("Route Button 'U9' is Not Available in GEO", Cell(file, "ERRORS", "C2"))
        Assert.Equal("", Cell(file, "ERRORS", "A3"))
    End Sub

    <Fact>
    Public Sub ASheetBeyondTheEightOrAMissingOneIsRefused()
        ' Both an extra NOTES sheet and a deleted ERRORS sheet bring the same refusal.
        Dim file = Station(Sub(book) book.AddWorksheet("NOTES"))
        Assert.Equal({"Required Sheets are Not Available in the Input File"}, Validate(file))
        file = Station(Sub(book) book.Worksheet("ERRORS").Delete())
        Assert.Equal({"Required Sheets are Not Available in the Input File"}, Validate(file))
    End Sub

    <Fact>
    Public Sub APlainTrackListInGeoValidates()
        ' D3 becomes a plain track list without WHEN conditions, and the file still validates.
        Assert.Equal({"Input File is Validated!!"}, Validate(Station(Sub(book) book.Worksheet("GEO").Cell("D3").Value = "T3,T4")))
    End Sub

    <Fact>
    Public Sub TheUsersOwnExcelOutlivesTheValidation()
        Dim excel As Diagnostics.Process = Nothing
        Dim file = Station()
        Run(Sub()
                Main().TextBox1.Text = file
                Main().Button2.PerformClick()
            End Sub, New Action(Sub() excel = UsersExcel()))
        ' The EXCEL process started while the first dialog was open is still running 300 ms after
        ' the validation.
        Assert.False(excel.WaitForExit(300))
        excel.Kill()
    End Sub

    <Fact>
    Public Sub NoInputFileAsksForOne()
        Assert.Equal({"Please Select Input File"}, Validate(""))
    End Sub
End Class
