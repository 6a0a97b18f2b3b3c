' Cleans account identifiers and decides whether an event record should be accepted, based on the
' length of its code and its event name. verifica_evento relies on valida_evento to turn each of
' six fixed Spanish event keys into the label for the current idioma setting, so event names are
' compared in whichever language is active. The two event functions pass their errors to
' errors_log instead of raising them.
Partial Module Module2_7


    Dim thread_url_cam_m7 As System.Threading.Thread

    ''' <summary>
    ''' Builds a copy of the account string that keeps only letters and digits, reading one
    ''' character at a time with the 1-based Mid; for example "12-AB 3" becomes "12AB3". If anything
    ''' throws, the unfiltered input is returned instead.
    ''' </summary>
    Private Function val_cuenta_id(ByVal cuenta_m7 As String) As String
        Try
            Dim i As Integer
            Dim valida, var As String
            valida = ""
            var = ""
            For i = 1 To Len(cuenta_m7)
                valida = Mid(cuenta_m7, i, 1)
                If (Char.IsLetterOrDigit(valida, 0)) Then
                    var = var & valida
                End If
            Next i
            val_cuenta_id = var
        Catch ex As Exception
            Err.Clear()
            val_cuenta_id = cuenta_m7
        End Try
    End Function

    ''' <summary>
    ''' Codes of three or more characters are accepted at once. Shorter codes are accepted only when
    ''' the event matches one of six names, each translated first so the comparison uses the active
    ''' language. On an exception the error is logged, and because the return value was never set
    ''' the result is False.
    ''' </summary>
    Private Function verifica_evento(ByVal codigo_m7 As String, ByVal evento_m7 As String) As Boolean
        Try
            If (Len(codigo_m7) < 3) Then
                ' With idioma = "English", a short code with event "FIRE" passes at the INCENDIO
                ' check, while "INCENDIO" matches none of the six and is rejected.
                If (evento_m7 = valida_evento("PANICO")) Then
                    verifica_evento = True
                    Exit Function
                End If

                If (evento_m7 = valida_evento("INCENDIO")) Then
                    verifica_evento = True
                    Exit Function
                End If

                If (evento_m7 = valida_evento("ROBO")) Then
                    verifica_evento = True
                    Exit Function
                End If

                If (evento_m7 = valida_evento("ALARMA ACTIVADA")) Then
                    verifica_evento = True
                    Exit Function
                End If

                If (evento_m7 = valida_evento("APERTURA")) Then
                    verifica_evento = True
                    Exit Function
                End If

                If (evento_m7 = valida_evento("CIERRE")) Then
                    verifica_evento = True
                    Exit Function
                End If

                ' Reached only when none of the six translated names matched the event.
                verifica_evento = False

            Else
                verifica_evento = True
            End If

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - VerificaEventos")
        End Try

    End Function

    ''' <summary>
    ''' Returns the English label when idioma is "English" and otherwise the Spanish key unchanged.
    ''' A key outside the six cases matches no branch, so the function returns Nothing.
    ''' </summary>
    Private Function valida_evento(ByVal tipo_m7 As String) As String
        Dim tipo As String
        Try
            tipo = tipo_m7
            Select Case tipo
                Case "PANICO"
                    If idioma = "English" Then
                        valida_evento = "PANIC"
                    Else
                        valida_evento = "PANICO"
                    End If

                Case "INCENDIO"
                    If idioma = "English" Then
                        valida_evento = "FIRE"
                    Else
                        valida_evento = "INCENDIO"
                    End If

                Case "ROBO"
                    If idioma = "English" Then
                        valida_evento = "BURGLARY"
                    Else
                        valida_evento = "ROBO"
                    End If

                Case "ALARMA ACTIVADA"
                    If idioma = "English" Then
                        valida_evento = "ALARM ON"
                    Else
                        valida_evento = "ALARMA ACTIVADA"
                    End If

                Case "APERTURA"
                    If idioma = "English" Then
                        valida_evento = "OPEN"
                    Else
                        valida_evento = "APERTURA"
                    End If

                Case "CIERRE"
                    If idioma = "English" Then
                        valida_evento = "CLOSE"
                    Else
                        valida_evento = "CIERRE"
                    End If
            End Select
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.7 - Valida Evento")
        End Try

    End Function

End Module
