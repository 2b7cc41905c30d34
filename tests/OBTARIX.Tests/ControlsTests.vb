Imports System.Reflection
Imports OBTARIX.Controls

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Tests here pump window messages on the test thread and time blink flips, and the assembly
''' attribute above runs test collections one at a time.
''' </summary>
Public Class ControlsTests

    ''' <summary>
    ''' Reaches BlinkingLabel's protected drawing steps as its OnPaint runs them, its blink phase,
    ''' and the threads it is invalidated on.
    ''' </summary>
    Private Class OpenLabel
        Inherits BlinkingLabel

        ''' <summary>
        ''' Locked because OnInvalidated could run on any thread. The blink test then requires every
        ''' recorded id to equal the test thread's id.
        ''' </summary>
        Public ReadOnly Threads As New List(Of Integer)

        Public Function DrawnText(ByVal gr As Graphics, ByVal width As Integer) As String
            ' Width is read only after OnDrawPicture runs, so ClipText gets whatever the rectangle
            ' holds after the picture step.
            Dim rect As New Rectangle(0, 0, width, Me.Height)
            OnDrawPicture(gr, rect)
            Return ClipText(Me.Text, Me.Font, gr, rect.Width)
        End Function

        Public Sub Draw(ByVal gr As Graphics)
            Dim rect As Rectangle = Me.ClientRectangle
            OnDrawPicture(gr, rect)
            OnDrawText(gr, rect)
        End Sub

        Public ReadOnly Property Shown() As Boolean
            Get
                ' GetField returns Nothing if the private field is renamed, so this line then
                ' throws instead of returning a phase.
                Return CBool(GetType(BlinkingLabel).GetField("m_IsVisible", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(Me))
            End Get
        End Property

        Protected Overrides Sub OnInvalidated(ByVal e As InvalidateEventArgs)
            SyncLock Threads
                Threads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
            End SyncLock
            ' Keeps the label's own invalidation handling after the thread id is recorded.
            MyBase.OnInvalidated(e)
        End Sub
    End Class

    ''' <summary>
    ''' How often the label's blink phase flips in ms milliseconds, with window messages pumped.
    ''' </summary>
    Private Shared Function Flips(ByVal lbl As OpenLabel, ByVal ms As Integer) As Integer
        Dim count As Integer = 0
        Dim last As Boolean = lbl.Shown
        Dim until As Date = Now.AddMilliseconds(ms)
        ' Polls about every 5 ms, so two flips closer together than one poll can cancel out and go
        ' uncounted. The result is a lower bound.
        While Now < until
            ' Lets queued window messages on this thread run between polls.
            Application.DoEvents()
            Threading.Thread.Sleep(5)
            If lbl.Shown <> last Then
                last = Not last
                count += 1
            End If
        End While
        Return count
    End Function

    ''' <summary>
    ''' Clicks the expander as the mouse would.
    ''' </summary>
    Private Class ClickExpander
        Inherits UExpander

        Public Sub ClickAt(ByVal x As Integer, ByVal y As Integer)
            ' A single left-button press with no wheel delta, sent straight to the mouse-down
            ' handler.
            OnMouseDown(New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
        End Sub
    End Class

    <Fact>
    Public Sub BlinkingLabelClipsTextBesideItsPicture()
        ' The 1x1 bitmap only supplies a Graphics for measuring.
        Using lbl As New OpenLabel(), bmp As New Bitmap(1, 1), gr As Graphics = Graphics.FromImage(bmp)
            lbl.Text = "A warning that is far too long for the label"
            Dim plain As String = lbl.DrawnText(gr, 400)
            Assert.Equal(lbl.Text, plain)

            ' Ten pixels wider than the measured text, so the text fits whole without a picture.
            ' With a measured width of 300, width is 310.
            Dim width As Integer = CInt(gr.MeasureString(lbl.Text, lbl.Font).Width) + 10
            Assert.Equal(lbl.Text, lbl.DrawnText(gr, width))
            lbl.Picture = New Bitmap(32, 16)
            Dim clipped As String = lbl.DrawnText(gr, width)
            Assert.EndsWith("...", clipped)
            Assert.StartsWith(clipped.Substring(0, clipped.Length - 3), lbl.Text)
            ' The 32-wide picture plus 6 more pixels is taken from the room. At width 310 the
            ' clipped text must measure 272 or less.
            Assert.True(gr.MeasureString(clipped, lbl.Font).Width <= width - 38)
        End Using

        ' The text, whole or clipped, starts right of the picture: no text pixel on it.
        For Each text As String In {"Disk nearly full", "A warning that is far too long for the label"}
            Using lbl As New OpenLabel(), bmp As New Bitmap(150, 24), gr As Graphics = Graphics.FromImage(bmp), red As New Bitmap(32, 16)
                Using g As Graphics = Graphics.FromImage(red)
                    g.Clear(Color.Red)
                End Using
                lbl.Picture = red
                lbl.Text = text
                gr.Clear(Color.White)
                lbl.Draw(gr)
                ' The red picture is expected at x 7 to 38 and y 4 to 19: 32 by 16 pixels, with
                ' (24 - 16) / 2 = 4 above it.
                For x As Integer = 7 To 38
                    For y As Integer = 4 To 19
                        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(x, y).ToArgb())
                    Next
                Next
            End Using
        Next
    End Sub

    <Fact>
    Public Sub BlinkingLabelBlinksOnItsWindowsThreadUntilStoppedOrDisposed()
        Using f As New Form(), lbl As New OpenLabel()
            f.Controls.Add(lbl)
            ' Showing the form gives the label a window handle on this thread.
            f.Show()
            lbl.Interval = 40
            lbl.Blink = True
            ' Interval 40 over 600 ms allows up to 15 flips. The range 4 to 20 absorbs timer and
            ' polling jitter.
            Assert.InRange(Flips(lbl, 600), 4, 20)
            Assert.NotEmpty(lbl.Threads)
            Assert.All(lbl.Threads, Sub(id) Assert.Equal(Threading.Thread.CurrentThread.ManagedThreadId, id))

            ' Stopped in its hidden phase, the label shows again and stays.
            While lbl.Shown
                ' Waits for the hidden phase so the test checks that stopping from there restores
                ' visibility.
                Application.DoEvents()
            End While
            lbl.Blink = False
            Assert.True(lbl.Shown)
            Assert.Equal(0, Flips(lbl, 200))
        End Using

        ' Never parented or shown, yet the test expects it to blink, and to stop once disposed.
        Dim loose As New OpenLabel()
        loose.Interval = 20
        loose.Blink = True
        Assert.NotEqual(0, Flips(loose, 200))
        loose.Dispose()
        ' Gives any pending tick time to pass before counting.
        Threading.Thread.Sleep(50)
        Assert.Equal(0, Flips(loose, 200))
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
            ' Side captions collapse the width, top and bottom captions the height.
            Dim side As Boolean = position = ECaptionPosition.Left Or position = ECaptionPosition.Right

            ' A click on the body does nothing.
            ex.ClickAt(100, 50)
            ' (100, 50) lies outside every caption strip in the data rows.
            Assert.Empty(events)

            ex.ClickAt(x, y)
            Assert.False(ex.Expanded)
            Assert.Equal(collapsed, If(side, ex.Width, ex.Height))
            ' The caption has moved after collapsing. For Bottom, y 97 Mod 20 = 17 lies inside the
            ' 22-high collapsed control. For Right, x 197 Mod 20 = 17 lies inside the 21-wide one.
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
            ' The caption strip is reserved as padding, so the docked child starts below it at 22
            ' and is 100 - 22 = 78 high.
            Assert.Equal(New Padding(0, 22, 0, 0), ex.Padding)
            Assert.Equal(New Rectangle(0, 22, 200, 78), child.Bounds)
            ex.CaptionPosition = ECaptionPosition.Left
            Assert.Equal(New Padding(20, 0, 0, 0), ex.Padding)
            ex.CaptionSize = 30
            ex.CaptionPosition = ECaptionPosition.Right
            ' A CaptionSize of 30 on the right gives padding 29, leaving the child 200 - 29 = 171
            ' wide.
            Assert.Equal(New Padding(0, 0, 29, 0), ex.Padding)
            Assert.Equal(New Rectangle(0, 0, 171, 100), child.Bounds)
        End Using
    End Sub

End Class
