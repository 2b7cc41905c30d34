Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Math
Imports System.Windows.Forms

''' <summary>
''' Thin wrappers over user32 calls for reading, writing, placing and centring dialog windows.
''' </summary>
Friend Class Win32Helper

#Region "Methods"

    ''' <summary>
    ''' Retrieves the name of the class to which the specified window belongs.
    ''' </summary>
    ''' <param name="hWnd"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetHClassName(ByVal hWnd As IntPtr) As String
        'Determine the allocate number of bytes for the delegate resultset
        Dim size As Integer = Win32Native.GetClassName(hWnd, String.Empty, 128)

        'Get the text of the control into a string
        Dim className As New StringBuilder(size)
        ' The +1 leaves room for the terminating null, so the builder's capacity holds only the
        ' characters.
        Win32Native.GetClassName(hWnd, className, size + 1)

        Return className.ToString
    End Function

    Friend Shared Function GetControlText(ByVal hParent As IntPtr, ByVal hControl As IntPtr) As String
        Dim id As Integer = Win32Native.GetDlgCtrlID(hControl)
        Return GetControlText(hParent, id)
    End Function

    ''' <summary>
    ''' Retrieves the title or text associated with a control in a dialog box
    ''' </summary>
    ''' <param name="hParent"></param>
    ''' <param name="controlId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Friend Shared Function GetControlText(ByVal hParent As IntPtr, ByVal controlId As Integer) As String

        'Determine the allocate number of bytes for the delegate resultset
        Dim size As Integer = Win32Native.GetDlgItemText(hParent, controlId, String.Empty, 128)

        'Get the text of the control into a string
        Dim controlText As New StringBuilder(size)
        ' The +1 leaves room for the terminating null that the call writes.
        Win32Native.GetDlgItemText(hParent, controlId, controlText, size + 1)

        Return controlText.ToString
    End Function

    Friend Shared Sub SetControlText(ByVal hParent As IntPtr, ByVal hControl As IntPtr, ByVal text As String)
        Dim id As Integer = Win32Native.GetDlgCtrlID(hControl)
        SetControlText(hParent, id, text)
    End Sub

    ''' <summary>
    ''' Sets the title or text of a control in a dialog box
    ''' </summary>
    ''' <param name="hParent"></param>
    ''' <param name="controlId"></param>
    ''' <remarks></remarks>
    Friend Shared Sub SetControlText(ByVal hParent As IntPtr, ByVal controlId As Integer, ByVal text As String)
        Win32Native.SetDlgItemText(hParent, controlId, text)
    End Sub

    Friend Shared Function GetControlRect(ByVal hParent As IntPtr, ByVal hControl As IntPtr) As Rectangle
        Dim rect As New Rectangle
        Win32Native.GetWindowRect(hControl, rect)
        ConvertScreenToClient(hParent, rect)

        Return rect
    End Function

    ''' <summary>
    ''' Moves a window from owner window position
    ''' </summary>
    ''' <param name="hParent"></param>
    ''' <param name="hControl"></param>
    ''' <remarks></remarks>
    Friend Shared Sub SetControlRect(ByVal hParent As IntPtr, ByVal hControl As IntPtr, ByVal rc As Rectangle)
        ' hParent is not used. rc must be in the client coordinates of hControl's parent, and
        ' Width and Height are real sizes.
        Win32Native.MoveWindow(hControl, rc.X, rc.Y, rc.Width, rc.Height, True)
    End Sub

    ''' <summary>
    ''' Center the Dialog at the middle of the screen
    ''' </summary>
    ''' <param name="hWnd"></param>
    ''' <remarks></remarks>
    Friend Shared Sub CenterScreen(ByVal hWnd As IntPtr)
        Dim hDesktop As IntPtr = Win32Native.GetDesktopWindow
        Dim desktopRect As Rectangle = GetControlRect(Nothing, hDesktop)

        Dim dlgRect As Rectangle = GetControlRect(hDesktop, hWnd)
        ' The division yields a Double, and CType rounds half to even. A 1919-wide desktop and a
        ' 600-wide dialog give 659.5, which becomes 660.
        dlgRect.X = CType(desktopRect.Width / 2 - dlgRect.Width / 2, Integer)
        dlgRect.Y = CType(desktopRect.Height / 2 - dlgRect.Height / 2, Integer)

        Win32Native.MoveWindow(hWnd, dlgRect.X, dlgRect.Y, dlgRect.Width, dlgRect.Height, True)
    End Sub

    ''' <summary>
    ''' Center the Dialog over its owner window
    ''' </summary>
    ''' <param name="hOwner"></param>
    ''' <param name="hWnd"></param>
    ''' <remarks></remarks>
    Friend Shared Sub CenterOwner(ByVal hOwner As IntPtr, ByVal hWnd As IntPtr)
        Dim ownerRect As Rectangle = GetControlRect(IntPtr.Zero, hOwner)

        Dim dlgRect As Rectangle = GetControlRect(hOwner, hWnd)
        ' An owner at X 100 and 800 wide, with a 400-wide dialog, gives X = 100 + 400 - 200 = 300.
        dlgRect.X = CType(ownerRect.X + ownerRect.Width / 2 - dlgRect.Width / 2, Integer)
        dlgRect.Y = CType(ownerRect.Y + ownerRect.Height / 2 - dlgRect.Height / 2, Integer)

        ' The left and top clamps run first. The right and bottom clamps below run last, so they
        ' win when the dialog is larger than the desktop.
        If dlgRect.X < 0 Then dlgRect.X = 0
        If dlgRect.Y < 0 Then dlgRect.Y = 0

        Dim hDesktop As IntPtr = Win32Native.GetDesktopWindow
        Dim desktopRect As Rectangle = GetControlRect(Nothing, hDesktop)

        hDesktop = Nothing
        If dlgRect.X + dlgRect.Width > desktopRect.Width Then
            dlgRect.X = desktopRect.Width - dlgRect.Width
        End If
        If dlgRect.Y + dlgRect.Height > desktopRect.Height Then
            dlgRect.Y = desktopRect.Height - dlgRect.Height
        End If

        Win32Native.MoveWindow(hWnd, dlgRect.X, dlgRect.Y, dlgRect.Width, dlgRect.Height, True)
    End Sub

    ''' <summary>
    ''' On entry rc holds a RECT from GetWindowRect, with right in Width and bottom in Height. Both
    ''' corners are converted, then subtracted. Screen 100,50 to 500,350 with client origin 80,40
    ''' gives X 20, Y 10, Width 400, Height 300.
    ''' </summary>
    Friend Shared Sub ConvertScreenToClient(ByVal hParent As IntPtr, ByRef rc As Rectangle)
        Dim location As Point = New Point(rc.X, rc.Y)
        Dim size As Point = New Point(rc.Width, rc.Height)

        Win32Native.ScreenToClient(hParent, location)
        Win32Native.ScreenToClient(hParent, size)

        rc.X = location.X
        rc.Y = location.Y
        rc.Width = size.X - location.X
        rc.Height = size.Y - location.Y
    End Sub

    ''' <summary>
    ''' Takes a real rectangle. On return, Width and Height hold the right and bottom screen
    ''' coordinates, not a size. 20,10 sized 400x300 with origin 80,40 gives 100, 50, 500, 350.
    ''' </summary>
    Friend Shared Sub ConvertClientToScreen(ByVal hParent As IntPtr, ByRef rc As Rectangle)
        Dim location As Point = New Point(rc.X, rc.Y)
        Dim size As Point = New Point((rc.Width + rc.X), (rc.Height + rc.Y))

        Win32Native.ClientToScreen(hParent, location)
        Win32Native.ClientToScreen(hParent, size)

        rc.X = location.X
        rc.Y = location.Y
        rc.Width = size.X
        rc.Height = size.Y
    End Sub

#End Region

End Class
