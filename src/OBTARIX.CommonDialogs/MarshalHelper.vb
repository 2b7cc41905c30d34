' Copies and writes single bytes in unmanaged memory through Marshal; offsets are byte offsets
' from the given pointers and are not checked.
Imports System.Runtime.InteropServices

Friend Class MarshalHelper
#Region "Methods"

    Friend Shared Sub Copy(ByVal source As IntPtr, ByVal srclength As Integer, ByVal destination As IntPtr, ByVal deststart As Integer)
        Dim i As Integer, value As Byte
        For i = 0 To srclength
            value = Marshal.ReadByte(source, i)
            Marshal.WriteByte(destination, deststart + i, value)
        Next
    End Sub

    Friend Shared Sub WriteByte(ByVal ptr As IntPtr, ByVal value As Byte, ByVal ParamArray position() As Integer)
        Dim offset As Integer
        ' For example, WriteByte(p, 0, 4, 9) zeroes bytes 4 and 9.
        For Each offset In position
            Marshal.WriteByte(ptr, offset, value)
        Next
    End Sub

#End Region

End Class
