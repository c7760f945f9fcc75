Imports Brarevia.NetExplorerBar

Public Class ScrollBarTests

    ''' <summary>
    ''' The bar is 200 high with range 0..100 and LargeChange 10. Every Scroll event goes into the
    ''' caller's list, and the bar is shown on a host form that the test disposes through FindForm.
    ''' </summary>
    Private Shared Function Shown(ByVal events As List(Of ScrollEventArgs)) As PressableScrollBar
        Dim bar As New PressableScrollBar With {.Height = 200}
        bar.Maximum = 100
        bar.LargeChange = 10
        AddHandler bar.Scroll, Sub(s, e) events.Add(e)
        ShowForm(bar)
        Return bar
    End Function

    <Fact>
    Public Sub ArrowsTrackAndThumbMoveTheValueAndRaiseScroll()
        Dim events As New List(Of ScrollEventArgs)
        Dim bar As PressableScrollBar = Shown(events)
        Using f As Form = bar.FindForm()
            ' Paints its arrows and grip from the library's own placeholder art.
            Using bmp As New Bitmap(bar.Width, bar.Height)
                bar.DrawToBitmap(bmp, bar.ClientRectangle)
            End Using
            bar.Position = 50
            Assert.Equal(ScrollEventType.ThumbPosition, events.Last().Type)
            bar.Press(5, bar.Height - 5)
            Assert.Equal(51, bar.Position)
            Assert.Equal(ScrollEventType.SmallIncrement, events.Last().Type)
            bar.Press(5, 5)
            Assert.Equal(50, bar.Position)
            ' y = 175 lies below the thumb (about 91 to 108 at position 50) and above the bottom
            ' arrow, so the press pages by LargeChange, 50 to 60.
            bar.Press(5, bar.Height - 25)
            Assert.Equal(60, bar.Position)
            Assert.Equal(ScrollEventType.LargeIncrement, events.Last().Type)
            ' The thumb of a 0..100 bar 200 high with 17 px arrows is 17 px long; at 60 it starts
            ' at 17 + 0.6 * (200 - 34 - 17) = 106.
            bar.Drag(5, 110, bar.Height + 50)
            Assert.Equal(100, bar.Position)
            Assert.Equal(ScrollEventType.EndScroll, events.Last().Type)
            ' At 100 the thumb spans 166 to 183, so y = 175 grabs it, and dragging past the top
            ' clamps the position to 0.
            bar.Drag(5, bar.Height - 25, -50)
            Assert.Equal(0, bar.Position)
            bar.Orientation = Orientation.Horizontal
            ' In a horizontal bar, a negative wheel delta moves forward by SmallChange.
            bar.Wheel(-120)
            Assert.Equal(bar.SmallChange, bar.Position)
        End Using
    End Sub

    <Fact>
    Public Sub RejectsValuesOutsideItsRules()
        Dim bar As New ScrollBar()
        bar.Maximum = 100
        bar.LargeChange = 10
        bar.SmallChange = 2
        ' Positions outside 0..100 are ignored, so the bar stays at 0.
        bar.Position = 101
        bar.Position = -1
        Assert.Equal(0, bar.Position)
        ' SmallChange must stay below LargeChange, so both of these sets are rejected. A
        ' LargeChange wider than the range is cut to 100.
        bar.LargeChange = 1
        bar.SmallChange = 10
        Assert.Equal(10, bar.LargeChange)
        Assert.Equal(2, bar.SmallChange)
        bar.LargeChange = 500
        Assert.Equal(100, bar.LargeChange)
        ' Minimum must stay below Maximum, so a set that would make them meet or cross is ignored.
        ' Lowering Maximum below the position pulls the position down with it, 80 to 60.
        bar.Minimum = 100
        bar.Maximum = 0
        Assert.Equal(0, bar.Minimum)
        Assert.Equal(100, bar.Maximum)
        bar.Position = 80
        bar.Maximum = 60
        Assert.Equal(60, bar.Position)
    End Sub
End Class
