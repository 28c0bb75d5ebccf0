' Edits the route table on the E_CT sheet, where each route row keeps its point positions and
' tracks as comma-separated cells. Open_list opens two workbooks in one Excel instance: the input
' workbook, with sheets PT and GEO, and the E_CT workbook. It fills the route list and builds a
' lookup dictionary, and choosing a route then fills the other list boxes from that route's row.
' Each add, remove or clear button changes a list box and rewrites the matching E_CT cell at once,
' so list and cell stay in step, with "_" standing for an empty list. Only the E_CT workbook is
' ever saved, and closing the form shuts Excel down.
Imports Microsoft.Office.Interop.Excel

Public Class Isolation_point_form


    ''' <summary>
    ''' Index of the route chosen in ListBox1; that route's E_CT row is this value plus 4.
    ''' </summary>
    Private x As Integer
    ''' <summary>
    ''' E_CT column that Button1_Click (8 or 9) and Button8_Click (13 or 14) write to, set from the
    ''' radio buttons just before each write.
    ''' </summary>
    Private column As Integer
    Private point_to_add As String

    Private workbook1, workbook As Microsoft.Office.Interop.Excel.Workbook
    Private E_CT, PT, GEO As Microsoft.Office.Interop.Excel.Worksheet
    ''' <summary>
    ''' Last used row of each sheet, found by jumping up from the bottom of column 1, so rows after
    ''' the last filled column-1 cell are never read.
    ''' </summary>
    Private E_CT_LastRow, PT_LastRow, GEO_LastRow As Integer
    Private APP As Microsoft.Office.Interop.Excel.Application
    Private datestart, dateend As Date
    ''' <summary>
    ''' temp builds a leading-comma join of list items. It starts as Nothing, which concatenates as
    ''' empty, and every writer resets it to "" after use so the next join does not carry old
    ''' entries.
    ''' </summary>
    Private points_, temp As String
    ''' <summary>
    ''' Track names from GEO column 2, leaving out any that contain END; ListBox8 offers those not
    ''' already on the chosen route.
    ''' </summary>
    Dim all_tracks As New List(Of String)
    ''' <summary>
    ''' Holds three kinds of keys: "R1", "R2", ... for E_CT rows 4, 5, ..., mapped to the route name
    ''' in column 5; each PT position name from columns 6 and 7, mapped to its point name in column
    ''' 2; and a point name plus "nor" or "rev", mapped back to its normal or reverse position name.
    ''' </summary>
    Dim dic As New Dictionary(Of String, String)


    Public Sub Open_list()
        ' Both file paths must be set before any Excel work starts; otherwise the method returns
        ' without showing the form.
        If Main_form.TextBox1.Text = "" Then MessageBox.Show("Please Select Input File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        If Main_form.TextBox4.Text = "" Then MessageBox.Show("Please Select E_CT File", "No File", MessageBoxButtons.OK, MessageBoxIcon.Warning) : Exit Sub
        ' close_excel uses these times to pick out the Excel process started here.
        datestart = Date.Now()
        APP = New Microsoft.Office.Interop.Excel.Application
        dateend = Date.Now()
        ' With alerts off, the later Close and Save calls run without Excel prompts.
        APP.DisplayAlerts = False
        workbook = APP.Workbooks.Open(Main_form.TextBox1.Text)
        workbook1 = APP.Workbooks.Open(Main_form.TextBox4.Text)
        E_CT = workbook1.Worksheets("E_CT")
        PT = workbook.Worksheets("PT")
        GEO = workbook.Worksheets("GEO")
        E_CT_LastRow = E_CT.Cells(E_CT.Rows.Count, 1).End(XlDirection.xlUp).Row
        PT_LastRow = PT.Cells(PT.Rows.Count, 1).End(XlDirection.xlUp).Row
        GEO_LastRow = GEO.Cells(GEO.Rows.Count, 1).End(XlDirection.xlUp).Row

        ' ListBox1 gets one entry per E_CT row from row 4 on, in row order, which is why every
        ' handler reaches the chosen route's row as SelectedIndex + 4.
        For i = 4 To E_CT_LastRow
            ListBox1.Items.Add(E_CT.Cells(i, 5).value)
            dic.Add("R" & i - 3, E_CT.Cells(i, 5).value)
        Next
        For i = 2 To GEO_LastRow
            If InStr(GEO.Cells(i, 2).value, "END") = 0 Then
                all_tracks.Add(GEO.Cells(i, 2).value)
            End If
        Next
        ' Dictionary.Add throws on a repeated key, so each position name must be unique across PT
        ' and must not clash with another key. Example: a row with point P1, normal P1N and
        ' reverse P1R adds P1N→P1, P1R→P1, P1nor→P1N and P1rev→P1R.
        For i = 2 To PT_LastRow
            dic.Add(PT.Cells(i, 6).value, PT.Cells(i, 2).value)
            dic.Add(PT.Cells(i, 7).value, PT.Cells(i, 2).value)
            dic.Add(PT.Cells(i, 2).value & "nor", PT.Cells(i, 6).value)
            dic.Add(PT.Cells(i, 2).value & "rev", PT.Cells(i, 7).value)
        Next
        Me.MinimizeBox = False
        Me.MaximizeBox = False
        Me.Show()

    End Sub
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox1.SelectedIndexChanged
        Dim route_positions As String, positions() As String

        ' Index 0 is row 4 and "R1"; index 2 is row 6.
        x = ListBox1.SelectedIndex
        ListBox3.Items.Clear()

        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
        ListBox6.SelectedItem = Nothing
        ListBox4.SelectedItem = Nothing
        ListBox5.SelectedItem = Nothing
        ListBox4.Items.Clear()
        ' points_ collects the points this route already uses, found by mapping every position in
        ' columns 6 to 8 back to its point through dic.
        points_ = ""

        For i = 2 To PT_LastRow
            ' Padding with commas lets Split yield each name alone. Empty pieces and the "_"
            ' placeholder are skipped, and dic.Item throws if a position is not found in PT.
            route_positions = "," & E_CT.Cells(x + 4, 6).value & "," & E_CT.Cells(x + 4, 7).value & "," & E_CT.Cells(x + 4, 8).value & ","

            positions = Split(route_positions, ",")
            For Each a In positions
                If (a <> "") And (a <> "_") Then
                    points_ = points_ & "," & dic.Item(a)

                End If
            Next a
            ' A PT point is offered in ListBox4 only if the route does not already use it.
            ' Wrapping both sides in commas makes this a whole-name match, so P1 is not found
            ' inside ",P10,".
            If InStr(points_ & ",", "," & PT.Cells(i, 2).value & ",") = 0 Then

                ListBox4.Items.Add(PT.Cells(i, 2).value)
            End If
        Next i



        ListBox6.Items.Clear()
        ' ListBox6 mirrors column 8 (in-route positions) and ListBox2 mirrors column 9 (overlap
        ' positions); the button handlers edit these lists and their cells together.
        Dim routes_in As String() = Split(E_CT.Cells(ListBox1.SelectedIndex + 4, 8).value, ",")
        For Each w In routes_in
            ListBox6.Items.Add(w)
        Next w


        ListBox2.Items.Clear()
        Dim routes_over As String() = Split(E_CT.Cells(ListBox1.SelectedIndex + 4, 9).value, ",")
        For Each w In routes_over
            ListBox2.Items.Add(w)
        Next w

        Dim route_tracks, track As String
        ' Tracks named in columns 10 to 12 count as already on the route; ListBox8 gets every
        ' other track, using the same whole-name comma test.
        route_tracks = "," & E_CT.Cells(ListBox1.SelectedIndex + 4, 10).value & "," & E_CT.Cells(ListBox1.SelectedIndex + 4, 11).value & "," & E_CT.Cells(ListBox1.SelectedIndex + 4, 12).value & ","

        ListBox8.Items.Clear()
        For Each track In all_tracks
            If InStr(route_tracks, "," & track & ",") = 0 Then
                ListBox8.Items.Add(track)
            End If
        Next

        ListBox7.Items.Clear()
        ' ListBox7 mirrors column 13 and ListBox3 mirrors column 14; these are the track lists
        ' that Button8 adds to and Button6 and Button7 remove from.
        Dim routes_in_fouling As String() = Split(E_CT.Cells(ListBox1.SelectedIndex + 4, 13).value, ",")
        For Each w In routes_in_fouling
            ListBox7.Items.Add(w)
        Next w

        ListBox3.Items.Clear()
        Dim routes_over_fouling As String() = Split(E_CT.Cells(ListBox1.SelectedIndex + 4, 14).value, ",")
        For Each w In routes_over_fouling
            ListBox3.Items.Add(w)
        Next w

        ListBox5.Items.Clear()
        ' Rebuilding the direction list clears its selection, so a point and a direction have to
        ' be picked again before Button1 is enabled.
        ListBox5.Items.Add("NORMAL")
        ListBox5.Items.Add("REVERSE")


    End Sub

    Private Sub ListBox4_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox4.SelectedIndexChanged
        ' Button1 needs a point, a direction and one of the two target radio buttons. The same
        ' test runs from each control it depends on, so it passes whichever of them is set last.
        If ((ListBox4.SelectedIndex >= 0) And (ListBox5.SelectedIndex >= 0) And (RadioButton1.Checked = True Or RadioButton2.Checked = True)) Then Button1.Enabled = True
    End Sub


    Private Sub ListBox6_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox6.SelectedIndexChanged
        If ListBox6.SelectedIndex >= 0 Then
            Button2.Enabled = True
            Button3.Enabled = True
        End If
    End Sub

    Private Sub ListBox5_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox5.SelectedIndexChanged
        If ((ListBox4.SelectedIndex >= 0) And (ListBox5.SelectedIndex >= 0) And (RadioButton1.Checked = True Or RadioButton2.Checked = True)) Then Button1.Enabled = True
    End Sub


    Private Sub Isolation_point_form_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Any answer but Yes cancels the close and leaves Excel and the workbooks open.
        If MessageBox.Show(" DO YOU WANT TO QUIT?", "ARE YOU SURE?", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) <> System.Windows.Forms.DialogResult.Yes Then
            e.Cancel = True
        Else
            ' Only the E_CT workbook is offered for saving; once the quit is confirmed, Excel is
            ' shut down whether or not it was saved.
            If workbook1.Saved = False Then
                If MessageBox.Show("Do You Want to Save Changes?", "Not Saved", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = System.Windows.Forms.DialogResult.Yes Then workbook1.Save()
            End If
            close_excel()

        End If

    End Sub
    ''' <summary>
    ''' Quit alone can leave EXCEL.EXE running. The process started while Open_list created APP is
    ''' taken to be the one this form opened, and only the first match is killed.
    ''' </summary>
    Public Sub close_excel()

        workbook.Close()
        workbook1.Close()
        APP.Quit()

        ' If no EXCEL process started inside the recorded window, the loop ends without killing
        ' anything and only Quit remains.
        Dim p() As Process = Process.GetProcessesByName("EXCEL")
        For Each ps As Process In p
            If ps.StartTime >= datestart And ps.StartTime <= dateend Then
                ps.Kill()
                Exit For
            End If
        Next
    End Sub

    Private Sub Isolation_point_form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Button1.Enabled = False
        Button2.Enabled = False
        Button3.Enabled = False
        Button4.Enabled = False
        Button6.Enabled = False
        Button7.Enabled = False
        Button8.Enabled = False
        ' With the first radio button of each pair checked, a target column is already chosen
        ' before the first add.
        RadioButton1.Checked = True
        RadioButton3.Checked = True


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim item1, item3 As Object


        If (RadioButton1.Checked = False) And (RadioButton2.Checked = False) Then
            MessageBox.Show("Please Select IN_ROUTE or OVERLAP", "Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        Else
            ' A list that holds only the "_" placeholder is emptied, along with its cell, before
            ' the first real entry goes in, so the cell ends up as "A" rather than "_,A".
            If (ListBox6.Items.Count <> 0) And (RadioButton1.Checked = True) Then
                If ListBox6.Items(0).ToString() = "_" Then
                    ListBox6.Items.Clear()
                    E_CT.Cells((ListBox1.SelectedIndex + 4), 8).value = ("")


                End If
            End If
            If (ListBox2.Items.Count <> 0) And (RadioButton2.Checked = True) Then
                If ListBox2.Items(0).ToString() = "_" Then
                    ListBox2.Items.Clear()
                    E_CT.Cells((ListBox1.SelectedIndex + 4), 9).value = ("")

                End If
            End If
            If RadioButton1.Checked = True Then
                column = 8
            ElseIf RadioButton2.Checked = True Then
                column = 9
            End If

            ' The point name plus "nor" or "rev" looks up the position name in dic; the route
            ' stores that position, not the point itself.
            If ListBox5.SelectedItem = "NORMAL" Then
                If RadioButton1.Checked = True Then
                    ListBox6.Items.Add(dic.Item(ListBox4.SelectedItem & "nor"))
                ElseIf RadioButton2.Checked = True Then
                    ListBox2.Items.Add(dic.Item(ListBox4.SelectedItem & "nor"))
                End If

                ' The cell is rewritten from the whole list: items A and B make temp ",A,B", and
                ' Mid(temp, 2) drops the leading comma to leave "A,B".
                If RadioButton1.Checked = True Then
                    For Each item1 In ListBox6.Items
                        temp = temp & "," & item1
                    Next item1
                ElseIf RadioButton2.Checked = True Then
                    For Each item1 In ListBox2.Items
                        temp = temp & "," & item1

                    Next item1
                End If
                E_CT.Cells((ListBox1.SelectedIndex + 4), column).value = (Mid(temp, 2))
                temp = ""
            ElseIf ListBox5.SelectedItem = "REVERSE" Then
                If RadioButton1.Checked = True Then
                    ListBox6.Items.Add(dic.Item(ListBox4.SelectedItem & "rev"))
                ElseIf RadioButton2.Checked = True Then
                    ListBox2.Items.Add(dic.Item(ListBox4.SelectedItem & "rev"))
                End If
                If RadioButton1.Checked = True Then
                    For Each item3 In ListBox6.Items
                        temp = temp & "," & item3

                    Next item3
                ElseIf RadioButton2.Checked = True Then
                    For Each item3 In ListBox2.Items
                        temp = temp & "," & item3

                    Next item3
                End If
                E_CT.Cells((ListBox1.SelectedIndex + 4), column).value = (Mid(temp, 2))
                temp = ""
            End If
            ' The placed point leaves the offer list until Button2 or Button3 returns it.
            ListBox4.Items.Remove(ListBox4.SelectedItem)
            Button1.Enabled = False
            If workbook1.Saved = False Then Button4.Enabled = True

        End If


    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click

        If ListBox6.SelectedIndex >= 0 Then
            ' The entry is cut out as a whole name between commas. For example, in "A,B,C",
            ' removing B gives "A,C", removing C gives "A,B", and removing A gives "B,C". A sole
            ' entry leaves the cell empty, so the count test below resets that cell.
            E_CT.Cells((ListBox1.SelectedIndex + 4), 8).value = Replace("," & E_CT.Cells((ListBox1.SelectedIndex + 4), 8).value & ",", "," & ListBox6.SelectedItem & ",", ",").Trim(","c)
            ' dic maps the removed position back to its point, which goes back to ListBox4. The
            ' placeholder has no dic entry, so it is tested first and never looked up.
            point_to_add = If(ListBox6.SelectedItem = "_", "_", dic.Item(ListBox6.SelectedItem))
            If point_to_add <> "_" Then ListBox4.Items.Add(point_to_add)
            ListBox6.Items.RemoveAt(ListBox6.SelectedIndex)
            If ListBox6.Items.Count = 0 Then
                ListBox6.Items.Add("_")
                E_CT.Cells((ListBox1.SelectedIndex + 4), 8).value = "_"
            End If
        End If

        ' ListBox2 is handled on its own, so if both lists hold a selection, one click removes an
        ' entry from each.
        If ListBox2.SelectedIndex >= 0 Then
            E_CT.Cells((ListBox1.SelectedIndex + 4), 9).value = Replace("," & E_CT.Cells((ListBox1.SelectedIndex + 4), 9).value & ",", "," & ListBox2.SelectedItem & ",", ",").Trim(","c)

            point_to_add = If(ListBox2.SelectedItem = "_", "_", dic.Item(ListBox2.SelectedItem))
            If point_to_add <> "_" Then ListBox4.Items.Add(point_to_add)
            ListBox2.Items.RemoveAt(ListBox2.SelectedIndex)
            If ListBox2.Items.Count = 0 Then
                ListBox2.Items.Add("_")
                E_CT.Cells((ListBox1.SelectedIndex + 4), 9).value = "_"
            End If
        End If
        ' Button4 is enabled only when Excel reports unsaved changes in the E_CT workbook.
        If workbook1.Saved = False Then Button4.Enabled = True
        Button2.Enabled = False
        Button3.Enabled = False
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim point_to_add As Object
        ' Any selected entry clears its whole list: every real position returns to ListBox4 as its
        ' point, and both the list and the cell become the "_" placeholder.
        If ListBox6.SelectedIndex >= 0 Then
            For Each point_to_add In ListBox6.Items
                If point_to_add = "_" Then Continue For
                point_to_add = dic.Item(point_to_add)
                ListBox4.Items.Add(point_to_add)
            Next
            ListBox6.Items.Clear()
            ListBox6.Items.Add("_")
            E_CT.Cells((ListBox1.SelectedIndex + 4), 8).value = "_"
        End If
        If ListBox2.SelectedIndex >= 0 Then
            For Each point_to_add In ListBox2.Items
                If point_to_add = "_" Then Continue For
                point_to_add = dic.Item(point_to_add)
                ListBox4.Items.Add(point_to_add)
            Next
            ListBox2.Items.Clear()
            ListBox2.Items.Add("_")
            E_CT.Cells((ListBox1.SelectedIndex + 4), 9).value = "_"
        End If
        Button2.Enabled = False
        Button3.Enabled = False
        If workbook1.Saved = False Then Button4.Enabled = True
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' Saves only the E_CT workbook; the input workbook with PT and GEO is never saved by this
        ' form.
        workbook1.Save()
        Button4.Enabled = False
    End Sub

    Private Sub ListBox2_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox2.SelectedIndexChanged
        If ListBox2.SelectedIndex >= 0 Then
            Button2.Enabled = True
            Button3.Enabled = True
        End If
    End Sub

    Private Sub ListBox8_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox8.SelectedIndexChanged
        ' Button8 needs a free track and one of the two track-target radio buttons; the radio
        ' handlers repeat this test.
        If ((ListBox8.SelectedIndex >= 0) And (RadioButton3.Checked = True Or RadioButton4.Checked = True)) Then Button8.Enabled = True
    End Sub


    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Dim item1, item2 As Object

        If (RadioButton3.Checked = False) And (RadioButton4.Checked = False) Then
            MessageBox.Show("Please Select IN_ROUTE or OVERLAP", "Missing", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        Else

            ' As in Button1_Click, a lone "_" placeholder and its cell are cleared before the
            ' first real track goes in.
            If (ListBox7.Items.Count <> 0) And (RadioButton3.Checked = True) Then
                If ListBox7.Items(0).ToString() = "_" Then
                    ListBox7.Items.Clear()
                    E_CT.Cells((ListBox1.SelectedIndex + 4), 13).value = ("")

                End If
            End If
            If (ListBox3.Items.Count <> 0) And (RadioButton4.Checked = True) Then
                If ListBox3.Items(0).ToString() = "_" Then
                    ListBox3.Items.Clear()
                    E_CT.Cells((ListBox1.SelectedIndex + 4), 14).value = ("")

                End If
            End If
            If RadioButton3.Checked = True Then
                column = 13
                ' Track names are stored as they are; unlike Button1_Click, no dictionary lookup
                ' is involved.
                ListBox7.Items.Add(ListBox8.SelectedItem)
                For Each item1 In ListBox7.Items
                    temp = temp & "," & item1
                Next
            ElseIf RadioButton4.Checked = True Then
                column = 14
                ListBox3.Items.Add(ListBox8.SelectedItem)
                For Each item2 In ListBox3.Items
                    temp = temp & "," & item2
                Next
            End If
            ' Same join as Button1_Click: items T1 and T2 give ",T1,T2", written as "T1,T2".
            E_CT.Cells((ListBox1.SelectedIndex + 4), column).value = (Mid(temp, 2))
            temp = ""

            Button8.Enabled = False
            ' The added track leaves ListBox8 so it is not offered twice; Button6 and Button7 put
            ' it back.
            ListBox8.Items.Remove(ListBox8.SelectedItem)
            If workbook1.Saved = False Then Button4.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Uses the same whole-name removal as Button2_Click. A "_" placeholder is not returned to the
    ''' available tracks.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click

        If ListBox7.SelectedIndex >= 0 Then
            E_CT.Cells((ListBox1.SelectedIndex + 4), 13).value = Replace("," & E_CT.Cells((ListBox1.SelectedIndex + 4), 13).value & ",", "," & ListBox7.SelectedItem & ",", ",").Trim(","c)
            If ListBox7.SelectedItem <> "_" Then
                ListBox8.Items.Add(ListBox7.SelectedItem)
            End If
            ListBox7.Items.RemoveAt(ListBox7.SelectedIndex)
            If ListBox7.Items.Count = 0 Then
                ListBox7.Items.Add("_")
                E_CT.Cells((ListBox1.SelectedIndex + 4), 13).value = "_"
            End If
        End If

        If ListBox3.SelectedIndex >= 0 Then
            E_CT.Cells((ListBox1.SelectedIndex + 4), 14).value = Replace("," & E_CT.Cells((ListBox1.SelectedIndex + 4), 14).value & ",", "," & ListBox3.SelectedItem & ",", ",").Trim(","c)
            If ListBox3.SelectedItem <> "_" Then
                ListBox8.Items.Add(ListBox3.SelectedItem)
            End If
            ListBox3.Items.RemoveAt(ListBox3.SelectedIndex)
            If ListBox3.Items.Count = 0 Then
                ListBox3.Items.Add("_")
                E_CT.Cells((ListBox1.SelectedIndex + 4), 14).value = "_"
            End If
        End If
        If workbook1.Saved = False Then Button4.Enabled = True
        Button6.Enabled = False
        Button7.Enabled = False
    End Sub


    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Dim item1, item2 As Object

        ' Every track except the placeholder goes back to ListBox8, then the list and the
        ' column-13 cell become "_"; the column-14 block below does the same for ListBox3.
        If ListBox7.SelectedIndex >= 0 Then
            For Each item1 In ListBox7.Items
                If item1 <> "_" Then ListBox8.Items.Add(item1)
            Next
            ListBox7.Items.Clear()
            ListBox7.Items.Add("_")
            E_CT.Cells((ListBox1.SelectedIndex + 4), 13).value = "_"
        End If
        If ListBox3.SelectedIndex >= 0 Then
            For Each item2 In ListBox3.Items
                If item2 <> "_" Then ListBox8.Items.Add(item2)
            Next
            ListBox3.Items.Clear()
            ListBox3.Items.Add("_")
            E_CT.Cells((ListBox1.SelectedIndex + 4), 14).value = "_"
        End If
        Button6.Enabled = False
        Button7.Enabled = False
        If workbook1.Saved = False Then Button4.Enabled = True
    End Sub


    Private Sub ListBox7_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox7.SelectedIndexChanged
        If ListBox7.SelectedIndex >= 0 Then
            Button6.Enabled = True
            Button7.Enabled = True
        End If
    End Sub

    Private Sub ListBox3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ListBox3.SelectedIndexChanged
        If ListBox3.SelectedIndex >= 0 Then
            Button6.Enabled = True
            Button7.Enabled = True
        End If
    End Sub


    ''' <summary>
    ''' Switching the target can complete Button1's requirements, so the same enable test runs here.
    ''' </summary>
    Private Sub RadioButton1_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton1.CheckedChanged
        If ((ListBox4.SelectedIndex >= 0) And (ListBox5.SelectedIndex >= 0) And (RadioButton1.Checked = True Or RadioButton2.Checked = True)) Then Button1.Enabled = True
    End Sub

    Private Sub RadioButton2_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton2.CheckedChanged
        If ((ListBox4.SelectedIndex >= 0) And (ListBox5.SelectedIndex >= 0) And (RadioButton1.Checked = True Or RadioButton2.Checked = True)) Then Button1.Enabled = True
    End Sub

    Private Sub RadioButton3_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton3.CheckedChanged
        ' Switching the track target repeats the Button8 enable test from
        ' ListBox8_SelectedIndexChanged.
        If ((ListBox8.SelectedIndex >= 0) And (RadioButton3.Checked = True Or RadioButton4.Checked = True)) Then Button8.Enabled = True
    End Sub

    Private Sub RadioButton4_CheckedChanged(sender As Object, e As EventArgs) Handles RadioButton4.CheckedChanged
        If ((ListBox8.SelectedIndex >= 0) And (RadioButton3.Checked = True Or RadioButton4.Checked = True)) Then Button8.Enabled = True
    End Sub
End Class
