Partial Public Class Locking
    ''' <summary>
    ''' This works out where the check route stands relative to the set route and reads the matching
    ''' rule from row Set_Route_row of LOCKING_DEF. It passes on to the opposite movement test only
    ''' when no relation is found.
    ''' </summary>
    Sub ONROAD_ON_MOVEMENT()
        '==============START OF DIRECTION======================================================================
        If Set_Route_Direction = Check_Route_Direction And Set_Route_Replacement_Track = Check_Route_Replacement_Track Then     'Set and check route in same post and not moving to loop/crossover tracks 
            Check_Route_relation = "SAME POST"
        End If
        Dim Check_Trk As String
        Dim Set_Trk As String

        '=======================START OF DIRECTION CHANGE=====================================================
        For Each Check_Trk In Split(Check_Route_tracks, ",")            'Finding tracks with direction change of check route
            If Check_Trk <> "" Then
                ' The dictionary indexer throws if the key is missing, so every track in the list
                ' needs a "_Direction_Change" entry. "_" means the track has no change.
                If dic(Check_Trk & "_Direction_Change") <> "_" Then
                    ' A LEFT route with LTR turns RIGHT, and a RIGHT route with RTL turns LEFT.
                    ' Since the tests run track by track, each change applies to the direction
                    ' left by the earlier tracks.
                    If Check_Route_Direction = "LEFT" And dic(Check_Trk & "_Direction_Change") = "LTR" Then
                        Check_Route_Direction = "RIGHT"                         'Changing Check route direction as it is different from its direction
                    End If
                    If Check_Route_Direction = "RIGHT" And dic(Check_Trk & "_Direction_Change") = "RTL" Then
                        Check_Route_Direction = "LEFT"                          'Changing Check route direction as it is different from its direction
                    End If
                End If
            End If
        Next Check_Trk

        If Check_Route_Exit_Signal <> "_" Then 'finding whether check route is at intermediate start stops   '---------------------CHECK ROUTE--------------------------
            If dic(Check_Route_Exit_Signal & "_track") = dic(Set_Route_signal & "_track") And Set_Route_Direction = Check_Route_Direction Then
                Check_Route_relation = "REAR"      'finding check route starting from set signal
            ElseIf Check_Route_Last_Track = dic(Set_Route_signal & "_track") And Set_Route_Direction = Check_Route_Direction Then                   'Finding check route starting from set route's last track
                Check_Route_relation = "REAR"      'finding check route starting from set route's last track
            End If
        End If

        ' The loop above changes Check_Route_Direction in place. It is reset to the signal's own
        ' direction so that the set route tests below compare against the check route's starting
        ' direction.
        Check_Route_Direction = dic(Check_Route_signal & "_direction")  'making check route original directionn 
        '==============END OF DIRECTION========================================================================

        '================START OF SET ROUTE OPPOSITE MOVEMENT DIRECTION CHANGING======================================================= 
        For Each Set_Trk In Split(Set_Route_tracks, ",")                        'Finding set route track with direction change 
            If Set_Trk <> "" Then
                If dic(Set_Trk & "_Direction_Change") <> "_" Then
                    If Set_Route_Direction = "LEFT" And dic(Set_Trk & "_Direction_Change") = "LTR" Then
                        Set_Route_Direction = "RIGHT"
                    End If
                    If Set_Route_Direction = "RIGHT" And dic(Set_Trk & "_Direction_Change") = "RTL" Then
                        Set_Route_Direction = "LEFT"
                    End If
                End If
            End If
        Next Set_Trk

        If Set_Route_Exit_Signal <> "_" Then 'finding whether set route is at intermediate end or start stops'-----------------------SET ROUTE--------------------------
            If dic(Set_Route_Exit_Signal & "_track") = dic(Check_Route_signal & "_track") And Set_Route_Direction = Check_Route_Direction Then 'finding set route starting from check signal
                ' This runs after the check route tests, so AHEAD replaces a REAR or SAME POST
                ' result that was set earlier for the same pair.
                Check_Route_relation = "AHEAD"
            ElseIf Set_Route_Last_Track = dic(Check_Route_signal & "_track") And Set_Route_Direction = Check_Route_Direction Then 'FINDING SET ROUTE ending on check last track
                Check_Route_relation = "AHEAD"
            End If
        End If

        ' This restores the set route's starting direction after the loop above changed it, so
        ' that the pass below starts from the signal's own direction.
        Set_Route_Direction = dic(Set_Route_signal & "_direction")
        '====================END OF SET ROUTE OPPOSITE MOVEMENT DIRECTION CHANGING ================================================

        If Check_Route_relation = "" Then 'If above two conditions doesn't satisfies that means set route is moving towards check route
            For Each Set_Trk In Split(Set_Route_tracks, ",")
                If Set_Trk <> "" And Set_Trk = dic(Check_Route_signal & "_track") Then
                    For Each Trk In Split(Set_Route_tracks, ",")
                        If Trk <> "" Then
                            If dic(Trk & "_Direction_Change") <> "_" Then
                                If Set_Route_Direction = "LEFT" And dic(Trk & "_Direction_Change") = "LTR" Then '=======SET ROUTE DIRECTION CHANGING===========================
                                    Set_Route_Direction = "RIGHT"
                                End If
                                If Set_Route_Direction = "RIGHT" And dic(Trk & "_Direction_Change") = "RTL" Then '=======SET ROUTE DIRECTION CHANGING===========================
                                    Set_Route_Direction = "LEFT"
                                End If
                            End If
                            ' The set route's direction changes are applied only up to and
                            ' including the check signal's track. Changes on tracks beyond it do
                            ' not affect the result.
                            If Trk = dic(Check_Route_signal & "_track") Then Exit For
                        End If
                    Next Trk
                    If Check_Route_Direction = Set_Route_Direction Then                'Match with check route actual direction 
                        Check_Route_relation = "AHEAD"                           'Finding set route ending on check signal
                    End If
                End If
            Next Set_Trk
        End If

        Set_Route_Direction = dic(Set_Route_signal & "_direction")
        '============================END OF DIRECTION===================================================================

        If InStr("," & dic("Sig_type1") & ",", "," & dic(Check_Route_signal & "_type") & ",") Then      'finding type of signal
            Check_Route_type = dic("Sig_1")
        ElseIf InStr("," & dic("Sig_type2") & ",", "," & dic(Check_Route_signal & "_type") & ",") Then
            Check_Route_type = dic("Sig_2")
        ElseIf InStr("," & dic("Sig_type3") & ",", "," & dic(Check_Route_signal & "_type") & ",") Then
            Check_Route_type = dic("Sig_3")
        End If

        ' Columns 2 to 4 hold the SAME POST rules, 5 to 7 the REAR rules and 8 to 10 the AHEAD
        ' rules. In each group the order is MAIN, Calling-On, SHUNT, and a cell value "S" locks
        ' the check route.
        If Check_Route_relation = "SAME POST" Then             'finding whether check route at same post
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 2
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 3
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 4
            End If
            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                ' Each locked route is appended after a comma, so the list builds up as ",R1,R2".
                Onroad_on_movement_locks_route = Onroad_on_movement_locks_route & "," & Check_Route
            End If

            '=================END OF CHECK ROUTE LOCKING FROM SAME POST================================================
        ElseIf Check_Route_relation = "REAR" Then          'finding whether check route is rear stick route
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 5
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 6
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 7
            End If
            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                Onroad_on_movement_locks_route = Onroad_on_movement_locks_route & "," & Check_Route
            End If

            '================END OF REAR STICK CHECK ROUTE LOCKING====================================================================
        ElseIf Check_Route_relation = "AHEAD" Then
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 8
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 9
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 10
            End If
            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                Onroad_on_movement_locks_route = Onroad_on_movement_locks_route & "," & Check_Route
            End If
        Else
            ONROAD_OPPOSITE_MOVEMENT()
        End If
    End Sub
    '*************************************************************************************************************************************
    '=============================LOCKING FROM ONROAD OPPOSITE MOVEMENT=====================================================

    Sub ONROAD_OPPOSITE_MOVEMENT()
        ' The check route counts as AHEAD when it meets the set route on a common track while
        ' facing the other way, and as REAR when it ends on the set route's signal or berthing
        ' tracks.
        Dim Trk As String
        For Each Trk In Split(Check_Route_signal_track & Check_Route_tracks, ",")       'finding check route track common from set route
            ' Set_Route_tracks must carry a leading and a trailing comma, such as ",T1,T2,",
            ' because only whole entries are matched; its first and last tracks would otherwise
            ' never be found.
            If Trk <> "" And InStr(Set_Route_tracks, "," & Trk & ",") Then
                Collision_track = Trk
                OPPOSITE_MOVEMENT_DIRECTION_CHANGE()
                ' Only the first common track decides. If both routes face the same way there, the
                ' check route is not treated as opposite, and neither AHEAD nor REAR comes from
                ' this loop.
                If Set_Route_Direction = Check_Route_Direction Then Exit For
                Check_Route_relation = "AHEAD"
                Exit For
            End If
        Next Trk

        If Check_Route_relation <> "AHEAD" Then
            ' Sheet rows start at 4 while the dictionary keys start at R1, so row 4 reads
            ' "R1_berthing".
            For GFR_Check_Row = 4 To E_CT_LastRow               'finding berthing track longer than signal track
                If InStr("," & dic("R" & GFR_Check_Row - 3 & "_berthing") & ",", Set_Route_signal_track) Then
                    ' The count is the number of split pieces minus one. For example, "T1,T2,T3"
                    ' splits into 3 pieces and counts as 2.
                    no_of_tracks_berthing = dic("R" & GFR_Check_Row - 3 & "_berthing").Split(",").Length - 1
                    no_of_tracks_signal = Set_Route_signal_track_final.Split(",").Length - 1
                    If no_of_tracks_berthing >= no_of_tracks_signal Then        'if berthing is more than signal
                        Set_Route_signal_track_final = dic("R" & GFR_Check_Row - 3 & "_berthing")
                    End If
                End If
            Next GFR_Check_Row

            If InStr("," & Set_Route_signal_track_final & ",", "," & dic(Check_Route_signal & "_track") & ",") Then  'finding check route ending on set route
                Check_Route_relation = "REAR"
            End If
            '======================COMMON TRACK END================================================================================
        End If
        ' For opposite movement, columns 18 to 20 hold the AHEAD rules and 15 to 17 the REAR
        ' rules.
        If Check_Route_relation = "AHEAD" Then                'finding whether check route is onroad
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 18
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 19
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 20
            End If
            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                Onroad_opposite_movement_locks_route = Onroad_opposite_movement_locks_route & "," & Check_Route
            End If
        ElseIf Check_Route_relation = "REAR" Then
            If Check_Route_type = "MAIN" Then
                Check_Route_Column = 15
            ElseIf Check_Route_type = "Calling-On" Then
                Check_Route_Column = 16
            ElseIf Check_Route_type = "SHUNT" Then
                Check_Route_Column = 17
            End If
            If LOCKING_DEF.Cells(Set_Route_row, Check_Route_Column).value = "S" Then
                Onroad_opposite_movement_locks_route = Onroad_opposite_movement_locks_route & "," & Check_Route
            End If

            '============================END OF CHECK ROUTE LOCKING============================================================

        Else                                                         '=================START OF CHECK ROUTE===================================
            ' Both overshoot track lists are built before the overshoot locking reads them.
            ON_MOVEMENT_SIDE()
        End If
    End Sub
    Sub OPPOSITE_MOVEMENT_DIRECTION_CHANGE()
        '----------------------------------SET ROUTE DIRECTION CHANGE--------------------------------------------                          
        For Each Set_Trk In Split(Set_Route_tracks, ",")
            If Set_Trk <> "" Then
                If dic(Set_Trk & "_Direction_Change") <> "_" Then
                    If Set_Route_Direction = "LEFT" And dic(Set_Trk & "_Direction_Change") = "LTR" Then
                        Set_Route_Direction = "RIGHT"
                    End If
                    If Set_Route_Direction = "RIGHT" And dic(Set_Trk & "_Direction_Change") = "RTL" Then
                        Set_Route_Direction = "LEFT"
                    End If
                End If
                ' Only direction changes before or on the collision track count. Tracks after the
                ' collision track are not walked.
                If Set_Trk = Collision_track Then Exit For
            End If
        Next Set_Trk
        '----------------------------------CHECK ROUTE DIRECTION CHANGE--------------------------------------------
        For Each Check_Trk In Split(Check_Route_tracks, ",")
            If Check_Trk <> "" Then
                If dic(Check_Trk & "_Direction_Change") <> "_" Then
                    If Check_Route_Direction = "LEFT" And dic(Check_Trk & "_Direction_Change") = "LTR" Then
                        Check_Route_Direction = "RIGHT"
                    End If
                    If Check_Route_Direction = "RIGHT" And dic(Check_Trk & "_Direction_Change") = "RTL" Then
                        Check_Route_Direction = "LEFT"
                    End If
                End If
                If Check_Trk = Collision_track Then Exit For                                'Finding tracks after any track having crossover while cobsidering direction change
            End If
        Next Check_Trk
    End Sub

    Sub ON_MOVEMENT_SIDE()
        FIND_CHECK_ROUTE_OVERSHOOT_TRACKS()
        FIND_SET_ROUTE_OVERSHOOT_TRACKS()
        CHECK_OVERSHOOT_LOCKING()
    End Sub
End Class
