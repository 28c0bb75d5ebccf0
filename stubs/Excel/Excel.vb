' Stand-in for Microsoft Excel, a host program these machines lack. It offers only the members
' that ATOC calls, and keeps the cells in ClosedXML workbooks, which read and write the .xlsx files.

Public Enum XlDirection
    xlUp = -4162
End Enum

Public Enum XlLineStyle
    xlContinuous = 1
End Enum

Public Enum XlPasteType
    xlPasteColumnWidths = 8
    xlPasteAllUsingSourceTheme = 13
End Enum

Public Enum Constants
    xlCenter = -4108
End Enum

Public Class Application
    ''' <summary>
    ''' Nothing here reads this flag, so it shows or hides no prompt, unlike Excel, where it decides
    ''' whether alerts such as the save prompt appear.
    ''' </summary>
    Public Property DisplayAlerts As Boolean = True
    Public Property Visible As Boolean
    Public ReadOnly Property Workbooks As Workbooks
    Friend ActiveWorkbook As Workbook
    Friend Selection As Range
    Friend Copied As Range

    Public Sub New()
        Workbooks = New Workbooks(Me)
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return Me
        End Get
    End Property

    Public ReadOnly Property ActiveWindow As Window
        Get
            Return New Window(Me)
        End Get
    End Property

    ''' <summary>Asks the user for a range address and returns that range of the active sheet.</summary>
    Public Function InputBox(Prompt As String, Optional Title As Object = Nothing, Optional [Type] As Object = Nothing) As Object
        ' Type is ignored and the answer is always taken as an address on the active sheet,
        ' whereas Excel returns a number, text or other value as Type asks.
        Return ActiveWorkbook.ActiveSheet.Range(Interaction.InputBox(Prompt, CStr(Title)))
    End Function

    Public Sub Quit()
        ' Every workbook is closed unsaved with no prompt, while Excel asks about unsaved changes
        ' when alerts are on.
        For Each book In Workbooks.Open_.ToList()
            book.Close(False)
        Next
    End Sub
End Class

Public Class Window
    Private ReadOnly App As Application

    Friend Sub New(app As Application)
        Me.App = app
    End Sub

    ''' <summary>Freezes the rows above and the columns left of the selected cell.</summary>
    Public WriteOnly Property FreezePanes As Boolean
        Set(value As Boolean)
            ' A False value is ignored here, while in Excel it removes the freeze.
            If value Then App.Selection.Sheet.Xl.SheetView.Freeze(App.Selection.Row - 1, App.Selection.Column - 1)
        End Set
    End Property
End Class

