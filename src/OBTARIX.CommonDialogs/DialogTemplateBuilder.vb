' Holds a dialog template header in unmanaged memory: the constructor sets child-dialog styles,
' Build copies the structure into an HGlobal block once, and Dispose frees that block, so Handle
' is zero before Build and again after Dispose.
Imports System.Runtime.InteropServices

Friend Class DialogTemplateBuilder
    Implements IDisposable

#Region "Fields"
    Private _handle As IntPtr = IntPtr.Zero
    Private _dlgtemplate As New Win32Native.DLGTEMPLATE
#End Region

#Region "Constructors"

    Public Sub New()
        ' DS_CONTROL together with WS_CHILD lets the template be embedded as a child inside
        ' another dialog.
        _dlgtemplate.style = Win32Native.WindowStyle.WS_CHILD Or
                            Win32Native.WindowStyle.WS_CLIPSIBLINGS Or
                            Win32Native.WindowStyle.DS_3DLOOK Or
                            Win32Native.WindowStyle.DS_CONTROL Or
                            Win32Native.WindowStyle.SS_NOTIFY Or
                            Win32Native.WindowStyle.SS_SUNKEN

        _dlgtemplate.dwExtendedStyle = Win32Native.ExtendedStyle.WS_EX_CONTROLPARENT
    End Sub

#End Region

#Region "Methods"

    Public Sub Build()
        If _handle.Equals(IntPtr.Zero) Then

            _handle = Marshal.AllocHGlobal(Marshal.SizeOf(_dlgtemplate))
            Marshal.StructureToPtr(_dlgtemplate, _handle, True)
        End If
    End Sub

    Public Sub Dispose() Implements System.IDisposable.Dispose
        ' Zeroing the handle makes a second Dispose do nothing.
        If Not _handle.Equals(IntPtr.Zero) Then
            Marshal.FreeHGlobal(_handle)
            _handle = IntPtr.Zero
        End If
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Handle() As IntPtr
        Get
            Return _handle
        End Get
    End Property

#End Region
End Class
