' Cleans account identifiers and decides whether an incoming event is accepted, matching event
' names in the language set by idioma. verifica_evento asks valida_evento for the localized name
' of each of six event types before comparing, so any change to the Spanish keys or English labels
' must stay consistent across both. Errors are logged or swallowed rather than raised.
Imports ADODB
Partial Module Module2_5
    Dim thread_url_cam_m5 As System.Threading.Thread
    Private Function val_cuenta_id(cuenta_m5 As String) As String
        Try
            Dim i As Integer
            Dim cuenta_m52, letra As String
            cuenta_m52 = ""
            letra = ""
            ' Mid is 1-based, so i runs from 1 to Len; for "12-A 3" only letters and digits are
            ' kept, giving "12A3".
            For i = 1 To Len(cuenta_m5)
                letra = Mid(cuenta_m5, i, 1)
                If Char.IsLetterOrDigit(letra, 0) = True Then
                    cuenta_m52 = cuenta_m52 & letra
                End If
            Next
            Return cuenta_m52
        Catch ex As Exception
            Err.Clear()
            Return cuenta_m5
        End Try
    End Function

    Private Function verifica_evento(ByVal codigo_m5 As String, ByVal evento_m5 As String) As Boolean
        Try
            ' Codes shorter than 3 characters pass only for the six listed event types, while
            ' longer codes pass for any event. For example, code "7" with event "ROBO" passes in
            ' Spanish mode but fails when idioma is "English", where "BURGLARY" is expected.
            If Len(codigo_m5) < 3 Then
                If evento_m5 = valida_evento("PANICO") Then
                    Return True
                ElseIf evento_m5 = valida_evento("INCENDIO") Then
                    Return True
                ElseIf evento_m5 = valida_evento("ROBO") Then
                    Return True
                ElseIf evento_m5 = valida_evento("ALARMA ACTIVADA") Then
                    Return True
                ElseIf evento_m5 = valida_evento("APERTURA") Then
                    Return True
                ElseIf evento_m5 = valida_evento("CIERRE") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.5 - VerificaEventos")
        End Try
    End Function

    Private Function valida_evento(tipo_m5 As String) As String
        Try
            ' A known Spanish key maps to its English label only when idioma equals "English"
            ' exactly, otherwise to itself; an unlisted key leaves the result at its default,
            ' Nothing.
            Select Case tipo_m5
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
            errors_log(ex.Message, "Servidor - Module2.5 - Valida Evento")
        End Try
    End Function

End Module
