' Account IDs are cleaned and event codes screened against a fixed set of alarm events whose names
' follow the current language. val_cuenta_id keeps only the letters and digits of an account ID.
' verifica_evento accepts any code of three or more characters, but a shorter code only when its
' event name equals one of six known events. It gets those names from valida_evento, which turns a
' Spanish key into its English form when the shared idioma setting is English.
Imports System.Threading

Partial Module Module2_8

    Dim thread_url_cam_m8 As Thread

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '' ID de la cuenta alfanumerico
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function val_cuenta_id(ByVal cuenta_m8 As String) As String
        Try
            Dim ln As Integer
            Dim ch As String
            Dim cuenta_val As String
            ch = ""
            cuenta_val = ""
            ' Mid is 1-based, so the loop covers every character; an empty ID skips the loop and
            ' gives an empty result, and "AB-12 3" gives "AB123".
            For ln = 1 To Len(cuenta_m8)
                ch = Mid(cuenta_m8, ln, 1)
                If Char.IsLetterOrDigit(ch, 0) Then
                    cuenta_val = cuenta_val & ch
                End If
            Next
            val_cuenta_id = cuenta_val
        Catch ex As Exception
            Err.Clear()
            ' If filtering fails, the caller gets the ID back unchanged rather than an empty or
            ' partly filtered one.
            val_cuenta_id = cuenta_m8
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ''  VERIFICA LA LONGITUD DEL CODIGO
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function verifica_evento(ByVal codigo_m8 As String, ByVal evento_m8 As String) As Boolean
        Try
            ' Codes of length 0 to 2 pass only for the six events below. With idioma English, code
            ' "12" with event "FIRE" passes, but "12" with "ROBO" fails, because it is compared
            ' with "BURGLARY".
            If Len(codigo_m8) < 3 Then
                If evento_m8 = valida_evento("PANICO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m8 = valida_evento("INCENDIO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m8 = valida_evento("ROBO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m8 = valida_evento("ALARMA ACTIVADA") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m8 = valida_evento("APERTURA") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m8 = valida_evento("CIERRE") Then
                    verifica_evento = True
                    Exit Function
                End If
                verifica_evento = False
                Exit Function
            End If
            ' Any code of three or more characters passes whatever its event text.
            verifica_evento = True
        Catch ex As Exception
            ' The result is never assigned on this path, so the Boolean function returns its
            ' default, False, and the event is rejected.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.8 - VerificaEventos")
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''
    ''  TRADUCTOR DE EVENTOS SEGUN IDIOMA
    ''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function valida_evento(ByVal tipo_m8 As String) As String
        Try
            ' A key outside these six cases leaves the result unassigned, so the function returns
            ' Nothing.
            Select Case tipo_m8
                Case "PANICO"
                    ' Any idioma value other than English yields the Spanish name.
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
            errors_log(ex.Message, "Servidor - Module2.8 - Valida Evento")
        End Try
    End Function

End Module
