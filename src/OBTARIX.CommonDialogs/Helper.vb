''' <summary>
''' Provides a collection of functions to modify behaviour of common dialog
''' </summary>
''' <remarks></remarks>
Friend Class Helper
    ''' <summary>
    ''' A Nothing buffer is ignored. Matching bytes are replaced in place.
    ''' </summary>
    Friend Shared Sub ReplaceByte(ByRef buffer As Byte(), ByVal find As Byte, ByVal replace As Byte)
        Dim i As Integer
        If Not buffer Is Nothing Then
            For i = 0 To buffer.Length - 1
                If buffer(i) = find Then
                    buffer(i) = replace
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Changes the elements in place. A Nothing array throws NullReferenceException.
    ''' </summary>
    Friend Shared Sub AddPrefix(ByRef value As String(), ByVal prefix As String)
        Dim i As Integer
        For i = 0 To value.Length - 1
            value(i) = prefix & value(i)
        Next
    End Sub

End Class
