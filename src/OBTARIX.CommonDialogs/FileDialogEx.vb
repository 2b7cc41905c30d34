Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.ComponentModel

Public MustInherit Class FileDialogEx
    Inherits CommonDialogEx

    'Dauerhafte Konstanten
    Private Const MAX_PATH As Integer = 260
    ''' <summary>
    ''' 260 * 256 = 66,560, the size used for the selection buffers.
    ''' </summary>
    Private Const MAX_FILES_BUFFER_SIZE As Integer = MAX_PATH * 256
    Private Const ASCII_NULL As Byte = 0
    Private Const ASCII_SPACE As Byte = 32
    ''' <summary>
    ''' The encoding of the dialog's ANSI strings, as the marshaller writes them: the ANSI code
    ''' page on Windows, UTF-8 under Mono.
    ''' </summary>
    Private Shared ReadOnly AnsiEncoding As Encoding = If(Environment.OSVersion.Platform = PlatformID.Win32NT, Encoding.Default, Encoding.UTF8)

    'Lokale Kopien von Variablen und Objekten
    Private _ofn As Win32Native.OPENFILENAME
    Private _flags As Win32Native.FileDialogFlags
    Private _fdinitargs As InitFileDialogEventArgs
    Private _fdsizeargs As FileDialogSizeEventArgs
    Private _filename As String = String.Empty
    Private _filenames() As String
    Private _filter As String = String.Empty
    Private _initialdirectory As String = String.Empty
    Private _defaultextension As String = String.Empty

    'Variablen für ControlsHandles
    Private _hChkReadOnly As IntPtr = IntPtr.Zero
    Private _hCboFilter As IntPtr = IntPtr.Zero
    Private _hLblFilter As IntPtr = IntPtr.Zero
    Private _hCboDrivesAndFolders As IntPtr = IntPtr.Zero
    Private _hLblDrivesAndFolders As IntPtr = IntPtr.Zero
    Private _hCboFile As IntPtr = IntPtr.Zero
    Private _hLblFile As IntPtr = IntPtr.Zero
    Private _hLsvContent As IntPtr = IntPtr.Zero
    Private _hBtnOk As IntPtr = IntPtr.Zero
    Private _hBtnCancel As IntPtr = IntPtr.Zero
    Private _hBtnHelp As IntPtr = IntPtr.Zero
    Private _hToolbar As IntPtr = IntPtr.Zero
    Private _hPlacesbar As IntPtr = IntPtr.Zero
    ' True until SetSpaceTop or SetSpaceLeft has moved a child with ID_CBOFILE in this enumeration.
    Private _isfirst As Boolean

    Public Sub New()
        MyBase.New()

        'Allgemeine Vorbereitung der Objekte
        _ofn = New Win32Native.OPENFILENAME       'Objekt für FileDialog
        ' lStructSize must hold the marshaled size of the structure.
        _ofn.lStructSize = Marshal.SizeOf(_ofn)
        _flags = Win32Native.FileDialogFlags.Default 'Always set this flags, the class only to work for open save folder dialog
        _ofn.hInstance = Marshal.GetHINSTANCE(Me.GetType().Module) 'Get the instance from the current assembly for the restore the code after used the dialog

        'Eigenes Event Argument für InitFileDialogEvent
        _fdinitargs = New InitFileDialogEventArgs         'Objekt erstellen
        ' These handlers route the event args' methods back to this dialog. The same args
        ' objects are reused for every InitFileDialog and FileDialogSizeChanged event.
        AddHandler _fdinitargs.OnSetDialogSpace, AddressOf Me.FD_OnSetDialogSpace
        AddHandler _fdinitargs.OnGetControlRect, AddressOf Me.FD_OnGetControlRect
        AddHandler _fdinitargs.OnGetControlText, AddressOf Me.FD_OnGetControlText
        AddHandler _fdinitargs.OnSetControlText, AddressOf Me.FD_OnSetControlText
        AddHandler _fdinitargs.OnAddControl, AddressOf Me.FD_OnAddControl

        'Eigenes Event Argument für FileDialogSizeChanged
        _fdsizeargs = New FileDialogSizeEventArgs
        AddHandler _fdsizeargs.OnGetControlRect, AddressOf Me.FD_OnGetControlRect
    End Sub

    ''' <summary>
    ''' Handles must be read before InitFileDialog fires. The handlers' rect, text and space
    ''' requests go through these fields, which stay IntPtr.Zero until then.
    ''' </summary>
    Private Sub InitDone()

        'GetPointers
        GetDefaultControlsPointers()

        'Feuert das Ereignis
        RaiseEvent InitFileDialog(Me, _fdinitargs)
    End Sub

    ''' <summary>
    ''' Built-in controls are found by their dialog IDs. An ID the dialog lacks leaves its field
    ''' IntPtr.Zero.
    ''' </summary>
    Private Sub GetDefaultControlsPointers()
        Dim parenthwnd As IntPtr = Me.Handle
        _hChkReadOnly = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_CHKREADONLY)
        _hCboFilter = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_CBOFILTER)
        _hLblFilter = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_LBLFILTER)
        _hCboDrivesAndFolders = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_CBODRIVESANDFOLDERS)
        _hLblDrivesAndFolders = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_LBLDRIVESANDFOLDERS)
        _hCboFile = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_CBOFILE)
        _hLblFile = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_LBLFILE)
        _hLsvContent = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_LISTBOX)
        _hBtnOk = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_BTNOK)
        _hBtnCancel = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_BTNCANCEL)
        _hBtnHelp = Win32Native.GetDlgItem(parenthwnd, Win32Native.FileDlgItem.ID_BTNHELP)

        'Get the other Handles
        Win32Native.EnumChildWindows(parenthwnd, _
            New Win32Native.EnumChildWindowsHandle(AddressOf GetOtherPointers), 0)
    End Sub

    ''' <summary>
    ''' This runs for every child window. Toolbars are recognised by class name, matched
    ''' case-insensitively, and then told apart by control ID.
    ''' </summary>
    Private Function GetOtherPointers(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim classname As String = Win32Helper.GetHClassName(hWnd)
        Select Case classname.ToLower()
            Case "toolbarwindow32"
                'Wenn Toolbar auslesen
                Dim id As Integer = Win32Native.GetDlgCtrlID(hWnd)
                Select Case id
                    Case Win32Native.FileDlgItem.ID_TOOLBAR
                        'Toolbar
                        _hToolbar = hWnd
                    Case Win32Native.FileDlgItem.ID_PLACESBAR
                        'Placesbar
                        _hPlacesbar = hWnd
                End Select
        End Select
        ' Returning True keeps EnumChildWindows going through all children.
        Return True
    End Function

    ''' <summary>
    ''' The flags in e may be combined, and each one is applied with the same amount wh.
    ''' </summary>
    Private Sub FD_OnSetDialogSpace(ByVal e As DialogSpace, ByVal wh As Integer)
        'Das Dialogfeld selber vergrößern
        Dim width As Integer = Me.Size.Width
        Dim height As Integer = Me.Size.Height
        ' Top shifts every child down by wh, so the new space opens above the existing
        ' controls.
        If (e And DialogSpace.Top) = DialogSpace.Top Then
            height += wh
            _isfirst = True
            Win32Native.EnumChildWindows(Me.Handle, New Win32Native.EnumChildWindowsHandle(AddressOf SetSpaceTop), wh)
        End If
        If (e And DialogSpace.Bottom) = DialogSpace.Bottom Then
            height += wh
        End If
        ' Left shifts every child right by wh, so the new space opens to the left of the
        ' existing controls.
        If (e And DialogSpace.Left) = DialogSpace.Left Then
            width += wh
            _isfirst = True
            Win32Native.EnumChildWindows(Me.Handle, New Win32Native.EnumChildWindowsHandle(AddressOf SetSpaceLeft), wh)
        End If
        If (e And DialogSpace.Right) = DialogSpace.Right Then
            width += wh
        End If
        ' ContentLeft and ContentRight only reshape the file list and do not change the dialog
        ' size. With wh = 30, ContentLeft moves the list 30 right and narrows it by 30, and
        ' ContentRight narrows it by 30 from the right.
        If (e And DialogSpace.ContentLeft) = DialogSpace.ContentLeft Then
            Dim rc As Rectangle = Win32Helper.GetControlRect(Me.Handle, GetHandleFromEnum(FileDialogControl.LsvContent))
            rc.X += wh
            rc.Width -= wh
            Win32Helper.SetControlRect(Me.Handle, GetHandleFromEnum(FileDialogControl.LsvContent), rc)
        End If
        If (e And DialogSpace.ContentRight) = DialogSpace.ContentRight Then
            Dim rc As Rectangle = Win32Helper.GetControlRect(Me.Handle, GetHandleFromEnum(FileDialogControl.LsvContent))
            rc.Width -= wh
            Win32Helper.SetControlRect(Me.Handle, GetHandleFromEnum(FileDialogControl.LsvContent), rc)
        End If
        SetLocationAndSizeProperties()
        ' width and height were read before any child moved. The dialog grows by wh for each
        ' of Top, Bottom, Left and Right requested, so Top plus Bottom with wh = 40 adds 80 to
        ' the height.
        Win32Native.MoveWindow(Me.Handle, Me.Location.X, Me.Location.Y, _
            width, height, True)
    End Sub

    Private Function SetSpaceTop(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim rc As Rectangle = Win32Helper.GetControlRect(Me.Handle, hWnd)
        ' _isfirst is set again before each enumeration. So of the children with ID_CBOFILE only
        ' the first one each enumeration reaches is shifted, while every other child is shifted
        ' on each call.

        If Win32Native.GetDlgCtrlID(hWnd) <> Win32Native.FileDlgItem.ID_CBOFILE Then
            Win32Native.MoveWindow(hWnd, rc.X, rc.Y + lParam, rc.Width, rc.Height, True)
        Else
            If _isfirst Then
                Win32Native.MoveWindow(hWnd, rc.X, rc.Y + lParam, rc.Width, rc.Height, True)
                _isfirst = False
            End If
        End If

        Return True
    End Function

    Private Function SetSpaceLeft(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean
        Dim rc As Rectangle = Win32Helper.GetControlRect(Me.Handle, hWnd)
        ' Same rule as SetSpaceTop, applied horizontally: of the children with ID_CBOFILE only the
        ' first one each enumeration reaches moves right.

        If Win32Native.GetDlgCtrlID(hWnd) <> Win32Native.FileDlgItem.ID_CBOFILE Then
            Win32Native.MoveWindow(hWnd, rc.X + lParam, rc.Y, rc.Width, rc.Height, True)
        Else
            If _isfirst Then
                Win32Native.MoveWindow(hWnd, rc.X + lParam, rc.Y, rc.Width, rc.Height, True)
                _isfirst = False
            End If
        End If

        Return True
    End Function

    Private Sub FD_OnGetControlRect(ByVal e As FileDialogControl, ByRef rc As Rectangle)
        Dim ctrlhwnd As IntPtr = GetHandleFromEnum(e)
        rc = Win32Helper.GetControlRect(Me.Handle, ctrlhwnd)
    End Sub

    Private Sub FD_OnGetControlText(ByVal e As FileDialogControl, ByRef text As String)
        Dim ctrlhwnd As IntPtr = GetHandleFromEnum(e)
        text = Win32Helper.GetControlText(Me.Handle, ctrlhwnd)
    End Sub

    Private Sub FD_OnSetControlText(ByVal e As FileDialogControl, ByRef text As String)
        Dim ctrlhwnd As IntPtr = GetHandleFromEnum(e)
        Win32Helper.SetControlText(Me.Handle, ctrlhwnd, text)
    End Sub

    Private Sub FD_OnAddControl(ByRef ctrl As Control, ByVal location As Point)
        'Setzt das eigene Control als Child des Filedialogs
        Win32Native.SetParent(ctrl.Handle, Me.Handle)
        Win32Native.MoveWindow(ctrl.Handle, location.X, location.Y, ctrl.Width, ctrl.Height, True)
    End Sub

    ''' <summary>
    ''' A value not listed here falls through and returns IntPtr.Zero, the function's default.
    ''' </summary>
    Private Function GetHandleFromEnum(ByVal fdc As FileDialogControl) As IntPtr
        Select Case fdc
            Case FileDialogControl.BtnCancel
                Return _hBtnCancel
            Case FileDialogControl.BtnHelp
                Return _hBtnHelp
            Case FileDialogControl.BtnOk
                Return _hBtnOk
            Case FileDialogControl.CboDrivesAndFolders
                Return _hCboDrivesAndFolders
            Case FileDialogControl.CboFile
                Return _hCboFile
            Case FileDialogControl.CboFilter
                Return _hCboFilter
            Case FileDialogControl.ChkReadOnly
                Return _hChkReadOnly
            Case FileDialogControl.LblDrivesAndFolders
                Return _hLblDrivesAndFolders
            Case FileDialogControl.LblFile
                Return _hLblFile
            Case FileDialogControl.LblFilter
                Return _hLblFilter
            Case FileDialogControl.LsvContent
                Return _hLsvContent
            Case FileDialogControl.Placebar
                Return _hPlacesbar
            Case FileDialogControl.Toolbar
                Return _hToolbar
        End Select

    End Function

    ''' <summary>
    ''' The buffer starts as MAX_PATH NUL characters, and the same size is passed with
    ''' CDM_GETFOLDERPATH. The reply is read back as MAX_PATH bytes with trailing NULs trimmed,
    ''' and the block is freed before returning.
    ''' </summary>
    Private Function GetSelectedFolderPath() As String
        Dim buffer() As Byte
        Dim memaddress As IntPtr = Marshal.StringToHGlobalAnsi(StringHelper.FillChars(ASCII_NULL, MAX_PATH))
        Win32Native.SendMessage(Me.Handle, Win32Native.CommDlgMessage.CDM_GETFOLDERPATH, MAX_PATH, memaddress)
        ReDim buffer(MAX_PATH - 1)
        Marshal.Copy(memaddress, buffer, 0, MAX_PATH)
        Dim folderpath As String = AnsiEncoding.GetString(buffer).TrimEnd(StringHelper.ToChr(ASCII_NULL))
        Marshal.FreeHGlobal(memaddress)
        Return folderpath
    End Function

    ''' <summary>
    ''' Only the blocks allocated by the DefaultExt, Filter and InitialDirectory setters are
    ''' freed. hInstance and hwndOwner are not owned here, so they are only cleared.
    ''' </summary>
    Public Overrides Sub Dispose()
        'Reset Handle (the module instance is not allocated memory)
        If Not _ofn.hInstance.Equals(IntPtr.Zero) Then
            _ofn.hInstance = IntPtr.Zero
        End If

        'Release Pointer
        If Not _ofn.lpstrDefExt.Equals(IntPtr.Zero) Then
            Marshal.FreeHGlobal(_ofn.lpstrDefExt)
            _ofn.lpstrDefExt = IntPtr.Zero
        End If
        If Not _ofn.lpstrFilter.Equals(IntPtr.Zero) Then
            Marshal.FreeHGlobal(_ofn.lpstrFilter)
            _ofn.lpstrFilter = IntPtr.Zero
        End If
        If Not _ofn.lpstrInitialDir.Equals(IntPtr.Zero) Then
            Marshal.FreeHGlobal(_ofn.lpstrInitialDir)
            _ofn.lpstrInitialDir = IntPtr.Zero
        End If
        If Not _ofn.hwndOwner.Equals(IntPtr.Zero) Then
            _ofn.hwndOwner = IntPtr.Zero
        End If

        MyBase.Dispose()
    End Sub

    ''' <summary>
    ''' Owner, hook and flags are written into _ofn only here, so property changes made up to
    ''' this call take effect.
    ''' </summary>
    Protected Overrides Function RunDialog(ByVal hwndOwner As IntPtr) As Boolean
        'Set the owner
        _ofn.hwndOwner = hwndOwner

        'Set the hook
        _ofn.lpfnHook = AddressOf Me.HookProc

        'Set the flags
        _ofn.flags = CInt(_flags)

        'Reserve Marshal memory for the filename
        _ofn.lpstrFile = Marshal.StringToHGlobalAnsi(StringHelper.FillChars(ASCII_NULL, MAX_FILES_BUFFER_SIZE))
        ' nMaxFile matches the NUL characters just allocated for the result buffer.
        _ofn.nMaxFile = MAX_FILES_BUFFER_SIZE

        'Mark in the buffer memory the initial filename if he exists
        If _filename IsNot Nothing AndAlso _filename.Length > 0 Then
            ' The initial name is written at the start of the zero-filled result buffer, which
            ' the dialog uses as the starting file name.
            Dim memaddress As IntPtr = Marshal.StringToHGlobalAnsi(_filename)
            MarshalHelper.Copy(memaddress, _filename.Length, _ofn.lpstrFile, 0)
            Marshal.FreeHGlobal(memaddress)
        End If

        'Display the dialog
        Dim result As Boolean = RunFileDialog(_ofn)
        ' Results are read only on success. On cancel, FileName and FileNames keep their
        ' earlier values.
        If result Then

            'Buffer for File Selection
            Dim buffer(MAX_FILES_BUFFER_SIZE - 1) As Byte

            'Copy the unmanaged Memory to the managed Memory
            Marshal.Copy(_ofn.lpstrFile, buffer, 0, MAX_FILES_BUFFER_SIZE)

            'Get the filenames
            _filename = AnsiEncoding.GetString(buffer).TrimEnd(StringHelper.ToChr(ASCII_NULL))

            'Create an Array from filenames
            Dim filenames() As String = _filename.Split(StringHelper.ToChr(ASCII_NULL))

            ' A multiple selection comes back as the folder, then each name, each ending in
            ' NUL. After trimming and splitting, "C:\dir", "a.txt", "b.txt" gives three parts,
            ' so more than one part means several files were chosen. A single selection yields
            ' one full path.
            If filenames.Length > 1 Then
                Dim pathname As String = filenames(0)
                If Not pathname.EndsWith(IO.Path.DirectorySeparatorChar) Then pathname &= IO.Path.DirectorySeparatorChar
                _filename = pathname & filenames(1)
                ' The upper bound is Length - 2, so three parts give two slots. Every part
                ' except the leading folder is copied across.
                ReDim _filenames(filenames.Length - 2)
                Array.Copy(filenames, 1, _filenames, 0, filenames.Length - 1)
                AddPrefix(_filenames, pathname)
            Else
                'Return all selected files
                _filenames = filenames
            End If

            'Clear the buffer
            Erase buffer
        End If

        'Release the temporary memory
        If Not _ofn.lpstrFile.Equals(IntPtr.Zero) Then
            ' The result buffer is freed whether or not the user confirmed, so lpstrFile is
            ' valid only during RunDialog.
            Marshal.FreeHGlobal(_ofn.lpstrFile)
            _ofn.lpstrFile = IntPtr.Zero
        End If

        Return result
    End Function

    Protected MustOverride Function RunFileDialog(ByVal ofn As Win32Native.OPENFILENAME) As Boolean

    ''' <summary>
    ''' ptr points to an OFNOTIFY, and only its header code is used to choose the notification.
    ''' </summary>
    Protected Overrides Sub NotifyMessege(ByVal ptr As IntPtr)

        'Notification Message from Notify Message Template
        Dim ofn As Win32Native.OFNOTIFY = _
            CType(Marshal.PtrToStructure(ptr, GetType(Win32Native.OFNOTIFY)), Win32Native.OFNOTIFY)

        Select Case ofn.hdr.code
            ' Handles are collected here, before any handler runs, and then the dialog is
            ' centered on its owner.
            Case Win32Native.CommDlgNotification.CDN_INITDONE
                InitDone()
                Win32Helper.CenterOwner(Me.Owner, Me.Handle)
            Case Win32Native.CommDlgNotification.CDN_SELCHANGE
                'Gibt den Selektierten Dateinamen zurück, aber löscht alle bisherigen.
                Dim folderpath As String = GetSelectedFolderPath()
                ' The folder must end in the path separator before AddPrefix puts it in front of
                ' each name.
                If Not folderpath.EndsWith(IO.Path.DirectorySeparatorChar) Then folderpath &= IO.Path.DirectorySeparatorChar
                Dim sbfiles As New StringBuilder(MAX_FILES_BUFFER_SIZE)
                Win32Native.GetDlgItemText(Me.Handle, Win32Native.FileDlgItem.ID_CBOFILE, sbfiles, MAX_FILES_BUFFER_SIZE)
                ' With several names the text reads "a.txt" "b.txt". Stripping the outer
                ' quotes and turning each quote-space-quote into a pipe lets one Split
                ' separate them into a.txt and b.txt.
                Dim files As String = sbfiles.ToString().TrimStart(StringHelper.ToChr(34)).TrimEnd(StringHelper.ToChr(34)).Replace(StringHelper.ToChr(34) & " " & StringHelper.ToChr(34), "|")
                Dim filenames() As String = files.Split("|"c)
                sbfiles = Nothing
                AddPrefix(filenames, folderpath)
                Dim filepath As String = String.Empty
                If filenames.Length > 0 Then
                    filepath = filenames(0)
                End If
                ' No event is raised when the first entry equals the bare folder path.
                If filepath <> folderpath Then
                    RaiseEvent FilesSelected(Me, New SelectedFilesEventArgs(filepath, filenames))
                End If
            Case Win32Native.CommDlgNotification.CDN_FOLDERCHANGE
                ' The list handle is read again on every folder change. Later LsvContent
                ' requests use this handle instead of the one taken at init.
                _hLsvContent = Win32Native.GetDlgItem(Me.Handle, Win32Native.FileDlgItem.ID_LSVCONTENT)
                Dim folderpath As String = GetSelectedFolderPath()
                RaiseEvent FolderChanged(Me, New FolderChangedEventArgs(folderpath))
        End Select

    End Sub

    Protected Overrides Sub InitDialog()
        'Frage wird wenn der Dialog Initialisiert wird
    End Sub

    Protected Overrides Sub DialogSizeChanged()
        RaiseEvent FileDialogSizeChanged(Me, _fdsizeargs)
    End Sub

    Public Event FilesSelected As FilesSelectedEventHandler
    Public Event InitFileDialog As InitFileDialogEventHandler
    Public Event FolderChanged As FolderChangedEventHandler
    Public Event FileDialogSizeChanged As FileDialogSizeChangedEventHandler

    Public Property CheckFileExist() As Boolean
        Get
            Return ((_flags And Win32Native.FileDialogFlags.FileMustExist) = _
                Win32Native.FileDialogFlags.FileMustExist)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                'Setze FileMustExist
                _flags = _flags Or Win32Native.FileDialogFlags.FileMustExist
            Else
                'Entferne FileMustExist
                _flags = _flags And (Not Win32Native.FileDialogFlags.FileMustExist)
            End If
        End Set
    End Property

    Public Property CheckPathExist() As Boolean
        Get
            Return ((_flags And Win32Native.FileDialogFlags.PathMustExist) = _
                Win32Native.FileDialogFlags.PathMustExist)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                'Setze PathMustExist
                _flags = _flags Or Win32Native.FileDialogFlags.PathMustExist
            Else
                'Entferne PathMustExist
                _flags = _flags And (Not Win32Native.FileDialogFlags.PathMustExist)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The value is stored in the same NUL-separated form as Filter, so any pipe in it becomes
    ''' a NUL.
    ''' </summary>
    Public Property DefaultExt() As String
        Get
            Return _defaultextension
        End Get
        Set(ByVal Value As String)
            'Save as Local Object
            _defaultextension = Value

            'If Marshal Pointer is Allocated, Free the Pointer
            If Not _ofn.lpstrDefExt.Equals(IntPtr.Zero) Then
                Marshal.FreeHGlobal(_ofn.lpstrDefExt)
            End If

            'Allocate Pointer with byte count of Defaultextension plus two bytes for double Nullterminating
            _ofn.lpstrDefExt = Marshal.AllocHGlobal(AnsiEncoding.GetByteCount(_defaultextension) + 2)

            'Create a ByteArray
            Dim bteDefaultExt() As Byte = AnsiEncoding.GetBytes(_defaultextension & "||")

            'Replace ASCII_PIPE with ASCII_NULL
            ReplaceByte(bteDefaultExt, StringHelper.ToAsc("|"c), ASCII_NULL)

            'Copy ByteArray to Marshal Memory with buffer size
            Marshal.Copy(bteDefaultExt, 0, _ofn.lpstrDefExt, bteDefaultExt.Length)
        End Set
    End Property

    ''' <summary>
    ''' The property is the inverse of the NoDereferenceLinks flag, so True clears it.
    ''' </summary>
    Public Property DereferenceLinks() As Boolean
        Get
            Return Not _
                ((_flags And Win32Native.FileDialogFlags.NoDereferenceLinks) = _
                Win32Native.FileDialogFlags.NoDereferenceLinks)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                'DereferenceLinks ( 0&)
                _flags = _flags And Not Win32Native.FileDialogFlags.NoDereferenceLinks
            Else
                'NoDereferenceLinks (&H100000)
                _flags = _flags Or Win32Native.FileDialogFlags.NoDereferenceLinks
            End If
        End Set
    End Property

    Public Property FileName() As String
        Get
            Return _filename
        End Get
        Set(ByVal Value As String)
            _filename = Value
        End Set
    End Property

    Public ReadOnly Property FileNames() As String()
        Get
            Return _filenames
        End Get
    End Property

    ''' <summary>
    ''' Every pipe in the value becomes a NUL separator and two NULs are appended. So
    ''' "Text|*.txt" is stored as Text NUL *.txt NUL NUL in 12 bytes: its 10 bytes plus
    ''' one for each added pipe. Value must not be Nothing, since the byte count call rejects a
    ''' null string.
    ''' </summary>
    Public Property Filter() As String
        Get
            Return _filter
        End Get
        Set(ByVal Value As String)
            'Get MarshalStringPtr from Set Value
            _filter = Value

            'If Marshal Pointer is Allocated, Free the Pointer
            If Not _ofn.lpstrFilter.Equals(IntPtr.Zero) Then
                ' The previous block is freed before a new one is allocated, and Dispose frees
                ' the last one.
                Marshal.FreeHGlobal(_ofn.lpstrFilter)
            End If

            'Allocate Pointer with byte count of _filter plus two bytes for double Nullterminating
            _ofn.lpstrFilter = Marshal.AllocHGlobal(AnsiEncoding.GetByteCount(_filter) + 2)

            'Create a ByteArray
            Dim bteFilter() As Byte = AnsiEncoding.GetBytes(_filter & "||")

            'Replace ASCII_PIPE with ASCII_NULL
            ReplaceByte(bteFilter, StringHelper.ToAsc("|"c), ASCII_NULL)

            'Copy ByteArray to Marshal Memory with buffer size
            Marshal.Copy(bteFilter, 0, _ofn.lpstrFilter, bteFilter.Length)
        End Set
    End Property

    Public Property FilterIndex() As Integer
        Get
            Return _ofn.nFilterIndex
        End Get
        Set(ByVal Value As Integer)
            _ofn.nFilterIndex = Value
        End Set
    End Property

    ''' <summary>
    ''' The value is stored in the same NUL-separated form as Filter, so any pipe in the path
    ''' becomes a NUL.
    ''' </summary>
    Public Property InitialDirectory() As String
        Get
            Return _initialdirectory
        End Get
        Set(ByVal Value As String)
            'Get MarshalStringPtr from Set Value
            _initialdirectory = Value

            'If Marshal Pointer is Allocated, Free the Pointer
            If Not _ofn.lpstrInitialDir.Equals(IntPtr.Zero) Then
                Marshal.FreeHGlobal(_ofn.lpstrInitialDir)
            End If

            'Allocate Pointer with byte count of _initialdirectory plus two bytes for double Nullterminating
            _ofn.lpstrInitialDir = Marshal.AllocHGlobal(AnsiEncoding.GetByteCount(_initialdirectory) + 2)

            'Create a ByteArray
            Dim bteInitialDir() As Byte = AnsiEncoding.GetBytes(_initialdirectory & "||")

            'Replace ASCII_PIPE with ASCII_NULL
            ReplaceByte(bteInitialDir, StringHelper.ToAsc("|"c), ASCII_NULL)

            'Copy ByteArray to Marshal Memory with buffer size
            Marshal.Copy(bteInitialDir, 0, _ofn.lpstrInitialDir, bteInitialDir.Length)
        End Set
    End Property

    Public Property ShowHelp() As Boolean
        Get
            Return _
                ((_flags And Win32Native.FileDialogFlags.ShowHelp) = _
                Win32Native.FileDialogFlags.ShowHelp)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                'ShowHelp setzen
                _flags = _flags Or Win32Native.FileDialogFlags.ShowHelp
            Else
                'ShowHelp entfernen
                _flags = _flags And Not Win32Native.FileDialogFlags.ShowHelp
            End If
        End Set
    End Property

    ''' <summary>
    ''' The title lives in _ofn itself, with no separate field.
    ''' </summary>
    Public Property Title() As String
        Get
            Return _ofn.lpstrTitle
        End Get
        Set(ByVal Value As String)
            _ofn.lpstrTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' The property is the inverse of the NoValidate flag, so True clears it.
    ''' </summary>
    Public Property ValidateNames() As Boolean
        Get
            Return Not _
                ((_flags And Win32Native.FileDialogFlags.NoValidate) = _
                Win32Native.FileDialogFlags.NoValidate)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                'ValidateNames (0&)
                _flags = _flags And (Not Win32Native.FileDialogFlags.NoValidate)
            Else
                'NoValidate (&H100)
                _flags = _flags Or Win32Native.FileDialogFlags.NoValidate
            End If
        End Set
    End Property

    Public Property EnableSizing() As Boolean
        Get
            Return _
                    ((_flags And Win32Native.FileDialogFlags.EnableSizing) = _
                    Win32Native.FileDialogFlags.EnableSizing)
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                _flags = _flags Or Win32Native.FileDialogFlags.EnableSizing 'EnableSizing (&H800000)
            Else
                _flags = _flags And Not Win32Native.FileDialogFlags.EnableSizing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only a flagsEx of 0 counts as visible, and setting False stores 1.
    ''' </summary>
    Public Property ShortcutsVisible() As Boolean
        Get
            Return Me._ofn.flagsEx = 0
        End Get
        Set(ByVal value As Boolean)
            If value Then
                Me._ofn.flagsEx = 0
            Else
                Me._ofn.flagsEx = 1
            End If
        End Set
    End Property

    ''' <summary>
    ''' Friend so derived dialogs in this assembly can add flags such as HideReadOnly in their
    ''' constructor.
    ''' </summary>
    Friend Property Flags() As Win32Native.FileDialogFlags
        Get
            Return _flags
        End Get
        Set(ByVal value As Win32Native.FileDialogFlags)
            _flags = value
        End Set
    End Property

End Class

'File Dialog Delegates
Public Delegate Sub FilesSelectedEventHandler(ByVal sender As Object, ByVal e As SelectedFilesEventArgs)
Public Delegate Sub InitFileDialogEventHandler(ByVal sender As Object, ByVal e As InitFileDialogEventArgs)
Public Delegate Sub FolderChangedEventHandler(ByVal sender As Object, ByVal e As FolderChangedEventArgs)
Public Delegate Sub FileDialogSizeChangedEventHandler(ByVal sender As Object, ByVal e As FileDialogSizeEventArgs)

''' <summary>
''' ByRef lets a handler replace the control, rectangle or text, and the code raising the event
''' sees the new value.
''' </summary>
Public Delegate Sub CommDlgAddControlEventHandler(ByRef ctrl As Control, ByVal location As Point)
Public Delegate Sub CommDlgControlRectEventHandler(ByVal e As FileDialogControl, ByRef rc As Rectangle)
Public Delegate Sub CommDlgControlTextEventHandler(ByVal e As FileDialogControl, ByRef text As String)
Public Delegate Sub CommDlgSpaceEventHandler(ByVal e As DialogSpace, ByVal wh As Integer)

''' <summary>
''' Each member is a separate bit, so areas can be combined with Or and tested with And; None
''' (0) selects no area.
''' </summary>
Public Enum DialogSpace As Integer
    None = 0
    Left = 1
    Right = 2
    Top = 4
    Bottom = 8
    ContentLeft = 16
    ContentRight = 32
End Enum

''' <summary>
''' These are sequential identifiers, not bits, so they cannot be combined.
''' </summary>
Public Enum FileDialogControl As Integer
    ChkReadOnly = 0
    CboFilter = 1
    LblFilter = 2
    CboDrivesAndFolders = 3
    LblDrivesAndFolders = 4
    CboFile = 5
    LblFile = 6
    LsvContent = 7
    BtnOk = 8
    BtnCancel = 9
    BtnHelp = 10
    Toolbar = 11
    Placebar = 12
End Enum

