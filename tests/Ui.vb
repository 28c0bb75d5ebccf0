Imports System.Reflection
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program as a user does: its forms live on one thread with a message loop, the tests
''' click there, and a timer answers each modal dialog in turn and records what it says. The
''' tests work in a folder of their own, where the program writes its E_CT files.
''' </summary>
Public Module Ui
    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "atoc-tests-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly Answers As New Queue(Of Object)
    Private ReadOnly Said As New List(Of String)
    Private ReadOnly Answered As New List(Of Form)
    Private Marshal As Control

    Private Sub Start()
        Directory.CreateDirectory(Folder)
        ' The simulation screen loads its art under these names, as the README's start command lays them.
        Dim here = AppDomain.CurrentDomain.BaseDirectory
        File.Copy(Path.Combine(here, "103002.png"), Path.Combine(Folder, "C:\TSTS\TCS DesignStudio\16BlackSymbols\103002.png"))
        File.Copy(Path.Combine(here, "105002.png"), Path.Combine(Folder, "C:\TSTS\TCS DesignStudio\16BlackSymbols\105002.png"))
        File.Copy(Path.Combine(here, "12qw3.png"), Path.Combine(Folder, "D:\12qw3.png"))
        Environment.CurrentDirectory = Folder
        Dim ready As New ManualResetEvent(False)
        Dim thread As New Thread(Sub()
                                     Marshal = New Control()
                                     Marshal.CreateControl()
                                     Dim handle = Marshal.Handle
                                     Dim timer As New System.Windows.Forms.Timer With {.Interval = 100}
                                     AddHandler timer.Tick, AddressOf Answer
                                     timer.Start()
                                     ready.Set()
                                     Application.Run()
                                 End Sub)
        thread.SetApartmentState(ApartmentState.STA)
        thread.IsBackground = True
        thread.Start()
        ready.WaitOne()
    End Sub

    ''' <summary>
    ''' Runs action on the forms' thread. The dialogs it opens get answers in turn (a DialogResult,
    ''' or a text typed into the dialog's box and accepted), OK once they run out; returns what they said.
    ''' </summary>
    Public Function Run(action As Action, ParamArray answers() As Object) As List(Of String)
        Dim failure As Exception = Nothing
        If Marshal Is Nothing Then Start()
        Said.Clear()
        Ui.Answers.Clear()
        For Each a In answers
            Ui.Answers.Enqueue(a)
        Next
        Marshal.Invoke(Sub()
                           Try
                               action()
                           Catch ex As Exception
                               failure = ex
                           End Try
                       End Sub)
        If failure IsNot Nothing Then Throw New Exception(failure.Message, failure)
        Return New List(Of String)(Said)
    End Function

    ''' <summary>The program's main window, its default instance on the forms' thread, shown.</summary>
    Public Function Main() As A_TOC.Main_form
        A_TOC.My.MyProject.Forms.Main_form.Show()
        Return A_TOC.My.MyProject.Forms.Main_form
    End Function

    Private Sub Answer(sender As Object, e As EventArgs)
        For Each f In Application.OpenForms.Cast(Of Form)().ToList()
            If f.Modal AndAlso f.Visible AndAlso Not Answered.Contains(f) Then
                Answered.Add(f)
                ' Mono's message box keeps its text in a private field; other dialogs say their title.
                Dim text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
                Said.Add(If(text Is Nothing, f.Text, CStr(text.GetValue(f))))
                Dim reply = If(Answers.Count > 0, Answers.Dequeue(), DialogResult.OK)
                ' An action runs while the dialog is open, then the dialog is answered OK.
                If TypeOf reply Is Action Then
                    CType(reply, Action)()
                    reply = DialogResult.OK
                End If
                If TypeOf reply Is String Then
                    ' An input box's text box, or a file dialog's file name box.
                    Boxes(f).First(Function(c) TypeOf c Is TextBox OrElse (c.GetType() Is GetType(ComboBox) AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)).Text = CStr(reply)
                    If f.AcceptButton Is Nothing Then f.AcceptButton = Boxes(f, GetType(Button)).First(Function(c) c.Text.Replace("&", "") = "Open")
                    f.AcceptButton.PerformClick()
                Else
                    f.DialogResult = CType(reply, DialogResult)
                End If
            End If
        Next
    End Sub

    Private Iterator Function Boxes(parent As Control, ParamArray kinds() As Type) As IEnumerable(Of Control)
        If kinds.Length = 0 Then kinds = {GetType(TextBox), GetType(ComboBox)}
        For Each c As Control In parent.Controls
            If kinds.Any(Function(k) k.IsInstanceOfType(c)) Then Yield c
            For Each inner In Boxes(c, kinds)
                Yield inner
            Next
        Next
    End Function

    ''' <summary>Writes the station of station.txt as an input workbook, after change edits it.</summary>
    Public Function Station(Optional change As Action(Of XLWorkbook) = Nothing) As String
        Dim book As New XLWorkbook()
        Dim sheet As IXLWorksheet = Nothing
        Dim row = 0
        For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "station.txt"))
            If line.StartsWith("## ") Then
                sheet = book.AddWorksheet(line.Substring(3))
                row = 0
            ElseIf sheet IsNot Nothing Then
                row += 1
                Dim cells = line.Split(ControlChars.Tab)
                For c = 0 To cells.Length - 1
                    Dim number As Double
                    If Double.TryParse(cells(c), number) Then
                        sheet.Cell(row, c + 1).Value = number
                    ElseIf cells(c) <> "" Then
                        sheet.Cell(row, c + 1).Value = cells(c)
                    End If
                Next
            End If
        Next
        If change IsNot Nothing Then change(book)
        Dim saved = Path.Combine(Folder, "station-" & Guid.NewGuid().ToString("N") & ".xlsx")
        book.SaveAs(saved)
        Return saved
    End Function

    ''' <summary>Renames a track, position or route in every text cell of a station, as a whole name between , $ # and WHEN.</summary>
    Public Sub Rename(book As XLWorkbook, name As String, newName As String)
        For Each c In book.Worksheets.SelectMany(Function(w) w.CellsUsed()).Where(Function(t) t.DataType = XLDataType.Text)
            c.Value = Text.RegularExpressions.Regex.Replace(c.GetString(), "(?<=^|[,$#]|WHEN)" & name & "(?=$|[,$#]|WHEN)", newName)
        Next
    End Sub

    ''' <summary>Starts the user's own Excel: a process named EXCEL that sleeps a minute.</summary>
    Public Function UsersExcel() As Diagnostics.Process
        Dim excel = Path.Combine(Folder, "EXCEL")
        If Not File.Exists(excel) Then File.Copy("/bin/sleep", excel)
        Return Diagnostics.Process.Start(excel, "60")
    End Function

    ''' <summary>Makes the E_CT file of input with Button3, under the station name given; returns its path.</summary>
    Public Function PointsAndTracks(input As String, name As String, Optional ByRef said As List(Of String) = Nothing) As String
        said = Run(Sub()
                       Main().TextBox1.Text = input
                       Main().TextBox10.Text = name
                       Main().Button3.PerformClick()
                   End Sub)
        Return Path.Combine(Folder, "E_CT_" & name & ".xlsx")
    End Function

    ''' <summary>Fills the lock columns of the E_CT file with Button6; returns what was said.</summary>
    Public Function Locking(input As String, file As String) As List(Of String)
        Return Run(Sub()
                       Main().TextBox1.Text = input
                       Main().TextBox4.Text = file
                       Main().Button6.PerformClick()
                   End Sub)
    End Function

    ''' <summary>The text of one cell of a workbook the program wrote.</summary>
    Public Function Cell(file As String, sheet As String, address As String) As String
        Using book As New XLWorkbook(file)
            Return book.Worksheet(sheet).Cell(address).GetFormattedString()
        End Using
    End Function
End Module
