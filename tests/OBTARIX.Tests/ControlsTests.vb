Imports System.Reflection
Imports OBTARIX.Controls

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Class ControlsTests

    ''' <summary>
    ''' Reaches BlinkingLabel's protected drawing steps as its OnPaint runs them.
    ''' </summary>
    Private Class OpenLabel
        Inherits BlinkingLabel

        Public Function DrawnText(ByVal gr As Graphics, ByVal width As Integer) As String
            Dim rect As New Rectangle(0, 0, width, Me.Height)
            OnDrawPicture(gr, rect)
            Return ClipText(Me.Text, Me.Font, gr, rect.Width)
        End Function
    End Class

    ''' <summary>
    ''' Clicks the expander as the mouse would.
    ''' </summary>
    Private Class ClickExpander
        Inherits UExpander

        Public Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub BlinkingLabelClipsTextBesideItsPicture()
        Using lbl As New OpenLabel(), bmp As New Bitmap(1, 1), gr As Graphics = Graphics.FromImage(bmp)
            lbl.Text = "A warning that is far too long for the label"
            Dim plain As String = lbl.DrawnText(gr, 400)
            Assert.Equal(lbl.Text, plain)

            Dim width As Integer = CInt(gr.MeasureString(lbl.Text, lbl.Font).Width) + 10
            Assert.Equal(lbl.Text, lbl.DrawnText(gr, width))
            lbl.Picture = New Bitmap(32, 16)
            Dim clipped As String = lbl.DrawnText(gr, width)
            Assert.EndsWith("...", clipped)
            Assert.StartsWith(clipped.Substring(0, clipped.Length - 3), lbl.Text)
            Assert.True(gr.MeasureString(clipped, lbl.Font).Width <= width - 38)
        End Using
    End Sub

    <Fact>
    Public Sub BlinkingLabelBlinksOnItsIntervalUntilStopped()
        Using lbl As New BlinkingLabel()
            Dim visible As FieldInfo = GetType(BlinkingLabel).GetField("m_IsVisible", BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim flips As Integer = 0
            Dim last As Boolean = CBool(visible.GetValue(lbl))
            lbl.Interval = 40
            lbl.Blink = True
            Dim until As Date = Now.AddMilliseconds(600)
            While Now < until
                Threading.Thread.Sleep(5)
                If CBool(visible.GetValue(lbl)) <> last Then
                    last = Not last
                    flips += 1
                End If
            End While
            lbl.Blink = False
            Assert.InRange(flips, 4, 20)
            Threading.Thread.Sleep(120)
            Dim stopped As Boolean = CBool(visible.GetValue(lbl))
            Threading.Thread.Sleep(200)
            Assert.Equal(stopped, CBool(visible.GetValue(lbl)))
        End Using
    End Sub

    <Theory>
    <InlineData(ECaptionPosition.Top, 5, 3, 22)>
    <InlineData(ECaptionPosition.Bottom, 5, 97, 22)>
    <InlineData(ECaptionPosition.Left, 3, 5, 21)>
    <InlineData(ECaptionPosition.Right, 197, 5, 21)>
    Public Sub ExpanderCaptionClickCollapsesAndExpands(ByVal position As ECaptionPosition, ByVal x As Integer, ByVal y As Integer, ByVal collapsed As Integer)
        Using ex As New ClickExpander()
            ex.Size = New Size(200, 100)
            ex.CaptionPosition = position
            Dim events As New List(Of String)
            AddHandler ex.OnCollapse, Sub(s, e) events.Add("collapse")
            AddHandler ex.OnExpande, Sub(s, e) events.Add("expand")
            Dim side As Boolean = position = ECaptionPosition.Left Or position = ECaptionPosition.Right

            ' A click on the body does nothing.
            ex.ClickAt(100, 50)
            Assert.Empty(events)

            ex.ClickAt(x, y)
            Assert.False(ex.Expanded)
            Assert.Equal(collapsed, If(side, ex.Width, ex.Height))
            ex.ClickAt(If(side, x Mod 20, x), If(side, y, y Mod 20))
            Assert.True(ex.Expanded)
            Assert.Equal(New Size(200, 100), ex.Size)
            Assert.Equal({"collapse", "expand"}, events.ToArray())
        End Using
    End Sub

    <Fact>
    Public Sub ExpanderReservesItsCaptionAsDockPadding()
        Using ex As New UExpander(), child As New Panel()
            ex.Size = New Size(200, 100)
            child.Dock = DockStyle.Fill
            ex.Controls.Add(child)
            ex.CaptionPosition = ECaptionPosition.Top
            Assert.Equal(New Padding(0, 22, 0, 0), ex.Padding)
            Assert.Equal(New Rectangle(0, 22, 200, 78), child.Bounds)
            ex.CaptionPosition = ECaptionPosition.Left
            Assert.Equal(New Padding(20, 0, 0, 0), ex.Padding)
            ex.CaptionSize = 30
            ex.CaptionPosition = ECaptionPosition.Right
            Assert.Equal(New Padding(0, 0, 29, 0), ex.Padding)
            Assert.Equal(New Rectangle(0, 0, 171, 100), child.Bounds)
        End Using
    End Sub

End Class
