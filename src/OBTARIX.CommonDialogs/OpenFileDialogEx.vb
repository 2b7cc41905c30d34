''' <summary>
'''   Represents a common dialog box that displays the control that allows the user to select
'''   one or more files to open.
''' </summary>
Public Class OpenFileDialogEx
    Inherits FileDialogEx
    Public Sub New()
        Title = "Open"

        ' Or adds HideReadOnly without clearing any flag already set.
        Flags = (Flags Or Win32Native.FileDialogFlags.HideReadOnly)
    End Sub

    ''' <summary>
    ''' Any exception is shown in a message box and not rethrown, so callers just get False.
    ''' </summary>
    Protected Overrides Function RunFileDialog(ByVal ofn As Win32Native.OPENFILENAME) As Boolean
        Dim res As Boolean = False
        Try
            res = Win32Native.GetOpenFileName(ofn)
        Catch ex As Exception
            MsgBox(ex.ToString())
        End Try

        Return res
    End Function

    Public Property AllowMultiSelect() As Boolean
        Get
            Return (Flags And Win32Native.FileDialogFlags.AllowMultiSelect) = Win32Native.FileDialogFlags.AllowMultiSelect
        End Get
        Set(ByVal Value As Boolean)
            If Value Then
                Flags = Flags Or Win32Native.FileDialogFlags.AllowMultiSelect
            Else
                ' And Not clears only the multi-select bit and leaves every other flag as it
                ' was.
                Flags = Flags And Not Win32Native.FileDialogFlags.AllowMultiSelect
            End If
        End Set
    End Property

End Class
