' Loads the route data that the rest of Main_form works from, and hands the other jobs off to
' other classes. Button3_Click opens the chosen input workbook in Excel and reads its RTE, SIG,
' GEO and PT sheets into dic, whose keys are a name with a suffix such as "R1_entry" or
' "T5_L_track". It also records point tracks in point_tracks and dic4, then calls Finding_Tracks.
' direction_check uses route_number, ov, tracks and Current_track to set Dir to one of the GEO key
' suffixes. close_excel clears that shared state and ends the Excel process that Button3_Click
' started. The other handlers pick files into TextBox1, TextBox4 and TextBox5, or pass control to
' Locking, Input_Validation, Final_TOC or other forms.
Imports Microsoft.Office.Interop
Partial Public Class Main_form
    Inherits System.Windows.Forms.Form

    Private E_CT As Microsoft.Office.Interop.Excel.Worksheet
    Private tracks As String
    Private Dir As String
    Private Current_track As String
    Private remaining_track As String
    Private Points_ As String
    Private pnttrack1 As String
    Private ov As String
    Private points_in_route As String
    Private points_in As String
    Private crank_handles As String
    Private x As Integer
    Private Y As Integer
    Private route_number As Integer
    Dim dic As Dictionary(Of String, String)
    Dim dic1 As Dictionary(Of Integer, String)
    Dim dic2, dic3, dic4 As Dictionary(Of String, String)
    Private APP As Microsoft.Office.Interop.Excel.Application
    Dim datestart, dateend As Date
    Private workbook, workbook1 As Microsoft.Office.Interop.Excel.Workbook
    Private RTE_LastRow, option_, remaining_track_key As Integer
    Private exit_track, exit_tracks, temp_track, pnttrack, last_track, point_tracks, Opp_dir, check_track, check_point, track_, comma, LC As String
    Private diversion, pntracksplit, all_tracks, splitted_track, opposite_trk, temp As String()
    Private LX As List(Of String)
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox

    ''' <summary>
    ''' Sets Dir to "_R_track" or "_L_track" so later lookups read the matching GEO column, then
    ''' lets each track already walked flip that side. Every track named in tracks and Current_track
    ''' must have a GEO row, because dic throws on a key it does not hold.
    ''' </summary>
    Public Sub direction_check()
        'to find direction of overlap of route
        If ov = "" Then             'overlap not present 
            ' Arithmetic binds tighter than &, so route_number 3 reads "R2_entry". That entry
            ' signal's "_direction" chooses the side, and any value other than "RIGHT" gives left.
            If dic(dic("R" & route_number - 1 & "_entry") & "_direction") = "RIGHT" Then
                Dir = "_R_track"
            Else
                Dir = "_L_track"
            End If
        Else                           'overlap present
            ' With an overlap, the exit signal's direction is used instead of the entry signal's.
            If dic(dic("R" & route_number - 1 & "_exit") & "_direction") = "RIGHT" Then
                Dir = "_R_track"
            Else
                Dir = "_L_track"
            End If
        End If
        ' directiion of location change to LTR or RTL
        Dim Q As String
        Dim W As String
        ' The joined list starts with an empty piece when tracks is empty or starts with a comma,
        ' so empty pieces and "END" are skipped.
        For Each Q In Split(tracks & "," & Current_track, ",")                  'for checking direction change till signal position
            If Q <> "" And Q <> "END" Then
                If dic(Q & "_Direction_Change") <> "_" Then
                    ' Changes apply in list order, so "LTR,RTL" on a track that starts at
                    ' "_L_track" goes to right and then back to left. An entry that does not match
                    ' the current side is ignored, and "_" means the track has no changes.
                    For Each W In Split(dic(Q & "_Direction_Change"), ",")
                        If Dir = "_L_track" And W = "LTR" Then
                            Dir = "_R_track"
                        ElseIf Dir = "_R_track" And W = "RTL" Then
                            Dir = "_L_track"
                        End If
                    Next
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Can only run after Button3_Click, because the dictionaries are Nothing until that handler
    ''' creates them.
    ''' </summary>
    Sub close_excel()                           'closing excel application
        dic.Clear()
        dic1.Clear()
        dic2.Clear()
        dic3.Clear()
        dic4.Clear()
        tracks = ""
        Points_ = ""
        remaining_track = ""
        pnttrack1 = ""
        dic3.Clear()
        x = 0
        Y = 0
        points_in_route = ""
        points_in = ""
        crank_handles = ""
        APP.Quit()
        'Here I killed the correct application 
        ' Only an EXCEL process started between datestart and dateend is killed. The two are
        ' taken just before and just after Excel is launched, so an Excel started later is kept.
        Dim p = Process.GetProcessesByName("EXCEL")
        For Each theprocess In p
            If theprocess.StartTime >= datestart And theprocess.StartTime <= dateend Then
                theprocess.Kill()
                ' At most one process is killed, the first one found inside the window.
                Exit For
            End If
        Next

    End Sub

    Private Sub Main_form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.MaximizeBox = False
    End Sub
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        'interlocking table code
        If TextBox1.Text = "" Then
            MessageBox.Show("Please Select Input File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf TextBox4.Text = "" Then
            MessageBox.Show("Please Select E_CT File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            Dim obj As New Locking
            obj.READINGFROMEXCEL()
        End If
    End Sub
    ''' <summary>
    ''' Same work as Button6_Click but without checking that files have been chosen.
    ''' </summary>
    Sub lock()                          'for generating interlocking table
        Dim obj As New Locking
        obj.READINGFROMEXCEL()

    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click             'input file
        Dim ofd As New OpenFileDialog
        ofd.Title = "Please Select Input File"
        ofd.Filter = "Xlsx files (*.xlsx*)|*.xlsx*"
        ofd.ShowDialog()
        ' A cancelled dialog leaves FileName empty, which is what triggers the warning.
        If ofd.FileName <> "" Then
            TextBox1.Text = ofd.FileName
        Else
            MessageBox.Show("'Input' File Not Selected", "No entry", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click             'E_CT file
        Dim ofd As New OpenFileDialog
        ofd.Title = "Please Select E_CT File"
        ofd.Filter = "Xlsx files (*.xlsx*)|*.xlsx*"
        ofd.ShowDialog()
        If ofd.FileName <> "" Then
            TextBox4.Text = ofd.FileName
        Else
            MessageBox.Show("'E_CT' File Not Selected", "No entry", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub

    ''' <summary>
    ''' Reads the input workbook into the dictionaries that Finding_Tracks walks, then writes the
    ''' E_CT workbook.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click             'points and tracks
        If TextBox1.Text = "" Then
            MessageBox.Show("Please Select Input File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If
        ' New dictionaries on each run, so keys from an earlier run cannot clash with this one.
        dic = New Dictionary(Of String, String)
        dic1 = New Dictionary(Of Integer, String)
        dic2 = New Dictionary(Of String, String)
        dic3 = New Dictionary(Of String, String)
        dic4 = New Dictionary(Of String, String)
        LX = New List(Of String)
        ' close_excel kills only an Excel process started between datestart and dateend.
        datestart = Date.Now
        ' datestart and dateend bracket the launch of Excel, which is what lets close_excel find
        ' this process.
        APP = New Microsoft.Office.Interop.Excel.Application
        dateend = Date.Now
        workbook = APP.Workbooks.Open(TextBox1.Text)
        Dim RTE As Excel.Worksheet = workbook.Worksheets("RTE")
        Dim SIG As Excel.Worksheet = workbook.Worksheets("SIG")
        Dim GEO As Excel.Worksheet = workbook.Worksheets("GEO")
        Dim PT As Excel.Worksheet = workbook.Worksheets("PT")
        ' The last used row is found by searching up column A from the bottom of the sheet. For
        ' data in rows 2 to 11 this gives 11, so routes R1 to R10 are read.
        RTE_LastRow = RTE.Cells(RTE.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        ' Row 1 is the heading, so row i is route "R" & i - 1.
        For i = 2 To RTE_LastRow
            ' Columns B to G of RTE are stored under the route key. Because Add throws on a
            ' duplicate key, each route key can be added only once.
            dic.Add("R" & i - 1 & "_entry", RTE.Cells(i, 2).value)
            dic.Add("R" & i - 1 & "_exit", RTE.Cells(i, 3).value)
            dic.Add("R" & i - 1 & "_routebutton", RTE.Cells(i, 4).value)
            dic.Add("R" & i - 1 & "_bertrk", RTE.Cells(i, 5).value)
            dic.Add("R" & i - 1 & "_lastovtrk", RTE.Cells(i, 6).value)
            dic.Add("R" & i - 1 & "_ROUTE_NAME", RTE.Cells(i, 7).value)
        Next
        For i = 2 To SIG.Cells(SIG.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
            ' Column B holds the signal name. Its column D value is what direction_check compares
            ' with "RIGHT".
            dic.Add(SIG.Cells(i, 2).value & "_direction", SIG.Cells(i, 4).value)
            dic.Add(SIG.Cells(i, 2).value & "_replacement_track", SIG.Cells(i, 5).value)
        Next
        point_tracks = ""
        For i = 2 To GEO.Cells(GEO.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
            dic.Add(GEO.Cells(i, 2).value & "_L_track", GEO.Cells(i, 3).value)
            dic.Add(GEO.Cells(i, 2).value & "_R_track", GEO.Cells(i, 4).value)
            dic.Add(GEO.Cells(i, 2).value & "_lc", GEO.Cells(i, 8).value)
            dic.Add(GEO.Cells(i, 2).value & "_siding", GEO.Cells(i, 10).value)
            dic.Add(GEO.Cells(i, 2).value & "_Direction_Change", GEO.Cells(i, 12).value)
            ' Column K lists the signals on this track. Each one maps "<signal>_track" to the
            ' track, and a signal listed on two rows would make Add throw.
            For Each signal In Split(GEO.Cells(i, 11).value, ",")
                If signal <> "_" Then dic.Add(signal & "_track", GEO.Cells(i, 2).value)
            Next
            ' Point tracks are kept as ",T3,T7" and their points as ",P1,P2".
            If GEO.Cells(i, 9).value <> "_" Then
                point_tracks = point_tracks & "," & GEO.Cells(i, 2).value
                ' dic4 maps the track to its points with a leading comma, matching the form used
                ' for point_tracks.
                dic4.Add(GEO.Cells(i, 2).value, "," & GEO.Cells(i, 9).value)
            End If
        Next
        For i = 2 To PT.Cells(PT.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
            ' The column B value is reachable from either the column F name or the column G name.
            ' Column C is stored under the "_ch" key.
            dic.Add(PT.Cells(i, 6).value, PT.Cells(i, 2).value)
            dic.Add(PT.Cells(i, 7).value, PT.Cells(i, 2).value)
            dic.Add(PT.Cells(i, 2).value & "_ch", PT.Cells(i, 3).value)
        Next
        Label9.Text = "PROGRESS:"
        Label11.Text = "GENERATING POINTS AND TRACKS"
        ' Finding_Tracks steps the bar three times a route and four times at the end.
        ProgressBar1.Value = 0
        ' For RTE_LastRow 11, that is 10 routes, so Maximum is 3 × 10 + 4 = 34.
        ProgressBar1.Maximum = 3 * (RTE_LastRow - 1) + 4
        Finding_Tracks()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim INPUTVALIDATE As New Input_Validation
        INPUTVALIDATE.Input_Val()
    End Sub

    Private Sub Button11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button11.Click
        Isolation_point_form.Open_list()

    End Sub

    Private Sub AboutToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AboutToolStripMenuItem.Click
        AboutBox1.Show()
    End Sub

    Private Sub CloseToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CloseToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub ViewHelpToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ViewHelpToolStripMenuItem.Click
        Help.Show()
    End Sub

    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        Simulation.Show()
    End Sub

    Private Sub Button9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button9.Click
        If TextBox1.Text = "" Then
            MessageBox.Show("Please Select Input File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        ElseIf TextBox5.Text = "" Then
            ' This path needs TextBox5, not the TextBox4 that Button6_Click checks.
            MessageBox.Show("Please Select E_CT File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            TOC_Final()
        End If
    End Sub
    Sub TOC_Final()
        Dim TOC_F As New Final_TOC
        TOC_F.Read_Input()
    End Sub


    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim ofd As New OpenFileDialog
        ofd.Title = "Please Select E_CT File"
        ofd.Filter = "Xlsx files (*.xlsx*)|*.xlsx*"
        ofd.ShowDialog()
        If ofd.FileName <> "" Then
            TextBox5.Text = ofd.FileName
        Else
            MessageBox.Show("'E_CT' File Not Selected", "No entry", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
End Class
