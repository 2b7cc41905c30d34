''' <summary>
''' Wraps Convert and String into byte-oriented character helpers. The Byte and Integer overloads
''' funnel into the Char versions, and the Integer ones first reject values above 255. The substring
''' helpers throw a plain Exception when the requested length exceeds the string.
''' </summary>
Friend Class StringHelper

#Region "Methods"

    Friend Shared Function FillChars(ByVal [char] As Char, ByVal count As Integer) As String
        Return New String([char], count)
    End Function

    Friend Shared Function FillChars(ByVal [char] As Byte, ByVal count As Integer) As String
        Return FillChars(Convert.ToChar([char]), count)
    End Function

    Friend Shared Function FillChars(ByVal [char] As Integer, ByVal count As Integer) As String
        ' Only the upper bound is checked; a negative value reaches Convert.ToChar, which throws
        ' OverflowException.
        If [char] > 255 Then Throw New Exception("Char max: 255")
        Return FillChars(Convert.ToChar([char]), count)
    End Function

    Friend Shared Function ToChr(ByVal number As Byte) As Char
        Return Convert.ToChar(number)
    End Function

    Friend Shared Function ToChr(ByVal number As Integer) As Char
        If number > 255 Then Throw New Exception("number max: 255")
        Return Convert.ToChar(number)
    End Function

    Friend Shared Function ToAsc(ByVal [char] As Char) As Byte
        ' Convert.ToByte throws OverflowException for characters above 255.
        Return Convert.ToByte([char])
    End Function

    ''' <summary>
    ''' A length equal to str.Length returns the whole string.
    ''' </summary>
    Friend Shared Function LeftOf(ByVal str As String, ByVal length As Integer) As String
        If str.Length < length Then _
            Throw New Exception("String size is not valid")
        Return str.Substring(0, length)
    End Function

    Friend Shared Function RightOf(ByVal str As String, ByVal length As Integer) As String
        If str.Length < length Then _
            Throw New Exception("String size is not valid")
        ' For example, RightOf("abcdef", 2) starts at 6 - 2 = 4 and returns "ef".
        Return str.Substring(str.Length - length, length)
    End Function

    ''' <summary>
    ''' Retrieves a sub string from 'str'.
    ''' </summary>
    ''' <param name="str">The string to retrieve the sub string from.</param>
    ''' <param name="start"></param>
    ''' <param name="length"></param>
    ''' <returns></returns>
    ''' <exception cref="System.Exception">Throws an exception if the String size is not valid.</exception>
    ''' <remarks></remarks>
    Friend Shared Function MidOf(ByVal str As String, ByVal start As Integer, ByVal length As Integer) As String
        If str.Length < length Then _
            Throw New Exception("String size is not valid")
        Return str.Substring(start, length)
    End Function

#End Region

End Class
