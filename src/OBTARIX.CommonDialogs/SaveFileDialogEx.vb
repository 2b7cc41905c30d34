''' <summary>
''' Save variant of the file dialog: sets the title, hides the read-only box, and opens through
''' GetSaveFileName.
''' </summary>
Public Class SaveFileDialogEx
    Inherits FileDialogEx

    Public Sub New()
        MyBase.New()
        Me.Title = "Save"
        Me.Flags = Me.Flags Or Win32Native.FileDialogFlags.HideReadOnly
    End Sub

    Protected Overrides Function RunFileDialog(ByVal ofn As Win32Native.OPENFILENAME) As Boolean
        Return Win32Native.GetSaveFileName(ofn)
    End Function

End Class