Public Class Workbooks
    Private ReadOnly App As Application
    Friend ReadOnly Open_ As New List(Of Workbook)

    Friend Sub New(app As Application)
        Me.App = app
    End Sub

    Public Function Open(Filename As String) As Workbook
        Return Opened(New Workbook(App, New XLWorkbook(Filename), Filename))
    End Function

    ''' <summary>A new workbook starts with one sheet.</summary>
    Public Function Add() As Workbook
        Dim xl As New XLWorkbook()
        xl.AddWorksheet("Sheet1")
        Return Opened(New Workbook(App, xl, Nothing))
    End Function

    Private Function Opened(book As Workbook) As Workbook
        Open_.Add(book)
        App.ActiveWorkbook = book
        Return book
    End Function
End Class

Public Class Workbook
    Friend ReadOnly App As Application
    Friend ReadOnly Xl As XLWorkbook
    Friend Path As String
    Friend ActiveXl As IXLWorksheet
    Public Property Saved As Boolean = True

    Friend Sub New(app As Application, xl As XLWorkbook, path As String)
        Me.App = app
        Me.Xl = xl
        Me.Path = path
        ActiveXl = xl.Worksheet(1)
    End Sub

    Friend ReadOnly Property ActiveSheet As Worksheet
        Get
            Return New Worksheet(Me, ActiveXl)
        End Get
    End Property

    Public ReadOnly Property Sheets As Sheets
        Get
            Return New Sheets(Me)
        End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
        Get
            Return New Sheets(Me)
        End Get
    End Property

    Public Sub Save()
        Xl.SaveAs(Path)
        Saved = True
    End Sub

    Public Sub SaveAs(Filename As String)
        Path = Filename
        Save()
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing)
        ' With SaveChanges omitted the book is dropped unsaved without asking, where Excel prompts
        ' for unsaved changes.
        If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
        App.Workbooks.Open_.Remove(Me)
        Xl.Dispose()
    End Sub
End Class

Public Class Sheets
    Implements IEnumerable
    Private ReadOnly Book As Workbook

    Friend Sub New(book As Workbook)
        Me.Book = book
    End Sub

    ''' <summary>A sheet by its name, or by its position counted from 1; a missing name throws.</summary>
    Default Public ReadOnly Property Item(Index As Object) As Worksheet
        Get
            If TypeOf Index Is String Then Return New Worksheet(Book, Book.Xl.Worksheet(CStr(Index)))
            Return New Worksheet(Book, Book.Xl.Worksheet(CInt(Index)))
        End Get
    End Property

    ''' <summary>Inserts a new sheet before the active sheet and makes it the active one.</summary>
    Public Function Add() As Worksheet
        Dim n = Book.Xl.Worksheets.Count + 1
        While Book.Xl.Worksheets.Contains("Sheet" & n)
            n += 1
        End While
        Book.ActiveXl = Book.Xl.Worksheets.Add("Sheet" & n, Book.ActiveXl.Position)
        Book.Saved = False
        Return Book.ActiveSheet
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Return Book.Xl.Worksheets.Select(Function(ws) New Worksheet(Book, ws)).GetEnumerator()
    End Function
End Class

Public Class Worksheet
    Friend ReadOnly Book As Workbook
    Friend ReadOnly Xl As IXLWorksheet

    Friend Sub New(book As Workbook, xl As IXLWorksheet)
        Me.Book = book
        Me.Xl = xl
    End Sub

    Public Property Name As String
        Get
            Return Xl.Name
        End Get
        Set(value As String)
            Xl.Name = value
        End Set
    End Property

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me, Xl.Range(1, 1, XLHelper.MaxRowNumber, XLHelper.MaxColumnNumber))
        End Get
    End Property

    Public ReadOnly Property Rows As Range
        Get
            Return Cells.Rows
        End Get
    End Property

    ''' <summary>An address such as "A1:AB3", or the block between two cells.</summary>
    Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Get
            If Cell2 Is Nothing Then Return New Range(Me, Xl.Range(CStr(Cell1)))
            Return New Range(Me, Xl.Range(CType(Cell1, Range).Xl.FirstCell().Address, CType(Cell2, Range).Xl.LastCell().Address))
        End Get
    End Property

    ''' <summary>The block from A1 to the last cell that holds a value.</summary>
    Public ReadOnly Property UsedRange As Range
        Get
            Dim used = Xl.RangeUsed()
            If used Is Nothing Then Return New Range(Me, Xl.Range(1, 1, 1, 1))
            Return New Range(Me, Xl.Range(Xl.Cell(1, 1).Address, used.LastCell().Address))
        End Get
    End Property

    Public Sub Activate()
        Book.ActiveXl = Xl
        Book.App.ActiveWorkbook = Book
    End Sub

    ''' <summary>Pastes what was copied at the selected cell: only the column widths, or everything.</summary>
    Public Sub PasteSpecial(Optional Paste As Object = Nothing)
        Dim source = Book.App.Copied
        Dim target = If(Book.App.Selection IsNot Nothing AndAlso Book.App.Selection.Sheet.Xl Is Xl, Book.App.Selection.Xl.FirstCell(), Xl.Cell(1, 1))
        ' Any other paste type copies everything, while Excel pastes only the part the type names.
        If Paste IsNot Nothing AndAlso CInt(Paste) = XlPasteType.xlPasteColumnWidths Then
            For c = 0 To source.Xl.ColumnCount() - 1
                Xl.Column(target.Address.ColumnNumber + c).Width = source.Sheet.Xl.Column(source.Column + c).Width
            Next
        Else
            source.Xl.CopyTo(target)
        End If
        Book.Saved = False
    End Sub
End Class

