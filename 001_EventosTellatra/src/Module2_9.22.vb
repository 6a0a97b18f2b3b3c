' Cleans account identifiers and filters alarm events for the server. val_cuenta_id reduces an
' account string to its letters and digits. verifica_evento decides whether an event passes. For
' short codes, it asks valida_evento for each of six event names in the shared idioma language and
' compares the event text against them. Both event routines depend on idioma being set before they
' are called.
Partial Module Module2_9

    Dim thread_url_cam_m9 As Threading.Thread

    ''' <summary>
    ''' FUNCION PARA SALIR DE CARACTERES INUTILES EN UNA CUENTA...
    ''' </summary>
    Private Function val_cuenta_id(ByVal cuenta_m9 As String) As String
        Try

            Dim carac0 As String = ""
            Dim retorno As String = ""
            ' Walks the string one character at a time with 1-based Mid and keeps only letters and
            ' digits, so "12-34 A" becomes "1234A"; an empty input skips the loop and returns "".
            For jj = 1 To Len(cuenta_m9)
                carac0 = Mid(cuenta_m9, jj, 1)
                If Char.IsLetterOrDigit(carac0, 0) = True Then
                    retorno = retorno & carac0
                End If
            Next

            Return retorno

        Catch ex As Exception
            Err.Clear()
            ' On any error the original, unfiltered account string is returned instead of a
            ' partial result.
            Return cuenta_m9
        End Try
    End Function

    Private Function verifica_evento(ByVal codigo_m9 As String, ByVal evento_m9 As String) As Boolean
        Try

            ' Codes of three or more characters pass regardless of the event. Shorter codes pass
            ' only for the six listed events.
            If Len(codigo_m9) < 3 Then
                ' Names are compared in the current language. With idioma "English", code "12" and
                ' event "FIRE" give True, while "INCENDIO" gives False.
                If evento_m9 = valida_evento("PANICO") Then
                    Return True
                ElseIf evento_m9 = valida_evento("INCENDIO") Then
                    Return True
                ElseIf evento_m9 = valida_evento("ROBO") Then
                    Return True
                ElseIf evento_m9 = valida_evento("ALARMA ACTIVADA") Then
                    Return True
                ElseIf evento_m9 = valida_evento("APERTURA") Then
                    Return True
                ElseIf evento_m9 = valida_evento("CIERRE") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Err.Clear()
            ' After logging, the function ends without a Return, so it yields the Boolean default
            ' False.
            errors_log(ex.Message, "Servidor - Module2.9 - VerificaEventos")
        End Try
    End Function

    Private Function valida_evento(ByVal tipo_m9 As String) As String
        Try

            ' Any key other than these six matches no Case, and the function returns Nothing.
            Select Case tipo_m9
                Case "PANICO"
                    ' Only the exact value "English" translates; every other idioma value returns
                    ' the Spanish key unchanged.
                    If idioma = "English" Then
                        Return "PANIC"
                    Else
                        Return "PANICO"
                    End If
                Case "INCENDIO"
                    If idioma = "English" Then
                        Return "FIRE"
                    Else
                        Return "INCENDIO"
                    End If
                Case "ROBO"
                    If idioma = "English" Then
                        Return "BURGLARY"
                    Else
                        Return "ROBO"
                    End If
                Case "ALARMA ACTIVADA"
                    If idioma = "English" Then
                        Return "ALARM ON"
                    Else
                        Return "ALARMA ACTIVADA"
                    End If
                Case "APERTURA"
                    If idioma = "English" Then
                        Return "OPEN"
                    Else
                        Return "APERTURA"
                    End If
                Case "CIERRE"
                    If idioma = "English" Then
                        Return "CLOSE"
                    Else
                        Return "CIERRE"
                    End If

            End Select

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.9 - Valida Evento")
        End Try
    End Function

End Module
