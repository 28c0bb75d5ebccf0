''' <summary>
''' A scratch form for placing symbols on Panel2. Buttons 1 and 2 lay out two rows of seven 16×16
''' picture boxes with images loaded from disk. Button1's image can be dragged onto Panel2, where it
''' is painted at the drop point. Button3 paints an ellipse, and the mouse wheel scrolls Panel2.
''' Drops and the ellipse are painted straight onto the panel surface, not kept as controls, so a
''' repaint of Panel2 does not redraw them.
''' </summary>
Public Class Simulation
    Dim x As Integer
    Dim y As Integer
    Dim ofd As New OpenFileDialog With {.Filter = "Images|*.jpg;*.bmp;*.png;*.gif;*.wmf"}
    Dim pic, pic1 As PictureBox
    Dim Pics As New List(Of PictureBox)
    Dim wid As Integer
    ''' <summary>
    ''' The number of pixels moved per wheel event. Only the sign of the delta is used, so a large
    ''' delta scrolls no further.
    ''' </summary>
    Dim Sensitivity As Integer = 20

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Boxes go at x = 100, 116, … 196, leaving wid at 212. Adding 16 leaves one empty slot, so
        ' the second row runs from 228 to 324, all at y = 100.
        wid = 100
        For i = 0 To 6
            pic = New PictureBox()  'Creating picture
            pic.Image = Image.FromFile("C:\TSTS\TCS DesignStudio\16BlackSymbols\103002.png")
            pic.SetBounds(wid, 100, 16, 16)
            wid = wid + 16
            Panel2.Controls.Add(pic)
        Next
        wid = wid + 16
        For i = 0 To 6
            pic = New PictureBox()  'Creating picture
            pic.Image = Image.FromFile("C:\TSTS\TCS DesignStudio\16BlackSymbols\103002.png")
            pic.SetBounds(wid, 100, 16, 16)
            wid = wid + 16
            Panel2.Controls.Add(pic)
        Next

    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim idx As Integer
        wid = 100
        For i = 0 To 6
            pic = New PictureBox()  'Creating picture
            pic.Image = Image.FromFile("C:\TSTS\TCS DesignStudio\16BlackSymbols\105002.png")
            pic.SetBounds(wid, 100, 16, 16)
            wid = wid + 16
            Panel2.Controls.Add(pic)
            ' A newly added control sits at the back of the z-order. Bringing it to the front
            ' makes these boxes cover Button1's boxes at the same positions.
            idx = Panel2.Controls.GetChildIndex(pic)
            Panel2.Controls(idx).BringToFront()
        Next
        wid = wid + 16
        For i = 0 To 6
            pic = New PictureBox()  'Creating picture
            pic.Image = Image.FromFile("C:\TSTS\TCS DesignStudio\16BlackSymbols\105002.png")
            pic.SetBounds(wid, 100, 16, 16)
            wid = wid + 16
            Panel2.Controls.Add(pic)
            idx = Panel2.Controls.GetChildIndex(pic)
            Panel2.Controls(idx).BringToFront()
        Next
    End Sub

    Private Sub Simulation_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The drag handlers are attached here, and AllowDrop must be set before Panel2 receives
        ' DragEnter or DragDrop.
        Button1.Image = Image.FromFile("D:\12qw3.png")
        Panel2.AllowDrop = True
        AddHandler Button1.MouseDown, AddressOf Button1_MouseDown
        AddHandler Panel2.DragDrop, AddressOf panel2_DragDrop
        AddHandler Panel2.DragEnter, AddressOf panel2_DragEnter
    End Sub
    Private Sub Button1_MouseDown(ByVal sender As Object, ByVal e As MouseEventArgs)
        Dim sourceButton As Button = CType(sender, Button)
        ' The drag begins on mouse down and carries the button's image as its data.
        sourceButton.DoDragDrop(sourceButton.Image, DragDropEffects.Copy)
    End Sub
    Private Sub panel2_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs)
        ' Only bitmap data is accepted. Setting the effect to None stops a drop of anything else.
        If e.Data.GetDataPresent(DataFormats.Bitmap) Then
            e.Effect = DragDropEffects.Copy
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Private Sub panel2_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs)
        e.Effect = DragDropEffects.Move
        ' e.X and e.Y are screen coordinates, so they are converted to Panel2's client coordinates
        ' before drawing.
        Me.x = Panel2.PointToClient(New Point(e.X, e.Y)).X
        Me.y = Panel2.PointToClient(New Point(e.X, e.Y)).Y
        Dim targetPnl As Panel = CType(sender, Panel)
        Dim g As Graphics = targetPnl.CreateGraphics()
        g.DrawImage(CType(e.Data.GetData(DataFormats.Bitmap), Image), New Point(x, y))
        g.Dispose()
    End Sub

    Private Sub Panel2_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Panel2.MouseWheel
        If Panel2.ClientRectangle.Contains(e.Location) Then
            Dim value As Integer = Panel2.VerticalScroll.Value
            ' Wheeling up (positive delta) lowers the value. With Value 30, one notch up gives 10;
            ' with Value 5 it gives -15, which the next line clamps to 0.
            value -= Math.Sign(e.Delta) * Sensitivity
            value = Math.Max(0, value)       ' min val is 0
            value = Math.Min(value, Panel2.VerticalScroll.Maximum)   'max val is max on the scale
            ' The AutoScrollPosition getter returns negative offsets, but the setter takes
            ' positive ones, so X is negated to keep the horizontal position.
            Panel2.AutoScrollPosition = New Point(-Panel2.AutoScrollPosition.X, value)
            Panel2.Invalidate()
        End If
    End Sub

    Private Sub Panel2_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.MouseEnter
        ' Giving Panel2 focus on mouse enter is what lets it receive MouseWheel events.
        Panel2.Select()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim pe As New Pen(Color.Red)
        Dim g As Graphics = Panel2.CreateGraphics
        ' The ellipse fills a 200 by 300 box at Panel2's top-left corner.
        g.DrawEllipse(pe, New Rectangle(0, 0, 200, 300))
        pe.Dispose()
        g.Dispose()


    End Sub

    Private Sub Panel1_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles Panel1.Scroll
        ' Repaints Panel2 whenever Panel1 scrolls.
        Panel2.Refresh()

    End Sub
End Class
