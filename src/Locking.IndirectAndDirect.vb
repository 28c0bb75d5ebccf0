' Builds route-locking lists on the worksheet E_CT in two passes. INDIRECTLOCK runs first. For
' each route row, it flips every point in the route's point list to the opposite position and
' collects the other routes that need that opposite position. It stores the result in dic1 and in
' column R. DIRECT_LOCKING then pairs every route with every other route, skipping itself and its
' indirect locks. It leaves the pair checks to ONROAD_ON_MOVEMENT and Overlap_Locking through
' fields assigned here, then writes the accumulated lists to columns S to X and AB. Both passes
' drive the progress bar and labels on Main_form.
Partial Public Class Locking

    Public Sub INDIRECTLOCK()    'Active
        Main_form.Label9.Text = "PROGRESS 2 OF 3:"
        Main_form.ProgressBar1.Value = 0
        Main_form.ProgressBar1.Minimum = 0
        ' Rows 4 to E_CT_LastRow make E_CT_LastRow - 3 steps, so the bar reaches its maximum on
        ' the last row.
        Main_form.ProgressBar1.Maximum = E_CT_LastRow - 3
        Main_form.Refresh()

        ' Clears columns R to X and AB of the output rows so that values from an earlier run do
        ' not remain where this run writes nothing.
        E_CT.Range("R4:X1000").ClearContents()
        E_CT.Range("AB4:AB1000").ClearContents()

        ' Row I's name is read with key R(I-3), while its point list and its dic1 key use R(I-2);
        ' the inner loop uses the same offsets for row J.
        For I = 4 To E_CT_LastRow 'R1 RANGE HTB_HTB
            Main_form.Label11.Text = "CHECKING INDIRECT LOCK ROUTES FOR " + dic("R" + CStr(I - 3) + "_name") + " ROUTE"
            Main_form.ProgressBar1.Value = Main_form.ProgressBar1.Value + 1
            Main_form.Label10.Text = Math.Round(Main_form.ProgressBar1.Value / Main_form.ProgressBar1.Maximum * 100, 1) & "%"
            Main_form.Refresh()

            Dim point As String
            For Each point In Split(dic("R" + CStr(I - 2) + "_point"), ",")
                ' The placeholder "_" and empty list entries give no point to look up.
                If point = "" Or point = "_" Then ' no points for par_par
                ElseIf point <> "" Then
                    ' A point entry is mapped to its point name, then swapped for the other
                    ' position. For example, if dic("10N") is "10", dic("10_nor") is "10N" and
                    ' dic("10_rev") is "10R", then "10N" becomes "10R".
                    point_name = dic(point)
                    If dic(point_name + "_nor") = point Then
                        point = dic(point_name + "_rev")
                    ElseIf dic(point_name + "_rev") = point Then
                        point = dic(point_name + "_nor")
                    End If
                    ' Any route whose point list holds the opposite position conflicts with row I.
                    ' Its name is added once, so a route matched through several points appears
                    ' once.
                    For J = 4 To E_CT_LastRow 'R1 RANGE HTB_HTB
                        ' InStr returns a position, and any nonzero value counts as True. The
                        ' commas around each list make only whole names match.
                        If InStr("," + dic("R" + CStr(J - 2) + "_point") + ",", "," + point + ",") Then 'locks
                            If InStr("," + INDIRECT_LOCK + ",", "," + dic("R" + CStr(J - 3) + "_name") + ",") Then
                            Else
                                If INDIRECT_LOCK = "" Then
                                    INDIRECT_LOCK = dic("R" + CStr(J - 3) + "_name")
                                Else
                                    INDIRECT_LOCK = INDIRECT_LOCK + "," + dic("R" + CStr(J - 3) + "_name")
                                End If
                            End If
                        End If
                    Next
                End If
            Next point

            ' Matches are re-emitted in the order of dic2(1..n), not the order they were found.
            ' Each one gets a leading comma, which Mid(..., 2) strips.
            Dim Indirect_routes As String = ""
            For L = 1 To E_CT_LastRow - 3
                If InStr("," + INDIRECT_LOCK + ",", "," + dic2(L) + ",") Then
                    Indirect_routes = Indirect_routes + "," + dic2(L)
                End If
            Next L
            ' DIRECT_LOCKING reads this key back to skip these routes.
            dic1.Add("R" + CStr(I - 2) + "indirect_locks", Mid(Indirect_routes, 2))
            E_CT.Cells(I, 18).value = Mid(Indirect_routes, 2)
            ' INDIRECT_LOCK is not local, so it must be cleared or the next row would inherit
            ' these names.
            INDIRECT_LOCK = ""
            Indirect_routes = ""
        Next I
    End Sub

    Public Sub DIRECT_LOCKING()
        Main_form.Label9.Text = "PROGRESS 3 OF 3:"
        Main_form.Label11.Text = "CHECKING DIRECT LOCK ROUTES"
        Main_form.Label10.Text = "0%"
        Main_form.ProgressBar1.Value = 0
        Main_form.ProgressBar1.Minimum = 0
        Main_form.ProgressBar1.Maximum = E_CT_LastRow - 3
        Main_form.Refresh()

        For I = 4 To E_CT_LastRow                                             'R1
            Main_form.Label11.Text = "CHECKING DIRECT LOCK ROUTES FOR " + dic("R" + CStr(I - 3) + "_name") + " ROUTE"
            Set_Route = dic("R" + CStr(I - 3) + "_name")
            Set_Route_signal = dic("R" + CStr(I - 3) + "_entry")
            Set_Route_Exit_Signal = dic("R" + CStr(I - 3) + "_exit")
            Set_Route_Direction = dic(Set_Route_signal + "_direction")
            Set_Route_Replacement_Track = dic(Set_Route_signal + "_replacement_track")
            Set_Route_Berthing_Track = dic("R" + CStr(I - 3) + "_berthing")
            ' Commas on both ends let whole track names be matched with InStr.
            Set_Route_tracks = "," + dic("R" + CStr(I - 3) + "_backlock") + "," + dic("R" + CStr(I - 3) + "_berthing") + "," + dic("R" + CStr(I - 3) + "_ov_track") + ","
            Set_Route_signal_track = "," + dic(Set_Route_signal + "_track") + ","
            Set_Route_points = dic("R" + CStr(I - 3) + "_in_route_point") + "," + dic("R" + CStr(I - 3) + "_ov_point") + "," + dic("R" + CStr(I - 3) + "_in_route_iso") + "," + dic("R" + CStr(I - 3) + "_ov_iso")
            '---------------------------------------
            If InStr("," + dic("Sig_type1") + ",", "," + dic(Set_Route_signal + "_type") + ",") Then
                ' The entry signal's type is checked against the lists Sig_type1, Sig_type2 and
                ' Sig_type3 in that order. The first match sets Set_Route_type and Set_Route_row
                ' to 5, 6 or 7. With no match, both keep their earlier values.
                Set_Route_type = dic("Sig_1")
                Set_Route_row = 5
            ElseIf InStr("," + dic("Sig_type2") + ",", "," + dic(Set_Route_signal + "_type") + ",") Then
                Set_Route_type = dic("Sig_2")
                Set_Route_row = 6
            ElseIf InStr("," + dic("Sig_type3") + ",", "," + dic(Set_Route_signal + "_type") + ",") Then
                Set_Route_type = dic("Sig_3")
                Set_Route_row = 7
            End If


            ' Each other row J is taken in turn as the route to check against row I.
            For J = 4 To E_CT_LastRow        'R2
                Check_Route = dic("R" + CStr(J - 3) + "_name")                  'R2_name

                If Check_Route = "S23" Then
                    MessageBox.Show("f")
                End If

                Check_Route_signal = dic("R" + CStr(J - 3) + "_entry")   'entry 
                Check_Route_Exit_Signal = dic("R" + CStr(J - 3) + "_exit") 'exit

                Check_Route_Direction = dic(Check_Route_signal + "_direction")
                Check_Route_Replacement_Track = dic(Check_Route_signal + "_replacement_track")
                Check_Route_tracks = "," + dic("R" + CStr(J - 3) + "_backlock") + "," + dic("R" + CStr(J - 3) + "_berthing") + "," + dic("R" + CStr(J - 3) + "_ov_track") + ","

                Check_Route_Berthing_Track = dic("R" + CStr(J - 3) + "_berthing")

                Check_Route_signal_track = "," + dic(Check_Route_signal + "_track")
                Check_Route_points = dic("R" + CStr(J - 3) + "_in_route_point") + "," + dic("R" + CStr(J - 3) + "_ov_point") + "," + dic("R" + CStr(J - 3) + "_in_route_iso") + "," + dic("R" + CStr(J - 3) + "_ov_iso")

                ' Placeholder tracks are removed. For example, ",T1,_,T3," becomes ",T1,,T3," and
                ' then ",T1,T3,".
                Check_Route_tracks = Replace(Check_Route_tracks, ",_,", ",,")
                Check_Route_tracks = Replace(Check_Route_tracks, ",,", ",")
                ' Points drop the placeholder in one step, while tracks go through ",," first.
                Check_Route_points = Replace(Check_Route_points, ",_,", ",")
                Check_Route_points = Replace(Check_Route_points, ",,", ",")

                ' The track string ends with a comma, so the last split element is usually empty
                ' and the element before it is used. For example, ",T1,T3," splits into "", "T1",
                ' "T3", "", and the result is "T3".
                Check_Route_Last_Track = Split(Check_Route_tracks, ",")(UBound(Split(Check_Route_tracks, ",")))
                If Check_Route_Last_Track = "" Then
                    Check_Route_Last_Track = Split(Check_Route_tracks, ",")(UBound(Split(Check_Route_tracks, ",")) - 1)
                End If
                ' This relies on INDIRECTLOCK having stored the entry for row I, so it must run
                ' before this method.
                Set_Route_indirect_locking = dic1("R" + CStr(I - 2) + "indirect_locks")
                ' Row I's lists are normalised here, inside the J loop, the same way as the check
                ' route's lists.
                Set_Route_tracks = Replace(Set_Route_tracks, ",_,", ",,")
                Set_Route_tracks = Replace(Set_Route_tracks, ",,", ",")
                Set_Route_points = Replace(Set_Route_points, ",_,", ",,")
                Set_Route_points = Replace(Set_Route_points, ",,", ",")


                Set_Route_Last_Track = Split(Set_Route_tracks, ",")(UBound(Split(Set_Route_tracks, ",")))
                If Set_Route_Last_Track = "" Then
                    Set_Route_Last_Track = Split(Set_Route_tracks, ",")(UBound(Split(Set_Route_tracks, ",")) - 1)
                End If


                ' Routes already locked indirectly, and the route itself, are not checked again
                ' for direct locking.
                If InStr("," + Set_Route_indirect_locking + ",", "," + Check_Route + ",") Then 'if check route is in indirect locking  
                Else

                    If Set_Route = Check_Route Then
                    Else
                        ONROAD_ON_MOVEMENT()

                        ' The overlap check runs only when route J names an overlap, and it sees
                        ' that name through ov_name.
                        If dic("R" + CStr(J - 3) + "_ovname") <> "" Then
                            ov_name = dic("R" + CStr(J - 3) + "_ovname")
                            Overlap_Locking()
                        End If
                    End If
                End If

                'RESET--------------
                Check_Route_type = ""
                ' Per-pair results are cleared so the next J starts without values from this
                ' comparison.
                Check_Route_relation = ""
                Check_Route_Column = 0
                Set_Route_signal_track_final = ""
                Set_Route_overshoot_tracks = ""
                Check_Route_overshoot_tracks = ""

            Next J

            ' The accumulators start each entry with a comma, and Mid(..., 2) drops the first one
            ' before the list is written to column S or T.
            If Onroad_on_movement_locks_route <> "" Then
                E_CT.Cells(I, 19).value = Mid(Onroad_on_movement_locks_route, 2)
            End If
            If Onroad_opposite_movement_locks_route <> "" Then
                E_CT.Cells(I, 20).value = Mid(Onroad_opposite_movement_locks_route, 2)
            End If

            If ON_MOVEMENT_SIDE_locks_route <> "" Then
                ' Side lists are trimmed at both ends and their doubled commas are merged. For
                ' example, ",A,,B," becomes ",A,,B", then "A,,B", then "A,B".
                ON_MOVEMENT_SIDE_locks_route = Left(ON_MOVEMENT_SIDE_locks_route, Len(ON_MOVEMENT_SIDE_locks_route) - 1)
                E_CT.Cells(I, 21).value = Replace(Mid(ON_MOVEMENT_SIDE_locks_route, 2), ",,", ",")
            End If

            If OPPOSITE_SIDE_locks_route <> "" Then
                OPPOSITE_SIDE_locks_route = Left(OPPOSITE_SIDE_locks_route, Len(OPPOSITE_SIDE_locks_route) - 1)
                E_CT.Cells(I, 23).value = Replace(Mid(OPPOSITE_SIDE_locks_route, 2), ",,", ",")
            End If

            If ON_MOVEMENT_SIDE_both_overshoot_locks_route <> "" Then
                ON_MOVEMENT_SIDE_both_overshoot_locks_route = Left(ON_MOVEMENT_SIDE_both_overshoot_locks_route, Len(ON_MOVEMENT_SIDE_both_overshoot_locks_route) - 1)
                E_CT.Cells(I, 22).value = Replace(Mid(ON_MOVEMENT_SIDE_both_overshoot_locks_route, 2), ",,", ",")
            End If

            If OPPOSITE_SIDE_both_overshoot_locks_route <> "" Then
                OPPOSITE_SIDE_both_overshoot_locks_route = Left(OPPOSITE_SIDE_both_overshoot_locks_route, Len(OPPOSITE_SIDE_both_overshoot_locks_route) - 1)
                E_CT.Cells(I, 24).value = Replace(Mid(OPPOSITE_SIDE_both_overshoot_locks_route, 2), ",,", ",")
            End If

            If ov_lock_routes <> "" Then
                E_CT.Cells(I, 28).value = Mid(ov_lock_routes, 2)
            End If
            ' The accumulators collect across all J for one row I. Clearing them here keeps them
            ' from spilling into the next row's columns.
            ov_lock_routes = ""
            Check_Route_relation = ""
            Check_Route_type = ""
            Set_Route_row = 0
            Check_Route_Column = 0
            Check_Route_current_track = ""
            Set_Route_current_track = ""
            Check_Route_current_track = ""
            Onroad_on_movement_locks_route = ""
            Onroad_opposite_movement_locks_route = ""
            ON_MOVEMENT_SIDE_locks_route = ""
            OPPOSITE_SIDE_locks_route = ""
            ON_MOVEMENT_SIDE_both_overshoot_locks_route = ""
            OPPOSITE_SIDE_both_overshoot_locks_route = ""

            Main_form.ProgressBar1.Value = Main_form.ProgressBar1.Value + 1
            Main_form.Label10.Text = Math.Round(Main_form.ProgressBar1.Value / Main_form.ProgressBar1.Maximum * 100, 1) & "%"
            Main_form.Refresh()
        Next I
        ' The message box blocks until the user closes it.
        MessageBox.Show("Locks Routes Generated!!")
    End Sub

End Class
