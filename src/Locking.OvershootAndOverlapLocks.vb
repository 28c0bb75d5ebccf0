' Works out interlocking relations between a "set" route and a "check" route, using route and
' track values held in shared class fields. The two direction-change procedures flip a route's
' left/right track direction when the current direction-change track is marked LTR or RTL.
' Overshoot locking tests whether one route's overshoot tracks lie on the other route, or whether
' both routes share overshoot tracks. When the locking sheet's cell holds "S", it adds the check
' route to a comma-delimited list for the same direction or the opposite direction. Overlap
' locking adds the overlap name unless an isolating point is set against it by the set route.
' CLOSEEXCEL ends the Excel session, clears both dictionaries and resets the progress display.
Partial Public Class Locking
    ''' <summary>
    ''' A dictionary value of "_" means the track has no direction change. Otherwise each
    ''' comma-separated token is applied in order. For example, "LTR,RTL" starting from _L_track
    ''' first flips to _R_track and then back to _L_track.
    ''' </summary>
    Public Sub CHECK_ROUTE_CHANGE_DIRECTION()
        If dic(direction_change_track + "_Direction_Change") <> "_" Then
            For Each s In Split(dic(direction_change_track + "_Direction_Change"), ",")
                If Check_Route_Dir = "_L_track" And s = "LTR" Then
                    Check_Route_Dir = "_R_track"
                    Check_Route_From_track_dir = "_R_F_track"
                ElseIf Check_Route_Dir = "_R_track" And s = "RTL" Then
                    Check_Route_Dir = "_L_track"
                    Check_Route_From_track_dir = "_L_F_track"
                End If
            Next

        End If
    End Sub
    ''' <summary>
    ''' Mirrors the check-route version for the set route. Set_Route_Dir and
    ''' Set_Route_From_track_dir are always changed together, so the two stay paired as _L_ or _R_.
    ''' </summary>
    Public Sub SET_ROUTE_CHANGE_DIRECTION()
        If dic(direction_change_track + "_Direction_Change") <> "_" Then
            For Each s In Split(dic(direction_change_track + "_Direction_Change"), ",")
                If Set_Route_Dir = "_L_track" And s = "LTR" Then
                    Set_Route_Dir = "_R_track"
                    Set_Route_From_track_dir = "_R_F_track"
                ElseIf Set_Route_Dir = "_R_track" And s = "RTL" Then
                    Set_Route_Dir = "_L_track"
                    Set_Route_From_track_dir = "_L_F_track"
                End If
            Next
        End If

    End Sub
    Public Sub CHECK_OVERSHOOT_LOCKING()
        ' Picks the locking-sheet column from the route type: 28 to 30 when both routes run the
        ' same way, and 38 to 40 when they run opposite ways. Any other type leaves
        ' Check_Route_Column at whatever value it held before.
        If Set_Route_Direction = Check_Route_Direction Then
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 28
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 29
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 30
            End If
        Else
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 38
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 39
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 40
            End If
        End If
        Dim Set_Route_Overshoot_Track As String
        Dim Check_Route_Overshoot_Track As String
        ' First pass checks the set route's overshoot tracks against the tracks the check route
        ' runs over.
        For Each Set_Route_Overshoot_Track In Split(Set_Route_overshoot_tracks, ",")
            If Set_Route_Overshoot_Track <> "" Then
                If InStr(Check_Route_tracks, "," + Set_Route_Overshoot_Track + ",") Then
                    If Set_Route_Direction = Check_Route_Direction Then
                        ' The same-direction lock is skipped when the check route's signal is
                        ' already among the set route's ahead signals.
                        If InStr(dic(Set_Route + "_ahead_signals"), "," + Check_Route_signal + ",") = 0 Then
                            'Normal Locking
                            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                                ' Names are stored wrapped in commas, so this test matches whole
                                ' names and stops duplicates. Adding R1 and then R2 to an empty
                                ' list gives ",R1,,R2,".
                                If InStr(ON_MOVEMENT_SIDE_locks_route, "," + Check_Route + ",") = 0 Then
                                    ON_MOVEMENT_SIDE_locks_route = ON_MOVEMENT_SIDE_locks_route + "," + Check_Route + ","
                                End If
                            End If
                        End If
                    Else
                        If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                            If InStr(OPPOSITE_SIDE_locks_route, "," + Check_Route + ",") = 0 Then
                                OPPOSITE_SIDE_locks_route = OPPOSITE_SIDE_locks_route + "," + Check_Route + ","
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Second pass swaps the roles: the check route's overshoot tracks are tested against the
        ' set route's tracks, and the ahead-signal test uses the check route's list. The sheet is
        ' still read on Set_Route_row.
        For Each Check_Route_Overshoot_Track In Split(Check_Route_overshoot_tracks, ",")
            If Check_Route_Overshoot_Track <> "" Then
                If InStr("," + Set_Route_tracks + ",", "," + Check_Route_Overshoot_Track + ",") Then
                    If Set_Route_Direction = Check_Route_Direction Then
                        If InStr(dic(Check_Route + "_ahead_signals"), "," + Set_Route_signal + ",") = 0 Then
                            'Normal Locking
                            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                                If InStr(ON_MOVEMENT_SIDE_locks_route, "," + Check_Route + ",") = 0 Then
                                    ON_MOVEMENT_SIDE_locks_route = ON_MOVEMENT_SIDE_locks_route + "," + Check_Route + ","
                                End If
                            End If
                        End If
                    Else
                        If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                            If InStr(OPPOSITE_SIDE_locks_route, "," + Check_Route + ",") = 0 Then
                                OPPOSITE_SIDE_locks_route = OPPOSITE_SIDE_locks_route + "," + Check_Route + ","
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Third pass looks for overshoot tracks shared by both routes. It only records check
        ' routes that neither of the earlier passes has already listed, and it keeps them in
        ' separate "both overshoot" lists.
        For Each Set_Route_Overshoot_Track In Split(Set_Route_overshoot_tracks, ",")
            If Set_Route_Overshoot_Track <> "" Then
                If InStr(Check_Route_overshoot_tracks + ",", "," + Set_Route_Overshoot_Track + ",") <> 0 And InStr("," + ON_MOVEMENT_SIDE_locks_route + ",", "," + Check_Route + ",") = 0 And InStr("," + OPPOSITE_SIDE_locks_route + ",", "," + Check_Route + ",") = 0 Then
                    If Set_Route_Direction = Check_Route_Direction Then
                        If InStr(dic(Check_Route + "_ahead_signals"), "," + Set_Route_signal + ",") = 0 And InStr(dic(Set_Route + "_ahead_signals"), "," + Check_Route_signal + ",") = 0 Then
                            'Normal Locking
                            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                                If InStr(ON_MOVEMENT_SIDE_both_overshoot_locks_route, "," + Check_Route + ",") = 0 Then
                                    ON_MOVEMENT_SIDE_both_overshoot_locks_route = ON_MOVEMENT_SIDE_both_overshoot_locks_route + "," + Check_Route + ","
                                End If
                            End If
                        End If
                    Else
                        If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                            If InStr(OPPOSITE_SIDE_both_overshoot_locks_route, "," + Check_Route + ",") = 0 Then
                                OPPOSITE_SIDE_both_overshoot_locks_route = OPPOSITE_SIDE_both_overshoot_locks_route + "," + Check_Route + ","
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Resets the per-pair working fields so the next route pair starts empty.
        tracks = ""
        Set_Route_current_track = ""
        Check_Route_current_track = ""

    End Sub
    Public Sub Overlap_Locking()
        Dim lockiso As Boolean                                          'Variable to store ISolation exist or not
        Dim locking As String = ""
        ' Joins the overlap's point and isolation points. Empty and "_" entries are skipped in the
        ' loop.
        Dim iso As String = dic(ov_name + "_point") + "," + dic(ov_name + "_iso_point")
        Dim OVtrack As String = dic(ov_name + "_track")
        Dim point As String
        Dim t As String
        Dim u As String
        For Each t In Split(iso, ",")
            If t <> "" And t <> "_" Then
                point = dic(t)
                ' dic(t) gives the point that t belongs to. The opposite setting of that point is
                ' then tested against the set route's points. A match means the set route isolates
                ' this overlap.
                If dic(point + "_nor") = t Then
                    locking = dic(point + "_rev")
                ElseIf dic(point + "_rev") = t Then
                    locking = dic(point + "_nor")
                End If
                If InStr("," + Set_Route_points + ",", "," + locking + ",") Then
                    lockiso = True
                End If
            End If
        Next
        ' Adds the overlap only when there is no isolation and at least one of its tracks lies on
        ' the set route. Exit For means one entry is added per call. Nothing here checks for an
        ' entry already in ov_lock_routes.
        If lockiso = False Then
            For Each u In Split(OVtrack, ",")
                If u <> "" Then
                    If InStr("," + Set_Route_tracks + ",", "," + u + ",") Then
                        ov_lock_routes = ov_lock_routes + "," + ov_name
                        Exit For
                    End If
                End If
            Next
        End If
    End Sub
    Public Sub CLOSEEXCEL()
        'CLOSE Exported excel workbooks
        workbook1.Save()
        workbook.Close(False)
        workbook1.Close(False)
        APP.Quit()
        Dim arr() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("EXCEL")
        For Each p As System.Diagnostics.Process In arr
            ' Kills at most one EXCEL process, and only one whose start time falls between the two
            ' timestamps taken around the start of APP.
            If p.StartTime >= datestart And p.StartTime <= dateend Then
                p.Kill()
                Exit For
            End If
        Next
        ' Clearing the dictionaries and resetting the progress bar and labels leaves the form
        ' ready for a fresh run.
        dic.Clear()
        dic1.Clear()
        Main_form.ProgressBar1.Value = 0
        Main_form.Label9.Text = "PROGRESS :"
        Main_form.Label11.Text = ""
        Main_form.Label10.Text = "%"
        Main_form.Refresh()
    End Sub
End Class
