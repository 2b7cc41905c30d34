Imports System.ComponentModel
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports System.Timers


''' <summary>
''' Double-clicking the control in the designer wires Click, and the property grid opens on
''' Interval.
''' </summary>
<DefaultEvent("Click"), DefaultProperty("Interval")> _
Public Class BlinkingLabel

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the BlinkingLabel class.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        InitializeComponent()
        ' Create a timer
        m_Timer = New Timers.Timer(m_BlinkInterval)
        ' The label is the SynchronizingObject, so Elapsed runs on the thread that owns its
        ' handle.
        m_Timer.SynchronizingObject = Me
        AddHandler m_Timer.Elapsed, New System.Timers.ElapsedEventHandler(AddressOf OnTimerElapsed_Handler)

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    ''' Event handler for the timer's interval elapsed event.
    ''' </summary>
    ''' <param name="sender">The sender object.</param>
    ''' <param name="e">Event arguments.</param>
    Private Sub OnTimerElapsed_Handler(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs)
        ' Only show the timer in non-design mode
        If (Not Me.DesignMode) Then
            ' Each tick flips the phase, so one on/off cycle takes two intervals: 1000 ms on,
            ' then 1000 ms off.
            m_IsVisible = Not m_IsVisible
            Me.Invalidate()
        End If
    End Sub

#End Region

