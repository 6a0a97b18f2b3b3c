' Strips account identifiers down to letters and digits, and decides whether an event passes based
' on its code and event text. verifica_evento calls valida_evento once per event name to get that
' name in the current display language, read from the shared idioma setting, so it compares
' against the same text it would show. Both functions catch their own errors.
Imports System.Threading

Partial Module Module2_4

    Private thread_url_cam_m4 As Thread


    ''' <summary>
    ''' Walks the string one character at a time (Mid is 1-based) and keeps only letters and digits,
    ''' so "AB-12 3" becomes "AB123". An empty input skips the loop and returns "".
    ''' </summary>
    Private Function val_cuenta_id(ByVal cuenta_m4 As String) As String
        Try
            Dim i As Integer
            Dim letra As String
            Dim cad_res As String
            letra = ""
            cad_res = ""

            For i = 1 To Len(cuenta_m4)
                letra = Mid(cuenta_m4, i, 1)
                If Char.IsLetterOrDigit(letra, 0) = True Then
                    cad_res = cad_res & letra
                End If
            Next
            val_cuenta_id = cad_res

        Catch ex As Exception
            Err.Clear()
            val_cuenta_id = cuenta_m4
        End Try
    End Function


    ''' <summary>
    ''' Codes of three or more characters always pass. Shorter codes pass only when the event text
    ''' exactly equals one of six event names in the current language. With idioma "English" and
    ''' code "12", "FIRE" returns True but "INCENDIO" returns False.
    ''' </summary>
    Private Function verifica_evento(ByVal codigo_m4 As String, ByVal evento_m4 As String) As Boolean
        Try
            If Len(codigo_m4) < 3 Then
                If evento_m4 = valida_evento("PANICO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m4 = valida_evento("INCENDIO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m4 = valida_evento("ROBO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m4 = valida_evento("ALARMA ACTIVADA") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m4 = valida_evento("APERTURA") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m4 = valida_evento("CIERRE") Then
                    verifica_evento = True
                    Exit Function
                End If
                ' The short code matched none of the six names.
                verifica_evento = False
            Else
                verifica_evento = True
            End If
        Catch ex As Exception
            ' After logging, the function returns its default value, False.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.4 - VerificaEventos")
        End Try
    End Function

    ''' <summary>
    ''' Returns the English name only when idioma is exactly "English"; otherwise it returns the
    ''' Spanish key unchanged. A key outside the six cases returns Nothing.
    ''' </summary>
    Private Function valida_evento(ByVal tipo_m4 As String) As String
        Try
            Select Case tipo_m4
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
            errors_log(ex.Message, "Servidor - Module2.4 - Valida Evento")
        End Try
    End Function

End Module
