' Declares the comdlg32 and user32 entry points, control IDs, message codes, flag bits and interop
' structures used by the common dialog classes. A file dialog runs by filling OPENFILENAME with
' FileDialogFlags bits and a HookProcHandler delegate and passing it to GetOpenFileName or
' GetSaveFileName. For WM_NOTIFY, the hook's lParam points at an OFNOTIFY whose header code is a
' CommDlgNotification value.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Drawing

Public Class Win32Native

#Region "Api"

    ''' <summary>
    ''' Takes the structure ByRef so fields the dialog writes back reach the caller; False means the
    ''' user cancelled or the call failed.
    ''' </summary>
    <DllImport("comdlg32", SetLastError:=True)> _
    Friend Shared Function GetOpenFileName(ByRef pOpenfilename As OPENFILENAME) As Boolean
    End Function

    <DllImport("comdlg32", SetLastError:=True)> _
    Friend Shared Function GetSaveFileName(ByRef pOpenfilename As OPENFILENAME) As Boolean
    End Function

    ''' <summary>
    ''' CommonDialogEx.SetLocationAndSizeProperties uses this as the reference window when the
    ''' dialog has no parent, so its coordinates stay screen-relative.
    ''' </summary>
    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetDesktopWindow() As IntPtr
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function MoveWindow(ByVal hwnd As IntPtr, ByVal x As Integer, ByVal y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Boolean) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function EnumChildWindows(ByVal hWndParent As IntPtr, ByVal lpEnumFunc As EnumChildWindowsHandle, ByVal lParam As Integer) As Boolean
    End Function

    ''' <summary>
    ''' The StringBuilder overload fills the buffer and returns Boolean; the String overload below
    ''' returns an Integer, which Win32Helper.GetControlText reads as the text length to size its
    ''' builder.
    ''' </summary>
    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetDlgItemText(ByVal hDlg As IntPtr, ByVal nIDDlgItem As Integer, ByVal lpString As StringBuilder, ByVal nMaxCount As Integer) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetDlgItemText(ByVal hDlg As IntPtr, ByVal nIDDlgItem As Integer, ByVal lpString As String, ByVal nMaxCount As Integer) As Integer
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function SetDlgItemText(ByVal hDlg As IntPtr, ByVal nIDDlgItem As Integer, ByVal lpString As String) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetDlgItem(ByVal hDlg As IntPtr, ByVal nIDDlgItem As Integer) As IntPtr
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetDlgCtrlID(ByVal hwnd As IntPtr) As Integer
    End Function

    ''' <summary>
    ''' Rectangle shares RECT's four-integer layout, so this fills X=left, Y=top, Width=right,
    ''' Height=bottom. For example, a window from 100,50 to 500,350 comes back as Rectangle(100, 50,
    ''' 500, 350), and ConvertScreenToClient then yields width 400 and height 300.
    ''' </summary>
    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetWindowRect(ByVal hwnd As IntPtr, ByRef lpRect As Rectangle) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function ScreenToClient(ByVal hwnd As IntPtr, ByRef lpPoint As Point) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function ClientToScreen(ByVal hwnd As IntPtr, ByRef lpPoint As Point) As Boolean
    End Function

    ''' <summary>
    ''' CommonDialogEx.HookProc calls this on the hook window at WM_INITDIALOG to find the common
    ''' dialog window that contains it.
    ''' </summary>
    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetParent(ByVal hwnd As IntPtr) As IntPtr
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As StringBuilder) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function SendMessage(ByVal hwnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' As with GetDlgItemText, the String overload returns the character count that
    ''' Win32Helper.GetHClassName uses to size this StringBuilder.
    ''' </summary>
    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetClassName(ByVal hwnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Boolean
    End Function

    <DllImport("user32", SetLastError:=True)> _
    Friend Shared Function GetClassName(ByVal hwnd As IntPtr, ByVal lpClassName As String, ByVal nMaxCount As Integer) As Integer
    End Function

#End Region

#Region "Const"

    ''' <summary>
    ''' Win32 Dialog Control ID
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class FileDlgItem
        ''' <summary>
        ''' Identifiers of the standard file dialog controls, used as nIDDlgItem with GetDlgItem,
        ''' GetDlgItemText and SetDlgItemText.
        ''' </summary>
        Friend Const ID_CHKREADONLY As Integer = &H410
        Friend Const ID_CBOFILTER As Integer = &H470
        Friend Const ID_LBLFILTER As Integer = &H441
        Friend Const ID_CBODRIVESANDFOLDERS As Integer = &H471
        Friend Const ID_LBLDRIVESANDFOLDERS As Integer = &H443
        Friend Const ID_CBOFILE As Integer = &H47C
        Friend Const ID_TXTFILE As Integer = &H480
        Friend Const ID_LBLFILE As Integer = &H442
        Friend Const ID_LISTBOX As Integer = &H460
        Friend Const ID_LSVCONTENT As Integer = &H461
        Friend Const ID_BTNOK As Integer = &H1
        Friend Const ID_BTNCANCEL As Integer = &H2
        Friend Const ID_BTNHELP As Integer = &H40E
        Friend Const ID_TOOLBAR As Integer = &H440
        Friend Const ID_PLACESBAR As Integer = &H4A0
    End Class

    Friend Class WindowMessage
        ''' <summary>
        ''' CommonDialogEx.HookProc dispatches on the first four; WM_USER is the base that the
        ''' CommDlgMessage values are built on.
        ''' </summary>
        Friend Const WM_INITDIALOG As Integer = &H110
        Friend Const WM_DESTROY As Integer = &H2
        Friend Const WM_NOTIFY As Integer = &H4E
        Friend Const WM_SIZE As Integer = &H5
        Friend Const WM_USER As Integer = &H400
    End Class

    ''' <summary>
    ''' Message Codes: WM_NOTIFY (in the OFNOTIFY structure)
    ''' lParam item passed to the hook function for CDN_INITDONE,
    ''' CDN_FILEOK, CDN_FOLDERCHANGE, CDN_HELP, CDN_SELCHANGE,
    ''' CDN_SHAREVIOLATION, CDN_TYPECHANGE, and CDN_INCLUDEITEM
    ''' </summary>
    ''' <remarks></remarks>
    Friend Class CommDlgNotification
        ''' <summary>
        ''' Codes count downward from CDN_FIRST, so CDN_FILEOK is CDN_FIRST - 5 = -606, and CDN_LAST
        ''' bounds the range at -699; they arrive in NMHDR.code.
        ''' </summary>
        Friend Const CDN_FIRST As Integer = -601
        Friend Const CDN_LAST As Integer = -699
        Friend Const CDN_INITDONE As Integer = -601
        Friend Const CDN_SELCHANGE As Integer = -602
        Friend Const CDN_FOLDERCHANGE As Integer = -603
        Friend Const CDN_SHAREVIOLATION As Integer = -604
        Friend Const CDN_HELP As Integer = -605
        Friend Const CDN_FILEOK As Integer = -606
        Friend Const CDN_TYPECHANGE As Integer = -607
        Friend Const CDN_INCLUDEITEM As Integer = -608
    End Class

    ''' <summary>
    ''' Each value is written as WM_USER (&amp;H400, 1024) plus an offset, so CDM_FIRST and
    ''' CDM_GETSPEC are both 1124 and CDM_SETCONTROLTEXT is 1128.
    ''' </summary>
    Friend Class CommDlgMessage

        ' WM_USER + 100
        Friend Const CDM_FIRST As Integer = &H400 + 100
        ' CDM_FIRST + 4
        Friend Const CDM_SETCONTROLTEXT As Integer = &H400 + 100 + 4
        ' CDM_FIRST + 5
        Friend Const CDM_HIDECONTROL As Integer = &H400 + 100 + 5
        ' CDM_FIRST
        Friend Const CDM_GETSPEC As Integer = &H400 + 100
        ' CDM_GETSPEC + 1
        Friend Const CDM_GETFILEPATH As Integer = &H400 + 100 + 1
        ' CDM_GETSPEC + 2
        Friend Const CDM_GETFOLDERPATH As Integer = &H400 + 100 + 2
    End Class

#End Region

#Region "Enumerators"

    ''' <summary>
    ''' Bit values combined with Or into OPENFILENAME.flags.
    ''' </summary>
    Friend Enum FileDialogFlags
        [ReadOnly] = &H1
        OverWritePrompt = &H2
        HideReadOnly = &H4
        NoChangeDir = &H8
        ShowHelp = &H10
        EnableHook = &H20
        ''' <summary>
        ''' EnableTemplate loads the template named by lpTemplateName from hInstance's module;
        ''' EnableTemplateHandle instead treats hInstance as a pointer to a template in memory, such
        ''' as the block at DialogTemplateBuilder.Handle.
        ''' </summary>
        EnableTemplate = &H40
        EnableTemplateHandle = &H80
        NoValidate = &H100
        AllowMultiSelect = &H200
        ExtensionDifferent = &H400
        PathMustExist = &H800
        FileMustExist = &H1000
        CreatePrompt = &H2000
        ShareAware = &H4000
        NoReadOnlyReturn = &H8000
        NotestFileCreate = &H10000
        NoNetworkButton = &H20000
        NoLongNames = &H40000
        Explorer = &H80000
        NoDereferenceLinks = &H100000
        LongNames = &H200000
        EnableSizing = &H800000
        DontAddToRecent = &H2000000
        ''' <summary>
        ''' EnableHook Or Explorer gives &amp;H80020: an Explorer-style dialog that calls the hook.
        ''' </summary>
        [Default] = EnableHook Or Explorer
    End Enum

#End Region

#Region "Types"

    ''' <summary>
    ''' Common header at the start of every WM_NOTIFY lParam; for the file dialog, code holds a
    ''' CommDlgNotification value.
    ''' </summary>
    Public Structure NMHDR
        Dim hwndFrom As IntPtr
        Dim idfrom As Integer
        Dim code As Integer
    End Structure

    ''' <summary>
    ''' Layout read from the lParam that CommonDialogEx.HookProc passes to NotifyMessege; lpOFN
    ''' points at the dialog's OPENFILENAME.
    ''' </summary>
    Public Structure OFNOTIFY
        Dim hdr As NMHDR
        Dim lpOFN As IntPtr
        Dim pszFile As IntPtr ' = OPENFILENAME.lpstrFile
    End Structure

    ''' <summary>
    ''' Fields keep native order, since a Structure defaults to sequential layout, and lStructSize
    ''' must hold Marshal.SizeOf of this structure before the call.
    ''' </summary>
    Public Structure OPENFILENAME
        Dim lStructSize As Integer ' DWORD lStructSize
        Dim hwndOwner As IntPtr ' HWND hwndOwner
        Dim hInstance As IntPtr ' HINSTANCE hInstance
        Dim lpstrFilter As IntPtr ' LPCTSTR lpstrFilter
        Dim lpstrCustomFilter As String ' LPTSTR lpstrCustomFilter
        Dim nMaxCustFilter As Integer ' DWORD nMaxCustFilter
        Dim nFilterIndex As Integer ' DWORD nFilterIndex
        Dim lpstrFile As IntPtr ' LPTSTR lpstrFile
        Dim nMaxFile As Integer ' DWORD nMaxFile
        Dim lpstrFileTitle As String ' LPTSTR lpstrFileTitle
        Dim nMaxFileTitle As Integer ' DWORD nMaxFileTitle
        Dim lpstrInitialDir As IntPtr ' LPCTSTR lpstrInitialDir
        Dim lpstrTitle As String ' LPCTSTR lpstrTitle
        'Flags
        Dim flags As Integer 'OFN_ Win32Native.FileDialogFlags.*
        Dim nFileOffset As Short ' WORD nFileOffset
        Dim nFileExtension As Short ' WORD nFileExtension
        Dim lpstrDefExt As IntPtr ' LPCTSTR lpstrDefExt
        Dim lCustData As Integer ' LPARAM lCustData
        ''' <summary>
        ''' Marshalled as a function pointer, so the delegate instance must stay referenced until
        ''' the dialog closes or the garbage collector may free it.
        ''' </summary>
        Dim lpfnHook As HookProcHandler ' LPOFNHOOKPROC lpfnHook
        Dim lpTemplateName As String 'LPCTSTR lpTemplateName
        Dim pvReserved As Integer ' void *pvReserved
        Dim dwReserved As Integer 'DWORD dwReserved
        Dim flagsEx As Integer 'nFlagsEx
    End Structure

    ''' <summary>
    ''' The DLGTEMPLATE structure defines the dimensions and style of the dialog box. It is followed in memory by DLGITEMTEMPLATE structures, one for each control the dialog box contains.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Structure DLGTEMPLATE
        Public style As WindowStyle
        Public dwExtendedStyle As ExtendedStyle
        Public x As Short
        Public y As Short
        Public cx As Short
        Public cy As Short
        Public cdit As Integer
    End Structure

#End Region

#Region "Delegate"

    Friend Delegate Function EnumChildWindowsHandle(ByVal hWnd As IntPtr, ByVal lParam As Integer) As Boolean

    ''' <summary>
    ''' Matches CommonDialogEx.HookProc, which returns IntPtr.Zero for every message so the dialog's
    ''' own processing always runs.
    ''' </summary>
    Public Delegate Function HookProcHandler(ByVal hWnd As IntPtr, ByVal wMsg As Integer, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr

#End Region

End Class