Public Class Range
    Friend ReadOnly Sheet As Worksheet
    Friend ReadOnly Xl As IXLRange
    ' What Count counts: 0 the cells, 1 the rows, 2 the columns.
    Private ReadOnly CountBy As Integer

    Friend Sub New(sheet As Worksheet, xl As IXLRange, Optional countBy As Integer = 0)
        Me.Sheet = sheet
        Me.Xl = xl
        Me.CountBy = countBy
    End Sub

    Public ReadOnly Property Application As Application
        Get
            Return Sheet.Book.App
        End Get
    End Property

    ''' <summary>Reads the cell at row and column counted from this range's first cell, or writes its value.</summary>
    Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
        Get
            Return New Range(Sheet, Xl.Cell(CInt(RowIndex), CInt(ColumnIndex)).AsRange())
        End Get
        Set(value As Object)
            CType(Item(RowIndex, ColumnIndex), Range).Value = value
        End Set
    End Property

    ''' <summary>An empty cell reads Nothing; a text written with a leading apostrophe is kept without it, and an empty text empties the cell.</summary>
    Public Property Value As Object
        Get
            Dim v = Xl.FirstCell().Value
            If v.IsBlank Then Return Nothing
            If v.IsNumber Then Return v.GetNumber()
            If v.IsBoolean Then Return v.GetBoolean()
            If v.IsDateTime Then Return v.GetDateTime()
            Return v.ToString()
        End Get
        Set(value As Object)
            If value Is Nothing OrElse CStr(value) = "" OrElse CStr(value) = "'" Then
                Xl.Value = Blank.Value
            ElseIf TypeOf value Is String Then
                ' Strings are kept as text, whereas Excel reads a string such as "12" written to
                ' Value as a number.
                Xl.Value = If(CStr(value).StartsWith("'"), CStr(value).Substring(1), CStr(value))
            ElseIf TypeOf value Is Boolean Then
                Xl.Value = CBool(value)
            ElseIf TypeOf value Is Date Then
                Xl.Value = CDate(value)
            Else
                Xl.Value = CDbl(value)
            End If
            Sheet.Book.Saved = False
        End Set
    End Property

    Public ReadOnly Property Row As Integer
        Get
            Return Xl.RangeAddress.FirstAddress.RowNumber
        End Get
    End Property

    Public ReadOnly Property Column As Integer
        Get
            Return Xl.RangeAddress.FirstAddress.ColumnNumber
        End Get
    End Property

    Public ReadOnly Property Rows As Range
        Get
            Return New Range(Sheet, Xl, 1)
        End Get
    End Property

    Public ReadOnly Property Columns As Range
        Get
            Return New Range(Sheet, Xl, 2)
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            If CountBy = 1 Then Return Xl.RowCount()
            If CountBy = 2 Then Return Xl.ColumnCount()
            Return Xl.RowCount() * Xl.ColumnCount()
        End Get
    End Property

    Public ReadOnly Property AddressLocal As String
        Get
            If Xl.RowCount() = 1 And Xl.ColumnCount() = 1 Then Return Xl.FirstCell().Address.ToStringFixed()
            Return Xl.RangeAddress.ToStringFixed()
        End Get
    End Property

    ''' <summary>Going up: the last filled cell above this one in its column, or row 1.</summary>
    Public ReadOnly Property [End](Direction As XlDirection) As Range
        Get
            ' Direction is ignored, and a filled starting cell returns itself, where Excel's End
            ' moves up from it to the edge of the filled block.
            Dim last = Sheet.Xl.Range(1, Column, Row, Column).LastCellUsed()
            Return New Range(Sheet, If(last Is Nothing, Sheet.Xl.Cell(1, Column), last).AsRange())
        End Get
    End Property

    Public ReadOnly Property EntireColumn As Range
        Get
            Return New Range(Sheet, Sheet.Xl.Range(1, Column, XLHelper.MaxRowNumber, Xl.RangeAddress.LastAddress.ColumnNumber))
        End Get
    End Property

    Public Sub [Select]()
        Sheet.Activate()
        Sheet.Book.App.Selection = Me
    End Sub

    Public Sub Copy()
        Sheet.Book.App.Copied = Me
    End Sub

    Public Sub ClearContents()
        Xl.Clear(XLClearOptions.Contents)
        Sheet.Book.Saved = False
    End Sub

    Public Sub Clear()
        Xl.Clear()
        Sheet.Book.Saved = False
    End Sub

    Public Sub ClearFormats()
        ' Unlike Excel, this clears formats without marking the workbook unsaved.
        Xl.Clear(XLClearOptions.AllFormats)
    End Sub

    ''' <summary>With What empty, fills the blank cells of this range's used part with Replacement.</summary>
    Public Function Replace(What As Object, Replacement As Object) As Boolean
        Dim used = Sheet.UsedRange.Xl.RangeAddress.Intersection(Xl.RangeAddress)
        ' A What that is not empty replaces nothing and returns False, where Excel replaces the
        ' matching text.
        If CStr(What) <> "" Or Not used.IsValid Then Return False
        For Each cell In Sheet.Xl.Range(used).Cells()
            Dim blank As New Range(Sheet, cell.AsRange())
            If cell.IsEmpty() Then blank.Value = Replacement
        Next
        Return True
    End Function

    Public WriteOnly Property MergeCells As Boolean
        Set(value As Boolean)
            If value Then Xl.Merge() Else Xl.Unmerge()
        End Set
    End Property

    Public WriteOnly Property WrapText As Boolean
        Set(value As Boolean)
            Xl.Style.Alignment.WrapText = value
        End Set
    End Property

    Public WriteOnly Property HorizontalAlignment As Object
        Set(value As Object)
            ' Values other than xlCenter leave the alignment unchanged, unlike Excel, which
            ' applies them.
            If CInt(value) = Constants.xlCenter Then Xl.Style.Alignment.Horizontal = XLAlignmentHorizontalValues.Center
        End Set
    End Property

    Public WriteOnly Property VerticalAlignment As Object
        Set(value As Object)
            If CInt(value) = Constants.xlCenter Then Xl.Style.Alignment.Vertical = XLAlignmentVerticalValues.Center
        End Set
    End Property

    Public WriteOnly Property ColumnWidth As Double
        Set(value As Double)
            Sheet.Xl.Columns(Column, Xl.RangeAddress.LastAddress.ColumnNumber).Width = value
        End Set
    End Property

    Public Sub AutoFit()
        Sheet.Xl.Columns(Column, Xl.RangeAddress.LastAddress.ColumnNumber).AdjustToContents()
    End Sub

    Public ReadOnly Property Font As Font
        Get
            Return New Font(Xl)
        End Get
    End Property

    Public ReadOnly Property Borders As Borders
        Get
            Return New Borders(Xl)
        End Get
    End Property

    Public ReadOnly Property Interior As Interior
        Get
            Return New Interior(Xl)
        End Get
    End Property
