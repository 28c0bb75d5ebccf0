' Builds a TOC sheet in one Excel workbook from the route, signal, point and track tables of
' another workbook, following a template range and keyword rules that the user picks on the
' TOC_RULE_BOOK sheet. Read_Input opens both workbooks in a private Excel instance and copies the
' template onto TOC. It then loads every table into the string dictionary dic under composite
' keys. Generate_toc walks the routes in E_CT order, stepping the shared counter route_number, and
' passes each route to main, co or shunt by type. Close_excel saves the result and ends Excel.
Imports Microsoft.Office.Interop
Public Class Final_TOC
    ''' <summary>
    ''' Flat lookup shared by every method and filled only in Read_Input. Keys are built by
    ''' concatenation: a signal name plus "_type" or "_replacement_track"; a point name plus "_nor"
    ''' or "_rev"; a point position value plus "_pt"; a GEO track plus "siding"; "R" plus a route
    ''' number plus a field suffix such as "entry"; and the six fixed keys Sig_type1 to Sig_type3
    ''' and Sig_1 to Sig_3. Every insert uses Add, so a repeated key raises ArgumentException. Every
    ''' read uses the indexer, so a missing key raises KeyNotFoundException.
    ''' </summary>
    Dim dic As New Dictionary(Of String, String)()
    Dim dic1 As New Dictionary(Of String, String)()
    Dim workbook As Excel.Workbook
    Dim workbook1 As Excel.Workbook
    ''' <summary>
    ''' Taken when the object is built and before APP starts Excel, because field initialisers run
    ''' in declaration order. Close_excel ends an EXCEL process only if its start time falls between
    ''' this value and dateend.
    ''' </summary>
    Dim datestart As Date = Date.Now
    ''' <summary>
    ''' Private Excel instance started together with this object. Both workbooks are opened in it,
    ''' and Close_excel quits it and then looks for its process by start time.
    ''' </summary>
    Dim APP As New Excel.Application
    ''' <summary>
    ''' Initialised after APP, so datestart and dateend bracket the start of this object's Excel.
    ''' </summary>
    Dim dateend As Date = Date.Now
    ''' <summary>
    ''' Bound in Read_Input to sheets of the first workbook (TOC_RULE_BOOK, PT, SIG, RTE, GEO) and
    ''' of the second (E_CT as input, TOC as output). The generation methods reach the sheets only
    ''' through these fields, so Read_Input must run before them.
    ''' </summary>
    Dim STN, RTE, GEO, SIG, PT, E_CT, LOCKING_DEF, error_sht, Rule_book, TOC As Excel.Worksheet
    ''' <summary>
    ''' Integer state shared across methods. route_number is the 1-based number of the route being
    ''' written; it is only ever incremented, once per route in Generate_toc. rule_column and
    ''' column_id give the TOC column of the current rule entry. lock_route_column is non-zero while
    ''' the current entry holds a locking keyword.
    ''' </summary>
    Dim E_CT_LastRow, SIG_LastRow, Rulebook_LastRow, route_number, column_id, PT_LastRow, RTE_LastRow, GEO_LastRow, rule_column, lock_route_column As Integer
    ''' <summary>
    ''' Route names from E_CT column E in row order, with no repeats allowed. Their order sets
    ''' route_number, so the k-th name here is the route stored under the "Rk" keys.
    ''' </summary>
    Dim all_routes As New List(Of String)
    ''' <summary>
    ''' Every name from RTE column G, plus each column H overlap name that is not "_", in RTE row
    ''' order. The locking filter keeps only cell tokens found in this list and writes them in this
    ''' list's order.
    ''' </summary>
    Dim all_routes_with_ov As New List(Of String)
    ''' <summary>
    ''' String scratch shared by the generation methods. points_ and tracks collect comma-led lists
    ''' and are emptied after each keyword. To_write holds one keyword's value and is emptied once
    ''' it has been written. template_range is the user's template address without dollar signs.
    ''' </summary>
    Dim template_range, point_number, points_, To_write, tracks, lock_routes, check_routes As String
    ''' <summary>
    ''' Range the user picked as the template. Its first row and row count fix where route rows
    ''' start: route n goes to row rng.Row + rng.Rows.Count - 1 + n. Its column span fixes how many
    ''' entries each rule-book row gives.
    ''' </summary>
    Dim rng As Excel.Range
    ''' <summary>
    ''' Cell texts from rule-book rows tagged Main, Calling-On or Shunt, kept in sheet order. Entry
    ''' k of a list is written to TOC column k for every route of that type.
    ''' </summary>
    Dim Main_Rule As New List(Of String)
    Dim CO_Rule As New List(Of String)
    Dim SH_Rule As New List(Of String)
    ''' <summary>
    ''' Result of splitting a route's backlock track list on commas; only its last element is ever
    ''' read.
    ''' </summary>
    Dim back_locks As Array
    Dim all_rte_ov As New List(Of String)

    ''' <summary>
    ''' Entry point. Opens the workbooks named in Main_form.TextBox1 and TextBox5, prepares TOC from
    ''' the chosen template and loads all lookups, then runs Generate_toc and Close_excel. The order
    ''' of steps matters: rng is needed for the paste and the rule loading, SIG keys must exist
    ''' before route types are resolved from E_CT, and every route key must exist before generation.
    ''' A repeated route name ends the method early through Close_excel, which still saves the TOC
    ''' workbook with the template pasted and no route rows.
    ''' </summary>
    Public Sub Read_Input()
        ' The first path must name a workbook holding the TOC_RULE_BOOK, PT, SIG, RTE and GEO
        ' sheets. TOC_RULE_BOOK is activated so that the range prompt below selects cells on it.
        workbook = APP.Workbooks.Open(Main_form.TextBox1.Text)
        workbook.Sheets("TOC_RULE_BOOK").activate()
        APP.Visible = True
        ' Type:=8 makes Excel's own InputBox return a Range. The instance is made visible only
        ' while the user selects cells and is hidden again right after.
        rng = APP.Application.InputBox("Select TOC Template range", "Obtain Range Object", Type:=8)
        APP.Visible = False
        ' AddressLocal gives an absolute address. Dropping the dollar signs turns, for example,
        ' $A$1:$K$3 into A1:K3, which is then passed to Rule_book.Range to copy that same block.
        template_range = Replace(rng.AddressLocal, "$", "")
        ' The second path, from Main_form.TextBox5, names the workbook holding E_CT and TOC. It is
        ' the only workbook Close_excel saves.
        workbook1 = APP.Workbooks.Open(Main_form.TextBox5.Text)
        E_CT = Me.workbook1.Worksheets.Item("E_CT")
        Rule_book = Me.workbook.Worksheets.Item("TOC_RULE_BOOK")
        PT = Me.workbook.Worksheets.Item("PT")
        SIG = Me.workbook.Worksheets.Item("SIG")
        TOC = Me.workbook1.Worksheets.Item("TOC")
        RTE = Me.workbook.Worksheets.Item("RTE")
        GEO = Me.workbook.Worksheets.Item("GEO")
        TOC.Activate()
        ' The whole TOC sheet is cleared before the paste, so earlier output is gone and the saved
        ' result holds only this run's template and routes.
        TOC.Cells.Clear()
        TOC.Cells.Replace("", "'")
        TOC.Cells.ClearFormats()
        'Finding last rows
        Me.E_CT_LastRow = Me.E_CT.Cells(Me.E_CT.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        Me.SIG_LastRow = Me.SIG.Cells(Me.SIG.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        Me.Rulebook_LastRow = Me.Rule_book.Cells(Me.Rule_book.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        Me.PT_LastRow = Me.PT.Cells(Me.PT.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        Me.RTE_LastRow = Me.RTE.Cells(Me.RTE.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        Me.GEO_LastRow = Me.GEO.Cells(Me.GEO.Rows.Count, 1).End(Excel.XlDirection.xlUp).Row
        Rule_book.Activate()
        ' The template block is copied and pasted onto TOC twice: first with the column-widths
        ' paste type, then with the all-using-source-theme type. The second paste lands on the
        ' selection left at A1. Because the paste always starts at A1, the template keeps its
        ' shape but not its original sheet position.
        Rule_book.Range(template_range).Copy()
        TOC.Activate()
        TOC.Range("A1").Select()
        TOC.PasteSpecial(Excel.XlPasteType.xlPasteColumnWidths)
        Rule_book.Activate()
        Rule_book.Range(template_range).Copy()
        TOC.Activate()
        TOC.PasteSpecial(Excel.XlPasteType.xlPasteAllUsingSourceTheme)
        ' These Select calls only move the selection; the alignment, border and wrap settings
        ' below apply to an explicit block. With a template of A1:K3 that block runs from row 4 to
        ' row E_CT_LastRow + 3, and from column A to column J (1 + 11 - 2 = 10). That matches the
        ' ten rule entries read per rule-book row.
        TOC.Cells(rng.Row + rng.Rows.Count, 1).select()
        TOC.Cells(E_CT_LastRow + rng.Rows.Count, rng.Column + rng.Columns.Count - 2).select()
        TOC.Range(TOC.Cells(rng.Row + rng.Rows.Count, 1), TOC.Cells(E_CT_LastRow + rng.Rows.Count, rng.Column + rng.Columns.Count - 2)).Select()
        TOC.Range(TOC.Cells(rng.Row + rng.Rows.Count, 1), TOC.Cells(E_CT_LastRow + rng.Rows.Count, rng.Column + rng.Columns.Count - 2)).VerticalAlignment = Excel.Constants.xlCenter
        TOC.Range(TOC.Cells(rng.Row + rng.Rows.Count, 1), TOC.Cells(E_CT_LastRow + rng.Rows.Count, rng.Column + rng.Columns.Count - 2)).HorizontalAlignment = Excel.Constants.xlCenter
        TOC.Range(TOC.Cells(rng.Row + rng.Rows.Count, 1), TOC.Cells(E_CT_LastRow + rng.Rows.Count, rng.Column + rng.Columns.Count - 2)).Borders.LineStyle = Excel.XlLineStyle.xlContinuous
        TOC.Range(TOC.Cells(rng.Row + rng.Rows.Count, 1), TOC.Cells(E_CT_LastRow + rng.Rows.Count, rng.Column + rng.Columns.Count - 2)).WrapText = True

        ' SIG rows from row 2 on store each signal's column C value under name_type and its column
        ' E value under name_replacement_track. A signal name that appears twice raises on Add.
        For i = 2 To Me.SIG_LastRow
            Me.dic.Add(Me.SIG.Cells(i, 2).value & "_type", Me.SIG.Cells(i, 3).value)
            Me.dic.Add(Me.SIG.Cells(i, 2).value & "_replacement_track", Me.SIG.Cells(i, 5).value)
        Next i
        ' RTE row i is route i - 1, so row 2 feeds R1. The same offset is used later when RTE
        ' column F is read at row route_number + 1. An overlap name of "_" is stored as an empty
        ' string and left out of all_routes_with_ov.
        For i = 2 To Me.RTE_LastRow
            all_routes_with_ov.Add(Me.RTE.Cells(i, 7).value)
            Dim s As String = Me.RTE.Cells(i, 8).value
            If s <> "_" Then
                Me.dic.Add("R" & i - 1 & "ovname", s)
                all_routes_with_ov.Add(s)
            Else
                Me.dic.Add("R" & i - 1 & "ovname", "")
            End If
        Next i
        ' Three type groups are read from the fixed cells SIG H2:H4, with their labels from I2:I4.
        ' Each H cell is treated as a comma-separated list of signal types. Each label must be
        ' MAIN, Calling-On or SHUNT for Generate_toc to act on routes of that group.
        Me.dic.Add("Sig_type1", Me.SIG.Cells(2, 8).value)
        Me.dic.Add("Sig_1", Me.SIG.Cells(2, 9).value)
        Me.dic.Add("Sig_type2", Me.SIG.Cells(3, 8).value)
        Me.dic.Add("Sig_2", Me.SIG.Cells(3, 9).value)
        Me.dic.Add("Sig_type3", Me.SIG.Cells(4, 8).value)
        Me.dic.Add("Sig_3", Me.SIG.Cells(4, 9).value)
        ' E_CT route data starts on row 4. Route names in column E must be unique; a repeat shows
        ' a message, calls Close_excel and stops.
        For i = 4 To E_CT_LastRow
            ' all_routes is filled in E_CT row order starting at row 4. The later loop numbers the
            ' "R" keys from the same row 4, and Generate_toc relies on that to keep route_number
            ' matched to each name.
            If all_routes.Contains(Me.E_CT.Cells(i, 5).value) = False Then
                all_routes.Add(Me.E_CT.Cells(i, 5).value)
            Else
                MessageBox.Show("Route " & Me.E_CT.Cells(i, 5).value & " is Repeated")
                Close_excel()
                Exit Sub
            End If
        Next i


        ' Rule-book rows below the template are scanned, and column A tags each row. For a
        ' template of A1:K3 the inner loop runs s from 1 to 10, so the tag cell becomes entry 1
        ' and columns B to J become entries 2 to 10. The tag matches no keyword, so column 1
        ' receives nothing from it. A second row with the same tag adds its entries after the
        ' first, continuing from column 11. Rows with any other tag are ignored.
        For i = rng.Row + rng.Rows.Count To Rulebook_LastRow
            If Me.Rule_book.Cells(i, 1).value = "Main" Then
                For s = rng.Column To (rng.Columns.Count - 1)
                    Main_Rule.Add(Me.Rule_book.Cells(i, s).value)
                Next s
            ElseIf Me.Rule_book.Cells(i, 1).value = "Calling-On" Then
                For s = rng.Column To (rng.Columns.Count - 1)
                    CO_Rule.Add(Me.Rule_book.Cells(i, s).value)
                Next s
            ElseIf Me.Rule_book.Cells(i, 1).value = "Shunt" Then
                For s = rng.Column To (rng.Columns.Count - 1)
                    SH_Rule.Add(Me.Rule_book.Cells(i, s).value)
                Next s
            End If
        Next i
        ' PT rows give a two-way map. The point name in column B maps to its column F value
        ' (name_nor) and its column G value (name_rev), and each F or G value maps back to the
        ' point name under value_pt. For example, a row P7, a7, b7 yields P7_nor=a7, P7_rev=b7,
        ' a7_pt=P7 and b7_pt=P7. The E_CT point lists are written as F/G values, and this map
        ' tells normal from reverse. Every F and G value must be distinct across the sheet, or Add
        ' raises.
        For a = 2 To PT_LastRow
            Me.dic.Add(Me.PT.Cells(a, 2).value & "_nor", Me.PT.Cells(a, 6).value)
            Me.dic.Add(Me.PT.Cells(a, 2).value & "_rev", Me.PT.Cells(a, 7).value)


            Me.dic.Add(Me.PT.Cells(a, 6).value & "_pt", Me.PT.Cells(a, 2).value)
            Me.dic.Add(Me.PT.Cells(a, 7).value & "_pt", Me.PT.Cells(a, 2).value)

        Next a
        ' GEO column B names a track, and column J holds its siding value, with "_" meaning none.
        ' The IN_ROUTE_SIDING and OV_SIDING keywords look up every track they list here, so each
        ' such track must appear in GEO column B.
        For a = 2 To GEO_LastRow
            Me.dic.Add(Me.GEO.Cells(a, 2).Value & "siding", Me.GEO.Cells(a, 10).Value)

        Next
        ' E_CT row i becomes route i - 3, so row 4 is R1. Columns B to Z and AB map to fixed
        ' suffixes, and column AA is not read. These suffixes are the only route fields the
        ' keyword branches can reach.
        For i = 4 To E_CT_LastRow
            Me.dic.Add("R" & i - 3 & "entry", Me.E_CT.Cells(i, 2).value)
            Me.dic.Add("R" & i - 3 & "exit", Me.E_CT.Cells(i, 3).value)
            Me.dic.Add("R" & i - 3 & "rt_button", Me.E_CT.Cells(i, 4).value)
            Me.dic.Add("R" & i - 3 & "name", Me.E_CT.Cells(i, 5).value)
            Me.dic.Add("R" & i - 3 & "in_rt_point", Me.E_CT.Cells(i, 6).value)
            Me.dic.Add("R" & i - 3 & "ov_point", Me.E_CT.Cells(i, 7).value)
            Me.dic.Add("R" & i - 3 & "in_rt_iso_point", Me.E_CT.Cells(i, 8).value)
            Me.dic.Add("R" & i - 3 & "ov_iso_point", Me.E_CT.Cells(i, 9).value)
            Me.dic.Add("R" & i - 3 & "backlock_track", Me.E_CT.Cells(i, 10).value)
            Me.dic.Add("R" & i - 3 & "berthing_track", Me.E_CT.Cells(i, 11).value)
            Me.dic.Add("R" & i - 3 & "ov_track", Me.E_CT.Cells(i, 12).value)
            Me.dic.Add("R" & i - 3 & "in_rt_foul_track", Me.E_CT.Cells(i, 13).value)
            Me.dic.Add("R" & i - 3 & "ov_foul_track", Me.E_CT.Cells(i, 14).value)
            Me.dic.Add("R" & i - 3 & "in_rt_ch", Me.E_CT.Cells(i, 15).value)
            Me.dic.Add("R" & i - 3 & "ov_ch", Me.E_CT.Cells(i, 16).value)
            Me.dic.Add("R" & i - 3 & "iso_ch", Me.E_CT.Cells(i, 17).value)
            Me.dic.Add("R" & i - 3 & "indirect_lock", Me.E_CT.Cells(i, 18).value)
            Me.dic.Add("R" & i - 3 & "on_rd_on_mov", Me.E_CT.Cells(i, 19).value)
            Me.dic.Add("R" & i - 3 & "on_rd_opp_mov", Me.E_CT.Cells(i, 20).value)
            Me.dic.Add("R" & i - 3 & "on_mov_set_or", Me.E_CT.Cells(i, 21).value)
            Me.dic.Add("R" & i - 3 & "on_mov_set_and", Me.E_CT.Cells(i, 22).value)
            Me.dic.Add("R" & i - 3 & "opp_mov_set_or", Me.E_CT.Cells(i, 23).value)
            Me.dic.Add("R" & i - 3 & "opp_mov_set_and", Me.E_CT.Cells(i, 24).value)
            Me.dic.Add("R" & i - 3 & "in_rt_lc", Me.E_CT.Cells(i, 25).value)
            Me.dic.Add("R" & i - 3 & "ov_lc", Me.E_CT.Cells(i, 26).value)
            Me.dic.Add("R" & i - 3 & "_overlap_locks", Me.E_CT.Cells(i, 28).value)

            ' The route type comes from the SIG type of the route's entry signal, matched as a
            ' whole item in the three type lists: both sides are wrapped in commas. For example,
            ' if Sig_type1 is T1,T2 and the entry type is T2, then ",T1,T2," contains ",T2," and
            ' the route's type becomes Sig_1. A type T matches neither item, since ",T," is not
            ' found. The first matching group wins. With no match no type key is added, and the
            ' lookup in Generate_toc then raises KeyNotFoundException.
            If InStr("," & Me.dic("Sig_type1") & ",", "," & Me.dic(Me.dic("R" & i - 3 & "entry") & "_type") & ",") <> 0 Then
                Me.dic.Add("R" & i - 3 & "type", dic("Sig_1"))
            ElseIf InStr("," & Me.dic("Sig_type2") & ",", "," & Me.dic(Me.dic("R" & i - 3 & "entry") & "_type") & ",") <> 0 Then
                Me.dic.Add("R" & i - 3 & "type", dic("Sig_2"))
            ElseIf InStr("," & Me.dic("Sig_type3") & ",", "," & Me.dic(Me.dic("R" & i - 3 & "entry") & "_type") & ",") <> 0 Then
                Me.dic.Add("R" & i - 3 & "type", dic("Sig_3"))
            End If
        Next i

        ' Generation runs only once every lookup is loaded. Close_excel follows directly, so the
        ' TOC workbook is saved after the last route is written and the Excel instance is ended.
        Call Generate_toc()
        Call Close_excel()
    End Sub
    ''' <summary>
    ''' Walks all_routes in E_CT order and advances route_number once per route, so it names that
    ''' route's "R" keys and its TOC row. Each route goes to main, co or shunt by its type label. A
    ''' route whose label is not MAIN, Calling-On or SHUNT is skipped, but its number is still used
    ''' up. Its row stays blank and later routes stay on their own rows. The progress controls on
    ''' Main_form are updated per route and reset after the completion message.
    ''' </summary>
    Public Sub Generate_toc()

        Dim routename As String
        Main_form.Label9.Text = "PROGRESS:"
        Main_form.ProgressBar1.Minimum = 0
        Main_form.ProgressBar1.Maximum = all_routes.Count
        For Each routename In all_routes
            Main_form.Label11.Text = "GENERATING TOC FOR ROUTE " & routename
            Main_form.ProgressBar1.Value += 1
            ' Percentage done, rounded to one decimal place. After route 1 of 3 the label reads
            ' 33.3%, and after route 3 of 4 it reads 75%.
            Main_form.Label10.Text = (Math.Round((Main_form.ProgressBar1.Value / Main_form.ProgressBar1.Maximum) * 100, 1)) & "%"
            route_number += 1
            ' The label must equal MAIN, Calling-On or SHUNT exactly as stored from SIG I2:I4. Any
            ' other value leaves the route unwritten.
            If dic("R" & route_number & "type") = "MAIN" Then
                main()
            ElseIf dic("R" & route_number & "type") = "Calling-On" Then
                co()
            ElseIf dic("R" & route_number & "type") = "SHUNT" Then
                shunt()
            End If
        Next
        TOC.Activate()
        TOC.Range("A1").Select()
        TOC.Cells.Replace("", "_")
        ' The bar is set to full and the label to 100% before the message box. Both are reset once
        ' the user closes it, ready for another run.
        Main_form.ProgressBar1.Value = Main_form.ProgressBar1.Maximum
        Main_form.Label10.Text = "100%"
        MessageBox.Show("TOC Created!")
        Main_form.ProgressBar1.Value = 0
        Main_form.Label10.Text = "%"
    End Sub
    ''' <summary>
    ''' Fills one TOC row for a MAIN route from Main_Rule. Each entry x becomes one column and may
    ''' hold several keywords separated by commas. Each keyword's value is looked up for the current
    ''' route_number and appended to the same cell, so an entry ENTRY,EXIT gives, for instance,
    ''' S1,S2. co and shunt repeat this logic over CO_Rule and SH_Rule, so a change to any keyword
    ''' must be made in all three. Unknown keywords and blank entries add nothing.
    ''' </summary>
    Public Sub main()
        Dim x As String
        Dim keyword, term, element As String
        Dim berthing_track, combined, route, sidings, ov_sidings As String
        For Each x In Main_Rule
            ' rule_column is a field counting entries from 1, so list position n goes to column n.
            ' It is reset only at the end of this method.
            rule_column += 1
            ' column_id is set again for each keyword, always to the entry's column. The cell
            ' write and the locking filter below both use it.
            For Each keyword In Split(x, ",")
                column_id = rule_column
                If keyword = "SERIAL_NUMBER" Then
                    ' route_number is an Integer assigned to a String, so route 5 is written as
                    ' the text 5.
                    To_write = route_number
                ElseIf keyword = "ENTRY" Then
                    To_write = dic("R" & route_number & "entry")
                ElseIf keyword = "EXIT" Then
                    To_write = dic("R" & route_number & "exit")
                ElseIf keyword = "SAME_POST_MAIN_NAME" Then
                    To_write = dic("R" & route_number & "entry")
                ElseIf keyword = "ROUTE_NAME" Then
                    To_write = dic("R" & route_number & "name")
                ElseIf keyword = "OV_NAME" Then
                    To_write = dic("R" & route_number & "ovname")
                ElseIf keyword = "ROUTE_BUTTON" Then
                    To_write = dic("R" & route_number & "rt_button")

                ElseIf keyword = "IN_ROUTE_NORMAL_POINTS" Then
                    ' Each in-route point term is mapped back to its point through _pt, and the
                    ' point is kept only when its _nor value is that same term. For example, with
                    ' P7_nor=a7, P7_rev=b7, and a list a7,b9 where b9_pt=P9 and P9_rev=b9, this
                    ' branch yields P7 and IN_ROUTE_REVERSE_POINTS yields P9. Empty items and "_"
                    ' are skipped. Any other term missing from PT raises KeyNotFoundException.
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    ' Mid from position 2 drops the leading comma that every append adds. When no
                    ' point qualified, points_ is empty, so To_write is empty and nothing is
                    ' written.
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_NORMAL_POINTS_POSITION" Then
                    ' The POSITION variants run the same test but collect the term itself rather
                    ' than its point. With the list a7,b9 from the example above, this branch
                    ' gives a7 and the reverse variant gives b9.
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_NORMAL_REVERSE_POINTS" Then
                    ' The NORMAL_REVERSE variants write the route's stored list unchanged, with no
                    ' split or lookup, so a stored "_" or empty value writes nothing.
                    To_write = dic("R" & route_number & "in_rt_point")

                ElseIf keyword = "OV_NORMAL_POINTS" Then
                    ' Same normal/reverse split as the in-route branches, applied to the overlap
                    ' point list from E_CT column G.
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "ov_point")

                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_POINTS" Then
                    ' The ISO branches apply the same split to the isolation lists from E_CT
                    ' column H (in route) and column I (overlap).
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "in_rt_iso_point")

                ElseIf keyword = "OV_ISO_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "ov_iso_point")

                ElseIf keyword = "BERTHING_TRACKS" Then
                    ' Berthing tracks containing the text END anywhere are dropped, so T1,T2END,T3
                    ' gives T1,T3. Unlike the point branches, empty items and "_" are not skipped
                    ' here. A stored "_" comes out as "_" and is then rejected by the write check.
                    For Each berthing_track In Split(dic("R" & route_number & "berthing_track"), ",")
                        If InStr(berthing_track, "END") = 0 Then
                            tracks = tracks & "," & berthing_track
                        End If
                    Next berthing_track
                    To_write = Mid(tracks, 2)
                    tracks = ""
                ElseIf keyword = "BACKLOCK_TRACKS" Then
                    To_write = dic("R" & route_number & "backlock_track")
                ElseIf keyword = "OV_TRACKS" Then
                    To_write = dic("R" & route_number & "ov_track")
                ElseIf keyword = "IN_ROUTE_FOULING_TRACKS" Then
                    To_write = dic("R" & route_number & "in_rt_foul_track")
                ElseIf keyword = "OV_FOULING_TRACKS" Then
                    To_write = dic("R" & route_number & "ov_foul_track")
                ElseIf keyword = "REPLACEMENT_TRACK" Then
                    ' Two-step lookup: the route's entry signal name is used to read that signal's
                    ' SIG column E value, so the entry signal must be listed in SIG.
                    To_write = dic(dic("R" & route_number & "entry") & "_replacement_track")
                ElseIf keyword = "APPROACH_TRACK" Then

                ElseIf keyword = "LAST_BACKLOCK_TRACK" Then
                    ' The backlock list is split on commas and its last item is kept: T4,T5,T6
                    ' gives T6, and a list with no comma gives the whole value.
                    back_locks = Split(dic("R" & route_number & "backlock_track"), ",")
                    To_write = back_locks(back_locks.GetUpperBound(0))
                ElseIf keyword = "IF_OVERLAP_LAST_BACKLOCK_TRACK" Then
                    Dim overlap_route As String
                    ' RTE row route_number + 1 holds this route, so route 1 is row 2. Its column F
                    ' decides the IF_OVERLAP case: "_" writes nothing, and any other value writes
                    ' the last backlock track as above.
                    overlap_route = RTE.Cells(route_number + 1, 6).value
                    If overlap_route <> "_" Then
                        back_locks = Split(dic("R" & route_number & "backlock_track"), ",")
                        To_write = back_locks(back_locks.GetUpperBound(0))
                    End If
                ElseIf keyword = "IN_ROUTE_CH" Then
                    To_write = dic("R" & route_number & "in_rt_ch")
                ElseIf keyword = "OV_CH" Then
                    To_write = dic("R" & route_number & "ov_ch")
                ElseIf keyword = "ISOLATION_CH" Then
                    To_write = dic("R" & route_number & "iso_ch")
                ElseIf keyword = "IN_ROUTE_LC" Then
                    To_write = dic("R" & route_number & "in_rt_lc")
                ElseIf keyword = "OV_LC" Then
                    To_write = dic("R" & route_number & "ov_lc")
                ElseIf keyword = "IN_ROUTE_SIDING" Then
                    sidings = ""
                    ' The backlock and berthing lists are joined with a comma and searched
                    ' together, and each real track's GEO siding is kept unless it is "_". For
                    ' example, backlock T1 and berthing T2,T3, with T1siding=_, T2siding=Y and
                    ' T3siding=Z, give Y,Z. A siding shared by two tracks appears twice. When none
                    ' qualify, To_write stays empty and nothing is written.
                    For Each element In Split(dic("R" & route_number & "backlock_track") & "," & dic("R" & route_number & "berthing_track"), ",")
                        If element <> "" And element <> "_" Then
                            If dic(element & "siding") <> "_" Then
                                sidings = sidings & "," & dic(element & "siding")
                            End If
                        End If
                    Next element
                    If (sidings <> "") Then
                        sidings = Mid(sidings, 2)
                        To_write = sidings
                    End If

                ElseIf keyword = "OV_SIDING" Then
                    ov_sidings = ""
                    For Each element In Split(dic("R" & route_number & "ov_track"), ",")
                        If element <> "" And element <> "_" Then
                            If dic(element & "siding") <> "_" Then
                                ov_sidings = ov_sidings & "," & dic(element & "siding")
                            End If
                        End If
                    Next element
                    If (ov_sidings <> "") Then
                        ov_sidings = Mid(ov_sidings, 2)
                        To_write = ov_sidings
                    End If
                ElseIf keyword = "APP_LOCKING" Then

                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_HG" Then
                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_HHG" Then
                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_DG" Then

                ElseIf keyword = "ON_MOVEMENT" Then
                    To_write = dic("R" & route_number & "on_rd_on_mov")
                ElseIf keyword = "OPPOSITE_MOVEMENT" Then
                    To_write = dic("R" & route_number & "on_rd_opp_mov")
                ElseIf keyword = "ON_SIDE_SET_OR_CHECK" Then
                    To_write = dic("R" & route_number & "on_mov_set_or")
                ElseIf keyword = "ON_SIDE_SET_AND_CHECK" Then
                    To_write = dic("R" & route_number & "on_mov_set_and")
                ElseIf keyword = "OPPOSITE_SET_OR_CHECK" Then
                    To_write = dic("R" & route_number & "opp_mov_set_or")
                ElseIf keyword = "OPPOSITE_SET_AND_CHECK" Then
                    To_write = dic("R" & route_number & "opp_mov_set_and")
                ElseIf keyword = "INDIRECT_LOCK" Then
                    To_write = dic("R" & route_number & "indirect_lock")
                ElseIf keyword = "OVERLAP" Then
                    To_write = dic("R" & route_number & "_overlap_locks")

                End If

                ' The value goes to the route's row: with a template of A1:K3, route 1 lands on
                ' row 1 + 3 - 1 + 1 = 4. Empty and "_" values are skipped. The leading apostrophe
                ' makes Excel keep the text as typed, so values such as 1,2 or 01 are not read as
                ' numbers. When the cell already holds text from an earlier keyword of the same
                ' entry, the new value is joined after a comma.
                If (To_write <> "") And (To_write <> "_") Then
                    combined = TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value
                    If combined = "" Then
                        TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = "'" & To_write
                    Else
                        TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = "'" & TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value & "," & To_write
                    End If
                End If
                ' Clearing To_write after each keyword stops one keyword's value from being
                ' written again by a later keyword that sets nothing, such as a siding branch that
                ' finds no siding.
                To_write = ""


                ' Any locking keyword in the entry marks its column for the route-name filter,
                ' which runs after the entry's last keyword.
                If keyword = "ON_MOVEMENT" Or keyword = "OPPOSITE_MOVEMENT" Or keyword = "ON_SIDE_SET_OR_CHECK" Or keyword = "ON_SIDE_SET_AND_CHECK" Or keyword = "OPPOSITE_SET_OR_CHECK" Or keyword = "OPPOSITE_SET_AND_CHECK" Or keyword = "INDIRECT_LOCK" Or keyword = "OVERLAP" Then
                    lock_route_column = column_id
                End If

            Next keyword
            lock_routes = ""
            ' The filled cell is reduced to the tokens that are known route or overlap names. Both
            ' sides are wrapped in commas for whole-item matching, and the result follows the
            ' order of all_routes_with_ov, not the cell's. For example, a cell R3,X9,R1 with the
            ' list R1,R2,R3 becomes R1,R3. If no token matches, the cell keeps its full text. The
            ' rewritten value carries no leading apostrophe.
            If lock_route_column <> 0 Then
                For Each route In all_routes_with_ov
                    If InStr("," & TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value & ",", "," & route & ",") <> 0 Then
                        lock_routes = lock_routes & "," & route
                    End If
                Next route
            End If
            If Not (lock_routes = "") Then
                TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = Mid(lock_routes, 2)
            End If
            ' Both are reset per entry, so the filter runs only for entries that named a locking
            ' keyword.
            lock_route_column = 0
            lock_routes = ""
        Next x
        ' Resetting rule_column lets the next route, of any type, start again at column 1.
        rule_column = 0
    End Sub
    ''' <summary>
    ''' Fills one TOC row for a Calling-On route from CO_Rule, with the same keyword branches, write
    ''' step and locking filter as main. Only the rule list differs, so the same route fields land
    ''' in different columns when CO_Rule orders its entries differently.
    ''' </summary>
    Public Sub co()
        Dim x As String
        Dim keyword, term, element As String
        Dim berthing_track, combined, route, sidings, ov_sidings As String
        ' rule_column counts entries from 1 to map list position n to column n, and is reset at
        ' the end.
        For Each x In CO_Rule
            rule_column += 1
            ' Keywords are compared exactly as split. Split keeps spaces, so an entry written as
            ' ENTRY, EXIT yields " EXIT", which matches no branch and writes nothing.
            For Each keyword In Split(x, ",")
                column_id = rule_column
                If keyword = "SERIAL_NUMBER" Then
                    To_write = route_number
                ElseIf keyword = "ENTRY" Then
                    To_write = dic("R" & route_number & "entry")
                ElseIf keyword = "EXIT" Then
                    To_write = dic("R" & route_number & "exit")
                ElseIf keyword = "SAME_POST_MAIN_NAME" Then
                    ' SAME_POST_MAIN_NAME writes the entry signal name, the same value as ENTRY.
                    To_write = dic("R" & route_number & "entry")
                ElseIf keyword = "ROUTE_NAME" Then
                    To_write = dic("R" & route_number & "name")
                ElseIf keyword = "OV_NAME" Then
                    To_write = dic("R" & route_number & "ovname")
                ElseIf keyword = "ROUTE_BUTTON" Then
                    To_write = dic("R" & route_number & "rt_button")

                ElseIf keyword = "IN_ROUTE_NORMAL_POINTS" Then
                    ' The result follows the order of the route's stored list, and a point named
                    ' by two of its terms appears twice.
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "in_rt_point")

                ElseIf keyword = "OV_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "ov_point")

                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "in_rt_iso_point")

                ElseIf keyword = "OV_ISO_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "ov_iso_point")

                ElseIf keyword = "BERTHING_TRACKS" Then
                    For Each berthing_track In Split(dic("R" & route_number & "berthing_track"), ",")
                        If InStr(berthing_track, "END") = 0 Then
                            tracks = tracks & "," & berthing_track
                        End If
                    Next berthing_track
                    To_write = Mid(tracks, 2)
                    tracks = ""
                ElseIf keyword = "BACKLOCK_TRACKS" Then
                    To_write = dic("R" & route_number & "backlock_track")
                ElseIf keyword = "OV_TRACKS" Then
                    To_write = dic("R" & route_number & "ov_track")
                ElseIf keyword = "IN_ROUTE_FOULING_TRACKS" Then
                    To_write = dic("R" & route_number & "in_rt_foul_track")
                ElseIf keyword = "OV_FOULING_TRACKS" Then
                    To_write = dic("R" & route_number & "ov_foul_track")
                ElseIf keyword = "REPLACEMENT_TRACK" Then
                    To_write = dic(dic("R" & route_number & "entry") & "_replacement_track")
                ElseIf keyword = "APPROACH_TRACK" Then

                ElseIf keyword = "LAST_BACKLOCK_TRACK" Then
                    back_locks = Split(dic("R" & route_number & "backlock_track"), ",")
                    To_write = back_locks(back_locks.GetUpperBound(0))
                ElseIf keyword = "IF_OVERLAP_LAST_BACKLOCK_TRACK" Then
                    Dim overlap_route As String
                    ' overlap_route is read straight from RTE column F rather than from dic. It
                    ' therefore depends on RTE listing routes in the same row order as E_CT.
                    overlap_route = RTE.Cells(route_number + 1, 6).value
                    If overlap_route <> "_" Then
                        back_locks = Split(dic("R" & route_number & "backlock_track"), ",")
                        To_write = back_locks(back_locks.GetUpperBound(0))
                    End If
                ElseIf keyword = "IN_ROUTE_CH" Then
                    To_write = dic("R" & route_number & "in_rt_ch")
                ElseIf keyword = "OV_CH" Then
                    To_write = dic("R" & route_number & "ov_ch")
                ElseIf keyword = "ISOLATION_CH" Then
                    To_write = dic("R" & route_number & "iso_ch")
                ElseIf keyword = "IN_ROUTE_LC" Then
                    To_write = dic("R" & route_number & "in_rt_lc")
                ElseIf keyword = "OV_LC" Then
                    To_write = dic("R" & route_number & "ov_lc")
                ElseIf keyword = "IN_ROUTE_SIDING" Then
                    sidings = ""
                    ' A track present in both the backlock and berthing lists is looked up twice,
                    ' and its siding is written twice.
                    For Each element In Split(dic("R" & route_number & "backlock_track") & "," & dic("R" & route_number & "berthing_track"), ",")
                        If element <> "" And element <> "_" Then
                            If dic(element & "siding") <> "_" Then
                                sidings = sidings & "," & dic(element & "siding")
                            End If
                        End If
                    Next element
                    If (sidings <> "") Then
                        sidings = Mid(sidings, 2)
                        To_write = sidings
                    End If

                ElseIf keyword = "OV_SIDING" Then
                    ov_sidings = ""
                    For Each element In Split(dic("R" & route_number & "ov_track"), ",")
                        If element <> "" And element <> "_" Then
                            If dic(element & "siding") <> "_" Then
                                ov_sidings = ov_sidings & "," & dic(element & "siding")
                            End If
                        End If
                    Next element
                    If (ov_sidings <> "") Then
                        ov_sidings = Mid(ov_sidings, 2)
                        To_write = ov_sidings
                    End If
                ElseIf keyword = "APP_LOCKING" Then

                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_HG" Then
                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_HHG" Then
                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_DG" Then

                ElseIf keyword = "ON_MOVEMENT" Then
                    To_write = dic("R" & route_number & "on_rd_on_mov")
                ElseIf keyword = "OPPOSITE_MOVEMENT" Then
                    To_write = dic("R" & route_number & "on_rd_opp_mov")
                ElseIf keyword = "ON_SIDE_SET_OR_CHECK" Then
                    To_write = dic("R" & route_number & "on_mov_set_or")
                ElseIf keyword = "ON_SIDE_SET_AND_CHECK" Then
                    To_write = dic("R" & route_number & "on_mov_set_and")
                ElseIf keyword = "OPPOSITE_SET_OR_CHECK" Then
                    To_write = dic("R" & route_number & "opp_mov_set_or")
                ElseIf keyword = "OPPOSITE_SET_AND_CHECK" Then
                    To_write = dic("R" & route_number & "opp_mov_set_and")
                ElseIf keyword = "INDIRECT_LOCK" Then
                    To_write = dic("R" & route_number & "indirect_lock")
                ElseIf keyword = "OVERLAP" Then
                    To_write = dic("R" & route_number & "_overlap_locks")

                End If
                ' Example with another template: for B2:K5 (first row 2, four rows), route 3 lands
                ' on row 2 + 4 - 1 + 3 = 8.
                If (To_write <> "") And (To_write <> "_") Then
                    combined = TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value
                    If combined = "" Then
                        TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = "'" & To_write
                    Else
                        TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = "'" & TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value & "," & To_write
                    End If
                End If
                To_write = ""


                ' This keyword list must stay in step with the branch names above. A locking
                ' keyword added only as a branch would be written but not filtered.
                If keyword = "ON_MOVEMENT" Or keyword = "OPPOSITE_MOVEMENT" Or keyword = "ON_SIDE_SET_OR_CHECK" Or keyword = "ON_SIDE_SET_AND_CHECK" Or keyword = "OPPOSITE_SET_OR_CHECK" Or keyword = "OPPOSITE_SET_AND_CHECK" Or keyword = "INDIRECT_LOCK" Or keyword = "OVERLAP" Then
                    lock_route_column = column_id
                End If

            Next keyword
            lock_routes = ""
            If lock_route_column <> 0 Then
                For Each route In all_routes_with_ov
                    ' The cell text is read back from the sheet, so it already contains everything
                    ' each keyword of the entry appended, including the leading text written
                    ' before any locking keyword.
                    If InStr("," & TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value & ",", "," & route & ",") <> 0 Then
                        lock_routes = lock_routes & "," & route
                    End If
                Next route
            End If
            If Not (lock_routes = "") Then
                TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = Mid(lock_routes, 2)
            End If
            lock_route_column = 0
            lock_routes = ""
        Next x
        rule_column = 0
    End Sub
    ''' <summary>
    ''' Fills one TOC row for a SHUNT route from SH_Rule, with the same keyword branches, write step
    ''' and locking filter as main and co. route_number and rule_column are shared fields, so only
    ''' the row and column formulas tie this output to the route.
    ''' </summary>
    Public Sub shunt()
        Dim x As String
        Dim keyword, term, element As String
        Dim berthing_track, combined, route, sidings, ov_sidings As String
        ' rule_column counts entries from 1 to map list position n to column n, and is reset at
        ' the end.
        For Each x In SH_Rule
            rule_column += 1
            For Each keyword In Split(x, ",")
                column_id = rule_column
                If keyword = "SERIAL_NUMBER" Then
                    To_write = route_number
                ElseIf keyword = "ENTRY" Then
                    To_write = dic("R" & route_number & "entry")
                ElseIf keyword = "EXIT" Then
                    To_write = dic("R" & route_number & "exit")
                ElseIf keyword = "SAME_POST_MAIN_NAME" Then
                    To_write = dic("R" & route_number & "entry")
                ElseIf keyword = "ROUTE_NAME" Then
                    To_write = dic("R" & route_number & "name")
                ElseIf keyword = "OV_NAME" Then
                    To_write = dic("R" & route_number & "ovname")
                ElseIf keyword = "ROUTE_BUTTON" Then
                    To_write = dic("R" & route_number & "rt_button")

                ElseIf keyword = "IN_ROUTE_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "in_rt_point")

                ElseIf keyword = "OV_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "ov_point")

                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "in_rt_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "IN_ROUTE_ISO_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "in_rt_iso_point")

                ElseIf keyword = "OV_ISO_NORMAL_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_REVERSE_POINTS" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & point_number
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_NORMAL_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_nor") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_REVERSE_POINTS_POSITION" Then
                    For Each term In Split(dic("R" & route_number & "ov_iso_point"), ",")
                        If term <> "" And term <> "_" Then
                            point_number = dic(term & "_pt")
                            If dic(point_number & "_rev") = term Then
                                points_ = points_ & "," & term
                            End If
                        End If
                    Next term
                    To_write = Mid(points_, 2)
                    points_ = ""
                ElseIf keyword = "OV_ISO_NORMAL_REVERSE_POINTS" Then
                    To_write = dic("R" & route_number & "ov_iso_point")

                ElseIf keyword = "BERTHING_TRACKS" Then
                    For Each berthing_track In Split(dic("R" & route_number & "berthing_track"), ",")
                        ' The END test is a substring search, so a track named END by itself is
                        ' dropped as well.
                        If InStr(berthing_track, "END") = 0 Then
                            tracks = tracks & "," & berthing_track
                        End If
                    Next berthing_track
                    To_write = Mid(tracks, 2)
                    tracks = ""
                ElseIf keyword = "BACKLOCK_TRACKS" Then
                    To_write = dic("R" & route_number & "backlock_track")
                ElseIf keyword = "OV_TRACKS" Then
                    To_write = dic("R" & route_number & "ov_track")
                ElseIf keyword = "IN_ROUTE_FOULING_TRACKS" Then
                    To_write = dic("R" & route_number & "in_rt_foul_track")
                ElseIf keyword = "OV_FOULING_TRACKS" Then
                    To_write = dic("R" & route_number & "ov_foul_track")
                ElseIf keyword = "REPLACEMENT_TRACK" Then
                    ' The entry signal name is itself read from dic first. A route whose entry
                    ' signal is absent from SIG column B raises KeyNotFoundException.
                    To_write = dic(dic("R" & route_number & "entry") & "_replacement_track")
                ElseIf keyword = "APPROACH_TRACK" Then

                ElseIf keyword = "LAST_BACKLOCK_TRACK" Then
                    back_locks = Split(dic("R" & route_number & "backlock_track"), ",")
                    To_write = back_locks(back_locks.GetUpperBound(0))
                ElseIf keyword = "IF_OVERLAP_LAST_BACKLOCK_TRACK" Then
                    Dim overlap_route As String
                    overlap_route = RTE.Cells(route_number + 1, 6).value
                    If overlap_route <> "_" Then
                        back_locks = Split(dic("R" & route_number & "backlock_track"), ",")
                        To_write = back_locks(back_locks.GetUpperBound(0))
                    End If
                ElseIf keyword = "IN_ROUTE_CH" Then
                    To_write = dic("R" & route_number & "in_rt_ch")
                ElseIf keyword = "OV_CH" Then
                    To_write = dic("R" & route_number & "ov_ch")
                ElseIf keyword = "ISOLATION_CH" Then
                    To_write = dic("R" & route_number & "iso_ch")
                ElseIf keyword = "IN_ROUTE_LC" Then
                    To_write = dic("R" & route_number & "in_rt_lc")
                ElseIf keyword = "OV_LC" Then
                    To_write = dic("R" & route_number & "ov_lc")
                ElseIf keyword = "IN_ROUTE_SIDING" Then
                    sidings = ""
                    For Each element In Split(dic("R" & route_number & "backlock_track") & "," & dic("R" & route_number & "berthing_track"), ",")
                        If element <> "" And element <> "_" Then
                            ' The siding is read twice per track. A track not listed in GEO column
                            ' B raises KeyNotFoundException.
                            If dic(element & "siding") <> "_" Then
                                sidings = sidings & "," & dic(element & "siding")
                            End If
                        End If
                    Next element
                    If (sidings <> "") Then
                        sidings = Mid(sidings, 2)
                        To_write = sidings
                    End If

                ElseIf keyword = "OV_SIDING" Then
                    ov_sidings = ""
                    For Each element In Split(dic("R" & route_number & "ov_track"), ",")
                        If element <> "" And element <> "_" Then
                            If dic(element & "siding") <> "_" Then
                                ov_sidings = ov_sidings & "," & dic(element & "siding")
                            End If
                        End If
                    Next element
                    If (ov_sidings <> "") Then
                        ov_sidings = Mid(ov_sidings, 2)
                        To_write = ov_sidings
                    End If
                ElseIf keyword = "APP_LOCKING" Then

                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_HG" Then
                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_HHG" Then
                ElseIf keyword = "AHEAD_SIGNAL_ASPECT_FOR_DG" Then

                ElseIf keyword = "ON_MOVEMENT" Then
                    To_write = dic("R" & route_number & "on_rd_on_mov")
                ElseIf keyword = "OPPOSITE_MOVEMENT" Then
                    To_write = dic("R" & route_number & "on_rd_opp_mov")
                ElseIf keyword = "ON_SIDE_SET_OR_CHECK" Then
                    To_write = dic("R" & route_number & "on_mov_set_or")
                ElseIf keyword = "ON_SIDE_SET_AND_CHECK" Then
                    To_write = dic("R" & route_number & "on_mov_set_and")
                ElseIf keyword = "OPPOSITE_SET_OR_CHECK" Then
                    To_write = dic("R" & route_number & "opp_mov_set_or")
                ElseIf keyword = "OPPOSITE_SET_AND_CHECK" Then
                    To_write = dic("R" & route_number & "opp_mov_set_and")
                ElseIf keyword = "INDIRECT_LOCK" Then
                    To_write = dic("R" & route_number & "indirect_lock")
                ElseIf keyword = "OVERLAP" Then
                    To_write = dic("R" & route_number & "_overlap_locks")

                End If
                If (To_write <> "") And (To_write <> "_") Then
                    ' combined holds the cell's current text, and only its emptiness is tested
                    ' before deciding between a fresh write and a comma join.
                    combined = TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value
                    If combined = "" Then
                        TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = "'" & To_write
                    Else
                        TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = "'" & TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value & "," & To_write
                    End If
                End If
                To_write = ""


                If keyword = "ON_MOVEMENT" Or keyword = "OPPOSITE_MOVEMENT" Or keyword = "ON_SIDE_SET_OR_CHECK" Or keyword = "ON_SIDE_SET_AND_CHECK" Or keyword = "OPPOSITE_SET_OR_CHECK" Or keyword = "OPPOSITE_SET_AND_CHECK" Or keyword = "INDIRECT_LOCK" Or keyword = "OVERLAP" Then
                    lock_route_column = column_id
                End If

            Next keyword
            lock_routes = ""
            If lock_route_column <> 0 Then
                For Each route In all_routes_with_ov
                    If InStr("," & TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value & ",", "," & route & ",") <> 0 Then
                        lock_routes = lock_routes & "," & route
                    End If
                Next route
            End If
            If Not (lock_routes = "") Then
                TOC.Cells(rng.Row + rng.Rows.Count - 1 + route_number, column_id).value = Mid(lock_routes, 2)
            End If
            lock_route_column = 0
            lock_routes = ""
        Next x
        ' Reset here, as in main and co, so the next route starts at column 1.
        rule_column = 0
    End Sub
    ''' <summary>
    ''' Saves only the TOC workbook, then closes both without saving, so the input workbook on disk
    ''' keeps its contents. It quits APP, then ends an EXCEL process started between datestart and
    ''' dateend. dic, dic1 and all_routes are emptied last.
    ''' </summary>
    Public Sub Close_excel()
        workbook1.Save()
        workbook.Close(False)
        workbook1.Close(False)
        APP.Quit()
        Dim EXCELProcess() As System.Diagnostics.Process = System.Diagnostics.Process.GetProcessesByName("EXCEL")
        Dim procs As System.Diagnostics.Process
        For Each procs In EXCELProcess
            ' The process is chosen by start time, within this object's creation of APP. The
            ' first one found in that window is ended, and the loop stops there.
            If procs.StartTime >= datestart And procs.StartTime <= dateend Then
                procs.Kill()
                Exit For
            End If
        Next procs
        ' Emptying dic lets a later Read_Input on this object add the same keys again without Add
        ' raising.
        dic.Clear()
        dic1.Clear()
        all_routes.Clear()
    End Sub
End Class
