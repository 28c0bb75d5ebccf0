''' <summary>
''' Drives the isolation point form through the main form's controls and checks both what its lists
''' show and what lands in the E_CT sheet of the file it edits. Each test builds a station input,
''' makes its E_CT file, puts both paths in the main form's text boxes and clicks Button11 to open
''' the form, and Opened wraps these steps. Edits are made inside Run blocks, and cells are read
''' between blocks, after a block has clicked Button4 or closed the form. The form comes from the
''' project's default instance, so its selections and lists carry from one Run block to the next
''' within a test.
''' </summary>
Public Class IsolationTests

    Private Shared Function Form() As A_TOC.Isolation_point_form
        Return A_TOC.My.MyProject.Forms.Isolation_point_form
    End Function

    ''' <summary>
    ''' Each entry is turned into text with CStr, so the arrays compare against the item texts in
    ''' list order.
    ''' </summary>
    Private Shared Function Items(list As ListBox) As String()
        Return list.Items.Cast(Of Object)().Select(Function(i) CStr(i)).ToArray()
    End Function

    <Fact>
    Public Sub IsolationPointsAndFoulingTracksAreEditedAndSaved()
        Dim input = Station()
        Dim file = PointsAndTracks(input, "ISO1")
        Run(Sub()
                Main().TextBox1.Text = input
                Main().TextBox4.Text = file
                Main().Button11.PerformClick()
                Assert.Equal({"1A", "1B", "3A", "4A", "8A", "8B", "11A"}, Items(Form().ListBox1))
                ' Route 3A runs over P2 only, whichever route was picked before.
                Form().ListBox1.SelectedIndex = 0
                Form().ListBox1.SelectedIndex = 2
                Assert.Equal({"P1"}, Items(Form().ListBox4))
                Assert.Equal({"T1", "T2", "T3", "T4", "T7"}, Items(Form().ListBox8))
                ' Button1 adds P1 as NORMAL to the route picked above, 3A, and Button4 writes it,
                ' which the next check reads back as P1N.
                Form().ListBox4.SelectedItem = "P1"
                Form().ListBox5.SelectedItem = "NORMAL"
                Form().Button1.PerformClick()
                Form().Button4.PerformClick()
            End Sub)
        ' Row 6 holds route 3A, the third route, and column H holds the points it isolates normal.
        Assert.Equal("P1N", Cell(file, "E_CT", "H6"))
        Run(Sub()
                ' Removing the only entry leaves "_", the placeholder an empty list shows, and P1
                ' is offered again in ListBox4.
                Form().ListBox6.SelectedItem = "P1N"
                Form().Button2.PerformClick()
                Assert.Equal({"_"}, Items(Form().ListBox6))
                Assert.Equal({"P1"}, Items(Form().ListBox4))
                Form().RadioButton2.Checked = True
                Form().ListBox4.SelectedItem = "P1"
                Form().ListBox5.ClearSelected()
                Form().ListBox5.SelectedItem = "REVERSE"
                Form().Button1.PerformClick()
                Form().ListBox8.SelectedItem = "T7"
                Form().Button8.PerformClick()
                Form().Button4.PerformClick()
            End Sub)
        Assert.Equal("_", Cell(file, "E_CT", "H6"))
        Assert.Equal("P1R", Cell(file, "E_CT", "I6"))
        Assert.Equal("T7", Cell(file, "E_CT", "M6"))
        ' The two Yes values go with the quit and save prompts asserted below, and the removal of
        ' T7 is expected to reach the file, so M6 is back to "_" while I6 keeps P1R.
        Dim said = Run(Sub()
                           Form().ListBox7.SelectedIndex = 0
                           Form().Button6.PerformClick()
                           Assert.Contains("T7", Items(Form().ListBox8))
                           Form().Close()
                       End Sub, DialogResult.Yes, DialogResult.Yes)
        Assert.Equal({" DO YOU WANT TO QUIT?", "Do You Want to Save Changes?"}, said)
        Assert.Equal("_", Cell(file, "E_CT", "M6"))
        Assert.Equal("P1R", Cell(file, "E_CT", "I6"))
    End Sub

    <Fact>
    Public Sub NoEctFileOpensNothing()
        ' With TextBox4 empty, Button11 leaves the form hidden, and said holds the one message
        ' shown.
        Dim said = Run(Sub()
                           Main().TextBox1.Text = Station()
                           Main().TextBox4.Text = ""
                           Main().Button11.PerformClick()
                           Assert.False(Form().Visible)
                       End Sub)
        Assert.Equal({"Please Select E_CT File"}, said)
    End Sub

    ''' <summary>Makes the E_CT file of the station (after change) and opens the form on it; returns the E_CT file.</summary>
    Private Shared Function Opened(name As String, Optional change As Action(Of XLWorkbook) = Nothing) As String
        Dim input = Station(change)
        Dim file = PointsAndTracks(input, name)
        Run(Sub()
                Main().TextBox1.Text = input
                Main().TextBox4.Text = file
                Main().Button11.PerformClick()
            End Sub)
        Return file
    End Function

    <Fact>
    Public Sub ARemovedFoulingTrackLeavesTheOthersWhole()
        ' T5 is named T15, so T1 starts the name of another track.
        Dim file = Opened("ISO2", Sub(book) Rename(book, "T5", "T15"))
        Run(Sub()
                Form().ListBox1.SelectedItem = "11A"
                For Each track In {"T2", "T1", "T15"}
                    Form().ListBox8.SelectedItem = track
                    Form().Button8.PerformClick()
                Next
                ' Removing T1 must not cut the T1 out of T15, so row 10, route 11A, keeps T2 and
                ' T15 in the order they were added.
                Form().ListBox7.SelectedItem = "T1"
                Form().Button7.PerformClick()
                Form().Button4.PerformClick()
                Form().Close()
            End Sub, DialogResult.Yes, DialogResult.Yes)
        Assert.Equal("T2,T15", Cell(file, "E_CT", "M10"))
    End Sub

    <Fact>
    Public Sub ThePlaceholderIsNeitherRemovedNorOffered()
        Opened("ISO3")
        Run(Sub()
                Form().ListBox1.SelectedItem = "3A"
                ' For 3A this list holds only the placeholder, so index 0 is "_", and neither
                ' Button2 nor Button3 may act on it.
                Form().ListBox6.SelectedIndex = 0
                Form().Button2.PerformClick()
                Assert.Equal({"_"}, Items(Form().ListBox6))
                Form().ListBox6.SelectedIndex = 0
                Form().Button3.PerformClick()
                Assert.Equal({"P1"}, Items(Form().ListBox4))
                Form().Close()
            End Sub, DialogResult.Yes, DialogResult.No)
    End Sub

    <Fact>
    Public Sub TheUsersOwnExcelOutlivesTheForm()
        Opened("ISO4")
        Threading.Thread.Sleep(100)
        Dim excel = UsersExcel()
        Run(Sub() Form().Close(), DialogResult.Yes)
        ' WaitForExit(300) returning False means the process was still running 300 ms after the
        ' form closed, and Kill then ends it so it does not outlive the test.
        Assert.False(excel.WaitForExit(300))
        excel.Kill()
    End Sub
End Class
