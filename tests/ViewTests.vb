''' <summary>
''' Drives a view from a sample file through simulated wheel, click, drag and key events, and checks
''' its zoom factor and translation after each step. Every step builds on the state left by the ones
''' before, so their order matters.
''' </summary>
Public Class ViewTests
    <Fact>
    Public Sub WheelZoomsAboutTheCursorAndDragPans()
        Using form = StartForm(DataFile("sample.i7"))
            Dim view = form.OurView2
            Fire(view, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 100, 120))
            ' The first wheel notch, before any click, is expected to leave the zoom at 1.
            Assert.Equal(1, view.ZoomFactor)
            Fire(view, "OnMouseClick", New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
            Fire(view, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 100, 80, 120))
            Assert.Equal(2, view.ZoomFactor)
            ' Zooming to 2 at cursor (100,80) sets the translation to that cursor point.
            Assert.Equal(100.0F, view.TransX)
            Assert.Equal(80.0F, view.TransY)
            Fire(view, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 100, 100, 0))
            Fire(view, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 130, 90, 0))
            ' Dragging from (100,100) to (130,90) subtracts the delta (30,-10): 100-30=70 and
            ' 80+10=90.
            Assert.Equal(70.0F, view.TransX)
            Assert.Equal(90.0F, view.TransY)
            Fire(view, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, 130, 90, 0))
            Fire(view, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, 200, 200, 0))
            ' With the button released, a move no longer pans.
            Assert.Equal(70.0F, view.TransX)
            ' + and - zoom about the last cursor position like the wheel.
            Fire(view, "OnKeyPress", New KeyPressEventArgs("+"c))
            Assert.Equal(3, view.ZoomFactor)
            Fire(view, "OnKeyPress", New KeyPressEventArgs("-"c))
            Fire(view, "OnKeyPress", New KeyPressEventArgs("-"c))
            Assert.Equal(1, view.ZoomFactor)
            ' Going back to zoom 1 is expected to reset the translation to the origin.
            Assert.Equal(0.0F, view.TransX)
            Assert.Equal(0.0F, view.TransY)
        End Using
    End Sub
End Class