#Region "Properties"

    ' Blink interval  
    Private m_BlinkInterval As Integer = 1000

    ' Boolean flag controlling label's visibility
    Private m_IsVisible As Boolean = True

    ' Timer 
    Private m_Timer As System.Timers.Timer

    ' Enables/Disables blinking

    Private m_Blink As Boolean = False

    ' Bitmap property 
    Private m_Picture As Bitmap = Nothing

    ' Text property
    Private m_Text As String = ""

    ' Border style of the control 
    Private m_BorderStyle As Border3DStyle = Border3DStyle.Adjust

    ''' <summary>
    ''' Reads or writes a value indicating the interval between blinks in milliseconds.
    ''' </summary>
    <DefaultValue(GetType(Integer), "1000"), Category("Behavior")> _
    Public Property Interval() As Integer
        Get
            Return m_BlinkInterval
        End Get

        Set(ByVal Value As Integer)
            ' Timers.Timer rejects an Interval of zero or less with an ArgumentException.
            ' Setting it while running restarts the count.
            m_BlinkInterval = Value
            ' Update the timer's Interval property
            m_Timer.Interval = m_BlinkInterval
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes a value that determines whether the text blinks.
    ''' </summary>
    <Category("Behavior"), DefaultValue(GetType(Boolean), "False")> _
    Public Property Blink() As Boolean
        Get
            Return m_Blink
        End Get

        Set(ByVal Value As Boolean)

            ' Stopping shows the label again, whatever phase the last tick left it in.
            If m_Blink <> Value Then

                ' Store state
                m_Blink = Value

                If m_Blink Then
                    ' Enable blinking
                    m_Timer.Start()
                Else
                    ' Disable
                    m_Timer.Stop()
                    m_IsVisible = True
                    Me.Invalidate()
                End If

            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes an image to display to the left of the label text.
    ''' </summary>
    <Category("Appearance"), DefaultValue(GetType(Bitmap), "Nothing")> _
    Public Property Picture() As Bitmap
        Get
            Return m_Picture
        End Get

        Set(ByVal Value As Bitmap)
            m_Picture = Value
            Me.Invalidate()
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes the current text associated with this control.
    ''' </summary>
    <Category("Appearance"), DefaultValue(GetType(String), ""), DesignerSerializationVisibility(DesignerSerializationVisibility.Visible), Browsable(True)> _
    Public Shadows Property Text() As String
        Get
            Return m_Text
        End Get

        Set(ByVal Value As String)
            ' If the value has changed
            If (Not m_Text = Value) Then
                ' Store the value
                m_Text = Value
                Me.Invalidate()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Reads or writes the border style to apply to this control.
    ''' </summary>
    <Category("Appearance"), DefaultValue(GetType(Border3DStyle), "Adjust")> _
    Public Property BorderStyle() As Border3DStyle
        Get
            Return m_BorderStyle
        End Get

        Set(ByVal Value As Border3DStyle)
            If m_BorderStyle <> Value Then
                m_BorderStyle = Value
                Me.Invalidate()
            End If
        End Set
    End Property

#End Region

#Region "Paint Code"

    ''' <summary>
    ''' Obtains the text to display without distorting the text.
    ''' </summary>
    ''' <param name="text">The text to display.</param>
    ''' <param name="fnt">The Font object used to display this text.</param>
    ''' <param name="gr">The Graphics object used to draw the control.</param>
    ''' <param name="ToWidth">The width to draw the text.</param>
    ''' <returns></returns>
    Protected Function ClipText(ByVal text As String, ByVal fnt As Font, ByVal gr As Graphics, ByVal ToWidth As Int32) As String
        ' Quick return path if the complete text is displayable.
        If (gr.MeasureString(text, fnt).Width <= ToWidth) Then
            Return text
        End If

        ' Temporary variables.
        Dim temp As String
        Dim i As Int32

        ' Measure the test string along with the abbreviation.
        For i = text.Length - 1 To 0 Step -1
            temp = text.Substring(0, i) + "..."
            If (gr.MeasureString(temp, fnt).Width <= ToWidth) Then
                Return temp
            End If
        Next i

        ' Also reached at once for empty text when ToWidth is negative, because the loop then
        ' never runs.
        Return Nothing
    End Function

    ''' <summary>
    ''' Occurs when the control is redrawn.
    ''' </summary>
    ''' <param name="e">A PaintEventArgs that contains the event data</param>
    Protected Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e) ' All graphics operations showld be performed by the 'e.Graphics' object.
        Dim rect As Rectangle
        rect = Me.ClientRectangle
        ' In the hidden phase nothing is drawn at run time and the background shows through.
        ' The designer always draws.
        If m_IsVisible Then
            ' Draw the image
            OnDrawPicture(e.Graphics, rect)
            OnDrawText(e.Graphics, rect) ' And text
            OnDrawBorder(e.Graphics) ' Draw blinking label border

        Else
            ' Show the label in design mode
            If Me.DesignMode Then
                OnDrawPicture(e.Graphics, rect)
                OnDrawText(e.Graphics, rect)
                OnDrawBorder(e.Graphics)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used to draw the BlinkingLabel picture.
    ''' </summary>
    ''' <param name="gr">The Graphics object used to draw the image.</param>
    ''' <param name="rect">The rectangle in which the image will be drawn.</param>
    Protected Overridable Sub OnDrawPicture(ByVal gr As Graphics, ByRef rect As Rectangle)
        If (Not IsNothing(m_Picture)) Then

            ' Store the size and create the Rectangle
            Dim imgSize As Rectangle = New Rectangle(0, 0, m_Picture.Width, m_Picture.Height)

            ' Offset the x-coordinate
            rect.X = rect.X + 7
            ' Left align the picture and center it
            Dim location As Point = New Point(rect.X, CInt((rect.Height / 2) - (imgSize.Height / 2)))

            gr.DrawImage(m_Picture, location)

            ' Offset the x-coordinate and adjust the width
            rect.X = rect.X + imgSize.Width + 4
            rect.Width = rect.Width - (imgSize.Width + 6)
        Else
            ' Offset the x-coordinate
            rect.X = rect.X + 7
            rect.Width = rect.Width - 7
        End If
    End Sub

    ''' <summary>
    ''' Used to draw the text.
    ''' </summary>
    ''' <param name="gr">The Graphics object used to draw the text.</param>
    ''' <param name="rect">The rectangle in which the text are to be drawn.</param>
    Protected Overridable Sub OnDrawText(ByVal gr As Graphics, ByRef rect As Rectangle)
        Dim location As Point
        ' The text is clipped to the remaining width, so a picture can cause the "..." suffix.
        Dim text As String = ClipText(Me.Text, Me.Font, gr, rect.Width)
        ' The drawn text is centered in what the picture leaves: x 7, width 143 and text width
        ' 40 give 7 + 71.5 - 20 - 4 = 54.
        Dim startX As Integer = rect.X + CInt((rect.Width / 2) - (gr.MeasureString(text, Me.Font).Width / 2))


        startX = startX - 4
        ' Center the text vertically
        location = New Point(startX, CInt((rect.Height / 2) - (Me.Font.Height / 2)))

        Using br As New SolidBrush(Me.ForeColor)
            gr.DrawString(text, Me.Font, br, location.X, location.Y)
        End Using
    End Sub

    ''' <summary>
    ''' Draws the "3D" border around the control.
    ''' </summary>
    ''' <param name="gr">The Graphics object used to draw the border.</param>
    Protected Overridable Sub OnDrawBorder(ByVal gr As Graphics)
        ControlPaint.DrawBorder3D(gr, Me.ClientRectangle, m_BorderStyle)
    End Sub

    ''' <summary>
    ''' Occurs when the background of the control has to be painted.
    ''' </summary>
    ''' <param name="pevent">
    ''' A System.Windows.Forms.PaintEventArgs that contains the event data.
    ''' </param>
    Protected Overrides Sub OnPaintBackground(ByVal pevent As PaintEventArgs)
        MyBase.OnPaintBackground(pevent)

        If Not Me.DesignMode Then
            If Not m_IsVisible Then
                ' Let the parent paint the background
                Using br As New SolidBrush(Me.Parent.BackColor)
                    pevent.Graphics.FillRectangle(br, Me.ClientRectangle)
                End Using
            End If
        End If
    End Sub

    ''' <summary>
    ''' Occurs when the control is resized.
    ''' </summary>
    ''' <param name="e">An System.EventArgs that contains the event data.</param>
    Protected Overrides Sub OnResize(ByVal e As System.EventArgs)
        MyBase.OnResize(e)
        ' ResizeRedraw is not set here, so the centered text is repositioned by this call.
        Me.Invalidate()
    End Sub

#End Region

End Class
