''' <summary>
''' HookProc matches HookProcHandler, so a derived class can hand it to OPENFILENAME.lpfnHook from
''' RunDialog.
''' </summary>
Public MustInherit Class CommonDialogEx
    Implements IDisposable

#Region "Fields"

    Private _handle As IntPtr = IntPtr.Zero
    Private _owner As IntPtr = IntPtr.Zero

    Private _dialog As NativeWindowEx

    Private _location As Point
    Private _size As Size

    Private _sizechangedsuspended As Boolean = True

#End Region

#Region "Methods"

    ''' <summary>
    ''' Runs a common dialog box with a default owner.
    ''' </summary>
    ''' <param name="hwndOwner"></param>
    ''' <returns></returns>
    ''' <remarks>Implemented in the inherited class</remarks>
    Protected MustOverride Function RunDialog(ByVal hwndOwner As IntPtr) As Boolean

    ''' <summary>
    ''' Override this method to handle the Notification messages
    ''' </summary>
    ''' <param name="ptr">LParam value</param>
    ''' <remarks></remarks>
    Protected MustOverride Sub NotifyMessege(ByVal ptr As IntPtr)

    Protected MustOverride Sub InitDialog()

    Protected MustOverride Sub DialogSizeChanged()

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        If Not _dialog Is Nothing Then
            _dialog.ReleaseHandle()
            _dialog = Nothing
        End If
        GC.Collect()
    End Sub

    Protected Sub SuspendSizeChanged()
        _sizechangedsuspended = True
    End Sub

    Protected Sub ResumeSizeChanged()
        _sizechangedsuspended = False
    End Sub

    Protected Function HookProc(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

        Select Case wMsg
            Case Win32Native.WindowMessage.WM_INITDIALOG
                'get the HWND of the parent window of the hook dialog, which is the common dialog itself
                _handle = Win32Native.GetParent(hWnd)

                ' A repeat initialisation releases the earlier subclass first, so only one
                ' NativeWindowEx is attached and DialogWndProc is not raised twice per message.
                If Not _dialog Is Nothing Then
                    RemoveHandler _dialog.WndProcMessage, AddressOf DialogWndProc
                    _dialog.ReleaseHandle()
                    _dialog = Nothing
                End If
                SuspendSizeChanged()
                _dialog = New NativeWindowEx
                _dialog.AssignHandle(_handle)
                AddHandler _dialog.WndProcMessage, AddressOf DialogWndProc

                ' The location and size are read before InitDialog, so derived code starts with
                ' current values.
                SetLocationAndSizeProperties()
                InitDialog()

            Case Win32Native.WindowMessage.WM_SIZE
                SetLocationAndSizeProperties()

            Case Win32Native.WindowMessage.WM_NOTIFY
                ' catches the notification messages
                ' and pass the LParam to the internal NotifyMessage virtual
                NotifyMessege(lParam)

            Case Win32Native.WindowMessage.WM_DESTROY
                'the common dialog is being destroyed, so its handle is no longer valid
                _handle = IntPtr.Zero

        End Select

        ' Zero lets the dialog perform default processing for every message.
        Return IntPtr.Zero
    End Function

    Protected Sub DialogWndProc(ByVal sender As Object, ByRef m As Windows.Forms.Message)
        ' These messages arrive on the dialog window itself, not on the hook window seen in
        ' HookProc.
        If m.Msg = &H214 Or m.Msg = Win32Native.WindowMessage.WM_SIZE Then
            SetLocationAndSizeProperties()
            DialogSizeChanged()
        End If
        ' This is set before the base procedure runs, and the base procedure can still overwrite
        ' it.
        m.Result = IntPtr.Zero
    End Sub

    Public Function ShowDialog() As DialogResult
        'If owner is 0, the dialog is owner-less.
        SuspendSizeChanged()

        _owner = IntPtr.Zero
        If RunDialog(_owner) Then
            Return DialogResult.OK
        Else
            Return DialogResult.Cancel
        End If
    End Function

    Public Function ShowDialog(ByVal owner As System.Windows.Forms.IWin32Window) As DialogResult
        SuspendSizeChanged()

        ' owner must not be Nothing, or this line throws NullReferenceException.
        _owner = owner.Handle
        If RunDialog(_owner) Then
            Return DialogResult.OK
        Else
            Return DialogResult.Cancel
        End If
    End Function

    Public Sub SetLocationAndSizeProperties()
        ' Initialize the location and size
        Dim rc As Rectangle           ' rectangle storing current location and size
        Dim hParent As IntPtr             ' handle containing the parent window

        Win32Native.GetWindowRect(_handle, rc)
        hParent = Win32Native.GetParent(_handle)
        ' GetParent returns the owner for an owned top-level window. Location is therefore
        ' relative to the owner's client area, or to the desktop when there is none.
        If hParent.Equals(IntPtr.Zero) Then hParent = Win32Native.GetDesktopWindow

        ' make the rectangle relative to the original owner. This corresponds
        ' to the SDK spec that states that the location is relative to the parent window
        Win32Helper.ConvertScreenToClient(hParent, rc)

        ' update the location and size
        _location = New Point(rc.X, rc.Y)
        _size = New Size(rc.Width, rc.Height)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Gets the HWND handle of the common dialog after it is created. The handle is only valid until the WM_DESTROY method is called.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Handle() As IntPtr
        Get
            ' IntPtr.Zero before WM_INITDIALOG and after WM_DESTROY.
            Return _handle
        End Get
    End Property

    Public ReadOnly Property Owner() As IntPtr
        Get
            Return _owner
        End Get
    End Property

    Public ReadOnly Property Size() As Size
        Get
            Return _size
        End Get
    End Property

    Public ReadOnly Property Location() As Point
        Get
            Return _location
        End Get
    End Property

#End Region

End Class
