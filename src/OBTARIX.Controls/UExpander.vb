' Provides a container panel with a painted caption strip on one side that collapses the control
' down to that strip and expands it again when the strip is clicked. Every caption setter funnels
' into PropertyChanged, which reserves the strip through DockPadding so docked children stay clear
' of it, then repaints. OnPaint draws the strip horizontally into a temporary bitmap and rotates
' it a quarter turn for the Left and Right positions. ChangeControlSize saves or restores the size
' on each toggle and raises OnCollapse or OnExpande. CExpanderDesigner lets child controls be
' dropped on the panel at design time and outlines it with a dashed border.
Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Drawing2D


#Region "Enums"

''' <summary>
''' Side that holds the caption strip; it picks the padded edge, the dimension a collapse shrinks,
''' and whether the strip is drawn rotated.
''' </summary>
Public Enum ECaptionPosition
    Top
    Bottom
    Left
    Right
End Enum

#End Region

#Region "Expender Control"

''' <summary>
''' Binding CExpanderDesigner makes the form designer treat the control as a parent that accepts
''' child controls.
''' </summary>
<Designer(GetType(CExpanderDesigner)), DesignTimeVisible(True)>
Public Class UExpander

#Region "Vairables"
    ''' <summary>
    ''' Strip thickness in pixels; it is also the collapsed height (Top/Bottom), the padding depth,
    ''' the mouse hot-area depth and the basis of the expand box size.
    ''' </summary>
    Private _captionsize As Integer = 22
    Private _captiontext As String = String.Empty
    Private _captionposition As ECaptionPosition = ECaptionPosition.Right
    Private _captioncolor1 As Color = Color.FromArgb(198, 210, 248)
    Private _captioncolor2 As Color = Color.FromArgb(255, 255, 255)
    Private _captionlgm As LinearGradientMode = LinearGradientMode.Horizontal
    Private _captiontextalignment As HorizontalAlignment = HorizontalAlignment.Right
    Private _captioncolorswitch As Boolean = False
    Private _captionbordercolor As Color = Color.DarkGray
    Private _captionfont As Font = New Font("Microsoft Sans Serif", 8.25, FontStyle.Regular)
    Private _captionforecolor As Color = SystemColors.WindowText
    Private _expanded As Boolean = True
    Private _iscaptionhighlighted As Boolean = False

    ''' <summary>
    ''' Size saved by the last collapse and written back on the next expand; it holds 0 until the
    ''' first collapse.
    ''' </summary>
    Private _bksize As Integer
    ''' <summary>
    ''' True when the last collapse saved a height (Top/Bottom), False when it saved a width.
    ''' </summary>
    Private _bkheight As Boolean
    ''' <summary>
    ''' No property writes this field, so it stays True and the Left and Right alignments in OnPaint
    ''' always leave room for the expand box.
    ''' </summary>
    Private _showarrow As Boolean = True
    Private _captionshowborder As Boolean = True
#End Region

    Public Sub New()
        InitializeComponent()

        ' Full user painting with double buffering draws the strip without flicker, and
        ' ResizeRedraw repaints it whenever the control changes size.
        Me.SetStyle(ControlStyles.ResizeRedraw, True)
        Me.SetStyle(ControlStyles.AllPaintingInWmPaint, True)
        Me.SetStyle(ControlStyles.UserPaint, True)
        Me.SetStyle(ControlStyles.DoubleBuffer, True)
        Me.SetStyle(ControlStyles.SupportsTransparentBackColor, True)
        Me.SetStyle(ControlStyles.ContainerControl, True)
    End Sub

#Region "Property"

    <DefaultValue(GetType(Integer), "22")>
    Public Property CaptionSize() As Integer
        Get
            Return _captionsize
        End Get
        Set(ByVal Value As Integer)
            ' Setters call PropertyChanged only on a real change, so assigning the current value
            ' neither resets padding nor repaints.
            If Value <> _captionsize Then
                _captionsize = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(String), "")> Public Property CaptionText() As String
        Get
            Return _captiontext
        End Get
        Set(ByVal Value As String)

            If Value <> _captiontext Then
                _captiontext = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(ECaptionPosition), "Right")> Public Property CaptionPosition() As ECaptionPosition
        Get
            Return _captionposition
        End Get
        Set(ByVal Value As ECaptionPosition)
            If Value <> _captionposition Then
                _captionposition = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "198,210,248")> Public Property CaptionColor1() As Color
        Get
            Return _captioncolor1
        End Get
        Set(ByVal Value As Color)
            ' Colors are compared by ARGB value, so a named color and an unnamed color with the
            ' same channels count as equal, which Color equality alone would not do.
            If Value.ToArgb <> _captioncolor1.ToArgb Then
                _captioncolor1 = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "255,255,255")> Public Property CaptionColor2() As Color
        Get
            Return _captioncolor2
        End Get
        Set(ByVal Value As Color)
            If Value.ToArgb <> _captioncolor2.ToArgb Then
                _captioncolor2 = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(LinearGradientMode), "Horizontal")> Public Property CaptionLGM() As LinearGradientMode
        Get
            Return _captionlgm
        End Get
        Set(ByVal Value As LinearGradientMode)
            If Value <> _captionlgm Then
                _captionlgm = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "False")> Public Property CaptionColorSwitch() As Boolean
        Get
            Return _captioncolorswitch
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _captioncolorswitch Then
                _captioncolorswitch = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(HorizontalAlignment), "Right")> Public Property CaptionTextAlignment() As HorizontalAlignment
        Get
            Return _captiontextalignment
        End Get
        Set(ByVal Value As HorizontalAlignment)
            If Value <> _captiontextalignment Then
                _captiontextalignment = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Color), "DarkGray")> Public Property CaptionBorderColor() As Color
        Get
            Return _captionbordercolor
        End Get
        Set(ByVal Value As Color)
            If Value.ToArgb <> _captionbordercolor.ToArgb Then
                _captionbordercolor = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Font), "Microsoft Sans Serif, 8.25pt")> Public Property CaptionFont() As Font
        Get
            Return _captionfont
        End Get
        Set(ByVal Value As Font)
            ' Unlike the other setters there is no comparison here, so every assignment repaints,
            ' even with the same font.
            _captionfont = Value
            PropertyChanged()
        End Set
    End Property

    <DefaultValue(GetType(Color), "WindowText")> Public Property CaptionForeColor() As Color
        Get
            Return _captionforecolor
        End Get
        Set(ByVal Value As Color)
            If Value.ToArgb <> _captionforecolor.ToArgb Then
                _captionforecolor = Value
                PropertyChanged()
            End If
        End Set
    End Property

    <DefaultValue(GetType(Boolean), "True")> Public Property CaptionShowBorder() As Boolean
        Get
            Return _captionshowborder
        End Get

        Set(ByVal value As Boolean)
            If value <> _captionshowborder Then
                _captionshowborder = value
                PropertyChanged()
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Clears all padding, then pads only the caption side, so switching position leaves no stale
    ''' padding on the old side. With a size of 22, Top and Bottom get 22, Left gets 20 and Right
    ''' gets 21.
    ''' </summary>
    Protected Sub PropertyChanged()
        Me.DockPadding.All = 0

        Select Case _captionposition
            Case ECaptionPosition.Top
                Me.DockPadding.Top = _captionsize
            Case ECaptionPosition.Bottom
                Me.DockPadding.Bottom = _captionsize
            Case ECaptionPosition.Left
                Me.DockPadding.Left = _captionsize - 2
            Case ECaptionPosition.Right
                Me.DockPadding.Right = _captionsize - 1
        End Select
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Resizes first, then pads and repaints, so the first repaint already sees the new size.
    ''' </summary>
    <Browsable(False)> Public Property Expanded() As Boolean
        Get
            Return _expanded
        End Get
        Set(ByVal Value As Boolean)
            If Value <> _expanded Then
                _expanded = Value
                ChangeControlSize()
                PropertyChanged()
            End If
        End Set
    End Property

#Region "Events"
    ''' <summary>
    ''' Raised by ChangeControlSize after the size has changed, both from the Expanded setter and
    ''' from a click on the strip.
    ''' </summary>
    Public Event OnExpande(ByVal sender As Object, ByVal e As System.EventArgs)
    Public Event OnCollapse(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Paint"
    ''' <summary>
    ''' The strip bitmap is as long as the side it runs along and as thick as the caption, then it
    ''' is drawn rotated into place. Any exception raised while painting is caught and ignored.
    ''' </summary>
    Protected Overloads Overrides Sub OnPaint(ByVal e As PaintEventArgs)

        Try

            Dim g As Graphics
            g = e.Graphics

            'Définition de la hauteur et de la largeur de l'image intermédiaire
            Dim bkSize As Integer = _captionsize
            Dim bmpWidth As Integer
            Dim degreeToRotate As Single
            Dim orientationMode As Integer
            ' For Left and Right the bitmap's length is the control height, because the quarter
            ' turn later lays the bitmap's width along the vertical axis.
            If _captionposition = ECaptionPosition.Top Or _captionposition = ECaptionPosition.Bottom Then
                bmpWidth = Me.Width
                degreeToRotate = 0
                orientationMode = 0
            ElseIf _captionposition = ECaptionPosition.Left Or _captionposition = ECaptionPosition.Right Then
                bmpWidth = Me.Height
                degreeToRotate = 90
                orientationMode = 1
            End If

            'Création de l'image intermédiaire
            Dim bmpTemplate As New Bitmap(bmpWidth, bkSize)
            Dim tempG As Graphics = Graphics.FromImage(bmpTemplate)

            Dim rect As Rectangle = New Rectangle(0, 0, bmpWidth, bkSize)

            'Création d'un objet Brush pour le Fond de l'image intermédiaire
            Dim leftGlassBrush As LinearGradientBrush
            ' CaptionColorSwitch only swaps which color starts and which ends the gradient.
            If _captioncolorswitch = False Then
                leftGlassBrush = New LinearGradientBrush( _
                                                            rect, _
                                                            _captioncolor1, _
                                                            _captioncolor2, _
                                                            _captionlgm _
                                                        )
            Else
                leftGlassBrush = New LinearGradientBrush( _
                                                            rect, _
                                                            _captioncolor2, _
                                                            _captioncolor1, _
                                                            _captionlgm _
                                                        )
            End If

            'Dessiner le rectangle sur l'image intermédiaire
            tempG.FillRectangle(leftGlassBrush, rect)
            leftGlassBrush.Dispose()

            'Mesurez la taille de la chaîne de caractères
            Dim sizeF As SizeF = tempG.MeasureString(_captiontext, _captionfont)


            Dim posTextX As Single
            Dim posTextY As Single
            Dim posArrowX As Integer = 0

            'Définissez le positionnement du texte
            If _captiontextalignment = HorizontalAlignment.Left Then
                If _showarrow Then
                    posTextX = 0 + _captionsize + 4
                    posArrowX = 2
                Else
                    posTextX = 0
                End If
            ElseIf _captiontextalignment = HorizontalAlignment.Right Then
                If _showarrow Then
                    posTextX = bmpWidth - sizeF.Width + 5 - _captionsize + 4
                    posArrowX = bmpWidth - _captionsize - 2
                Else
                    posTextX = bmpWidth - sizeF.Width + 5
                End If
            ElseIf _captiontextalignment = HorizontalAlignment.Center Then
                posTextX = bmpWidth / 2 - (sizeF.Width / 2)
            End If

            ' Centers the text across the strip's thickness: a size of 22 and text 13 high give y
            ' = 11 - 6.5 = 4.5.
            posTextY = _captionsize / 2 - (sizeF.Height / 2)

            'Dessiner le texte
            OnDrawGroupBox(tempG, New Rectangle(posArrowX + 2, 1, _captionsize - 3, _captionsize - 4), _expanded)

            Using br As New SolidBrush(_captionforecolor)
                tempG.DrawString(_captiontext, _captionfont, br, posTextX, posTextY)
            End Using

            ' orientationMode is 1 only for rotated strips, which moves the rectangle down 1 and
            ' shortens it by 2. For Top and Bottom the rectangle's lower edge falls at y =
            ' captionsize, one row past the bitmap, so the line at captionsize - 1 is the lower
            ' edge that shows.
            If _captionshowborder Then
                Using p As New Pen(_captionbordercolor)
                    tempG.DrawRectangle(p, New Rectangle(0, orientationMode, bmpWidth - 1, _captionsize - (orientationMode * 2)))
                    tempG.DrawLine(p, 1, _captionsize - 1, bmpWidth, _captionsize - 1)
                End Using
            End If

            ' The container scopes the rotation: EndContainer restores the original transform, so
            ' later painting is not rotated.
            Dim r As GraphicsContainer = g.BeginContainer

            'Dessine la nouvelle image intermédiaire à la verticale sur l'image sous-jacente

            Dim m As Drawing2D.Matrix = g.Transform
            ' A 90 degree turn about the origin maps bitmap point (x, y) to screen point (-y, x),
            ' so the strip's length runs downward and its thickness runs leftward.
            m.RotateAt(degreeToRotate, New PointF(0, 0), MatrixOrder.Append)
            g.Transform = m

            Dim y As Single

            Select Case _captionposition
                Case ECaptionPosition.Top
                    y = 0
                Case ECaptionPosition.Bottom
                    y = Me.Height - _captionsize
                Case ECaptionPosition.Left
                    ' With that mapping, Left at a size of 22 puts bitmap row 0 at x 21 and row 21
                    ' at x 0. Right with a width of 300 puts row 0 at x 300 and row 21 at x 279,
                    ' along the right edge.
                    y = -_captionsize + 1
                Case ECaptionPosition.Right
                    y = -Me.Width
            End Select

            g.DrawImage(bmpTemplate, 0, y)
            tempG.Dispose()
            tempG = Nothing
            bmpTemplate.Dispose()
            bmpTemplate = Nothing
            g.EndContainer(r)
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Draws the square expand box. Its size always comes from captionsize - 9 and ignores the
    ''' width and height of rect. The X shift lands on the caller's temporary rectangle, so it only
    ''' moves this box. For a size of 22 the square is 13 pixels at y 4 (rect.Y 1 + 3).
    ''' </summary>
    Protected Overridable Sub OnDrawGroupBox(ByVal gr As Graphics, ByRef rect As System.Drawing.Rectangle, ByVal expand As Boolean)
        rect.X = rect.X + 2
        Dim r As Rectangle = New Rectangle(rect.X, rect.Y + 3, _captionsize - 9, _captionsize - 9)
        gr.FillRectangle(System.Drawing.SystemBrushes.Window, r)

        Using p As New Pen(System.Drawing.SystemColors.WindowText, 1.0F)
            gr.DrawRectangle(p, r)
            ' The horizontal bar is always drawn, and the vertical bar only when collapsed, so the
            ' box shows minus when expanded and plus when collapsed. CInt rounds 6.5 to 6 here,
            ' because it rounds halves to even.
            If Not expand Then gr.DrawLine(p, r.X + CInt(r.Width / 2), r.Y + 3, r.X + CInt(r.Width / 2), r.Y + r.Height - 3)
            gr.DrawLine(p, r.X + 3, r.Y + CInt(r.Height / 2), r.X + r.Width - 3, r.Y + CInt(r.Height / 2))
        End Using
    End Sub

