''' <summary>
''' Converts between byte arrays and strings with one character per byte, so n bytes give a string
''' of length n and back. Both functions return Nothing for empty input.
''' </summary>
Public Module HexideStrings

    Public Function getRealStringFromBytes(ByRef Bytes() As Byte) As String

        If Bytes Is Nothing Then Return Nothing
        If Bytes.Length = 0 Then Return Nothing

        Dim Output(Bytes.Length - 1) As Char

        For i = 0 To Bytes.Length - 1
            ' Chr and Asc go through the current code page, so byte values above 127 depend on it.
            Output(i) = Chr(Bytes(i))
        Next

        Return New String(Output)

    End Function

    Public Function getBytesFromRealString(ByRef Input As String) As Byte()

        If Input.Length = 0 Then Return Nothing

        Dim Output(Input.Length - 1) As Byte

        Dim inS() As Char = Input.ToCharArray()

        For i = 0 To inS.Length - 1
            Output(i) = Asc(inS(i))
        Next

        Return Output

    End Function

End Module
