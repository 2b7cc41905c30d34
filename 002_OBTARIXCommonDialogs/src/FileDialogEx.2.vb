Imports System.Drawing
Imports System.Windows.Forms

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

Public Delegate Sub FileDialogSizeChangedEventHandler(ByVal sender As Object, ByVal e As FileDialogSizeEventArgs)
Public Delegate Sub FilesSelectedEventHandler(ByVal sender As Object, ByVal e As SelectedFilesEventArgs)
Public Delegate Sub FolderChangedEventHandler(ByVal sender As Object, ByVal e As FolderChangedEventArgs)
Public Delegate Sub InitFileDialogEventHandler(ByVal sender As Object, ByVal e As InitFileDialogEventArgs)