#Region "Mouse Events"
    'Vérifie si la souris passe sur l'entête
    Protected Overloads Overrides Sub OnMouseMove(ByVal e As MouseEventArgs)
        MyBase.OnMouseMove(e)
        Dim inCaptionHotArea As Boolean = False

        ' The hot area is the caption strip measured from the caption edge. These tests are
        ' inclusive, while OnMouseDown uses strict ones, so a point exactly captionsize from the
        ' edge gets the hand cursor but does not toggle.
        Select Case _captionposition
            Case ECaptionPosition.Top
                If e.Y <= _captionsize Then
                    inCaptionHotArea = True
                End If
            Case ECaptionPosition.Bottom
                If e.Y >= Me.Height - _captionsize Then
                    inCaptionHotArea = True
                End If
            Case ECaptionPosition.Left
                If e.X <= _captionsize Then
                    inCaptionHotArea = True
                End If
            Case ECaptionPosition.Right
                If e.X >= Me.Width - _captionsize Then
                    inCaptionHotArea = True
                End If

        End Select

        If inCaptionHotArea Then
            ' The cursor is set on every move, so the hand shows only while the pointer moves over
            ' the strip.
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Hand
            _iscaptionhighlighted = True

        Else
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
            _iscaptionhighlighted = False

        End If

        ' Repaints the whole control on every mouse move, inside or outside the strip.
        Me.Invalidate()

    End Sub

    'Efface le texte Hot si la souris quitte le contrôle
    Protected Overloads Overrides Sub OnMouseLeave(ByVal e As EventArgs)
        MyBase.OnMouseLeave(e)
        If _iscaptionhighlighted Then
            _iscaptionhighlighted = False
            Me.Invalidate()
        End If
    End Sub

    Protected Overloads Overrides Sub OnMouseDown(ByVal e As MouseEventArgs)
        MyBase.OnMouseDown(e)
        Try
            Dim inCaptionHotArea As Boolean = False

            Select Case _captionposition
                Case ECaptionPosition.Top
                    If e.Y < _captionsize Then
                        inCaptionHotArea = True
                    End If
                Case ECaptionPosition.Bottom
                    If e.Y > Me.Height - _captionsize Then
                        inCaptionHotArea = True
                    End If
                Case ECaptionPosition.Left
                    If e.X < _captionsize Then
                        inCaptionHotArea = True
                    End If
                Case ECaptionPosition.Right
                    If e.X > Me.Width - _captionsize Then
                        inCaptionHotArea = True
                    End If

            End Select

            ' The click toggles the field directly, not through Expanded, so PropertyChanged is
            ' skipped. The padding stays as it was, since the position has not changed, and
            ' Refresh repaints at once instead of waiting for the next paint message.
            If inCaptionHotArea Then
                _expanded = Not _expanded
                ChangeControlSize()
                Me.Refresh()
            Else
                Exit Sub
            End If
        Catch ex As Exception
        End Try

    End Sub

