' Builds lookup tables from an input workbook and an E_CT workbook through Excel interop, then
' runs the locking steps over them. READINGFROMEXCEL opens both workbooks in the Excel instance
' held in APP and reads the SIG, GEO, PT, RTE and E_CT sheets into dic and dic2 under
' name-plus-suffix keys. It then calls INDIRECTLOCK, DIRECT_LOCKING, a blank-to-underscore replace
' and CLOSEEXCEL in that order. The private worksheet, count and string fields are state shared
' across the partial class, so this reading has to finish before either locking step starts.
Imports Microsoft.Office.Interop.Excel


Partial Public Class Locking
    Private path, points As String
    Private INDIRECT_LOCK, ov_lock_routes As String
    Private ov_name As String
    Private Set_Route, Check_Route, Set_Route_signal, Check_Route_signal As String
    Private Set_Route_indirect_locking As String
    Private Set_Route_Direction, Check_Route_Direction, Set_Route_Replacement_Track, Check_Route_Replacement_Track, Check_Route_type As String
    Private Set_Route_Exit_Signal, Check_Route_Exit_Signal, Set_Route_type, Check_Route_relation As String
    Private Onroad_on_movement_locks_route As String
    Private Set_Route_tracks, Check_Route_tracks, Set_Route_Berthing_Track, Check_Route_Berthing_Track, Set_Route_signal_track As String
    Private Onroad_opposite_movement_locks_route As String
    Private Check_Route_points, Set_Route_points As String
    Private Check_Route_Dir, Set_Route_Dir As String
    Private Set_Route_Last_Track, Check_Route_Last_Track As String
    Private Set_Route_current_track, Set_Route_overshoot_tracks, Check_Route_overshoot_tracks, Check_Route_current_track As String
    Private ON_MOVEMENT_SIDE_locks_route, OPPOSITE_SIDE_locks_route, ON_MOVEMENT_SIDE_both_overshoot_locks_route, OPPOSITE_SIDE_both_overshoot_locks_route As String
    Private E_CT_LastRow, PT_LastRow, RTE_LastRow, Set_Route_row, Check_Route_Column, no_of_tracks_berthing, no_of_tracks_signal, no_of_tracks_to_be_checked As Integer
    Private signal_name, ahead_signals, post As String
    Private current_signals As String
    Private Set_Route_From_track_dir, Check_Route_From_track_dir As String
    Private points_in_current_track As String
    Private SIG_LastRow, GEO_LastRow, error_LastRow As Integer
    Private point_ As String
    Private tracks As String
    Private point_check, from_track_to_check, Check_Route_signal_track As String
    Private direction_change_track, Collision_track As String
    Private point_name As String
    Private STN As Microsoft.Office.Interop.Excel.Worksheet
    Private RTE As Microsoft.Office.Interop.Excel.Worksheet
    Private GEO As Microsoft.Office.Interop.Excel.Worksheet
    Private SIG As Microsoft.Office.Interop.Excel.Worksheet
    Private PT As Microsoft.Office.Interop.Excel.Worksheet
    Private E_CT As Microsoft.Office.Interop.Excel.Worksheet
    Private LOCKING_DEF As Microsoft.Office.Interop.Excel.Worksheet
    Private error_sht As Worksheet
    ''' <summary>
    ''' Holds every lookup as a string keyed by a name plus a suffix, such as "S3_direction" or
    ''' "R1_exit". Entries made with Add throw ArgumentException when the key already exists, so a
    ''' repeated signal, track, point position or route name stops the read.
    ''' </summary>
    Private dic As New System.Collections.Generic.Dictionary(Of String, String)
    Private dic1 As New System.Collections.Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Maps a route number, which is the E_CT row minus 3, to that route's name.
    ''' </summary>
    Private dic2 As New System.Collections.Generic.Dictionary(Of Integer, String)
    Private all_sig As New List(Of String)
    Private all_tracks As New List(Of String)
    Private all_routes As New List(Of String)
    Dim workbook, workbook1 As Workbook
    ''' <summary>
    ''' Field initializers run in declaration order, so datestart, the new Application in APP and
    ''' dateend are taken in that sequence. Keeping these declarations in this order is what
    ''' brackets the Excel start.
    ''' </summary>
    Dim datestart As DateTime = DateTime.Now()
    Private APP As New Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' datestart and dateend are taken just before and after APP starts; CLOSEEXCEL kills only an
    ''' Excel process that started between them.
    ''' </summary>
    Dim dateend As DateTime = DateTime.Now()
    Dim Set_Route_signal_track_final As String = ""
    Dim temp As Array
    Dim from_track As Array
    Dim overshoot_found As Boolean

    ''' <summary>
    ''' Opens the input workbook (Main_form.TextBox1) and the E_CT workbook (Main_form.TextBox4),
    ''' reads what the locking parts look up into dic, dic2 and the counts, then fills the lock
    ''' columns and saves the E_CT workbook.
    ''' </summary>
    Public Sub READINGFROMEXCEL()
        Main_form.Label9.Text = "PROGRESS 1 OF 3:"
        Main_form.Label11.Text = "READING INPUT AND E_CT FILES"
        Main_form.Refresh()
        path = Main_form.TextBox1.Text
        workbook = APP.Workbooks.Open(path)
        workbook1 = APP.Workbooks.Open(Main_form.TextBox4.Text)
        STN = workbook.Worksheets("STN")
        RTE = workbook.Worksheets("RTE")
        GEO = workbook.Worksheets("GEO")
        SIG = workbook.Worksheets("SIG")
        PT = workbook.Worksheets("PT")
        LOCKING_DEF = workbook.Worksheets("LOCKING_DEF")
        E_CT = workbook1.Worksheets("E_CT")
        ' End(xlUp) from the sheet's bottom row finds the last non-empty cell in column 1. A blank
        ' cell mid-table does not cut the loops short, but it means blank rows inside the range
        ' are still read.
        E_CT_LastRow = E_CT.Cells(E_CT.Rows.Count, 1).End(XlDirection.xlUp).Row
        RTE_LastRow = RTE.Cells(RTE.Rows.Count, 1).End(XlDirection.xlUp).Row
        SIG_LastRow = SIG.Cells(SIG.Rows.Count, 1).End(XlDirection.xlUp).Row
        GEO_LastRow = GEO.Cells(GEO.Rows.Count, 1).End(XlDirection.xlUp).Row
        PT_LastRow = PT.Cells(PT.Rows.Count, 1).End(XlDirection.xlUp).Row
        ' How many tracks past a route's last track the overshoot walks take.
        no_of_tracks_to_be_checked = STN.Cells(2, 2).value

        ' Row 1 is a header. Column 2 holds the signal name, and columns 4, 5 and 3 give its
        ' direction, replacement track and type.
        For i = 2 To SIG_LastRow
            dic.Add(SIG.Cells(i, 2).value & "_direction", SIG.Cells(i, 4).value)
            dic.Add(SIG.Cells(i, 2).value & "_replacement_track", SIG.Cells(i, 5).value)
            dic.Add(SIG.Cells(i, 2).value & "_type", SIG.Cells(i, 3).value)
        Next
        ' Rows 2 to 4 of columns 8 and 9 give three fixed pairs, stored as Sig_type1 to Sig_type3
        ' and Sig_1 to Sig_3.
        For i = 2 To 4
            dic.Add("Sig_type" & i - 1, SIG.Cells(i, 8).value)
            dic.Add("Sig_" & i - 1, SIG.Cells(i, 9).value)
        Next
        For i = 2 To GEO_LastRow
            dic.Add(GEO.Cells(i, 2).value & "_Direction_Change", GEO.Cells(i, 12).value)
            ' "_" means no neighbour; the walks test these keys against "".
            For Each k In {3, 4, 5, 6}
                Dim neighbour As String = GEO.Cells(i, k).value
                If neighbour = "_" Then neighbour = ""
                ' Choose takes a 1-based index, so k - 2 maps columns 3 to 6 onto the four
                ' suffixes. For track T5, column 5 gives index 3 and the key "T5_L_F_track".
                dic.Add(GEO.Cells(i, 2).value & Choose(k - 2, "_L_track", "_R_track", "_L_F_track", "_R_F_track"), neighbour)
            Next
            ' Column 11 can list several signals separated by commas, and each one is keyed back
            ' to the track it stands on.
            For Each signal In Split(GEO.Cells(i, 11).value, ",")
                If signal <> "_" Then dic.Add(signal & "_track", GEO.Cells(i, 2).value)
            Next
        Next
        For i = 2 To PT_LastRow
            ' Each point position name in columns 6 and 7 is keyed to its point, and the point is
            ' keyed to both positions, so the lookup works in either direction.
            dic.Add(PT.Cells(i, 6).value, PT.Cells(i, 2).value)
            dic.Add(PT.Cells(i, 7).value, PT.Cells(i, 2).value)
            dic.Add(PT.Cells(i, 2).value & "_nor", PT.Cells(i, 6).value)
            dic.Add(PT.Cells(i, 2).value & "_rev", PT.Cells(i, 7).value)
        Next

        ' E_CT data starts on row 4, so row i is route "R" & i - 3. INDIRECTLOCK reads the
        ' joined points of row i under "R" & i - 2.
        For i = 4 To E_CT_LastRow
            dic.Add("R" & i - 3 & "_name", E_CT.Cells(i, 5).value)
            dic.Add("R" & i - 3 & "_entry", E_CT.Cells(i, 2).value)
            dic.Add("R" & i - 3 & "_exit", E_CT.Cells(i, 3).value)
            dic.Add("R" & i - 3 & "_in_route_point", E_CT.Cells(i, 6).value)
            dic.Add("R" & i - 3 & "_ov_point", E_CT.Cells(i, 7).value)
            dic.Add("R" & i - 3 & "_in_route_iso", E_CT.Cells(i, 8).value)
            dic.Add("R" & i - 3 & "_ov_iso", E_CT.Cells(i, 9).value)
            dic.Add("R" & i - 3 & "_backlock", E_CT.Cells(i, 10).value)
            dic.Add("R" & i - 3 & "_berthing", E_CT.Cells(i, 11).value)
            dic.Add("R" & i - 3 & "_ov_track", E_CT.Cells(i, 12).value)
            ' Because of this shift, row 4 writes R1_name but R2_point: its columns 6 to 9, joined
            ' by commas, are stored for route 1 under R2_point.
            dic.Add("R" & i - 2 & "_point", E_CT.Cells(i, 6).value & "," & E_CT.Cells(i, 7).value & "," & E_CT.Cells(i, 8).value & "," & E_CT.Cells(i, 9).value)
            ' Row 4 gives route number 1, matching the R1 prefix of the keys above.
            dic2.Add(i - 3, E_CT.Cells(i, 5).value)

            ' The overlap name comes from the route's row in RTE; "_" there means no overlap.
            ov_name = ""
            For j = 2 To RTE_LastRow
                ' Every RTE row is scanned, so if several rows carry this route name in column 7,
                ' the last one with an overlap wins.
                If RTE.Cells(j, 7).value = E_CT.Cells(i, 5).value And RTE.Cells(j, 8).value <> "_" Then ov_name = RTE.Cells(j, 8).value
            Next
            dic.Add("R" & i - 3 & "_ovname", ov_name)
            If ov_name <> "" Then
                ' These use the indexer rather than Add, so routes sharing an overlap name do not
                ' throw. The columns 7, 9 and 12 of the last such route stay.
                dic(ov_name & "_point") = E_CT.Cells(i, 7).value
                dic(ov_name & "_iso_point") = E_CT.Cells(i, 9).value
                dic(ov_name & "_track") = E_CT.Cells(i, 12).value
            End If

            ' Ahead signals: the exit signal and the signals on the berthing and overlap tracks
            ' that face the entry signal's way, kept as ",S3,S5,".
            post = "," & E_CT.Cells(i, 11).value & "," & E_CT.Cells(i, 12).value & ","
            current_signals = E_CT.Cells(i, 3).value
            For j = 2 To GEO_LastRow
                If InStr(post, "," & GEO.Cells(j, 2).value & ",") <> 0 Then current_signals = current_signals & "," & GEO.Cells(j, 11).value
            Next
            ahead_signals = ","
            For Each signal In Split(current_signals, ",")
                ' Only names with a _direction key count as signals, which drops blanks and "_"
                ' entries. The InStr test keeps each signal once.
                If dic.ContainsKey(signal & "_direction") And InStr(ahead_signals, "," & signal & ",") = 0 Then
                    ' The test compares against the entry signal in column 2, so a signal facing
                    ' the other way is left out even when it stands on the berthing or overlap
                    ' track.
                    If dic(signal & "_direction") = dic(E_CT.Cells(i, 2).value & "_direction") Then ahead_signals = ahead_signals & signal & ","
                End If
            Next
            ' Keyed by route name with the indexer, so a later row with the same name replaces the
            ' earlier list.
            dic(E_CT.Cells(i, 5).value & "_ahead_signals") = ahead_signals
        Next
        ' The working strings are emptied once the route loop ends, before the locking steps run.
        post = ""
        current_signals = ""
        ahead_signals = ""
        ov_name = ""

        ' The indirect step runs before the direct one, and the replace below follows both, so
        ' blanks left in E_CT after either step become "_".
        INDIRECTLOCK()
        DIRECT_LOCKING()
        E_CT.UsedRange.Replace("", "_") 'To Replace White Space with '_'
        ' Called last, after all reading and writing on the sheets is done.
        CLOSEEXCEL()
    End Sub
End Class