End Class

Public Class Font
    Private ReadOnly Xl As IXLRange

    Friend Sub New(xl As IXLRange)
        Me.Xl = xl
    End Sub

    Public WriteOnly Property Bold As Boolean
        Set(value As Boolean)
            Xl.Style.Font.Bold = value
        End Set
    End Property
End Class

Public Class Borders
    Private ReadOnly Xl As IXLRange

    Friend Sub New(xl As IXLRange)
        Me.Xl = xl
    End Sub

    Public WriteOnly Property LineStyle As Object
        Set(value As Object)
            ' Every style other than continuous removes the borders, where Excel draws dashes,
            ' dots and the like.
            Dim style = If(CInt(value) = XlLineStyle.xlContinuous, XLBorderStyleValues.Thin, XLBorderStyleValues.None)
            Xl.Style.Border.SetOutsideBorder(style).Border.SetInsideBorder(style)
        End Set
    End Property
End Class

Public Class Interior
    Private ReadOnly Xl As IXLRange

    Friend Sub New(xl As IXLRange)
        Me.Xl = xl
    End Sub

    ''' <summary>Excel's colour number holds red, green and blue from its lowest byte up.</summary>
    Public WriteOnly Property Color As Integer
        Set(value As Integer)
            Xl.Style.Fill.BackgroundColor = XLColor.FromArgb(value And 255, (value >> 8) And 255, (value >> 16) And 255)
        End Set
    End Property
End Class