#End Region

#Region "Utilitaires"
    'Se produit lorsque le contrôle est affiché pour la première fois
    Private Sub UExpander_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The constructor never calls PropertyChanged, so this is where the padding is first
        ' applied for a position left at its default.
        PropertyChanged()
    End Sub

    'Change la taille d'un contrôle suivant s'il est ouvert ou fermé
    Private Sub ChangeControlSize()
        ' Collapsing stores the current height (Top/Bottom) or width (Left/Right) in _bksize,
        ' then shrinks to the header. Expanding writes _bksize back to the dimension it was
        ' saved from, even if the position has changed since the collapse.
        If _expanded = False Then

            _bkheight = _captionposition = ECaptionPosition.Top Or _captionposition = ECaptionPosition.Bottom
            If _captionposition = ECaptionPosition.Top Or _captionposition = ECaptionPosition.Bottom Then
                _bksize = Me.Height
                Me.Height = _captionsize
            ElseIf _captionposition = ECaptionPosition.Left Or _captionposition = ECaptionPosition.Right Then
                _bksize = Me.Width
                ' The collapsed width is captionsize - 1, matching the Right padding: a size of 22
                ' leaves a 21 pixel wide control.
                Me.Width = _captionsize - 1
            End If
            RaiseEvent OnCollapse(Me, New System.EventArgs)
        Else

            ' Expanding reads _bkheight, not the current position, so the saved size goes back to
            ' the dimension it came from.
            If _bkheight Then
                Me.Height = _bksize
            Else
                Me.Width = _bksize
            End If
            RaiseEvent OnExpande(Me, New EventArgs)
        End If
    End Sub

