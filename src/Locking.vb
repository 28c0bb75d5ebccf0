Imports Microsoft.Office.Interop.Excel


Partial Public Class Locking
    Private path, points As String
    Private INDIRECT_LOCK, ov_lock_routes As String
    Private ov_name As String
    Private Set_Route, Check_Route, Set_Route_signal, Check_Route_signal As String
    Private Set_Route_indirect_locking As String
    Private Set_Route_Direction, Check_Route_Direction, Set_Route_Replacement_Track, Check_Route_Replacement_Track, Check_Route_type As String
    Private Set_Route_Exit_Signal, Check_Route_Exit_Signal, Set_Route_type, Check_Route_type1 As String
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
    Private direction_change_track, Collission_track As String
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
    ''' Each key may appear only once: Add with an existing key throws ArgumentException, while
    ''' assigning through the indexer overwrites the value.
    ''' </summary>
    Private dic As New System.Collections.Generic.Dictionary(Of String, String)
    Private dic1 As New System.Collections.Generic.Dictionary(Of String, String)
    Private dic2 As New System.Collections.Generic.Dictionary(Of Integer, String)
    Private all_sig As New List(Of String)
    Private all_tracks As New List(Of String)
    Private all_routes As New List(Of String)
    ''' <summary>
    ''' Dim at class level declares private fields, like the Private lines around it.
    ''' </summary>
    Dim workbook, workbook1 As Workbook
    ''' <summary>
    ''' As New starts a separate Excel process as soon as a Locking object is constructed, so each
    ''' instance holds its own Excel application until it is quit.
    ''' </summary>
    Private APP As New Microsoft.Office.Interop.Excel.Application
    ''' <summary>
    ''' This is the only String field set to an empty string; the others start as Nothing, so
    ''' calling a member such as Length on them before assignment throws.
    ''' </summary>
    Dim Set_Route_signal_track_final As String = ""
    Dim temp As Array
    Dim from_track As Array
    Dim y As Boolean
End Class
