' Walks the track layout held in dic to find every track path of each route and of its overlap,
' works out the points and crank handles each path needs, and writes them to a new workbook sheet
' named E_CT. Finding_Tracks runs four passes in a fixed order, each reading keys the pass before
' it wrote. Pass one is a depth-first walk that stores paths in dic2 and option counts in dic.
' Pass two walks each path backwards to rebuild its points and add crank handles, pass three
' writes one sheet row per option, and pass four reads those rows back for the level crossing and
' siding columns.
Imports Excel = Microsoft.Office.Interop.Excel
Partial Public Class Main_form
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Route rows run from 2 to RTE_LastRow, and route n is addressed as "R" &amp; n in every key,
    ''' so sheet row 2 is route R1. A route with no stored path ends the method early, after
    ''' close_excel is called, leaving the progress bar part way.
    ''' </summary>
    Public Sub Finding_Tracks()
        Dim temparr, temparr_L As Array
        Dim str As String
        Dim backlock_tracks As String = ""
        Dim visited_tracks As String = ""
        ' Pass one walks forward from the entry signal's replacement track until a berthing track
        ' or END is reached. It backtracks through dic1 until no untried branch is left, then does
        ' the same for the overlap when one is given.
        For i = 2 To RTE_LastRow
            route_number = i
            ' option_ numbers the paths found for a route. It only rises when a path is stored
            ' under a key that is already taken, so after the walk it equals the number of paths
            ' stored.
            option_ = 1
            '############# Taking Track(chain value of exit signal to equevalent chain value of next entry signal)###############

            If dic(dic("R" & i - 1 & "_entry") & "_direction") = "RIGHT" Then
                ' The walk direction follows the entry signal's direction, and dic is read with
                ' track & Dir to get the next track on that side.
                Dir = "_R_track"
            Else
                Dir = "_L_track"
            End If

            ' exit_track may list several berthing tracks separated by commas, and reaching any
            ' one of them ends the walk.
            Current_track = dic(dic("R" & i - 1 & "_entry") & "_replacement_track")
            exit_track = dic("R" & i - 1 & "_bertrk")
            '############# Splitting of Track ###############
j1:
            ' Commas are added around both sides so that only whole list entries match: with
            ' exit_track "T3,T4", "T3" matches but "T30" does not. Label j1 is also where each
            ' branch popped from dic1 and the overlap walk resume.
            While Not ((InStr("," & exit_track & ",", "," & Current_track & ",") <> 0) Or (Current_track = "END"))
                ' A comma means the track has several successors, each a track name optionally
                ' followed by WHEN and the point condition under which it is taken, e.g.
                ' "T5WHENP1N,T6WHENP1R".
                If InStr(Current_track, ",") <> 0 Then
                    temp_track = Current_track
                    Current_track = ""
                    For Each stri In Split(temp_track, ",") 'temp_split 
                        temparr = Split(stri, "WHEN")
                        ' Successors whose track name is already in this walk's visited list are
                        ' dropped, so a loop in the layout is not followed twice. The rebuilt list
                        ' starts with a comma, which Mid then strips.
                        If InStr(visited_tracks & ",", "," & temparr(0) & ",") = 0 Then
                            Current_track = Current_track & "," & stri
                        End If
                    Next
                    Current_track = Mid(Current_track, 2)

                    ' The first remaining successor is followed now, and every other one is pushed
                    ' onto dic1 below for later. If all successors were visited, diversion holds
                    ' one empty entry and nothing is pushed.
                    diversion = Split(Current_track, ",") 'Assigning the split_track to the diversion
                    For j = 1 To diversion.Length - 1
                        ' x is raised to the largest key already in dic1, so each push gets the
                        ' key one above the top. This keeps the highest key always the newest
                        ' branch.
                        For Each fs_ In dic1
                            If fs_.Key > x Then
                                x = fs_.Key

                            End If
                        Next
                        dic1.Add(x + 1, diversion(j))
                        ' dic3 keeps, per branch string, the path and points as they stood before
                        ' the branch, so resuming the branch restores that state. A branch string
                        ' seen before keeps its first snapshot.
                        If dic3.ContainsKey(diversion(j)) = False Then
                            dic3.Add(diversion(j), tracks)
                            dic3.Add(diversion(j) & "_point", Points_)
                        End If
                    Next
                    ' The text after WHEN is the point condition for taking this successor and is
                    ' added to Points_. A successor with no WHEN adds nothing.
                    pntracksplit = Split(diversion(0), "WHEN")
                    pnttrack = pntracksplit(0)
                    If pntracksplit.GetUpperBound(0) <> 0 Then
                        Points_ = Points_ & "," & pntracksplit(1)
                    End If

                    ' Each track is appended with a leading comma, so tracks always starts with
                    ' one, e.g. ",T1,T2".
                    tracks = tracks & "," & pnttrack
                    visited_tracks = visited_tracks & "," & pnttrack
                    ' A "_Direction_Change" value of "_" means no change. Otherwise each LTR entry
                    ' turns a left walk right, each RTL entry turns a right walk left, and other
                    ' entries are ignored.
                    If (dic(pnttrack & "_Direction_Change") <> "_") Then
                        For Each string_ln In Split(dic(pnttrack & "_Direction_Change"), ",")
                            If Dir = "_L_track" And string_ln = "LTR" Then
                                Dir = "_R_track"
                            ElseIf Dir = "_R_track" And string_ln = "RTL" Then
                                Dir = "_L_track"
                            End If
                        Next
                    End If
                    ' The chosen successor has already been appended here, so the walk moves
                    ' straight on to that successor's own next track.
                    Current_track = dic(pnttrack & Dir)

                Else
                    ' Single successor: record the track, apply its direction changes, then step
                    ' to the next track on the current side.
                    tracks = tracks & "," & Current_track
                    visited_tracks = visited_tracks & "," & Current_track
                    If (dic(Current_track & "_Direction_Change") <> "_") Then
                        For Each string_ln In Split(dic(Current_track & "_Direction_Change"), ",")
                            If Dir = "_L_track" And string_ln = "LTR" Then
                                Dir = "_R_track"
                            ElseIf Dir = "_R_track" And string_ln = "RTL" Then
                                Dir = "_L_track"
                            End If
                        Next
                    End If
                    Current_track = dic(Current_track & Dir)
                    ' When the next track is a branch list, it is filtered and split as above, but
                    ' only the chosen track's name is kept. The next loop turn then appends it and
                    ' applies its direction changes through the single-track branch.
                    If InStr(Current_track, ",") <> 0 Then
                        temp_track = Current_track
                        Current_track = ""
                        For Each stri In Split(temp_track, ",")
                            temparr = Split(stri, "WHEN")
                            If InStr(visited_tracks & ",", "," & temparr(0) & ",") = 0 Then
                                Current_track = Current_track & "," & stri
                            End If
                        Next
                        Current_track = Mid(Current_track, 2)

                        diversion = Split(Current_track, ",")
                        For j = 1 To diversion.Length - 1
                            For Each fs_ In dic1
                                If fs_.Key > x Then
                                    x = fs_.Key
                                End If
                            Next
                            dic1.Add(x + 1, diversion(j))
                            If (dic3.ContainsKey(diversion(j)) = False) Then
                                dic3.Add(diversion(j), tracks)
                                dic3.Add(diversion(j) & "_point", Points_)
                            End If
                        Next
                        pntracksplit = Split(diversion(0), "WHEN")
                        pnttrack = pntracksplit(0)
                        If pntracksplit.GetUpperBound(0) <> 0 Then
                            Points_ = Points_ & "," & pntracksplit(1)
                        End If
                        Current_track = pnttrack
                    End If
                End If
            End While
            ' visited_tracks is cleared for every resumed branch, so a branch may pass tracks
            ' visited by an earlier branch of the same route.
            visited_tracks = ""
            ' pnttrack1 holds the branch whose walk just ended. If it is still in dic1, its walk
            ' is finished, so its stack entry and both dic3 snapshots are removed.
            If (dic1.ContainsValue(pnttrack1) = True) Then
                If (remaining_track <> "") Then
                    dic1.Remove(remaining_track_key)
                End If
                ' Y is reset so the scan below finds the new top of the stack.
                Y = 0
                If (dic3.ContainsKey(pnttrack1) = True) Then
                    dic3.Remove(pnttrack1)
                End If
                If (dic3.ContainsKey(pnttrack1 & "_point") = True) Then
                    dic3.Remove(pnttrack1 & "_point")
                End If
            End If
            ' Branches remain: store this walk's path if it reached a berthing track, then resume
            ' from the newest pushed branch.
            If dic1.Count <> 0 Then
                If InStr("," & exit_track & ",", "," & Current_track & ",") <> 0 Then
                    ' The first stored path uses option 1. Each later one finds its key taken,
                    ' raises option_ and stores under the next number, so two finished walks give
                    ' "R1tracks1" and "R1tracks2", or "R1ovtracks1" and "R1ovtracks2" in the
                    ' overlap walk.
                    If (dic2.ContainsKey("R" & i - 1 & ov & "tracks" & option_) = True) Then
                        option_ = option_ + 1
                        ' Every "$" in the collected conditions becomes a comma, so each condition
                        ' becomes its own list entry.
                        Points_ = Replace(Points_, "$", ",")
                        If ov = "" Then
                            ' Only route paths get the berthing tracks appended; an overlap path
                            ' ends at the track where its walk stopped.
                            tracks = tracks & "," & dic("R" & i - 1 & "_bertrk")
                            ' The last track is the exit signal's track when the route has an exit
                            ' signal ("_" means none). Otherwise it is the final entry of the
                            ' path.
                            If dic("R" & i - 1 & "_exit") <> "_" Then
                                last_track = dic(dic("R" & i - 1 & "_exit") & "_track")
                            Else
                                all_tracks = Split(Mid(tracks, 2), ",")
                                last_track = all_tracks(all_tracks.GetUpperBound(0))
                            End If
                            ' When that last track is a point track, a successor leading to the
                            ' exit signal's replacement track adds its single point condition.
                            ' With successors "T5WHENP1N,T6WHENP1R" and replacement track T6,
                            ' ",P1R" is appended.
                            If InStr(point_tracks & ",", "," & last_track & ",") <> 0 Then
                                direction_check()
                                For Each last_track_S In Split(dic(last_track & Dir), ",")
                                    temparr_L = Split(last_track_S, "WHEN")
                                    If temparr_L(0) = dic(dic("R" & i - 1 & "_exit") & "_replacement_track") And temparr_L.GetUpperBound(0) = 1 Then
                                        Points_ = Points_ & "," & temparr_L(1)
                                    End If
                                Next
                            End If
                        End If
                        ' Tracks and points are stored under the same option number because later
                        ' passes read them in pairs.
                        dic2.Add("R" & i - 1 & ov & "tracks" & option_, tracks)
                        dic2.Add("R" & i - 1 & ov & "points" & option_, Points_)
                    Else
                        ' The current option number is still free here, so the path is stored
                        ' without raising option_.
                        Points_ = Replace(Points_, "$", ",")
                        If ov = "" Then
                            tracks = tracks & "," & dic("R" & i - 1 & "_bertrk")
                            If dic("R" & i - 1 & "_exit") <> "_" Then
                                last_track = dic(dic("R" & i - 1 & "_exit") & "_track")
                            Else
                                all_tracks = Split(Mid(tracks, 2), ",")
                                last_track = all_tracks(all_tracks.GetUpperBound(0))
                            End If
                            If InStr(point_tracks & ",", "," & last_track & ",") <> 0 Then
                                direction_check()
                                For Each last_track_S In Split(dic(last_track & Dir), ",")
                                    temparr_L = Split(last_track_S, "WHEN")
                                    If temparr_L(0) = dic(dic("R" & i - 1 & "_exit") & "_replacement_track") And temparr_L.GetUpperBound(0) = 1 Then
                                        Points_ = Points_ & "," & temparr_L(1)
                                    End If
                                Next
                            End If
                        End If
                        dic2.Add("R" & i - 1 & ov & "tracks" & option_, tracks)
                        dic2.Add("R" & i - 1 & ov & "points" & option_, Points_)
                    End If
                    ' Cleared so that the next walk starts from the branch snapshot restored
                    ' below, not from this path.
                    tracks = ""
                    Points_ = ""
                End If
                ' The highest key in dic1 is the most recently pushed branch, so branches are
                ' resumed last in, first out.
                For Each fs_ In dic1
                    If fs_.Key > Y Then
                        Y = fs_.Key
                    End If
                Next

                Current_track = dic1(Y)


                ' The path and points from before the branch are restored. Then the branch's own
                ' condition is added, and its track name becomes the new start.
                If dic3.ContainsKey(Current_track) = True Then
                    tracks = dic3(Current_track)
                End If
                If dic3.ContainsKey(Current_track & "_point") = True Then
                    Points_ = dic3(Current_track & "_point")
                End If
                diversion = Split(Current_track, ",") 'Assigning the split_track to the diversion
                pntracksplit = Split(diversion(0), "WHEN")
                pnttrack = pntracksplit(0)
                ' The branch string and its dic1 key are kept so that the end-of-walk check can
                ' pop exactly this entry once the walk is done.
                pnttrack1 = Current_track
                If pntracksplit.GetUpperBound(0) <> 0 Then
                    Points_ = Points_ & "," & pntracksplit(1)
                End If
                Current_track = pnttrack

                remaining_track = dic1(Y)
                remaining_track_key = Y
                ' direction_check is called before resuming, and the jump restarts the walk at j1
                ' for the same route without advancing i.
                direction_check()
                GoTo j1

            Else
                ' No branches remain, so the final path is stored if it reached a berthing track.
                ' If no walk of the route ever reached one, nothing is stored under option 1 and
                ' pass two stops with a wrong entry message.
                If InStr("," & exit_track & ",", "," & Current_track & ",") <> 0 Then
                    If dic2.ContainsKey("R" & i - 1 & ov & "tracks" & option_) = True Then
                        option_ = option_ + 1
                        If ov = "" Then
                            tracks = tracks & "," & dic("R" & i - 1 & "_bertrk")
                            If dic("R" & i - 1 & "_exit") <> "_" Then
                                last_track = dic(dic("R" & i - 1 & "_exit") & "_track")
                            Else
                                all_tracks = Split(Mid(tracks, 2), ",")
                                last_track = all_tracks(all_tracks.GetUpperBound(0))
                            End If
                            If InStr(point_tracks & ",", "," & last_track & ",") <> 0 Then
                                direction_check()
                                For Each last_track_S In Split(dic(last_track & Dir), ",")

                                    temparr_L = Split(last_track_S, "WHEN")
                                    If temparr_L(0) = dic(dic("R" & i - 1 & "_exit") & "_replacement_track") And temparr_L.GetUpperBound(0) = 1 Then
                                        Points_ = Points_ & "," & temparr_L(1)
                                    End If
                                Next
                            End If
                        End If

                        Points_ = Replace(Points_, "$", ",")
                        dic2.Add("R" & i - 1 & ov & "tracks" & option_, tracks)
                        dic2.Add("R" & i - 1 & ov & "points" & option_, Points_)
                    Else
                        If ov = "" Then
                            tracks = tracks & "," & dic("R" & i - 1 & "_bertrk")
                            If dic("R" & i - 1 & "_exit") <> "_" Then
                                last_track = dic(dic("R" & i - 1 & "_exit") & "_track")
                            Else
                                all_tracks = Split(Mid(tracks, 2), ",")
                                last_track = all_tracks(all_tracks.GetUpperBound(0))
                            End If
                            If InStr(point_tracks & ",", "," & last_track & ",") <> 0 Then
                                direction_check()
                                For Each last_track_S In Split(dic(last_track & Dir), ",")
                                    temparr_L = Split(last_track_S, "WHEN")
                                    If temparr_L(0) = dic(dic("R" & i - 1 & "_exit") & "_replacement_track") And temparr_L.GetUpperBound(0) = 1 Then
                                        Points_ = Points_ & "," & temparr_L(1)
                                    End If
                                Next
                            End If
                        End If

                        Points_ = Replace(Points_, "$", ",")
                        dic2.Add("R" & i - 1 & ov & "tracks" & option_, tracks)
                        dic2.Add("R" & i - 1 & ov & "points" & option_, Points_)
                    End If
                End If
                ' All walk state is reset so that the overlap walk or the next route starts empty.
                tracks = ""
                Points_ = ""
                remaining_track = ""
                pnttrack1 = ""
                dic3.Clear()
                x = 0
                Y = 0
                visited_tracks = ""
                ' The option count is kept per route as "R" & n and per overlap as "R" & n & "ov".
                ' Passes two and three loop up to it, and it is still 1 when nothing was stored.
                dic.Add("R" & i - 1 & ov, option_) 'last index number for points ,tracks and chain handles
                ' A "_lastovtrk" value of "_" means the route has no overlap. Otherwise the walk
                ' runs once more from the exit signal, and on its second arrival here ov = "ov"
                ' prevents a further run.
                If dic("R" & i - 1 & "_lastovtrk") <> "_" And ov <> "ov" Then
                    option_ = 1
                    ' The overlap walk takes its direction from the exit signal and begins at the
                    ' track after that signal's own track.
                    If dic(dic("R" & i - 1 & "_exit") & "_direction") = "RIGHT" Then
                        Dir = "_R_track"
                    Else
                        Dir = "_L_track"
                    End If

                    If Dir = "_R_track" Then
                        Opp_dir = "_L_track"
                    Else
                        Opp_dir = "_R_track"
                    End If
                    Current_track = dic(dic(dic("R" & i - 1 & "_exit") & "_track") & Dir)
                    ' A single overlap end becomes the new exit_track. In a list, each entry with
                    ' a WHEN condition looks up the tracks on the opposite side of its track and
                    ' adds them to exit_tracks. This happens when that side is one track, when one
                    ' of its entries lacks WHEN, or when one carries the same condition; entries
                    ' without WHEN add nothing.
                    If InStr(dic("R" & i - 1 & "_lastovtrk"), ",") = 0 Then
                        exit_track = dic("R" & i - 1 & "_lastovtrk")
                    Else
                        For Each exit_tracks_ In Split(dic("R" & i - 1 & "_lastovtrk"), ",")
                            splitted_track = Split(exit_tracks_, "WHEN")
                            check_track = splitted_track(0)

                            If InStr(exit_tracks_, "WHEN") <> 0 Then
                                check_point = splitted_track(1)
                                track_ = dic(check_track & Opp_dir)
                                If InStr(track_, ",") <> 0 Then
                                    For Each check_app_point_ In Split(track_, ",")
                                        If InStr(check_app_point_, "WHEN") <> 0 Then
                                            splitted_track = Split(check_app_point_, "WHEN")
                                            If check_point = splitted_track(1) Then
                                                exit_tracks = exit_tracks & "," & track_
                                            End If
                                        Else
                                            exit_tracks = exit_tracks & "," & track_
                                        End If
                                    Next
                                Else
                                    exit_tracks = exit_tracks & "," & track_
                                End If
                            End If
                        Next
                    End If
                    exit_tracks = Mid(exit_tracks, 2)
                    ' With ov set, every key of the overlap walk carries "ov", and the jump to j1
                    ' reruns the walk for the same route.
                    ov = "ov"
                    GoTo j1
                End If
            End If
            ' x and Y are reset so that dic1 keys start again from 1 for the next route.
            dic3.Clear()
            x = 0
            Y = 0
            ov = ""
            ' Each pass advances the bar once per route, and Label10 shows the share rounded to
            ' one decimal: 30 of 120 gives 25%.
            ProgressBar1.Value = ProgressBar1.Value + 1
            Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"
        Next

        ' Pass two walks each stored path backwards to pick up the conditions of the branches it
        ' passes. It then keeps only the conditions of points on the path's point tracks and
        ' collects their crank handles.
        For i = 2 To RTE_LastRow
            option_ = 1
j:
            ' option_ runs from 1 to the count stored in pass one. Label j restarts the loop for
            ' the overlap of the same route.
            While (option_ <> dic("R" & i - 1 & ov) + 1)
                '########################## Getting the trackunder the Entry Signal in the route and its equivalent points######################################
                If dic(dic("R" & i - 1 & "_entry") & "_direction") = "RIGHT" Then
                    ' The backward walk uses the side opposite to the entry signal's direction.
                    Dir = "_L_track"
                Else
                    Dir = "_R_track"
                End If
                If ov = "" Then
                    If dic2.ContainsKey("R" & i - 1 & ov & "tracks" & option_) Then
                        ' The entry signal's track is put in front of the stored path, and the
                        ' path's leading comma joins them: "T0" and ",T1,T2" give "T0,T1,T2". For
                        ' the overlap, the exit signal's track is used instead.
                        tracks = dic(dic("R" & i - 1 & "_entry") & "_track") & dic2("R" & i - 1 & ov & "tracks" & option_)

                    Else
                        ' A missing path means pass one never reached a berthing track for this
                        ' route, and the method stops before any sheet is written.
                        MessageBox.Show("Wrong Entry for the Route " & dic("R" & i - 1 & "_entry") & " TO " & dic("R" & i - 1 & "_exit"))
                        close_excel()
                        Exit Sub
                    End If
                Else
                    If ov = "ov" Then
                        If dic2.ContainsKey("R" & i - 1 & ov & "tracks" & option_) Then
                            tracks = dic(dic("R" & i - 1 & "_exit") & "_track") & dic2("R" & i - 1 & ov & "tracks" & option_)
                        Else
                            MessageBox.Show("Wrong Overlap Entry for the Route " & dic("R" & i - 1 & "_entry") & " TO " & dic("R" & i - 1 & "_exit"))
                            close_excel()
                            Exit Sub
                        End If
                    End If
                End If
                '########################## Direction Chcek for Each Track########################
                opposite_trk = Split(tracks, ",")

                ' For each pair of neighbours on the path, the earlier track's direction changes
                ' are applied first. LTR and RTL here turn the opposite way from pass one.
                For trk_no = 1 To opposite_trk.GetUpperBound(0)
                    If (dic(opposite_trk(trk_no - 1) & "_Direction_Change") <> "_") Then
                        For Each string_ln In Split(dic(opposite_trk(trk_no - 1) & "_Direction_Change"), ",")
                            If Dir = "_R_track" And string_ln = "LTR" Then
                                Dir = "_L_track"
                            ElseIf Dir = "_L_track" And string_ln = "RTL" Then
                                Dir = "_R_track"
                            End If
                        Next
                    End If
                    ' If the later track has several neighbours on that side, each neighbour entry
                    ' containing the earlier track's name leaves its WHEN condition. For
                    ' "T6WHENP2N,T9WHENP2R" and earlier track T6 this adds ",WHENP2N", and the
                    ' WHEN is removed just below.
                    If InStr(dic(opposite_trk(trk_no) & Dir), ",") <> 0 Then
                        For Each adjacent_track In Split(dic(opposite_trk(trk_no) & Dir), ",")
                            If InStr(opposite_trk(trk_no - 1), ",") Then
                                For Each st In Split(opposite_trk(trk_no - 1), ",")
                                    temp = Split(st, "WHEN")
                                    If InStr(adjacent_track, temp(0)) Then
                                        points_in_route = points_in_route & "," & Replace(adjacent_track, temp(0), "")
                                    End If
                                Next
                            Else
                                If InStr(adjacent_track, opposite_trk(trk_no - 1)) Then
                                    points_in_route = points_in_route & "," & Replace(adjacent_track, opposite_trk(trk_no - 1), "")
                                End If
                            End If
                        Next
                    End If
                Next

                ' "$" becomes a comma, then the forward points stored in pass one are put in front
                ' and every WHEN is dropped.
                points_in_route = Replace(points_in_route, "$", ",")
                '######################## Points Duplicates Handling############################
                points_in_route = dic2("R" & i - 1 & ov & "points" & option_) & Replace(points_in_route, "WHEN", "")
                ' Only conditions naming a point that dic4 lists for a point track on this path
                ' are kept, each once. Mid cuts the leading comma of the stored path and of each
                ' dic4 entry.
                For Each route_track In Split(Mid(dic2("R" & i - 1 & ov & "tracks" & option_), 2), ",")
                    If route_track <> "" Then
                        If InStr(point_tracks & ",", "," & route_track & ",") <> 0 Then
                            For Each point_name In Split(Mid(dic4(route_track), 2), ",")
                                If InStr(points_in_route, point_name) <> 0 Then
                                    For Each route_point In Split(Mid(points_in_route, 2), ",")
                                        If InStr(route_point, point_name) <> 0 Then
                                            If InStr(points_in, route_point) = 0 Then
                                                points_in = points_in & "," & route_point
                                            End If

                                        End If
                                    Next
                                End If
                            Next
                        End If
                    End If
                Next
                ' An empty result is stored as "_", and the pass-one points entry is removed and
                ' re-added with the filtered list.
                If points_in = "" Then
                    points_in = "_"
                End If
                dic2.Remove("R" & i - 1 & ov & "points" & option_)
                dic2.Add("R" & i - 1 & ov & "points" & option_, points_in)
                If points_in <> "" And points_in <> "_" Then
                    ' Each point's crank handle is found in two steps: dic maps the point entry to
                    ' a name, and that name & "_ch" gives the handle, which is added once.
                    For Each points_check_ch In Split(Mid(points_in, 2), ",")
                        points_check_ch = dic(points_check_ch)
                        If InStr(crank_handles & ",", "," & dic(points_check_ch & "_ch") & ",") = 0 Then
                            crank_handles = crank_handles & "," & dic(points_check_ch & "_ch")
                        End If
                    Next
                    dic2.Add("R" & i - 1 & ov & "ch" & option_, crank_handles)
                Else
                    ' ",_" keeps the leading comma every list carries, so the writer's Mid leaves
                    ' "_".
                    dic2.Add("R" & i - 1 & ov & "ch" & option_, ",_")
                End If
                ' Cleared so that nothing carries over into the next option.
                crank_handles = ""
                points_in = ""
                points_in_route = ""
                '##################Solving of Duplicates ends#######################
                option_ = option_ + 1

            End While
            ' After the route's options, the overlap options go through the same steps by jumping
            ' back to j with ov set.
            If dic("R" & i - 1 & "_lastovtrk") <> "_" And ov <> "ov" Then
                option_ = 1
                ov = "ov"
                GoTo j
            End If
            ov = ""
            ProgressBar1.Value = ProgressBar1.Value + 1
            Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"
        Next
        '####################Writing all Lists and Dictionaries to an Excle Sheet#################################
        workbook1 = APP.Workbooks.Add()
        Dim backup As String
        Dim Path_Length As Integer

        ' The output folder is the TextBox1 path with its last segment removed and the trailing
        ' backslash kept: "a\b\c.xlsx" gives "a\b\".
        Path_Length = Split(TextBox1.Text, "\").GetUpperBound(0)
        backup = Replace(TextBox1.Text, Split(TextBox1.Text, "\")(Path_Length), "")

        ' With alerts off, SaveAs replaces an existing file of the same name without asking.
        APP.Application.DisplayAlerts = False
        ' The file is named E_CT_ plus the text of TextBox10, then reopened so the sheets below
        ' belong to the saved file.
        workbook1.SaveAs(Filename:=backup & "E_CT_" & TextBox10.Text & ".xlsx")
        workbook1 = APP.Workbooks.Open(backup & "E_CT_" & TextBox10.Text & ".xlsx")
        ' The added sheet goes before the active one, so it becomes sheet 1 and is named E_CT,
        ' while the first sheet becomes TOC.
        workbook1.Sheets.Add()
        workbook1.Sheets(2).Name = "TOC"
        workbook1.Sheets(1).Name = "E_CT"
        E_CT = workbook1.Worksheets("E_CT")
        ' Rows 1 to 3 form the header: single columns are merged down all three rows, and each
        ' group gets a merged title over its sub-columns.
        E_CT.Range("A1:A3").MergeCells = True
        E_CT.Range("B1:B3").MergeCells = True
        E_CT.Range("C1:C3").MergeCells = True
        E_CT.Range("D1:D3").MergeCells = True
        E_CT.Range("E1:E3").MergeCells = True
        E_CT.Range("F1:I2").MergeCells = True
        E_CT.Range("J1:N2").MergeCells = True
        E_CT.Range("O1:Q2").MergeCells = True
        E_CT.Range("R2:R3").MergeCells = True
        E_CT.Range("S2:S3").MergeCells = True
        E_CT.Range("T2:T3").MergeCells = True
        E_CT.Range("W1:X1").MergeCells = True
        E_CT.Range("U2:V2").MergeCells = True
        E_CT.Range("W2:X2").MergeCells = True
        E_CT.Range("Y1:Z1").MergeCells = True
        E_CT.Range("Y2:Y3").MergeCells = True
        E_CT.Range("Z2:Z3").MergeCells = True
        E_CT.Range("AA1:AA3").MergeCells = True
        E_CT.Range("AB1:AB3").MergeCells = True
        E_CT.Range("R1:X1").MergeCells = True
        E_CT.Range("A1").Value = "S.NO"
        E_CT.Range("B1").Value = "ENTRY_SIGNAL"
        E_CT.Range("C1").Value = "EXIT_SIGNAL"
        E_CT.Range("D1").Value = "ROUTE_BUTTON"
        E_CT.Range("E1").Value = "ROUTE"
        E_CT.Range("F1").Value = "POINTS"
        E_CT.Range("F3").Value = "IN_ROUTE"
        E_CT.Range("G3").Value = "OVERLAP"
        E_CT.Range("H3").Value = "IN_ROUTE_ISOLATION"
        E_CT.Range("I3").Value = "OVERLAP_ISOLATION"
        E_CT.Range("J1").Value = "TRACKS"
        E_CT.Range("J3").Value = "BACKLOCK"
        E_CT.Range("K3").Value = "BERTHING"
        E_CT.Range("L3").Value = "OVERLAP"
        E_CT.Range("M3").Value = "IN_ROUTE_FOULING"
        E_CT.Range("N3").Value = "OVERLAP_FOULING"
        E_CT.Range("O1").Value = "CRANK_HANDLE"
        E_CT.Range("O3").Value = "IN_ROUTE"
        E_CT.Range("P3").Value = "OVERLAP"
        E_CT.Range("Q3").Value = "ISOLATION"
        E_CT.Range("R1").Value = "LOCKS_ROUTES"
        E_CT.Range("R2").Value = "INDIRECT_LOCK"
        E_CT.Range("S2").Value = "ON_ROAD_ON_MOVEMENT"
        E_CT.Range("T2").Value = "ON_ROAD_OPPOSITE_MOVEMENT"
        E_CT.Range("U2").Value = "ON_MOVEMENT_SIDE_COLLISSION"
        E_CT.Range("U3").Value = "SET_ROUTE_OR_CHECK_ROUTE_OVERSHOOT"
        E_CT.Range("V3").Value = "SET_ROUTE_AND_CHECK_ROUTE_OVERSHOOT"
        E_CT.Range("W3").Value = "SET_ROUTE_OR_CHECK_ROUTE_OVERSHOOT"
        E_CT.Range("X3").Value = "SET_ROUTE_AND_CHECK_ROUTE_OVERSHOOT"
        E_CT.Range("W2").Value = "OPPOSITE_MOVEMENT_SIDE_COLLISSION"
        E_CT.Range("Y1").Value = "LEVEL_CROSSING"
        E_CT.Range("AA1").Value = "SIDING_POINT"
        E_CT.Range("Y2").Value = "IN_ROUTE"
        E_CT.Range("Z2").Value = "OVERLAP"
        E_CT.Range("AB1").Value = "OVERLAP_LOCK_ROUTES"
        ' x now counts sheet rows, and data starts at row 4 below the header.
        x = 4
        Dim LC_List1 As String
        Dim S_per_Row As String
        ' Pass three writes one row per stored option. Route paths fill columns J, F and O, and
        ' overlap paths fill L, G and P.
        For route_no = 2 To RTE_LastRow
            option_ = 1
j2:         '#################################################################################################
            While option_ <> dic("R" & route_no - 1 & ov) + 1
                If ov = "" Then
                    '#################Adding Tracks and their corresponding points(T_with Points,T_only Trakcs,P_only Points)######################

                    backlock_tracks = dic2("R" & route_no - 1 & ov & "tracks" & option_) & ","

                    '######################If then for Berthing Track occupation check######################
                    For Each str In Split(dic("R" & route_no - 1 & "_bertrk"), ",")
                        ' Berthing tracks that are not point tracks are dropped from the backlock
                        ' list. For ",T1,T2,T3" and berth T3, wrapping and replacing ",T3," leaves
                        ' ",,T1,T2,,"; the double commas collapse to ",T1,T2,", and the trailing
                        ' comma is cut below, so column J gets "T1,T2".
                        If InStr(point_tracks & ",", "," & str & ",") = 0 Then

                            backlock_tracks = Replace("," & backlock_tracks & ",", "," & str & ",", ",")
                            backlock_tracks = Replace(backlock_tracks, ",,", ",")
                        End If
                    Next

                    backlock_tracks = Replace(backlock_tracks, ",,", ",")

                    comma = Strings.Right(backlock_tracks, 1) 'microsoft.visualbasic.strng.right(value,one character)
                    If comma = "," Then
                        backlock_tracks = Strings.Left(backlock_tracks, Len(backlock_tracks) - 1)
                    End If
                    ' Mid drops the leading comma that every stored list carries.
                    E_CT.Cells(x, 10).value = Mid(backlock_tracks, 2)

                    '#################Adding Points and Crank handles(Without Duplicates)######################
                    E_CT.Cells(x, 6).value = Mid(dic2("R" & route_no - 1 & ov & "points" & option_), 2)

                    '######################If then for Points and Its Corresponding crank handle######################

                    E_CT.Cells(x, 15).value = Mid(dic2("R" & route_no - 1 & ov & "ch" & option_), 2)


                    '############################ADDING SIGNAL AND OVERLAP TRACKS################################


                Else
                    E_CT.Cells(x, 12).value = Mid(dic2("R" & route_no - 1 & ov & "tracks" & option_), 2)
                    E_CT.Cells(x, 7).value = Mid(dic2("R" & route_no - 1 & ov & "points" & option_), 2)
                    E_CT.Cells(x, 16).value = Mid(dic2("R" & route_no - 1 & ov & "ch" & option_), 2)
                End If
                ' Columns A to E and K are written on every row, so each option row repeats the
                ' route's identity. The leading apostrophe stores the signal and route names as
                ' text.
                E_CT.Cells(x, 1) = route_no - 1
                E_CT.Cells(x, 5) = "'" & dic("R" & route_no - 1 & "_ROUTE_NAME")
                E_CT.Cells(x, 2) = "'" & dic("R" & route_no - 1 & "_entry")
                E_CT.Cells(x, 3) = "'" & dic("R" & route_no - 1 & "_exit")
                E_CT.Cells(x, 4) = "'" & dic("R" & route_no - 1 & "_routebutton")
                E_CT.Cells(x, 11) = dic("R" & route_no - 1 & "_bertrk")

                If dic("R" & route_no - 1 & "_lastovtrk") <> "_" And ov <> "ov" Then
                    ' When route and overlap have the same number of options, the overlap is
                    ' written after the last route option, starting again on the row of the first
                    ' route option, because x is moved back before the jump.
                    If dic("R" & route_no - 1 & "ov") = dic("R" & route_no - 1 & "") Then
                        ' The jump happens only at the last route option. With three options on
                        ' rows 4 to 6, x is 6 and option_ is 3, so x - option_ + 1 gives row 4.
                        If dic("R" & route_no - 1 & "_lastovtrk") <> "_" And ov <> "ov" And option_ = dic("R" & route_no - 1 & "") Then
                            x = x - option_ + 1
                            option_ = 1
                            ov = "ov"
                            GoTo j2
                        Else
                            ov = ""
                        End If
                    End If
                End If
                x = x + 1
                option_ = option_ + 1
            End While
            ' When the counts differ, the overlap options go on new rows after the route options,
            ' each row again carrying the route identity.
            If dic("R" & route_no - 1 & "_lastovtrk") <> "_" And ov <> "ov" Then
                If dic("R" & route_no - 1 & "ov") <> dic("R" & route_no - 1 & "") Then
                    If dic("R" & route_no - 1 & "_lastovtrk") <> "_" And ov <> "ov" Then
                        option_ = 1
                        ov = "ov"
                        GoTo j2
                    End If
                End If
            End If
            ov = ""
            ProgressBar1.Value = ProgressBar1.Value + 1
            Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"
        Next
        '################################Solving of problem of LC,SP,TC,OV######################################

        Dim E_CT_Last_Row As Integer = E_CT.Cells(E_CT.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        ' The rows just written are read back into dic by row, so the keys "R" & (row - 3) number
        ' sheet rows, not routes. A route with several options fills several such keys.
        For ct_row = 4 To E_CT_Last_Row
            dic.Add("R" & ct_row - 3 & "_backlock", E_CT.Cells(ct_row, 10).value)
            dic.Add("R" & ct_row - 3 & "_berth", E_CT.Cells(ct_row, 11).value)
            dic.Add("R" & ct_row - 3 & "_ovtracks", E_CT.Cells(ct_row, 12).value)

        Next

        ' Pass four takes level crossings from the dic entries track & "_lc" and siding points
        ' from track & "_siding", where "_" means none. LX holds the names already added so that
        ' each appears once per list.
        For ct_row = 4 To E_CT_Last_Row
            LX.Clear()

            '########################For Level Crossing#####################
            LC_List1 = dic("R" & ct_row - 3 & "_backlock") & "," & dic("R" & ct_row - 3 & "_berth")
            ' Route level crossings come from the backlock and berthing tracks and go to column Y;
            ' overlap ones below come from the overlap tracks and go to column Z.
            For Each LC_List_Element In Split(LC_List1, ",")
                If LC_List_Element <> "" And LC_List_Element <> "_" Then
                    If dic(LC_List_Element & "_lc") <> "_" Then
                        If LX.Contains(dic(LC_List_Element & "_lc")) = False Then
                            LX.Add(dic(LC_List_Element & "_lc"))
                            LC = LC & "," & dic(LC_List_Element & "_lc")
                        End If
                    End If
                End If
            Next
            ' A row with no level crossing gets "_".
            If LC <> "" Then
                E_CT.Cells(ct_row, 25).value = "'" & Mid(LC, 2)
                LC = ""
            Else
                E_CT.Cells(ct_row, 25).value = "_"
            End If

            LX.Clear()
            LC = ""
            LC_List1 = dic("R" & ct_row - 3 & "_ovtracks")
            For Each LC_List_Element In Split(LC_List1, ",")
                If LC_List_Element <> "" And LC_List_Element <> "_" Then
                    If dic(LC_List_Element & "_lc") <> "_" Then
                        If LX.Contains(dic(LC_List_Element & "_lc")) = False Then
                            LX.Add(dic(LC_List_Element & "_lc"))
                            LC = LC & "," & dic(LC_List_Element & "_lc")
                        End If
                    End If
                End If
            Next
            If LC <> "" Then
                E_CT.Cells(ct_row, 26).value = "'" & Mid(LC, 2)
                LC = ""
            Else
                E_CT.Cells(ct_row, 26).value = "_"
            End If

            '########################Siding Point#####################

            LX.Clear()
            LC = ""

            ' Siding points from the backlock and berthing tracks go to column AA.
            LC_List1 = dic("R" & ct_row - 3 & "_backlock") & "," & dic("R" & ct_row - 3 & "_berth")
            For Each LC_List_Element In Split(LC_List1, ",")
                If LC_List_Element <> "" And LC_List_Element <> "_" Then
                    If dic(LC_List_Element & "_siding") <> "_" Then
                        If LX.Contains(dic(LC_List_Element & "_siding")) = False Then
                            LX.Add(dic(LC_List_Element & "_siding"))
                            LC = LC & "," & dic(LC_List_Element & "_siding")
                        End If
                    End If
                End If
            Next
            If LC <> "" Then
                E_CT.Cells(ct_row, 27).value = "'" & Mid(LC, 2)
                LC = ""
            Else
                E_CT.Cells(ct_row, 27).value = "_"
            End If
            LX.Clear()
            LC = ""
            LC_List1 = dic("R" & ct_row - 3 & "_ovtracks")
            For Each LC_List_Element In Split(LC_List1, ",")
                If LC_List_Element <> "" And LC_List_Element <> "_" Then
                    If dic(LC_List_Element & "_siding") <> "_" Then
                        If LX.Contains(dic(LC_List_Element & "_siding")) = False Then
                            LX.Add(dic(LC_List_Element & "_siding"))
                            LC = LC & "," & dic(LC_List_Element & "_siding")
                        End If
                    End If
                End If
            Next

            ' Overlap siding points are added after what column AA already holds, or replace it
            ' when it holds only "_" or nothing.
            If LC <> "" Then
                S_per_Row = E_CT.Cells(ct_row, 27).value
                If S_per_Row = "_" Or S_per_Row = "" Then
                    E_CT.Cells(ct_row, 27).value = "'" & Mid(LC, 2)
                    LC = ""
                Else
                    E_CT.Cells(ct_row, 27).value = "'" & E_CT.Cells(ct_row, 27).value & "," & Mid(LC, 2)
                End If
            End If

            LX.Clear()
            LC = ""
        Next
        ProgressBar1.Value = ProgressBar1.Value + 1
        Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"

        E_CT.Range("A1:AB" & E_CT_Last_Row).VerticalAlignment = Excel.Constants.xlCenter
        E_CT.Range("A1:AB" & E_CT_Last_Row).HorizontalAlignment = Excel.Constants.xlCenter

        E_CT.Range("A1:AB3").Font.Bold = True
        E_CT.Range("A1:AB" & E_CT_Last_Row).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
        ' Header rows get the fill colour; the borders and centring above cover every row up to
        ' the last one found in column A.
        E_CT.Range("A1:AB3").Interior.Color = 5296274
        E_CT.Range("A1:AB1").EntireColumn.AutoFit()

        E_CT.Range("A4:AB" & E_CT_Last_Row).WrapText = True

        '#####################################################Freeze Pane#####################################################
        E_CT.Range("F4").Select()
        ' FreezePanes acts on the active window at its selection, so F4 is selected first. This
        ' keeps rows 1 to 3 and columns A to E in view while scrolling.
        E_CT.Range("F4").Application.ActiveWindow.FreezePanes = True
        E_CT.Range("R1").EntireColumn.ColumnWidth = 55
        E_CT.Range("S1").EntireColumn.ColumnWidth = 40
        E_CT.Range("T1").EntireColumn.ColumnWidth = 40

        E_CT.UsedRange.Replace("", "_") 'To Replace White Space with '_'

        ProgressBar1.Value = ProgressBar1.Value + 1
        Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"
        ' The workbook held in workbook is closed without saving, then the output is saved and
        ' closed, and close_excel is called last.
        workbook.Close(False)
        workbook1.Save()
        workbook1.Close()
        ProgressBar1.Value = ProgressBar1.Value + 1
        Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"
        close_excel()
        ProgressBar1.Value = ProgressBar1.Value + 1
        Label10.Text = Math.Round(ProgressBar1.Value / ProgressBar1.Maximum * 100, 1) & "%"
        ' The bar is forced to its maximum for the message, then reset together with the labels
        ' once the message is dismissed.
        ProgressBar1.Value = ProgressBar1.Maximum
        Label10.Text = "100%"
        MessageBox.Show("POINTS AND TRACKS GENERATED!!")
        ProgressBar1.Value = 0
        Label10.Text = "%"
        Label9.Text = "PROGRESS:"
        Label11.Text = ""

    End Sub

End Class
