' Walks forward from the end of a check route for a set number of steps and collects the tracks a
' train could overshoot into, appending each to Check_Route_overshoot_tracks with a leading comma.
' It first settles the travel direction from the direction-change markers of the route's tracks.
' It then picks the dic key suffixes for that direction, preferring a "from" successor over the
' plain one. Each pass reads the frontier in Check_Route_current_track, which is caret-separated
' when it holds several tracks, and rebuilds it in the same field for the next pass. Successor
' values may list comma-separated alternatives with WHEN conditions naming points (joined by $)
' and an optional required earlier track after #; when no alternative qualifies, every one is
' taken. The shared fields tracks, temp, point_check and from_track_to_check carry working values
' between steps, and direction_change_track is set before every call to
' CHECK_ROUTE_CHANGE_DIRECTION.
Partial Public Class Locking
  Sub FIND_CHECK_ROUTE_OVERSHOOT_TRACKS()

    ' Set when any point of a $-joined condition is missing from both point lists; it is reset
    ' after each alternative, so one missing point rejects only that alternative.
    Dim found_track_to_look_for As Boolean
    ' Marks that one alternative of a single track's comma-listed successor met its condition; it
    ' is reset together with temp1 and point_to_check once that successor is expanded.
    Dim found_item As Boolean
    Dim item As String
    Dim found_overshoot As Boolean

    Dim check_points_, from_point_array As Array
    Dim temp1, point_to_check As String
    Dim T_value As Integer

    Dim track, branch, route_point, expanded_track As String
    Dim entry As String


    ' temp1 and point_to_check accumulate across alternatives and are emptied after each use, so
    ' they must start empty.
    temp1 = "" : point_to_check = ""

    ' Each direction-change marker along the route flips the direction once: LTR turns LEFT into
    ' RIGHT, RTL turns RIGHT into LEFT, and "_" means no change.
    For Each entry In Split(Check_Route_tracks, ",")
      If entry <> "" Then
        If dic(entry + "_Direction_Change") <> "_" Then

          If Check_Route_Direction = "LEFT" And dic(entry + "_Direction_Change") = "LTR" Then
            Check_Route_Direction = "RIGHT"
          End If

          ' This test runs after the LTR test, but a track marked LTR that was just turned to
          ' RIGHT is not turned back, because this test needs RTL.
          If Check_Route_Direction = "RIGHT" And dic(entry + "_Direction_Change") = "RTL" Then
            Check_Route_Direction = "LEFT"
          End If

        End If
      End If
    Next

    ' For a track T5 going right, dic("T5_R_F_track") is tried first and dic("T5_R_track") is the
    ' fallback.
    If Check_Route_Direction = "RIGHT" Then
      Check_Route_Dir = "_R_track"
      Check_Route_From_track_dir = "_R_F_track"
    Else
      Check_Route_Dir = "_L_track"
      Check_Route_From_track_dir = "_L_F_track"
    End If

    ' direction_change_track is set to the track being left before every call to
    ' CHECK_ROUTE_CHANGE_DIRECTION; here that is the route's last track, before its first
    ' successor is read.
    direction_change_track = Check_Route_Last_Track
    CHECK_ROUTE_CHANGE_DIRECTION()


    ' The first frontier is the last track's successor, taken from the from-suffix entry when that
    ' is not empty, otherwise from the plain one.
    If dic(Check_Route_Last_Track + Check_Route_From_track_dir) <> "" Then
      Check_Route_current_track = (dic(Check_Route_Last_Track + Check_Route_From_track_dir))
    Else
      Check_Route_current_track = (dic(Check_Route_Last_Track + Check_Route_Dir))
    End If

    ' Each pass moves one step further, so a frontier with several tracks is a caret-joined string
    ' such as "^T6^T7".
    For T_value = 1 To no_of_tracks_to_be_checked
      track = Check_Route_current_track
      Check_Route_current_track = ""
      For Each entry In Split(track, "^")
        If entry <> "" Then
          ' A caret in the frontier means each entry is first replaced by its own successor value
          ' (from-suffix first, after the direction call); a single-track frontier is used as it
          ' stands.
          If InStr(track, "^") <> 0 And Not entry = "END" Then
            direction_change_track = entry
            CHECK_ROUTE_CHANGE_DIRECTION()
            If dic(entry + Check_Route_From_track_dir) <> "" Then
              entry = (dic(entry + Check_Route_From_track_dir))
            Else
              If entry <> "END" Then
                entry = (dic(entry + Check_Route_Dir))
              End If
            End If
          End If


          ' A comma means the entry lists alternatives such as "T5WHENP3,T6WHENP4"; each
          ' alternative is tested against the route's points.
          If InStr(entry, ",") <> 0 Then
            ' Each entry's alternatives start without the previous entry's match.
            found_overshoot = False
            For Each branch In Split(entry, ",")
              temp = Split(branch, "WHEN")
              ' Each alternative's track is recorded once in tracks as "^name^", and the InStr
              ' test on the delimited form keeps duplicates out; this list is what gets added if
              ' no alternative is accepted.
              If InStr(tracks, "^" & temp(0) & "^") = 0 Then tracks = tracks & "^" & temp(0) & "^"

              ' GetUpperBound is used as a Boolean here, so the branch runs only when the entry
              ' has a WHEN part. For example, "T5WHENP3#T4" gives temp = {"T5", "P3#T4"},
              ' point_check = "P3" and from_track_to_check = "T4". An entry without WHEN empties
              ' point_check, so no earlier entry's condition is tested for it.
              If temp.GetUpperBound(0) Then
                ' Any nonzero InStr position counts as True, here and in the similar tests below.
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

              ' A $ joins several points, e.g. "P3$P4"; the alternative counts only if each of
              ' them is in Check_Route_points or Set_Route_points.
              If InStr(point_check, "$") Then

                For Each route_point In Split(point_check, "$")
                  ' The lists get a leading comma and are searched for ",P3,", so "P3" does not
                  ' match "P31"; a point is found only if a comma follows it in the list.
                  If InStr("," + Check_Route_points, "," + route_point + ",") <> 0 Or InStr("," + Set_Route_points, "," + route_point + ",") <> 0 Then
                  Else
                    found_track_to_look_for = True
                  End If
                Next
                If found_track_to_look_for = False Then
                  If temp.GetUpperBound(0) Then
                    If InStr(temp(1), "#") Then
                      ' With a # condition the alternative is added only when its required track
                      ' is the last route track or already overshoot; with Last "T9" and overshoot
                      ' ",T4,T5" the search text is ",T9,T4,T5,", which contains ",T4,".
                      If InStr("," + Check_Route_Last_Track + Check_Route_overshoot_tracks + ",", "," + from_track_to_check + ",") Then
                        Check_Route_overshoot_tracks = Check_Route_overshoot_tracks & "," & temp(0)
                        found_overshoot = True

                        ' END ends the path: a single-track frontier becomes END, and the GoTo
                        ' abandons the remaining alternatives and this entry's reset of tracks.
                        If InStr(Check_Route_current_track, "^") = 0 And temp(0) = "END" Then
                          Check_Route_current_track = "END"
                        End If
                        If temp(0) = "END" Then GoTo next_point
                      End If
                    Else
                      Check_Route_overshoot_tracks = Check_Route_overshoot_tracks & "," & temp(0)
                      found_overshoot = True

                      If InStr(Check_Route_current_track, "^") = 0 And temp(0) = "END" Then
                        Check_Route_current_track = "END"
                      End If
                      If temp(0) = "END" Then GoTo next_point


                    End If
                  End If
                  ' The frontier is extended from temp(0) whenever the points test passed, whether
                  ' or not the # test added it; a caret-less frontier is replaced by a single
                  ' successor, while a comma-listed successor is appended as caret-joined names
                  ' with WHEN parts dropped.
                  If InStr(Check_Route_current_track, "^") = 0 And temp(0) <> "END" Then
                    direction_change_track = temp(0)
                    CHECK_ROUTE_CHANGE_DIRECTION()
                    If dic(temp(0) & Check_Route_From_track_dir) <> "" Then
                      If InStr(dic(temp(0) & Check_Route_From_track_dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_From_track_dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = dic(temp(0) & Check_Route_From_track_dir)
                      End If
                    Else
                      If InStr(dic(temp(0) & Check_Route_Dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_Dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = dic(temp(0) & Check_Route_Dir)
                      End If
                    End If

                  ElseIf InStr(Check_Route_current_track, "^") <> 0 And temp(0) <> "END" Then
                    direction_change_track = temp(0)
                    CHECK_ROUTE_CHANGE_DIRECTION()
                    ' Once the frontier holds a caret, successors are appended after a caret
                    ' instead of replacing it, so the parallel paths stay in one string.
                    If dic(temp(0) & Check_Route_From_track_dir) <> "" Then
                      If InStr(dic(temp(0) & Check_Route_From_track_dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_From_track_dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = Check_Route_current_track + "^" + dic(temp(0) & Check_Route_From_track_dir)
                      End If
                    Else
                      If InStr(dic(temp(0) & Check_Route_Dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_Dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = Check_Route_current_track + "^" + dic(temp(0) & Check_Route_Dir)
                      End If
                    End If

                  End If
                End If
              Else
                ' Without $, point_check is a single point, and the same acceptance, END handling
                ' and frontier extension as the $ case follow.
                If InStr("," + Check_Route_points, "," + point_check + ",") <> 0 Or InStr("," + Set_Route_points, "," + point_check + ",") <> 0 Then
                  If temp.GetUpperBound(0) Then
                    If InStr(temp(1), "#") Then
                      If InStr("," + Check_Route_Last_Track + Check_Route_overshoot_tracks + ",", "," + from_track_to_check + ",") Then
                        Check_Route_overshoot_tracks = Check_Route_overshoot_tracks & "," & temp(0)
                        found_overshoot = True

                        If InStr(Check_Route_current_track, "^") = 0 And temp(0) = "END" Then
                          Check_Route_current_track = "END"
                        End If
                        If temp(0) = "END" Then GoTo next_point
                      End If
                    Else
                      Check_Route_overshoot_tracks = Check_Route_overshoot_tracks & "," & temp(0)
                      found_overshoot = True

                      If InStr(Check_Route_current_track, "^") = 0 And temp(0) = "END" Then
                        Check_Route_current_track = "END"
                      End If
                      If temp(0) = "END" Then GoTo next_point

                    End If
                  End If
                  If InStr(Check_Route_current_track, "^") = 0 And temp(0) <> "END" Then
                    direction_change_track = temp(0)
                    CHECK_ROUTE_CHANGE_DIRECTION()
                    If dic(temp(0) & Check_Route_From_track_dir) <> "" Then
                      If InStr(dic(temp(0) & Check_Route_From_track_dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_From_track_dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = dic(temp(0) & Check_Route_From_track_dir)
                      End If
                    Else
                      If InStr(dic(temp(0) & Check_Route_Dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_Dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = dic(temp(0) & Check_Route_Dir)
                      End If
                    End If

                  ElseIf InStr(Check_Route_current_track, "^") <> 0 And temp(0) <> "END" Then
                    direction_change_track = temp(0)
                    CHECK_ROUTE_CHANGE_DIRECTION()
                    If dic(temp(0) & Check_Route_From_track_dir) <> "" Then
                      If InStr(dic(temp(0) & Check_Route_From_track_dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_From_track_dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = Check_Route_current_track + "^" + dic(temp(0) & Check_Route_From_track_dir)
                      End If
                    Else
                      If InStr(dic(temp(0) & Check_Route_Dir), ",") Then
                        For Each item In Split(dic(temp(0) & Check_Route_Dir), ",")
                          check_points_ = Split(item, "WHEN")
                          Check_Route_current_track = Check_Route_current_track & "^" & check_points_(0)
                        Next
                      Else
                        Check_Route_current_track = Check_Route_current_track + "^" + dic(temp(0) & Check_Route_Dir)
                      End If
                    End If

                  End If
                End If
              End If

              ' Reset so the $ test of the next alternative starts clean.
              found_track_to_look_for = False
            Next

            from_track_to_check = ""

            ' When no alternative was accepted, all listed tracks are taken: tracks "^T5^^T6^"
            ' adds ",T5,,T6," to the overshoot list and is appended to the frontier as is.
            If found_overshoot = False Then
              Check_Route_overshoot_tracks = Check_Route_overshoot_tracks & Replace(tracks, "^", ",")
              Check_Route_current_track = Check_Route_current_track & tracks
            End If
          Else
            ' END as a single entry adds nothing, and the next entry is taken.
            If entry = "END" Then Continue For

            ' An entry without alternatives is added to the overshoot list unconditionally.
            Check_Route_overshoot_tracks = Check_Route_overshoot_tracks & "," & entry
            ' For a single-track frontier the next frontier is built here from this entry's
            ' successor; with several tracks, the entry itself is carried forward below and
            ' resolved at the start of the next pass.
            If InStr(track, "^") = 0 Then

              direction_change_track = entry
              CHECK_ROUTE_CHANGE_DIRECTION()
              If dic(entry + Check_Route_From_track_dir) <> "" Then
                If InStr(dic(entry + Check_Route_From_track_dir), ",") Then
                  For Each expanded_track In Split(dic(entry + Check_Route_From_track_dir), ",")
                    check_points_ = Split(expanded_track, "WHEN")
                    ' temp1 collects every alternative, e.g. "^T6^T7", for use if none meets its
                    ' condition.
                    temp1 = temp1 + "^" & check_points_(0)
                    If check_points_.GetUpperBound(0) Then
                      from_point_array = Split(check_points_(1), "#")
                      ' For "T6WHENP3#T4" the split gives {"P3","T4"}: P3 must be in a points
                      ' list, and T4 must be in the overshoot list or be the last route track.
                      If from_point_array.GetUpperBound(0) Then
                        If InStr("," + Check_Route_points, "," & from_point_array(0) & ",") <> 0 Or InStr("," + Set_Route_points, "," & from_point_array(0) & ",") <> 0 Then
                          If InStr("," + Check_Route_overshoot_tracks + "," + Check_Route_Last_Track + ",", "," & from_point_array(1) & ",") Then
                            point_to_check = check_points_(0)
                            found_item = True
                          End If
                        End If
                      End If
                    End If
                  Next

                  ' Only one qualifying alternative is kept, the last one found if several
                  ' qualify; otherwise all alternatives go on.
                  If found_item Then
                    Check_Route_current_track = Check_Route_current_track + "^" + point_to_check
                  Else
                    Check_Route_current_track = Check_Route_current_track + temp1
                  End If

                  ' Reset so the next entry's alternatives do not inherit this selection.
                  temp1 = "" : point_to_check = "" : found_item = False

                Else
                  Check_Route_current_track = Check_Route_current_track + "^" + dic(entry + Check_Route_From_track_dir)
                End If

              Else
                ' Plain successors carry only a point after WHEN, with no # part, so
                ' check_points_(1) is looked up directly.
                If InStr(dic(entry + Check_Route_Dir), ",") Then
                  For Each expanded_track In Split(dic(entry + Check_Route_Dir), ",")
                    check_points_ = Split(expanded_track, "WHEN")
                    temp1 = temp1 + "^" & check_points_(0)
                    If check_points_.GetUpperBound(0) Then
                      If InStr("," + Check_Route_points, "," & check_points_(1) & ",") <> 0 Or InStr("," + Set_Route_points, "," & check_points_(1) & ",") <> 0 Then
                        point_to_check = check_points_(0)
                        found_item = True
                      End If
                    End If
                  Next
                  If found_item Then
                    Check_Route_current_track = Check_Route_current_track + "^" + point_to_check
                  Else
                    Check_Route_current_track = Check_Route_current_track + temp1
                  End If

                  temp1 = "" : point_to_check = "" : found_item = False

                Else
                  Check_Route_current_track = Check_Route_current_track + "^" + dic(entry + Check_Route_Dir)
                End If
              End If
            Else
              ' With several frontier tracks, the entry is appended as a track name after tracks,
              ' and the next pass replaces it with its successor.
              direction_change_track = entry
              CHECK_ROUTE_CHANGE_DIRECTION()

              If dic(entry + Check_Route_From_track_dir) <> "" Then
                Check_Route_current_track = Check_Route_current_track + "^" + tracks + "^" + entry
              Else
                Check_Route_current_track = Check_Route_current_track + "^" + tracks + "^" + entry
              End If
            End If
          End If
          ' tracks is emptied after every entry so one entry's alternatives are not counted with
          ' the next.
          tracks = ""

        End If
' GoTo next_point leaves the alternatives loop and resumes with the frontier's next entry.
next_point:
      Next
      ' Cleared after each pass, which also covers tracks left set when an END jump skipped the
      ' per-entry reset.
      found_overshoot = False : tracks = ""
    Next


  End Sub

End Class
