''' <summary>
''' Subclasses a window handle and raises WndProcMessage with each message, passed by reference,
''' before default processing.
''' </summary>
Public Class NativeWindowEx
    Inherits System.Windows.Forms.NativeWindow

#Region "Event"

    Public Event WndProcMessage(ByVal sender As Object, ByRef m As System.Windows.Forms.Message)

#End Region

#Region "Overrides"

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        RaiseEvent WndProcMessage(Me, m)
        MyBase.WndProc(m)
    End Sub

#End Region

End Class
