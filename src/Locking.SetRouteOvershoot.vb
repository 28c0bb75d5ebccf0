' Walks the track layout stored in dic to collect into Set_Route_overshoot_tracks the tracks a set
' route runs on to past Set_Route_last_Track. It first replays the direction changes along
' Set_Route_tracks to settle Set_Route_Direction, and picks the dic key suffixes for that
' direction. It then grows a "^"-separated frontier held in Set_Route_current_track for
' no_of_tracks_to_be_checked rounds. An entry that lists comma alternatives keeps only those whose
' points are in Check_Route_points or Set_Route_points, and whose from-track, when one is given,
' is already on the route; if none qualify, all of them are kept. Each track stepped onto first
' sets direction_change_track and then calls SET_ROUTE_CHANGE_DIRECTION, and later lookups use the
' suffix fields as they stand after that call.
Option Explicit On

Partial Public Class Locking


    ''' <summary>
    ''' The result is left in class fields, not returned. Set_Route_overshoot_tracks is only
    ''' appended to, with names such as ",T7,T8", so whatever it holds on entry stays at its front.
    ''' Set_Route_Direction may be flipped and stays flipped afterwards.
    ''' </summary>
    Public Sub FIND_SET_ROUTE_OVERSHOOT_TRACKS()

        Dim ct As Integer
        ' Set for one alternative when any point of a "$"-joined list is missing from both point
        ' lists. It is reset at the end of each alternative.
        Dim overshoot As Boolean = False
        ' track_found, found_track and expanded_tracks gather one comma-list expansion for a
        ' single-entry frontier and are cleared after each use.
        Dim track_found As Boolean = False
        Dim temp2 As String = ""
        Dim expanded_array As Array
        Dim from_point_array As Array
        Dim expanded_tracks As String = ""
        Dim found_track As String = ""
        Dim track_route_index As String = ""

        'This is only important for named route following where the LR or RL modifier is used
        For Each track_route_index In Split(Set_Route_tracks, ",")
            ' Set_Route_tracks is comma-separated, and empty pieces, such as one left by a
            ' trailing comma, are skipped.
            If track_route_index <> "" Then
                ' "_" means the track changes nothing. With LEFT and "LTR" the direction becomes
                ' RIGHT, and the RIGHT test below cannot undo it because one value cannot be both
                ' "LTR" and "RTL". The last effective change along the route decides the
                ' direction.
                If dic(track_route_index + "_Direction_Change") <> "_" Then
                    If Set_Route_Direction = "LEFT" And dic(track_route_index + "_Direction_Change") = "LTR" Then
                        Set_Route_Direction = "RIGHT"
                    End If
                    If Set_Route_Direction = "RIGHT" And dic(track_route_index + "_Direction_Change") = "RTL" Then
                        Set_Route_Direction = "LEFT"
                    End If
                End If
            End If
        Next

        ' The suffixes build dic keys. Track T4 heading right looks up "T4_R_track" for its next
        ' track and "T4_R_F_track", which is preferred whenever it is non-empty.
        If Set_Route_Direction = "RIGHT" Then
            Set_Route_Dir = "_R_track"
            Set_Route_From_track_dir = "_R_F_track"
        Else
            Set_Route_Dir = "_L_track"
            Set_Route_From_track_dir = "_L_F_track"
        End If

        ' The walk starts from the neighbour of the route's last track, one track past the end of
        ' the route.
        direction_change_track = Set_Route_Last_Track
        SET_ROUTE_CHANGE_DIRECTION()

        ' The start uses the same rule as every later step: a non-empty from-track value wins over
        ' the plain directional neighbour.
        If dic(Set_Route_Last_Track + Set_Route_From_track_dir) <> "" Then
            'New lines to determine what the start direction change and from track should be
            Set_Route_current_track = dic(Set_Route_Last_Track + Set_Route_From_track_dir)
        Else
            Set_Route_current_track = dic(Set_Route_Last_Track + Set_Route_Dir)
        End If

        'This section finds the overshoot tracks between the start and end tracks
        For ct = 1 To no_of_tracks_to_be_checked

            'Store Current tracks in a temporary string
            temp2 = Set_Route_current_track
            'Choose new CT as the tracks listed in split form
            Set_Route_current_track = ""
            ' Each round replaces the frontier with the tracks one step further on, and the round
            ' count bounds how far past the route the search reaches. Entries are a track name, a
            ' comma list of alternatives, or "END" for the end of a line. Empty pieces left by
            ' doubled "^" are skipped.
            For Each tck In Split(temp2, "^")
                If tck <> "" Then
                    ' With more than one frontier entry, each entry is first stepped one track
                    ' further before it is judged. A single entry is judged as it stands and
                    ' stepped in the branches below. Reassigning tck changes only the value used
                    ' in this pass, not the split being iterated.
                    If InStr(temp2, "^") <> 0 And tck <> "END" Then
                        direction_change_track = tck
                        SET_ROUTE_CHANGE_DIRECTION()
                        If dic(tck + Set_Route_From_track_dir) <> "" Then
                            tck = dic(tck + Set_Route_From_track_dir)
                        ElseIf tck <> "END" Then
                            tck = dic(tck + Set_Route_Dir)
                        End If
                    End If
                    ' A comma means the entry lists alternatives shaped as TRACK, TRACKWHENPOINTS
                    ' or TRACKWHENPOINTS#FROMTRACK. For "T5WHENP1$P2#T3", temp(0) is "T5",
                    ' point_check is "P1$P2" and from_track_to_check is "T3". A plain TRACK empties
                    ' point_check.
                    If InStr(tck, ",") Then
                        ' Each entry's alternatives start without the previous entry's match.
                        overshoot_found = False
                        ' tracks collects each alternative name once as "^NAME^" for the fallback
                        ' after this loop.
                        For Each txt In Split(tck, ",")
                            temp = Split(txt, "WHEN")
                            If InStr(tracks, "^" & temp(0) & "^") = 0 Then
                                tracks = tracks & "^" & temp(0) & "^"
                            End If

                            ' temp(1) exists only when the alternative has a WHEN part.
                            If Not temp.GetUpperBound(0) = 0 Then
                                ' from_track_to_check is set only when "#" is present and is not
                                ' cleared between alternatives. Later uses therefore re-test
                                ' temp(1) for "#" before reading it.
                                If InStr(temp(1), "#") Then
                                    from_track = Split(temp(1), "#")
                                    from_track_to_check = from_track(1)
                                    point_check = from_track(0)
                                Else
                                    point_check = temp(1)
                                End If
                            Else
                                point_check = ""
                            End If

                            ' Several points joined by "$" must all be listed; a single point is
                            ' handled by the Else branch further down.
                            If InStr(point_check, "$") Then
                                For Each route_point In Split(point_check, "$")
                                    ' A point matches only when a comma follows it in the list.
                                    ' "P2" matches in "P1,P2," but not in "P1,P2".
                                    If Not (InStr(("," + Check_Route_points), ("," + route_point + ",")) <> 0 Or InStr(("," + Set_Route_points), ("," + route_point + ",")) <> 0) Then
                                        overshoot = True
                                    End If
                                Next
                                ' overshoot is still False here only when every point was found.
                                If overshoot = False Then
                                    If Not temp.GetUpperBound(0) = 0 Then

                                        If InStr(temp(1), "#") Then
                                            ' The from-track must be the route's last track or an
                                            ' overshoot track already recorded. Names are appended
                                            ' with a leading comma, so with last track T9 and
                                            ' overshoot ",T5,T6" the search string is ",T9,T5,T6,"
                                            ' and only whole names match.
                                            If InStr("," + Set_Route_Last_Track + Set_Route_overshoot_tracks + ",", "," + from_track_to_check + ",") Then
                                                Set_Route_overshoot_tracks = Set_Route_overshoot_tracks & "," & temp(0)
                                                overshoot_found = True
                                                ' An accepted END collapses a single-entry frontier
                                                ' to "END". The GoTo then skips the remaining
                                                ' alternatives, the fallback after this loop and the
                                                ' clearing of tracks at the end of the entry.
                                                If InStr(Set_Route_current_track, "^") = 0 And temp(0) = "END" Then
                                                    Set_Route_current_track = "END"
                                                End If
                                                If temp(0) = "END" Then
                                                    GoTo next_track
                                                End If

                                            End If
                                        Else
                                            Set_Route_overshoot_tracks = Set_Route_overshoot_tracks & "," & temp(0)
                                            overshoot_found = True
                                            If InStr(Set_Route_current_track, "^") = 0 And temp(0) = "END" Then
                                                Set_Route_current_track = "END"
                                            End If

                                            If temp(0) = "END" Then
                                                GoTo next_track
                                            End If
                                        End If
                                    End If


                                    ' Runs for each alternative whose points all matched, whether
                                    ' or not the from-track test above added it. A frontier
                                    ' without "^" is replaced, and a frontier with "^" is appended
                                    ' to. A comma list of next tracks is appended name by name
                                    ' without its WHEN parts, so "T7WHENP3,T8" adds "^T7^T8".
                                    If InStr(Set_Route_current_track, "^") = 0 And temp(0) <> "END" Then
                                        direction_change_track = temp(0)
                                        SET_ROUTE_CHANGE_DIRECTION()
                                        If dic(temp(0) & Set_Route_From_track_dir) <> "" Then
                                            If InStr(dic(temp(0) & Set_Route_From_track_dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_From_track_dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                ' With a single-entry frontier, a later
                                                ' alternative's next track replaces an earlier one
                                                ' here rather than joining it.
                                                Set_Route_current_track = dic(temp(0) & Set_Route_From_track_dir)
                                            End If
                                        Else
                                            If InStr(dic(temp(0) & Set_Route_Dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_Dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                Set_Route_current_track = dic(temp(0) & Set_Route_Dir)
                                            End If
                                        End If
                                    ElseIf InStr(Set_Route_current_track, "^") <> 0 And temp(0) <> "END" Then
                                        ' Same lookups as above, but the frontier already holds
                                        ' several entries, so the next track is appended after a
                                        ' "^".
                                        direction_change_track = temp(0)
                                        SET_ROUTE_CHANGE_DIRECTION()
                                        If dic(temp(0) & Set_Route_From_track_dir) <> "" Then
                                            If InStr(dic(temp(0) & Set_Route_From_track_dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_From_track_dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                Set_Route_current_track = Set_Route_current_track + "^" + dic(temp(0) & Set_Route_From_track_dir)
                                            End If
                                        Else
                                            If InStr(dic(temp(0) & Set_Route_Dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_Dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else

                                                Set_Route_current_track = Set_Route_current_track + "^" + dic(temp(0) & Set_Route_Dir)
                                            End If
                                        End If
                                    End If
                                End If
                            Else
                                ' A single point must appear in either list with the same
                                ' trailing-comma match. The steps inside mirror the "$" branch
                                ' above.
                                If InStr(("," + Check_Route_points), ("," + point_check + ",")) <> 0 Or InStr(("," + Set_Route_points), ("," + point_check + ",")) <> 0 Then
                                    If Not temp.GetUpperBound(0) = 0 Then
                                        If InStr(temp(1), "#") Then
                                            If InStr("," + Set_Route_Last_Track + Set_Route_overshoot_tracks + ",", "," + from_track_to_check + ",") Then
                                                Set_Route_overshoot_tracks = Set_Route_overshoot_tracks & "," & temp(0)
                                                overshoot_found = True

                                                If InStr(Set_Route_current_track, "^") = 0 And temp(0) = "END" Then
                                                    Set_Route_current_track = "END"
                                                End If

                                                If temp(0) = "END" Then
                                                    GoTo next_track
                                                End If
                                            End If
                                        Else
                                            Set_Route_overshoot_tracks = Set_Route_overshoot_tracks & "," & temp(0)
                                            overshoot_found = True

                                            If InStr(Set_Route_current_track, "^") = 0 And temp(0) = "END" Then
                                                Set_Route_current_track = "END"
                                            End If

                                            If temp(0) = "END" Then
                                                GoTo next_track
                                            End If

                                        End If
                                    End If

                                    ' Expansion works as in the "$" branch: a single-entry
                                    ' frontier is replaced and a multi-entry frontier is appended
                                    ' to.
                                    If InStr(Set_Route_current_track, "^") = 0 And temp(0) <> "END" Then
                                        direction_change_track = temp(0)
                                        SET_ROUTE_CHANGE_DIRECTION()
                                        If dic(temp(0) & Set_Route_From_track_dir) <> "" Then
                                            If InStr(dic(temp(0) & Set_Route_From_track_dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_From_track_dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                Set_Route_current_track = dic(temp(0) & Set_Route_From_track_dir)
                                            End If
                                        Else
                                            If InStr(dic(temp(0) & Set_Route_Dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_Dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                Set_Route_current_track = dic(temp(0) & Set_Route_Dir)
                                            End If

                                        End If
                                    ElseIf InStr(Set_Route_current_track, "^") <> 0 And temp(0) <> "END" Then
                                        direction_change_track = temp(0)
                                        SET_ROUTE_CHANGE_DIRECTION()
                                        If dic(temp(0) & Set_Route_From_track_dir) <> "" Then
                                            If InStr(dic(temp(0) & Set_Route_From_track_dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_From_track_dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                Set_Route_current_track = Set_Route_current_track + "^" + dic(temp(0) & Set_Route_From_track_dir)
                                            End If
                                        Else
                                            If InStr(dic(temp(0) & Set_Route_Dir), ",") Then
                                                For Each expanded_track In Split(dic(temp(0) & Set_Route_Dir), ",")
                                                    expanded_array = Split(expanded_track, "WHEN")
                                                    Set_Route_current_track = Set_Route_current_track & "^" & expanded_array(0)
                                                Next
                                            Else
                                                Set_Route_current_track = Set_Route_current_track + "^" + dic(temp(0) & Set_Route_Dir)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                            ' Reset so that one failed alternative does not block the next.
                            overshoot = False
                        Next
                        ' Clearing here stops this entry's "#" from-track from being tested
                        ' against a later entry.
                        from_track_to_check = ""
                        'If an overshoot track was found then don't add the tracks to the route
                        If Not overshoot_found Then
                            ' When no alternative qualified, all of them are kept. With tracks
                            ' "^T5^^T6^", ",T5,,T6," goes to the overshoot list and "^T5^^T6^"
                            ' goes to the frontier, where the empty pieces are skipped in the next
                            ' round.
                            Set_Route_overshoot_tracks = Set_Route_overshoot_tracks + Replace(tracks, "^", ",")
                            Set_Route_current_track = Set_Route_current_track + tracks
                        End If
                    Else
                        ' END closes this branch of the walk, and nothing is added.
                        If tck = "END" Then
                            Continue For
                        End If
                        ' A plain track entry is recorded as overshoot before its successors are
                        ' looked up.
                        Set_Route_overshoot_tracks = Set_Route_overshoot_tracks + "," + tck
                        ' Only a single-entry frontier is expanded here. Entries of a multi-entry
                        ' frontier were already stepped forward at the top of the pass.
                        If InStr(temp2, "^") = 0 Then
                            direction_change_track = tck
                            SET_ROUTE_CHANGE_DIRECTION()
                            If dic(tck + Set_Route_From_track_dir) <> "" Then
                                ' One alternative is chosen when its WHEN part reads
                                ' POINT#FROMTRACK, its point is in either list, and its from-track
                                ' is already in the overshoot list or is the last track. The last
                                ' such match wins, and if none match every name is appended.
                                ' Example: "T7WHENP1#T3,T8" with P1 listed and T3 recorded appends
                                ' only "^T7".
                                If InStr(dic(tck + Set_Route_From_track_dir), ",") Then
                                    For Each expanded_track In Split(dic(tck + Set_Route_From_track_dir), ",")
                                        expanded_array = Split(expanded_track, "WHEN")
                                        expanded_tracks = expanded_tracks & "^" & expanded_array(0)
                                        If Not expanded_array.GetUpperBound(0) = 0 Then
                                            from_point_array = Split(expanded_array(1), "#")
                                            If Not from_point_array.GetUpperBound(0) = 0 Then
                                                If InStr("," + Check_Route_points, "," & from_point_array(0) & ",") <> 0 Or InStr("," + Set_Route_points, "," & from_point_array(0) & ",") <> 0 Then
                                                    If InStr("," + Set_Route_overshoot_tracks + "," + Set_Route_Last_Track + ",", "," & from_point_array(1) & ",") Then
                                                        found_track = expanded_array(0)
                                                        track_found = True
                                                    End If
                                                End If
                                            End If
                                        End If
                                    Next
                                    If track_found Then
                                        Set_Route_current_track = Set_Route_current_track + "^" + found_track
                                    Else
                                        Set_Route_current_track = Set_Route_current_track + expanded_tracks
                                    End If
                                    ' Cleared so the next lookup starts empty.
                                    expanded_tracks = ""
                                    found_track = ""
                                    track_found = False
                                Else
                                    Set_Route_current_track = Set_Route_current_track + "^" + dic(tck + Set_Route_From_track_dir)
                                End If
                            Else
                                ' The directional list is matched on the whole WHEN part as one
                                ' point, with no "#" from-track test. A match picks that
                                ' alternative; otherwise every name is appended.
                                If InStr(dic(tck + Set_Route_Dir), ",") Then
                                    For Each expanded_track In Split(dic(tck + Set_Route_Dir), ",")
                                        expanded_array = Split(expanded_track, "WHEN")
                                        expanded_tracks = expanded_tracks & "^" & expanded_array(0)
                                        If Not expanded_array.GetUpperBound(0) = 0 Then
                                            If InStr("," + Check_Route_points, "," & expanded_array(1) & ",") <> 0 Or InStr("," + Set_Route_points, "," & expanded_array(1) & ",") <> 0 Then
                                                found_track = expanded_array(0)
                                                track_found = True
                                            End If
                                        End If
                                    Next
                                    If track_found Then
                                        Set_Route_current_track = Set_Route_current_track + "^" + found_track
                                    Else
                                        Set_Route_current_track = Set_Route_current_track + expanded_tracks
                                    End If
                                    expanded_tracks = ""
                                    found_track = ""
                                    track_found = False
                                Else
                                    Set_Route_current_track = Set_Route_current_track + "^" + dic(tck + Set_Route_Dir)
                                End If
                            End If
                        Else
                            ' In a multi-entry frontier, tck was already stepped forward, so it is
                            ' carried into the next frontier as it is, after whatever tracks still
                            ' holds.
                            direction_change_track = tck
                            SET_ROUTE_CHANGE_DIRECTION()
                            If dic(tck + Set_Route_From_track_dir) <> "" Then
                                Set_Route_current_track = Set_Route_current_track + "^" + tracks + "^" + tck
                            Else
                                Set_Route_current_track = Set_Route_current_track + "^" + tracks + "^" + tck
                            End If
                        End If
                    End If
                    ' tracks belongs to one frontier entry. Clearing it keeps this entry's
                    ' alternatives out of the next entry's fallback.
                    tracks = ""
                End If
' The END jumps land here and continue with the next frontier entry.
next_track:
            Next
            ' Both shared values are cleared after each round, which also covers an entry whose
            ' reset was skipped by a GoTo.
            overshoot_found = False
            tracks = ""

        Next

    End Sub

  

End Class
