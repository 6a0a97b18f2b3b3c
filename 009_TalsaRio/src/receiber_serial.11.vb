' Filters raw text frames character by character and passes frames on to the receiver log. The
' four valida_code_s functions share one body. Each walks the input with a 1-based index, copies
' every letter, digit and listed punctuation or control character into a new string, and drops the
' rest. If anything throws, it falls back to the unchanged input. valida_textbox works the other
' way round: it removes a fixed set of characters and keeps everything else. registra_fich
' receives a frame and a receiver code packed in an object array and hands them to receiber_log,
' tagging the entry with that code.
Imports System.IO.Ports
Imports System.ServiceProcess
Partial Module receiber_serial

    ''' <summary>
    ''' Keeps only an allowed set of characters from trama, in their original order; for example
    ''' "A;b=1" &amp; vbTab returns "Ab1", since ';', '=' and the tab are not in the list.
    ''' Char.IsLetterOrDigit is Unicode-aware, so accented letters and non-Latin digits also pass.
    ''' </summary>
    Private Function valida_code_s5(ByVal trama As String) As String
        Try

            ' Starts empty, so an empty input yields an empty string without entering the loop.
            Dim trama_out As String = ""
            ' Reading Length on a Nothing trama throws here; the Catch then returns trama, so a
            ' Nothing input comes back as Nothing.
            Dim longitud As Integer = trama.Length
            ' Mid is 1-based, hence the index starts at 1 and runs up to and including the length.
            Dim position As Integer = 1
            While position <= longitud
                ' Mid returns a one-character String that is converted implicitly to Char for
                ' IsLetterOrDigit; this test runs first, so the punctuation tests below only ever
                ' see non-alphanumeric characters.
                If Char.IsLetterOrDigit(Mid(trama, position, 1)) = True Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(34) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "#" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "-" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "[" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "]" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "|" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "_" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ":" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "." Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbLf Then
                    ' Line feed and carriage return are kept, so line breaks inside a frame
                    ' survive the filter.
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(14) Then
                    ' Control characters with codes 14 and 20 are also let through; every other
                    ' control character, tab included, matches no branch and is dropped.
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbCr Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(20) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = " " Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "@" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "/" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "," Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "(" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ")" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "*" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                End If

                ' A character that matches no branch reaches this line without being appended,
                ' which is how unwanted characters are removed.
                position = position + 1
            End While

            ' Assigning to the function name sets the return value; execution still continues to
            ' the end of the Try block.
            valida_code_s5 = trama_out
        Catch ex As Exception
            ' Catching the exception fills the Err object, so it is cleared here to leave no error
            ' state behind once the function returns.
            Err.Clear()
            ' On failure the caller gets the input unfiltered rather than an empty or partial
            ' string.
            valida_code_s5 = trama
        End Try

    End Function
    ''' <summary>
    ''' Same allowed set, test order and failure fallback as valida_code_s5; editing the whitelist
    ''' in one copy leaves the other copies unchanged, so the filters would then disagree.
    ''' </summary>
    Private Function valida_code_s6(ByVal trama As String) As String
        Try

            Dim trama_out As String = ""
            ' As in the other copies, a Nothing input fails here and is returned as Nothing by the
            ' Catch.
            Dim longitud As Integer = trama.Length
            Dim position As Integer = 1
            While position <= longitud
                If Char.IsLetterOrDigit(Mid(trama, position, 1)) = True Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(34) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "#" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "-" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "[" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "]" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "|" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "_" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ":" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "." Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbLf Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(14) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbCr Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(20) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = " " Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "@" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "/" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "," Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "(" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ")" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "*" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                End If

                ' Each pass looks at exactly one character, so the loop runs once per character of
                ' trama.
                position = position + 1
            End While

            valida_code_s6 = trama_out
        Catch ex As Exception
            Err.Clear()
            ' The fallback returns the original string, so a caller cannot tell from the result
            ' alone whether filtering happened.
            valida_code_s6 = trama
        End Try

    End Function
    ''' <summary>
    ''' Third identical copy: for "[12:30] #5" every character is kept, since brackets, digits,
    ''' colon, space and '#' are all in the list.
    ''' </summary>
    Private Function valida_code_s7(ByVal trama As String) As String
        Try

            Dim trama_out As String = ""
            Dim longitud As Integer = trama.Length
            Dim position As Integer = 1
            While position <= longitud
                If Char.IsLetterOrDigit(Mid(trama, position, 1)) = True Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(34) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "#" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "-" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "[" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "]" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "|" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "_" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ":" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "." Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbLf Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(14) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbCr Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(20) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = " " Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "@" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "/" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "," Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "(" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ")" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "*" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                End If

                ' The index is advanced even when the character is dropped, so a removed character
                ' never stalls the loop.
                position = position + 1
            End While

            valida_code_s7 = trama_out
        Catch ex As Exception
            Err.Clear()
            valida_code_s7 = trama
        End Try

    End Function
    ''' <summary>
    ''' Fourth identical copy: for "[a]=b" it returns "[a]b", dropping '=' but keeping the brackets,
    ''' whereas valida_textbox below does the opposite and returns "a=b".
    ''' </summary>
    Private Function valida_code_s8(ByVal trama As String) As String
        Try

            Dim trama_out As String = ""
            Dim longitud As Integer = trama.Length
            Dim position As Integer = 1
            While position <= longitud
                If Char.IsLetterOrDigit(Mid(trama, position, 1)) = True Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(34) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "#" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "-" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "[" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "]" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "|" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "_" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ":" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "." Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbLf Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(14) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = vbCr Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = Chr(20) Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = " " Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "@" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                ElseIf Mid(trama, position, 1) = "/" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "," Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "(" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = ")" Then
                    trama_out = trama_out & Mid(trama, position, 1)
                ElseIf Mid(trama, position, 1) = "*" Then
                    trama_out = trama_out & Mid(trama, position, 1)

                End If

                position = position + 1
            End While

            valida_code_s8 = trama_out
        Catch ex As Exception
            Err.Clear()
            ' Returns trama as received, matching the fallback of the other three copies.
            valida_code_s8 = trama
        End Try

    End Function
    ''' <summary>
    ''' Unpacks an object array whose first element is the frame and second the receiver code; both
    ''' are converted implicitly to String. An array with fewer than two elements throws
    ''' IndexOutOfRangeException, which this Sub does not catch.
    ''' </summary>
    Private Sub registra_fich(ByVal data As Object())
        Dim str_trama As String = data(0)
        Dim cod_recep As String = data(1)
        ' The receiver code is appended to "Receiver_serial", so code "3" is logged under
        ' "Receiver_serial3".
        receiber_log(str_trama, "Receiver_serial" & cod_recep)
    End Sub

    ''' <summary>
    ''' Removes the double quote, ampersand, both slashes, braces, square brackets and the pipe, and
    ''' keeps all other characters, control characters included; with no As clause the return type
    ''' is Object.
    ''' </summary>
    Private Function valida_textbox(ByVal text As String)
        Dim i As Integer
        Dim trama As String = ""
        ' Len returns 0 for Nothing, so a Nothing text gives an empty string without error; the
        ' loop bounds are read once, which holds because text is not changed inside the loop.
        For i = 1 To Len(text)
            ' A character is kept only when it differs from every blocked one, and AndAlso stops
            ' comparing at the first match; for example "a[b]&c" becomes "abc".
            If Mid(text, i, 1) <> Chr(34) AndAlso Mid(text, i, 1) <> ("&") AndAlso Mid(text, i, 1) <> "/" AndAlso Mid(text, i, 1) <> "\" AndAlso Mid(text, i, 1) <> "{" AndAlso Mid(text, i, 1) <> "}" AndAlso Mid(text, i, 1) <> "[" AndAlso Mid(text, i, 1) <> "]" AndAlso Mid(text, i, 1) <> "|" Then
                trama = trama & Mid(text, i, 1)
            End If
        Next
        ' The result is a String at run time, returned through the Object-typed function.
        valida_textbox = trama

    End Function

End Module