#End Region

End Class

#End Region

#Region "CExpanderDesigner"

''' <summary>
''' Deriving from ParentControlDesigner lets child controls be placed inside the expander in the
''' designer. This class adds only a dashed outline so the panel stays visible when its edges blend
''' with the form.
''' </summary>
Public Class CExpanderDesigner
    Inherits System.Windows.Forms.Design.ParentControlDesigner

    Dim _borderpen As Drawing.Pen
    Dim _control As UExpander

    Public Sub New()
        ' The pen is created once per designer and released in Dispose, not recreated on every
        ' adornment paint.
        _borderpen = New Drawing.Pen(Drawing.Color.FromKnownColor(Drawing.KnownColor.ControlDarkDark))
        _borderpen.DashStyle = Drawing.Drawing2D.DashStyle.Dash
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then _borderpen.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Public Overrides Sub Initialize(ByVal component As System.ComponentModel.IComponent)
        MyBase.Initialize(component)
        ' Keeps a typed reference to the designed expander so OnPaintAdornments can read its size.
        _control = CType(Me.Control, UExpander)
    End Sub


    Protected Overrides Sub OnPaintAdornments(ByVal pe As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaintAdornments(pe)
        ' Subtracting 2 keeps the 1 pixel right and bottom edges of the dashed outline inside the
        ' control's area.
        pe.Graphics.DrawRectangle(_borderpen, 0, 0, _control.Width - 2, _control.Height - 2)
    End Sub
End Class

#End Region
