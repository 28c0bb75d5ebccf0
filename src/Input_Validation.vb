' Checks an Excel input workbook, named in Main_form.TextBox1, for consistency across its sheets.
' Each problem is written as one row on the ERRORS sheet: the sheet name, the cell address and a
' message. Input_Val opens the file through Excel automation and requires that exactly the eight
' expected sheets be present. It then runs Finding_Repeated_Gears, which builds the name lists
' every later check looks up. Only when that finds nothing does the chain Validate_RTE,
' Validate_PT, Validate_GEO, Validate_SIG, Validate_Locking_Def run, each calling the next at its
' end. All methods share the row cursor x, the Error_Present flag, the name lists and the position
' dictionary, so later steps depend on what earlier ones filled. close_excel ends every run that
' opened the file by closing it with its changes saved and stopping the Excel process started for
' it.
Imports Microsoft.Office.Interop
Public Class Input_Validation
    Dim workbook As Excel.Workbook
    Dim APP As Excel.Application
    Dim path As String
    ''' <summary>
    ''' Working strings shared across the methods. Most are assigned just before they are read.
    ''' GEO_points and GEO_signals instead accumulate ',name' pieces across rows, and GEO_signals
    ''' carries what Validate_GEO collected into Validate_SIG.
    ''' </summary>
    Dim Track_name, Signal_name, point_name, addr, from_track, Track, point_, GEO_signals, GEO_points, Point_position As String
    ''' <summary>
    ''' Set in Input_Val by sheet name. Errors receives every finding as one row: the sheet in
    ''' column A, the cell address in column B and the message in column C.
    ''' </summary>
    Dim STN, RTE, GEO, SIG, PT, Errors, LOCKING_DEF, TOC_RULE_BOOK As Excel.Worksheet
    ''' <summary>
    ''' The LastRow values are the last used rows found from column A of each sheet, and the row
    ''' loops run from 2 to these, past the header row. x is the next free row on ERRORS; all checks
    ''' share it and advance it by 1 after each finding they write.
    ''' </summary>
    Dim RTE_LastRow, SIG_LastRow, GEO_LastRow, PT_LastRow, LOCKING_DEF_LastRow, x As Integer
    ''' <summary>
    ''' These four lists hold names collected by Finding_Repeated_Gears from column B of SIG, PT and
    ''' GEO and from GEO column G. Later checks test references against them, so they must be filled
    ''' before any Validate_ method runs.
    ''' </summary>
    Dim all_signal As New List(Of String)
    Dim all_points As New List(Of String)
    Dim all_tracks As New List(Of String)
    Dim all_route_buttons As New List(Of String)
    ''' <summary>
    ''' Route names from RTE column G, filled and checked for repeats in Validate_RTE.
    ''' </summary>
    Dim all_route As New List(Of String)
    ''' <summary>
    ''' Signal type names from SIG H2:H4, filled in Validate_SIG and then used to check column C of
    ''' every SIG row.
    ''' </summary>
    Dim signal_types As New List(Of String)
    ''' <summary>
    ''' Taken just before and just after the Excel.Application is created; close_excel uses this
    ''' window to pick which Excel process to stop.
    ''' </summary>
    Dim datestart, dateend As DateTime
    Dim Error_Present As Boolean
    ''' <summary>
    ''' temp and temp1 hold the parts of a GEO item after splitting it on '#' and on 'WHEN' in
    ''' Validate_GEO.
    ''' </summary>
    Dim temp, temp1, temp2 As Array
    ''' <summary>
    ''' Maps each point position from PT columns F and G to the point name in column B of the same
    ''' row. Validate_PT fills it, Validate_GEO reads it, and close_excel clears it so a later run
    ''' starts empty.
    ''' </summary>
    Dim dic As New Dictionary(Of String, String)

    ''' <summary>
    ''' Entry point for one validation run. An empty path in Main_form.TextBox1 stops the run before
    ''' Excel is started.
    ''' </summary>
    Public Sub Input_Val()

        If Main_form.TextBox1.Text = "" Then
            MessageBox.Show("Please Select Input File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If
        ' datestart and dateend bracket the creation of the Excel instance, so close_excel can
        ' later tell its process from other Excel processes by start time.
        datestart = DateTime.Now
        APP = New Excel.Application
        dateend = DateTime.Now
        path = Main_form.TextBox1.Text
        workbook = APP.Workbooks.Open(path)
        Dim missing_sheet As Boolean
        ' Worksheets(name) throws for a name the workbook lacks, so any missing sheet lands in the
        ' Catch. The assignments after the failing one are skipped, and those fields keep their
        ' earlier values.
        Try
            STN = workbook.Worksheets("STN")
            RTE = workbook.Worksheets("RTE")
            GEO = workbook.Worksheets("GEO")
            SIG = workbook.Worksheets("SIG")
            PT = workbook.Worksheets("PT")
            Errors = workbook.Worksheets("ERRORS")
            LOCKING_DEF = workbook.Worksheets("LOCKING_DEF")
            TOC_RULE_BOOK = workbook.Worksheets("TOC_RULE_BOOK")
        Catch ex As Exception
            missing_sheet = True
        End Try
        ' Findings start at row 2, under the header row of ERRORS.
        x = 2
        ' missing_sheet becomes True when one of the eight sheets is missing or any sheet name
        ' falls outside the eight listed here. The workbook is then closed without running any
        ' check.
        For Each ws In workbook.Sheets
            If ws.Name = "STN" Then
            ElseIf ws.Name = "RTE" Then
            ElseIf ws.Name = "GEO" Then
            ElseIf ws.Name = "SIG" Then
            ElseIf ws.Name = "PT" Then
            ElseIf ws.Name = "LOCKING_DEF" Then
            ElseIf ws.Name = "TOC_RULE_BOOK" Then
            ElseIf ws.Name = "ERRORS" Then
            Else
                missing_sheet = True
            End If
        Next
        ' close_excel runs on this path too, so the workbook is closed and the Excel process
        ' stopped before returning.
        If missing_sheet = True Then
            MessageBox.Show("Required Sheets are Not Available in the Input File", "Missing", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            close_excel()
            Exit Sub
        End If
        ' Clears findings left by an earlier run while keeping the header in row 1. This has to
        ' follow the sheet check, because Errors is only certain to be set once all sheets exist.
        Errors.Range("A2:C1000").ClearContents()
        ' End(xlUp) from the bottom row finds the last non-empty cell in column A. For example, a
        ' header plus data down to row 40 gives 40; with only the header the result is 1 and the
        ' row loops over that sheet do not run.
        RTE_LastRow = RTE.Cells(RTE.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        SIG_LastRow = SIG.Cells(SIG.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        GEO_LastRow = GEO.Cells(GEO.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        PT_LastRow = PT.Cells(PT.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        LOCKING_DEF_LastRow = LOCKING_DEF.Cells(LOCKING_DEF.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        ' Error_Present is passed by value, and the updated flag comes back as the result. Every
        ' later check reads the lists this call builds, so the rest runs only when this call
        ' reported nothing.
        Error_Present = Finding_Repeated_Gears(Error_Present)
        If Error_Present = False Then
            ' Starts the chain that goes on through Validate_PT, Validate_GEO, Validate_SIG and
            ' Validate_Locking_Def, each of which sets Error_Present and writes rows at x
            ' directly.
            Validate_RTE()
        End If
        If Error_Present = True Then
            MessageBox.Show("Please Clear the Errors to Proceed Further", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Turning DisplayAlerts off keeps Excel from raising prompts during this Save and
            ' during the Close and Quit that follow in close_excel.
            APP.DisplayAlerts = False
            workbook.Save()
        Else
            MessageBox.Show("Input File is Validated!!", "Done", MessageBoxButtons.OK)
        End If
        ' missing_sheet is always False here, since the True case has already exited. The lists
        ' are cleared so that a later run on the same instance starts empty.
        If missing_sheet = False Then
            close_excel()
            all_points.Clear()
            all_signal.Clear()
            all_tracks.Clear()
            all_route_buttons.Clear()
            all_route.Clear()
            signal_types.Clear()
            GEO_points = ""
            Error_Present = False
        End If
    End Sub
    ''' <summary>
    ''' Reads column B of GEO, SIG and PT in that order and keeps the first occurrence of each name
    ''' in all_tracks, all_signal or all_points. A later copy, a '_' or an empty cell is reported
    ''' instead of being added. For example, GEO B2 = 'T1' and B5 = 'T1' add T1 once and report B5
    ''' as repeated. The result is the passed flag, set to True when anything was reported and
    ''' otherwise unchanged.
    ''' </summary>
    Function Finding_Repeated_Gears(Error_Present As Boolean) As Boolean
        ' Inside this function this local String hides the Array field of the same name.
        Dim temp As String
        Dim i, i1, i2 As Integer
        For i = 2 To GEO_LastRow
            Track_name = GEO.Cells(i, 2).value
            If all_tracks.Contains(Track_name) Then
                Error_Present = True
                Errors.Cells(x, 1).value = "GEO"
                Errors.Cells(x, 2).value = "B" & i
                Errors.Cells(x, 3).value = "Track '" & Track_name & "' is Repeated"
                x += 1
            ElseIf Track_name = "_" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "GEO"
                Errors.Cells(x, 2).value = "B" & i
                Errors.Cells(x, 3).value = "'_' is Not Valid"
                x += 1
            ElseIf Track_name = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "GEO"
                Errors.Cells(x, 2).value = "B" & i
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            Else
                all_tracks.Add(Track_name)
                ' Route buttons are taken only from rows whose track name was accepted. Column G
                ' holds a comma list, so 'A,B' gives two entries, while '_' gives none. The
                ' entries are not checked for repeats.
                temp = GEO.Cells(i, 7).value
                If temp <> "_" Then
                    Dim name = Split(GEO.Cells(i, 7).value, ",")
                    For Each route In name
                        all_route_buttons.Add(route)
                    Next
                End If
            End If
        Next
        ' The same three checks, applied to signal names in SIG column B; accepted names go to
        ' all_signal.
        For i2 = 2 To SIG_LastRow
            Signal_name = SIG.Cells(i2, 2).value
            If all_signal.Contains(Signal_name) Then
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "B" & i2
                Errors.Cells(x, 3).value = "Signal '" & Signal_name & "' is Repeated"
                x += 1
            ElseIf Signal_name = "_" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "B" & i2
                Errors.Cells(x, 3).value = "'_' is Not Valid"
                x += 1
            ElseIf Signal_name = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "B" & i2
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            Else
                all_signal.Add(Signal_name)
            End If
        Next
        ' The same three checks, applied to point names in PT column B; accepted names go to
        ' all_points.
        For i1 = 2 To PT_LastRow
            point_name = PT.Cells(i1, 2).value
            If all_points.Contains(point_name) Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "B" & i1
                Errors.Cells(x, 3).value = "Point '" & point_name & "' is Repeated"
                x += 1
            ElseIf point_name = "_" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "B" & i1
                Errors.Cells(x, 3).value = "'_' is Not Valid"
                x += 1
            ElseIf point_name = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "B" & i1
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            Else
                all_points.Add(point_name)
            End If
        Next
        Return Error_Present
    End Function
    ''' <summary>
    ''' Checks every RTE data row: signals in columns B and C, tracks in E and F, route names in G,
    ''' overlaps in H and route buttons in D, with references tested against the lists from
    ''' Finding_Repeated_Gears. It ends by calling Validate_PT.
    ''' </summary>
    Sub Validate_RTE()
        ' addr is the column letter reported for k: it starts at B for k = 2 and changes to C for
        ' k = 3.
        addr = "B"
        For k = 2 To 3
            If k = 3 Then
                addr = "C"
            End If
            For i = 2 To RTE_LastRow
                Signal_name = RTE.Cells(i, k).value
                ' A column B value must name a known signal. In column C, '_' is also accepted
                ' without a lookup.
                If Signal_name = "" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "RTE"
                    Errors.Cells(x, 2).value = addr & i
                    Errors.Cells(x, 3).value = "Empty Cell"
                    x += 1
                ElseIf k = 3 And Signal_name = "_" Then
                Else
                    If all_signal.Contains(RTE.Cells(i, k).value) = False Then
                        Error_Present = True
                        Errors.Cells(x, 1).value = "RTE"
                        Errors.Cells(x, 2).value = addr & i
                        Errors.Cells(x, 3).value = "Signal '" & RTE.Cells(i, k).value & "' is Not Available in GEO"
                        x += 1
                    End If
                End If
            Next
        Next
        addr = "E"
        For k1 = 5 To 6
            If k1 = 6 Then
                addr = "F"
            End If
            For i = 2 To RTE_LastRow
                ' Columns E and F hold comma lists of track names, and each item is checked on its
                ' own; column F may also be '_'. An empty cell splits into a single empty item and
                ' is reported as empty, and 'T1,,T2' reports its middle item.
                Dim name = Split(RTE.Cells(i, k1).value, ",")
                For Each trk In name
                    Track_name = trk
                    If Track_name = "" Then
                        Error_Present = True
                        Errors.Cells(x, 1).value = "RTE"
                        Errors.Cells(x, 2).value = addr & i
                        Errors.Cells(x, 3).value = "Empty Cell"
                        x += 1
                    ElseIf k1 = 6 And Track_name = "_" Then
                    Else
                        If all_tracks.Contains(Track_name) = False Then
                            Error_Present = True
                            Errors.Cells(x, 1).value = "RTE"
                            Errors.Cells(x, 2).value = addr & i
                            Errors.Cells(x, 3).value = "Track '" & Track_name & "' is Not Available in GEO"
                            x += 1
                        End If
                    End If
                Next
            Next
        Next
        Dim Route_name As String
        ' Route names in column G must be present, must not be '_' and must be unique across RTE;
        ' all_route keeps the first of each.
        For i = 2 To RTE_LastRow
            Route_name = RTE.Cells(i, 7).value
            If Route_name = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "RTE"
                Errors.Cells(x, 2).value = "G" & i
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            ElseIf Route_name = "_" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "RTE"
                Errors.Cells(x, 2).value = "G" & i
                Errors.Cells(x, 3).value = "'_' is Not Valid"
                x += 1
            Else
                If all_route.Contains(Route_name) = True Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "RTE"
                    Errors.Cells(x, 2).value = "G" & i
                    Errors.Cells(x, 3).value = "Route Name '" & Route_name & "' is Repeated"
                    x += 1
                Else
                    all_route.Add(RTE.Cells(i, 7).value)
                End If
            End If
        Next
        Dim ovr As New List(Of String)
        Dim route_overlap As String = ""
        ' Overlap names in column H: a row whose column F is not '_' must give one. Rows with a
        ' real F value (neither empty nor '_') must not share an overlap name. For example, F =
        ' 'T5', H = 'OV1' followed by F = 'T9', H = 'OV1' reports the second H. An empty F still
        ' triggers the first test, because '' differs from '_'.
        For i = 2 To RTE_LastRow
            Track_name = RTE.Cells(i, 6).value
            route_overlap = RTE.Cells(i, 8).value
            If Track_name <> "_" Then
                If route_overlap = "" Or route_overlap = "_" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "RTE"
                    Errors.Cells(x, 2).value = "H" & i
                    Errors.Cells(x, 3).value = "Overlap Name Should be Given"
                    x += 1
                End If
            End If
            If Track_name <> "" And Track_name <> "_" Then
                If ovr.Contains(route_overlap) = False Then
                    ovr.Add(route_overlap)
                Else
                    Error_Present = True
                    Errors.Cells(x, 1).value = "RTE"
                    Errors.Cells(x, 2).value = "H" & i
                    Errors.Cells(x, 3).value = "Overlap '" & route_overlap & "' is Repeated"
                    x += 1
                End If
            End If
        Next
        Dim Button_name As String
        ' Each route button in column D must be present and must appear among the buttons listed
        ' in GEO column G.
        For i = 2 To RTE_LastRow
            Button_name = RTE.Cells(i, 4).value
            If Button_name = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "RTE"
                Errors.Cells(x, 2).value = "D" & i
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            ElseIf all_route_buttons.Contains(Button_name) = False Then
                Error_Present = True
                Errors.Cells(x, 1).value = "RTE"
                Errors.Cells(x, 2).value = "D" & i
                Errors.Cells(x, 3).value = "Route Button '" & Button_name & "' is Not Available in GEO"
                x += 1
            End If
        Next
        Validate_PT()
    End Sub
    ''' <summary>
    ''' Checks PT against GEO. Every point name must be listed in GEO column I, every track in PT
    ''' column E must exist, and every position in columns F and G must be present and unique. It
    ''' fills dic for Validate_GEO, then resets GEO_points and calls Validate_GEO.
    ''' </summary>
    Sub Validate_PT()
        For i = 2 To GEO_LastRow
            Dim name = Split(GEO.Cells(i, 9).value, ",")
            For Each point In name
                GEO_points += "," & point
            Next
        Next
        For Each point In all_points
            ' Wrapping both sides in commas makes the search match whole names only. For example,
            ' ',P10,P2' becomes ',P10,P2,': ',P1,' is not found, so P1 is reported even though P10
            ' contains it, while ',P2,' is found.
            If InStr(GEO_points & ",", "," & point & ",") = 0 Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "_"
                Errors.Cells(x, 3).value = "Point '" & point & "' is Not used in GEO Sheet"
                x += 1
            End If
        Next
        ' Column E lists tracks separated by commas. Every item, including an empty one, must be a
        ' name in all_tracks, which never holds an empty name.
        For i = 2 To PT_LastRow
            Dim name = Split(PT.Cells(i, 5).Value, ",")
            For Each trk In name
                Track = trk
                If all_tracks.Contains(Track) = False Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "PT"
                    Errors.Cells(x, 2).value = "E" & i
                    Errors.Cells(x, 3).value = "Track '" & Track & "' is Not Available in GEO"
                    x += 1
                End If
            Next
            ' Columns F and G hold position names. dic is shared by both columns and all rows, so
            ' a name counts as repeated if it appeared earlier in either column. Testing
            ' ContainsKey before Add keeps Add from throwing on a duplicate key.
            Point_position = PT.Cells(i, 6).Value
            If Point_position = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "F" & i
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            ElseIf dic.ContainsKey(Point_position) Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "F" & i
                Errors.Cells(x, 3).value = Point_position & " is Repeated"
                x += 1
            Else
                dic.Add(Point_position, PT.Cells(i, 2).Value)
            End If
            Point_position = PT.Cells(i, 7).Value
            If Point_position = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "G" & i
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            ElseIf dic.ContainsKey(Point_position) Then
                Error_Present = True
                Errors.Cells(x, 1).value = "PT"
                Errors.Cells(x, 2).value = "G" & i
                Errors.Cells(x, 3).value = Point_position & " is Repeated"
                x += 1
            Else
                dic.Add(Point_position, PT.Cells(i, 2).Value)
            End If
        Next
        GEO_points = ""
        Validate_GEO()
    End Sub
    ''' <summary>
    ''' Checks GEO: track references in columns C to F, non-empty H and J, point names in I, signal
    ''' names in K and the direction in L. It then calls Validate_SIG, which needs the GEO_signals
    ''' string built here from column K.
    ''' </summary>
    Sub Validate_GEO()
        ' addr follows j, becoming C, D, E and F for j = 3 to 6.
        addr = "C"
        For j = 3 To 6
            If j = 4 Then
                addr = "D"
            End If
            If j = 5 Then
                addr = "E"
            End If
            If j = 6 Then
                addr = "F"
            End If
            For i = 2 To GEO_LastRow
                Track_name = GEO.Cells(i, j).value
                ' InStr returns a position, and any nonzero value counts as True. Only a cell
                ' holding a comma is split into items of the form track, trackWHENpos$pos, either
                ' one optionally followed by #track; a cell without a comma is compared whole. For
                ' example, 'T1WHENA$B#T0,END' gives track T1, positions A and B and from-track T0,
                ' and END is skipped.
                If InStr(Track_name, ",") Then
                    Dim items = Split(Track_name, ",")
                    For Each item In items
                        ' temp(0) is the text before the first '#' and temp(1) the text after it.
                        ' from_track is set only when a '#' is present and otherwise stays empty.
                        temp = Split(item, "#")
                        If InStr(item, "#") Then
                            from_track = temp(1)
                        End If
                        If InStr(temp(0), "WHEN") Then
                            temp1 = Split(temp(0), "WHEN")
                            Track = temp1(0)
                            point_ = temp1(1)
                            ' Positions after WHEN are separated by '$'; turning them into commas
                            ' lets the Split below separate them.
                            point_ = Replace(point_, "$", ",")
                        Else
                            Track = temp(0)
                        End If
                        ' END is not looked up. An empty track part, as in 'WHENA', is reported as
                        ' missing.
                        If Track <> "END" Then
                            If Track = "" Then
                                Error_Present = True
                                Errors.Cells(x, 1).value = "GEO"
                                Errors.Cells(x, 2).value = addr & i
                                Errors.Cells(x, 3).value = "Track is Missing"
                                x += 1
                            Else
                                If all_tracks.Contains(Track) = False Then
                                    Error_Present = True
                                    Errors.Cells(x, 1).value = "GEO"
                                    Errors.Cells(x, 2).value = addr & i
                                    Errors.Cells(x, 3).value = "Track '" & Track & "' is Not Available in GEO"
                                    x += 1
                                End If
                            End If
                        End If
                        Dim positions = Split(point_, ",")
                        ' An item without WHEN names no positions to check.
                        If InStr(temp(0), "WHEN") = 0 Then positions = {}
                        For Each point In positions
                            ' Each position must be a key in dic from Validate_PT, and the point
                            ' name it maps to must then be in all_points. point_ is overwritten
                            ' with that name, which does not disturb the loop because positions
                            ' was split beforehand.
                            If dic.ContainsKey(point) = False Then
                                Error_Present = True
                                Errors.Cells(x, 1).value = "GEO"
                                Errors.Cells(x, 2).value = addr & i
                                Errors.Cells(x, 3).value = "Point '" & point & "' is Not Available in PT"
                                x += 1
                            Else
                                point_ = dic(point)
                            End If
                            If dic.ContainsKey(point) And point_ <> "" Then
                                If all_points.Contains(point_) = False Then
                                    Error_Present = True
                                    Errors.Cells(x, 1).value = "GEO"
                                    Errors.Cells(x, 2).value = addr & i
                                    Errors.Cells(x, 3).value = "Point '" & point_ & "' is Not Available in GEO"
                                    x += 1
                                End If
                            End If
                        Next
                        ' from_track, Track and point_ are class fields, so they are emptied after
                        ' each item; otherwise an item without '#' would recheck the previous
                        ' item's from-track.
                        If from_track <> "" Then
                            If all_tracks.Contains(from_track) = False Then
                                Error_Present = True
                                Errors.Cells(x, 1).value = "GEO"
                                Errors.Cells(x, 2).value = addr & i
                                Errors.Cells(x, 3).value = "Track '" & from_track & "' is Not Available in GEO"
                                x += 1
                            End If
                        End If
                        from_track = ""
                        Track = ""
                        point_ = ""
                    Next
                Else
                    ' For a cell without a comma, empty is an error, '_' and 'END' are accepted,
                    ' and anything else must be a known track.
                    If Track_name = "" Then
                        Error_Present = True
                        Errors.Cells(x, 1).value = "GEO"
                        Errors.Cells(x, 2).value = addr & i
                        Errors.Cells(x, 3).value = "Empty Cell"
                        x += 1
                    ElseIf Track_name = "_" Then
                    ElseIf Track_name = "END" Then
                    Else
                        If all_tracks.Contains(Track_name) = False Then
                            Error_Present = True
                            Errors.Cells(x, 1).value = "GEO"
                            Errors.Cells(x, 2).value = addr & i
                            Errors.Cells(x, 3).value = "Track '" & Track_name & "' is Not Available in GEO"
                            x += 1
                        End If
                    End If

                End If
            Next
        Next
        addr = "H"
        ' Step 2 visits only columns H (8) and J (10), which must simply be non-empty; no lookup
        ' is done.
        For j = 8 To 10 Step 2
            If j = 10 Then
                addr = "J"
            End If
            For i = 2 To GEO_LastRow
                Track_name = GEO.Cells(i, j).value
                If Track_name = "" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "GEO"
                    Errors.Cells(x, 2).value = addr & i
                    Errors.Cells(x, 3).value = "Empty Cell"
                    x += 1
                End If
            Next
        Next
        For i = 2 To GEO_LastRow
            Dim name = Split(GEO.Cells(i, 9).Value, ",")
            For Each point In name
                If point = "" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "GEO"
                    Errors.Cells(x, 2).value = "I" & i
                    Errors.Cells(x, 3).value = "Empty Cell"
                    x += 1
                ElseIf point = "_" Then
                Else
                    If all_points.Contains(point) = False Then
                        Error_Present = True
                        Errors.Cells(x, 1).value = "GEO"
                        Errors.Cells(x, 2).value = "I" & i
                        Errors.Cells(x, 3).value = "Point '" & point & "' is Not available in PT Sheet"
                        x += 1
                    End If
                End If
                GEO_points += "," & point
            Next
        Next
        ' Column K lists signal names, which are checked against all_signal. GEO_signals collects
        ' every item as ',S1,S2,...' for the search in Validate_SIG that reports signals absent
        ' from GEO.
        For i = 2 To GEO_LastRow
            Dim name = Split(GEO.Cells(i, 11).Value, ",")
            For Each signal In name
                If signal = "" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "GEO"
                    Errors.Cells(x, 2).value = "K" & i
                    Errors.Cells(x, 3).value = "Empty Cell"
                    x += 1
                ElseIf signal = "_" Then
                Else
                    If all_signal.Contains(signal) = False Then
                        Error_Present = True
                        Errors.Cells(x, 1).value = "GEO"
                        Errors.Cells(x, 2).value = "K" & i
                        Errors.Cells(x, 3).value = "Signal '" & signal & "' is Not available in SIG Sheet"
                        x += 1
                    End If
                End If
                GEO_signals += "," & signal
            Next
        Next
        ' Column L must be 'LTR', 'RTL' or '_'; anything else, including an empty cell, is
        ' reported.
        For i = 2 To GEO_LastRow
            Track = GEO.Cells(i, 12).Value
            If Track = "" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "GEO"
                Errors.Cells(x, 2).value = "L" & i
                Errors.Cells(x, 3).value = "Empty Cell"
                x += 1
            ElseIf Track = "_" Then
            ElseIf Track = "LTR" Then
            ElseIf Track = "RTL" Then
            Else
                Error_Present = True
                Errors.Cells(x, 1).value = "GEO"
                Errors.Cells(x, 2).value = "L" & i
                Errors.Cells(x, 3).value = Track & " is Not Valid. It Should be 'LTR' or 'RTL'"
                x += 1
            End If
        Next
        Validate_SIG()
    End Sub
    ''' <summary>
    ''' Checks SIG. Every signal must appear in GEO column K, type groups in H2:H4 must not repeat,
    ''' each row's type must belong to a group, and the direction, track and aspect columns must
    ''' hold allowed values. It calls Validate_Locking_Def at the end.
    ''' </summary>
    Sub Validate_SIG()
        For Each signal In all_signal
            ' Uses the same whole-name comma search as for points in Validate_PT. These findings
            ' are logged against GEO with '_' in place of a cell address.
            If InStr(GEO_signals & ",", "," & signal & ",") = 0 Then
                Error_Present = True
                Errors.Cells(x, 1).value = "GEO"
                Errors.Cells(x, 2).value = "_"
                Errors.Cells(x, 3).value = "Signal '" & signal & "' is Not used in GEO Sheet"
                x += 1
            End If
        Next
        ' Emptied after use so that the next run collects GEO_signals from nothing.
        GEO_signals = ""
        ' Only rows 2 to 4 of column H are read, whatever SIG_LastRow is. Each holds a comma list
        ' of type names, and a name may appear only once across the three cells.
        For i = 2 To 4
            Dim name = Split(SIG.Cells(i, 8).value, ",")
            For Each signal In name
                If signal_types.Contains(signal) = True Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "SIG"
                    Errors.Cells(x, 2).value = "H" & i
                    Errors.Cells(x, 3).value = "Signal type '" & signal & "' is Repeated"
                    x += 1
                Else
                    signal_types.Add(signal)
                End If
            Next
        Next
        Dim SignalType As String
        For i = 2 To SIG_LastRow
            SignalType = SIG.Cells(i, 3).value
            ' A row's type in column C passes if it belongs to one of those groups or is 'SB' or
            ' 'FRL'. For example, with H2 = 'A,B', a row of type 'B' passes and a row of type 'C'
            ' is reported.
            If signal_types.Contains(SignalType) = False And SignalType <> "SB" And SignalType <> "FRL" Then
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "C" & i
                Errors.Cells(x, 3).value = "Signal type '" & SIG.Cells(i, 3).value & "' is Not Mentioned in Signal Grouping"
                x += 1
            End If
        Next
        For i = 2 To 4
            If SIG.Cells(i, 9).Value = "MAIN" Then
            ElseIf SIG.Cells(i, 9).Value = "Calling-On" Then
            ElseIf SIG.Cells(i, 9).Value = "SHUNT" Then
            Else
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "I" & i
                Errors.Cells(x, 3).value = "Signal type '" & SIG.Cells(i, 9).value & "' is Not Valid"
                x += 1
            End If
        Next
        ' Direction in column D must be LEFT or RIGHT in every row; an empty cell is reported too.
        For i = 2 To SIG_LastRow
            If SIG.Cells(i, 4).Value = "LEFT" Then
            ElseIf SIG.Cells(i, 4).Value = "RIGHT" Then
            Else
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "D" & i
                Errors.Cells(x, 3).value = "Signal Direction '" & SIG.Cells(i, 4).value & "' is Not Valid"
                x += 1
            End If
        Next
        For i = 2 To SIG_LastRow
            ' The track in column E must be a name from GEO column B. No split is done, so a comma
            ' list here is reported as one unknown name.
            Track = SIG.Cells(i, 5).Value
            If all_tracks.Contains(Track) = False Then
                Error_Present = True
                Errors.Cells(x, 1).value = "SIG"
                Errors.Cells(x, 2).value = "E" & i
                Errors.Cells(x, 3).value = "Track '" & Track & "' is Not Available in GEO"
                x += 1
            End If
        Next
        For i = 2 To SIG_LastRow
            ' Column F is a comma list of aspects, and each one must be one of the eight codes
            ' accepted below.
            Dim name = Split(SIG.Cells(i, 6).value, ",")
            For Each signal In name
                If signal = "DG" Then
                ElseIf signal = "HG" Then
                ElseIf signal = "HHG" Then
                ElseIf signal = "RG" Then
                ElseIf signal = "UG" Then
                ElseIf signal = "AG" Then
                ElseIf signal = "ON" Then
                ElseIf signal = "OFF" Then
                Else
                    Error_Present = True
                    Errors.Cells(x, 1).value = "SIG"
                    Errors.Cells(x, 2).value = "F" & i
                    Errors.Cells(x, 3).value = "Signal Aspect '" & signal & "' is Not Valid"
                    x += 1
                End If
            Next
        Next

        Validate_Locking_Def()
    End Sub
    ''' <summary>
    ''' Checks that a fixed set of LOCKING_DEF cells in rows 5 to 7 hold exactly 'S' or 'P'.
    ''' Anything else, including an empty cell, is reported together with its content. This is the
    ''' last step of the chain, after which control returns to Input_Val.
    ''' </summary>
    Sub Validate_Locking_Def()
        ' The six cells checked one by one are the cells of B5:D7 that lie off its diagonal; B5,
        ' C6 and D7 are not checked.
        If LOCKING_DEF.Range("C5").Value <> "S" And LOCKING_DEF.Range("C5").Value <> "P" Then
            Error_Present = True
            Errors.Cells(x, 1).value = "LOCKING_DEF"
            Errors.Cells(x, 2).value = "C5"
            Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Range("C5").Value & "' is Not Valid"
            x += 1
        End If
        If LOCKING_DEF.Range("D5").Value <> "S" And LOCKING_DEF.Range("D5").Value <> "P" Then
            Error_Present = True
            Errors.Cells(x, 1).value = "LOCKING_DEF"
            Errors.Cells(x, 2).value = "D5"
            Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Range("D5").Value & "' is Not Valid"
            x += 1
        End If
        If LOCKING_DEF.Range("B6").Value <> "S" And LOCKING_DEF.Range("B6").Value <> "P" Then
            Error_Present = True
            Errors.Cells(x, 1).value = "LOCKING_DEF"
            Errors.Cells(x, 2).value = "B6"
            Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Range("B6").Value & "' is Not Valid"
            x += 1
        End If
        If LOCKING_DEF.Range("D6").Value <> "S" And LOCKING_DEF.Range("D6").Value <> "P" Then
            Error_Present = True
            Errors.Cells(x, 1).value = "LOCKING_DEF"
            Errors.Cells(x, 2).value = "D6"
            Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Range("D6").Value & "' is Not Valid"
            x += 1
        End If
        If LOCKING_DEF.Range("B7").Value <> "S" And LOCKING_DEF.Range("B7").Value <> "P" Then
            Error_Present = True
            Errors.Cells(x, 1).value = "LOCKING_DEF"
            Errors.Cells(x, 2).value = "B7"
            Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Range("B7").Value & "' is Not Valid"
            x += 1
        End If
        If LOCKING_DEF.Range("C7").Value <> "S" And LOCKING_DEF.Range("C7").Value <> "P" Then
            Error_Present = True
            Errors.Cells(x, 1).value = "LOCKING_DEF"
            Errors.Cells(x, 2).value = "C7"
            Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Range("C7").Value & "' is Not Valid"
            x += 1
        End If
        ' For each row from 5 to 7, k runs over columns E to J (5 to 10) and addr is set to the
        ' matching letter, so the reported address matches the cell read. For example, i = 6 and k
        ' = 8 checks H6.
        For i = 5 To 7
            addr = "E"
            For k = 5 To 10
                If k = 6 Then
                    addr = "F"
                End If
                If k = 7 Then
                    addr = "G"
                End If
                If k = 8 Then
                    addr = "H"
                End If
                If k = 9 Then
                    addr = "I"
                End If
                If k = 10 Then
                    addr = "J"
                End If
                If LOCKING_DEF.Cells(i, k).Value <> "S" And LOCKING_DEF.Cells(i, k).Value <> "P" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "LOCKING_DEF"
                    Errors.Cells(x, 2).value = addr & i
                    Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Cells(i, k).Value & "' is Not Valid"
                    x += 1
                End If
            Next
        Next
        ' The same check over columns O to T, numbers 15 to 20.
        For i = 5 To 7
            addr = "O"
            For k = 15 To 20
                If k = 16 Then
                    addr = "P"
                End If
                If k = 17 Then
                    addr = "Q"
                End If
                If k = 18 Then
                    addr = "R"
                End If
                If k = 19 Then
                    addr = "S"
                End If
                If k = 20 Then
                    addr = "T"
                End If
                If LOCKING_DEF.Cells(i, k).Value <> "S" And LOCKING_DEF.Cells(i, k).Value <> "P" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "LOCKING_DEF"
                    Errors.Cells(x, 2).value = addr & i
                    Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Cells(i, k).Value & "' is Not Valid"
                    x += 1
                End If
            Next
        Next
        ' Columns AB to AD are numbers 28 to 30, with addr again tracking k.
        For i = 5 To 7
            addr = "AB"
            For k = 28 To 30
                If k = 29 Then
                    addr = "AC"
                End If
                If k = 30 Then
                    addr = "AD"
                End If
                If LOCKING_DEF.Cells(i, k).Value <> "S" And LOCKING_DEF.Cells(i, k).Value <> "P" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "LOCKING_DEF"
                    Errors.Cells(x, 2).value = addr & i
                    Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Cells(i, k).Value & "' is Not Valid"
                    x += 1
                End If
            Next
        Next
        ' Columns AL to AN are numbers 38 to 40.
        For i = 5 To 7
            addr = "AL"
            For k = 38 To 40
                If k = 39 Then
                    addr = "AM"
                End If
                If k = 40 Then
                    addr = "AN"
                End If
                If LOCKING_DEF.Cells(i, k).Value <> "S" And LOCKING_DEF.Cells(i, k).Value <> "P" Then
                    Error_Present = True
                    Errors.Cells(x, 1).value = "LOCKING_DEF"
                    Errors.Cells(x, 2).value = addr & i
                    Errors.Cells(x, 3).value = "'" & LOCKING_DEF.Cells(i, k).Value & "' is Not Valid"
                    x += 1
                End If
            Next
        Next
    End Sub
    ''' <summary>
    ''' Clears dic, closes the workbook, quits the application and then stops its process. It relies
    ''' on datestart and dateend, so it may only be called after Input_Val has created APP.
    ''' </summary>
    Sub close_excel()
        dic.Clear()
        ' Close(True) saves changes, so the ERRORS rows written in this run stay in the file
        ' whether or not Input_Val saved first.
        workbook.Close(True)
        APP.Quit()
        '''''''To Clear Excel Instance from Process List'''''''
        Dim Process() As Process
        ' Returns every running Excel process, including any that were opened outside this run.
        Process = System.Diagnostics.Process.GetProcessesByName("EXCEL")
        Dim p As Process
        For Each p In Process
            ' Kills the first Excel process whose start time lies between datestart and dateend,
            ' taken around the creation of APP, as the instance this run created, because Quit
            ' alone can leave it running while COM references are still held.
            If System.DateTime.Compare(p.StartTime, datestart) >= 0 And System.DateTime.Compare(p.StartTime, dateend) <= 0 Then
                p.Kill()
                Exit For
            End If
        Next
    End Sub
End Class
