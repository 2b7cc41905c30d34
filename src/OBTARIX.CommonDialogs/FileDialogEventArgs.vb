' Event-argument classes that let handlers query and change the native file dialog without holding
' its window handles. Each query method raises an event with a ByRef slot, the subscribed dialog
' object fills it, and the method returns that slot. InitFileDialogEventArgs adds resizing, text
' access and control placement on top of the rectangle query it inherits. The two plain classes
' carry the selected file names and a changed folder path.
Imports System.Drawing
Imports System.Windows.Forms

Public Class FileDialogSizeEventArgs

    'Ereignisse
    Public Event OnGetControlRect As CommDlgControlRectEventHandler

    'Methoden, die den Zugriff auf die Ereignisse zur Verfügung stellen.
    Public Function GetControlRect(ByVal fdc As FileDialogControl) As Rectangle
        Dim result As Rectangle = Nothing
        ' The handler writes the rectangle through the ByRef argument; with no subscriber the
        ' result stays the default empty Rectangle.
        RaiseEvent OnGetControlRect(fdc, result)
        Return result
    End Function

End Class

Public Class InitFileDialogEventArgs
    Inherits FileDialogSizeEventArgs

    'Ereignisse
    Public Event OnSetDialogSpace As CommDlgSpaceEventHandler
    Public Event OnSetControlText As CommDlgControlTextEventHandler
    Public Event OnGetControlText As CommDlgControlTextEventHandler
    Public Event OnAddControl As CommDlgAddControlEventHandler

    'Methoden, die den Zugriff auf die Ereignisse zur Verfügung stellen.
    Public Sub SetDialogSpace(ByVal dlgspace As DialogSpace, ByVal wh As Integer)
        RaiseEvent OnSetDialogSpace(dlgspace, wh)
    End Sub

    Public Function GetControlText(ByVal fdc As FileDialogControl) As String
        Dim result As String = Nothing
        ' The handler assigns the text through ByRef; if nobody handles the event, Nothing is
        ' returned.
        RaiseEvent OnGetControlText(fdc, result)
        Return result
    End Function

    Public Sub SetControlText(ByVal fdc As FileDialogControl, ByVal text As String)
        RaiseEvent OnSetControlText(fdc, text)
    End Sub

    Public Sub AddControl(ByVal ctrl As Control, ByVal x As Integer, ByVal y As Integer)
        ' Packs the coordinates into a Point and defers to the other overload, so both paths raise
        ' the same event.
        Me.AddControl(ctrl, New Point(x, y))
    End Sub

    Public Sub AddControl(ByRef ctrl As Control, ByVal location As Point)
        ' Sets the managed Location before raising the event, so the control reports the requested
        ' position even though the handler moves the native window itself.
        ctrl.Location = New Point(location.X, location.Y)
        RaiseEvent OnAddControl(ctrl, location)
    End Sub

End Class

Public Class SelectedFilesEventArgs
    Inherits EventArgs

    'Locale Kopien von Variablen und Objekten
    Private _filename As String
    Private _filenames() As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal filename As String, ByVal filenames() As String)
        MyBase.New()
        _filename = filename
        ' Stores the caller's array reference as is, so later changes to that array show through
        ' FileNames.
        _filenames = filenames
    End Sub

    Public Property FileName() As String
        Get
            Return _filename
        End Get
        Set(ByVal Value As String)
            _filename = Value
        End Set
    End Property

    Public Property FileNames() As String()
        Get
            Return _filenames
        End Get
        Set(ByVal Value As String())
            _filenames = Value
        End Set
    End Property

End Class

Public Class FolderChangedEventArgs
    Inherits EventArgs

    'Locale Kopien von Variablen und Objekten
    Private _folderpath As String

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal folderpath As String)
        MyBase.New()
        _folderpath = folderpath
    End Sub

    Public Property FolderPath() As String
        Get
            Return _folderpath
        End Get
        Set(ByVal Value As String)
            _folderpath = Value
        End Set
    End Property

End Class
