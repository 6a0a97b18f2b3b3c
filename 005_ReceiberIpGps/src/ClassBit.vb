''' <summary>
''' Converts numbers and hex strings to binary strings, and pads a string to a fixed length on
''' either side.
''' </summary>
Public Class ClassBit

    Public Function Decimal_a_Binario(ByVal Numero_Decimal As Double, ByVal Max_Caracteres As Integer) As String
        Dim vStrCadena As String = ""
        vStrCadena = Convert.ToString(CLng(Numero_Decimal), 2)
        ' Left-fills with zeros to Max_Caracteres, e.g. 5 with width 8 gives "00000101"; a binary
        ' string longer than Max_Caracteres makes the count negative and throws.
        vStrCadena = (New String("0"c, Max_Caracteres - vStrCadena.Length)) + vStrCadena
        Return vStrCadena
    End Function

    Public Function Hex_a_Binario(ByVal cadena_hex As String) As String
        ' No padding is added, so "0F" yields "1111".
        Return Convert.ToString(Convert.ToInt32(cadena_hex, 16), 2)
    End Function

    Public Function Rellena(ByVal Char_Relleno As String, ByVal Longitud_Necesaria As Byte, ByVal Valor As String, ByVal Lugar As String) As String
        Dim StrCadena As String = ""

        If Lugar = "A" Then
            ' Padding the empty string yields only fill characters; "A" puts them before Valor,
            ' e.g. "*", 5, "12" gives "***12", otherwise after it.
            StrCadena = StrCadena.PadLeft(Longitud_Necesaria - Valor.Length, CChar(Char_Relleno)) + Valor
        Else
            StrCadena = Valor + StrCadena.PadLeft(Longitud_Necesaria - Valor.Length, CChar(Char_Relleno))
        End If

        Return StrCadena
    End Function

End Class
