Imports System.Reflection

Public Class SimulationTests

    ''' <summary>
    ''' The default instance of the Simulation form, so every call reaches the same window that
    ''' Button12 shows.
    ''' </summary>
    Private Shared Function Form() As A_TOC.Simulation
        Return A_TOC.My.MyProject.Forms.Simulation
    End Function

    <Fact>
    Public Sub TheScreenLaysSymbolsAndDraws()
        Run(Sub()
                Main().Button12.PerformClick()
                Assert.True(Form().Visible)
                Assert.Equal(New Size(75, 23), Form().Button1.Image.Size)
                Form().Button1.PerformClick()
                Dim laid = Form().Panel2.Controls.OfType(Of PictureBox)().ToList()
                ' Expected left edges are seven 16-pixel steps from 100 (100 to 196) and seven
                ' from 228 (228 to 324), with one symbol's width empty between the groups.
                Dim xs = Enumerable.Range(0, 7).Select(Function(i) 100 + 16 * i).Concat(Enumerable.Range(0, 7).Select(Function(i) 228 + 16 * i))
                Assert.Equal(xs, laid.Select(Function(p) p.Left).OrderBy(Function(x) x))
                ' Every symbol is 16 by 16 with its top at y 100, so all fourteen lie in a single
                ' row.
                Assert.All(laid, Sub(p) Assert.Equal(New Rectangle(p.Left, 100, 16, 16), p.Bounds))
                Form().Button2.PerformClick()
                ' Except keeps only the boxes Button2 added, and there must be one for each of the
                ' fourteen already laid.
                Dim over = Form().Panel2.Controls.OfType(Of PictureBox)().Except(laid).ToList()
                Assert.Equal(14, over.Count)
                ' Each new symbol lies over the one at its place, in front of it.
                Assert.All(over, Sub(p) Assert.True(Form().Panel2.Controls.GetChildIndex(p) < Form().Panel2.Controls.GetChildIndex(laid.First(Function(q) q.Bounds = p.Bounds))))
                Form().Button3.PerformClick()
                ' The ellipse's top is the middle of the panel's first row of pixels.
                Dim shot As New Bitmap(21, 3)
                Using g = Graphics.FromImage(shot)
                    ' Copies a 21 by 3 strip of the screen from 90 pixels into the panel along its
                    ' top edge, where the ellipse's top should fall.
                    g.CopyFromScreen(Form().Panel2.PointToScreen(New Point(90, 0)), Point.Empty, shot.Size)
                End Using
                ' Any strongly red pixel (R over 200, G and B under 80) in the strip counts as the
                ' ellipse that Button3 drew.
                Assert.Contains(Enumerable.Range(0, 21).SelectMany(Function(x) Enumerable.Range(0, 3).Select(Function(y) shot.GetPixel(x, y))), Function(c) c.R > 200 And c.G < 80 And c.B < 80)
                Form().Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub TheWheelScrollsThePanelDownToItsEnd()
        Run(Sub()
                Main().Button12.PerformClick()
                ' A box at y 2000 makes the panel's scroll range far taller than the form's own.
                Dim far As New PictureBox With {.Bounds = New Rectangle(100, 2000, 16, 16)}
                Form().Panel2.Controls.Add(far)
                Dim wheel = GetType(Control).GetMethod("OnMouseWheel", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' Resets to the top, sends ten wheel-down notches of delta -120 at the given
                ' point, and returns the panel's vertical scroll value.
                Dim scrolled = Function(at As Point)
                                   Form().Panel2.AutoScrollPosition = Point.Empty
                                   For i = 1 To 10
                                       ' OnMouseWheel is protected, so reflection raises the wheel
                                       ' on the panel itself.
                                       wheel.Invoke(Form().Panel2, {New MouseEventArgs(MouseButtons.None, 0, at.X, at.Y, -120)})
                                   Next
                                   Return Form().Panel2.VerticalScroll.Value
                               End Function
                ' Past the form's own scroll range, and the same over the panel's top left corner.
                Dim middle = scrolled(New Point(50, 50))
                Assert.True(middle > Form().VerticalScroll.Maximum)
                ' The same value at both points shows that where the pointer sits does not change
                ' how far the panel scrolls.
                Assert.Equal(middle, scrolled(New Point(1, 1)))
                Form().Panel2.Controls.Remove(far)
                Form().Close()
            End Sub)
    End Sub
End Class
