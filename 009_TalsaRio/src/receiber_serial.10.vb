' Helpers for serial communication: one turns a parity label, written in the interface language,
' into a System.IO.Ports Parity value, and four matching filters reduce a received frame to an
' allowed set of characters. The parity lookup reads the module-level idioma value, so which
' labels it accepts depends on that value when it is called. Each filter walks the frame one
' character at a time and copies only letters, digits, a fixed set of punctuation, space, CR, LF
' and control codes 14 and 20, keeping their original order. Only valida_code_s1 is Friend and
' logs failures through errors_log; the other three are Private and return the input unchanged on
' error without logging.
Imports System
Imports System.Reflection
Imports System.Text
Imports System.IO.Ports
Partial Module receiber_serial
    ''' <summary>
    ''' A label not listed for the current language falls through both Select blocks. This includes
    ''' an English label such as "Odd" when idioma is not "English". The result is then the enum's
    ''' default, Parity.None.
    ''' </summary>
    Private Function tip_par(ByVal par As String) As Parity
        Dim par_aux As Parity
        ' Only the value "English" selects the first label set; any other value of idioma selects
        ' the second set.
        If idioma = "English" Then
            Select Case par
                ' The English label for even parity is "Pair", so a caller passing "Even" gets no
                ' match and ends up with Parity.None.
                Case "Pair"
                    par_aux = Parity.Even
                Case "Odd"
                    par_aux = Parity.Odd
                Case "Mark"
                    par_aux = Parity.Mark
                Case "None"
                    par_aux = Parity.None
                Case "Space"
                    par_aux = Parity.Space
            End Select
        Else
            Select Case par
                Case "Par"
                    par_aux = Parity.Even
                Case "Impar"
                    par_aux = Parity.Odd
                Case "Marca"
                    par_aux = Parity.Mark
                Case "Ninguno"
                    par_aux = Parity.None
                Case "Espacio"
                    par_aux = Parity.Space
            End Select
        End If
        ' par_aux is assigned only when a Case matches; otherwise it still holds the enum default
        ' 0, which is Parity.None.
        Return par_aux
    End Function
    'Funcao que valida a trama, limpando e retornado somente valores vÃ¡lidos (ASCII)
    Friend Function valida_code_s1(ByVal trama As String) As String
        Dim trama_aux As String
        ' The Try also covers trama being Nothing: trama.Length then throws, and control goes to
        ' the Catch block.
        Try
            trama_aux = ""
            Dim tamanho_trama As Integer = trama.Length
            ' Mid is 1-based, so looping from 1 to Length visits every character. An empty frame
            ' skips the loop and returns an empty result.
            For i As Integer = 1 To tamanho_trama
                ' Char.IsLetterOrDigit tests Unicode categories, so it accepts any letter or digit
                ' and not only ASCII ones. Mid returns a one-character string, which is converted
                ' to the Char being tested.
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = """" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "#" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbLf Then
                    ' CR and LF are both kept, so a frame ending in CRLF keeps its terminator. A
                    ' tab, or any character not listed in this chain such as %, is dropped without
                    ' notice.
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    ' Control codes 14 and 20 are the only non-printing characters kept apart from
                    ' CR and LF.
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbCr Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                End If
            Next
            ' Example: "T:12%" & vbTab & "5" keeps T, :, 1 and 2, drops % and the tab, keeps 5,
            ' and returns "T:125".
            Return trama_aux
        Catch ex As Exception
            ' Err.Clear resets the VB Err object so that a stale error number is not seen by later
            ' Err checks.
            Err.Clear()
            ' The failure is logged with a fixed location label, and then the original unfiltered
            ' frame is returned. A Nothing input therefore comes back as Nothing.
            errors_log(ex.Message, " Receiber S1 - receiber_Serial - Seria8_DataReceived")
            Return trama
        End Try
    End Function

    'Funcao que valida a trama, limpando e retornado somente valores vÃ¡lidos (ASCII)
    Private Function valida_code_s2(ByVal trama As String) As String
        Dim trama_aux As String
        ' The filtering is the same as valida_code_s1, character for character. A change to the
        ' allowed set has to be made in all four copies, or the filters will give different
        ' results for the same frame.
        Try
            trama_aux = ""
            Dim tamanho_trama As Integer = trama.Length
            For i As Integer = 1 To tamanho_trama
                ' Same test as in valida_code_s1: any Unicode letter or digit is kept, in addition
                ' to the punctuation and control characters listed below.
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = """" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "#" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbLf Then
                    ' CR and LF are both kept here too, along with codes 14 and 20 below. All
                    ' other control characters are removed.
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbCr Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                End If
            Next
            ' Applied to the same input, this returns exactly what valida_code_s1 returns. For
            ' example, "T:12%" & vbTab & "5" gives "T:125".
            Return trama_aux
        Catch ex As Exception
            Err.Clear()
            ' Unlike valida_code_s1, a failure here is not logged. The caller gets the input back
            ' with no sign that filtering did not run.
            Return trama
        End Try
    End Function
    'Funcao que valida a trama, limpando e retornado somente valores vÃ¡lidos (ASCII)
    Private Function valida_code_s3(ByVal trama As String) As String
        Dim trama_aux As String
        ' Same filter again; its allowed character set must stay in step with the other three
        ' copies.
        Try
            trama_aux = ""
            Dim tamanho_trama As Integer = trama.Length
            For i As Integer = 1 To tamanho_trama
                ' Letters and digits in any script pass this check; the ElseIf chain below adds
                ' the allowed punctuation and control codes.
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = """" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "#" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbLf Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbCr Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                End If
            Next
            ' The result keeps the relative order of the kept characters, and its length is never
            ' greater than the input's length.
            Return trama_aux
        Catch ex As Exception
            Err.Clear()
            ' On failure the unfiltered input is returned and nothing is logged, the same as in
            ' valida_code_s2.
            Return trama
        End Try
    End Function
    'Funcao que valida a trama, limpando e retornado somente valores vÃ¡lidos (ASCII)
    Private Function valida_code_s4(ByVal trama As String) As String
        Dim trama_aux As String
        ' Fourth copy of the same filter; it behaves the same as the other three for every input.
        Try
            trama_aux = ""
            Dim tamanho_trama As Integer = trama.Length
            For i As Integer = 1 To tamanho_trama
                ' Each character is tested once and appended at most once, so kept characters are
                ' neither duplicated nor reordered.
                If Char.IsLetterOrDigit(Mid(trama, i, 1)) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = """" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "#" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "-" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "[" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "]" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "|" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "_" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ":" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "." Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbLf Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(14) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = vbCr Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = Chr(20) Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = " " Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "@" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "/" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "," Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "(" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = ")" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                ElseIf Mid(trama, i, 1) = "*" Then
                    trama_aux = trama_aux & Mid(trama, i, 1)
                End If
            Next
            ' With an input of Nothing, this line is not reached, because the Length call has
            ' already thrown.
            Return trama_aux
        Catch ex As Exception
            Err.Clear()
            ' Returns the input unchanged and does not log. A Nothing frame therefore comes back
            ' as Nothing for the caller to handle.
            Return trama
        End Try
    End Function
End Module
