' Normalizes account identifiers and decides which alarm events are accepted, comparing event text
' in the language held by the shared idioma setting. verifica_evento relies on valida_evento to
' produce the localized names it compares against, so both follow the same idioma value at call
' time. Exceptions are cleared and, in the two event helpers, logged through errors_log.
Imports System.Threading

Partial Module Module2_2

    Private thread_url_cam_m2 As thread


    ''' <summary>
    ''' Keeps only letters and digits from the account text, so "12-3A" becomes "123A"; Nothing has
    ''' Len 0 and yields "", and on any exception the input comes back unchanged.
    ''' </summary>
    Private Function val_cuenta_id(cuenta_m2 As String) As String
        Try
            Dim i As Integer
            Dim c_c As String = ""
            Dim cuenta As String = ""
            ' Mid is 1-based, so the loop runs from 1 through Len inclusive to visit every
            ' character.
            For i = 1 To Len(cuenta_m2)
                c_c = Mid(cuenta_m2, i, 1)
                If (Char.IsLetterOrDigit(c_c, 0)) Then
                    cuenta = cuenta + c_c
                End If
            Next i
            Return cuenta
        Catch ex As Exception
            Err.Clear()
            Return cuenta_m2
        End Try
    End Function

    Private Function verifica_evento(codigo_m2 As String, evento_m2 As String) As Boolean
        Try
            ' Codes of three or more characters are accepted whatever the event; shorter codes
            ' pass only for the six listed events, matched exactly and case-sensitively in the
            ' current language. If an exception occurs, the function ends without a Return and
            ' yields False.
            If (Len(codigo_m2) < 3) Then
                If (evento_m2 = valida_evento("PANICO")) Then
                    Return True
                ElseIf (evento_m2 = valida_evento("INCENDIO")) Then
                    Return True
                ElseIf (evento_m2 = valida_evento("ROBO")) Then
                    Return True
                ElseIf (evento_m2 = valida_evento("ALARMA ACTIVADA")) Then
                    Return True
                ElseIf (evento_m2 = valida_evento("APERTURA")) Then
                    Return True
                ElseIf (evento_m2 = valida_evento("CIERRE")) Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - VerificaEventos")
        End Try
    End Function


    Private Function valida_evento(tipo_m2 As String) As String
        Try
            ' A key outside the six cases falls through and the function returns Nothing.
            Select Case tipo_m2
                Case "PANICO"
                    ' "English" gives the English name; any other idioma value returns the Spanish
                    ' key itself.
                    If (idioma = "English") Then
                        Return "PANIC"
                    Else

                        Return "PANICO"
                    End If
                Case "INCENDIO"
                    If (idioma = "English") Then
                        Return "FIRE"
                    Else

                        Return "INCENDIO"
                    End If
                Case "ROBO"
                    If (idioma = "English") Then
                        Return "BURGLARY"
                    Else

                        Return "ROBO"
                    End If
                Case "ALARMA ACTIVADA"
                    If (idioma = "English") Then
                        Return "ALARM ON"
                    Else

                        Return "ALARMA ACTIVADA"
                    End If
                Case "APERTURA"
                    If (idioma = "English") Then
                        Return "OPEN"
                    Else
                        Return "APERTURA"
                    End If
                Case "CIERRE"
                    If (idioma = "English") Then
                        Return "CLOSE"
                    Else
                        Return "CIERRE"
                    End If
            End Select
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - Valida Evento")
        End Try
    End Function

End Module
