' Filters alarm events and cleans account identifiers for the server. val_cuenta_id reduces an
' account string to its letters and digits. verifica_evento decides whether an event passes, and
' it calls valida_evento to turn each fixed Spanish event key into the label for the current
' idioma setting. Event text therefore has to be in the active language to match.
Imports System.Threading

Partial Module Module2
    Private thread_url_cam_m0 As Thread

    Private Function val_cuenta_id(ByVal cuenta_m0 As String) As String
        Try
            Dim cont As Integer
            Dim caracter As String = ""
            Dim cadena As String = ""

            ' Mid is 1-based, so the loop runs from 1 to Len and keeps only letters and digits.
            ' For example, "AB-12 3" becomes "AB123", and an empty string yields "".
            For cont = 1 To Len(cuenta_m0)
                caracter = Mid(cuenta_m0, cont, 1)
                If Char.IsLetterOrDigit(caracter, 0) Then
                    cadena = (cadena & caracter)
                End If
            Next
            val_cuenta_id = cadena
        Catch ex As Exception
            Err.Clear()
            ' On any failure the caller gets the input back unchanged instead of a partial result.
            val_cuenta_id = cuenta_m0
        End Try
    End Function

    Private Function verifica_evento(ByVal codigo_m0 As String, ByVal evento_m0 As String) As Boolean
        Try
            ' Codes of three or more characters are accepted outright. Shorter codes pass only
            ' when the event text equals one of six localized names. With idioma set to "English",
            ' a two-character code with "FIRE" passes but one with "INCENDIO" does not.
            If Len(codigo_m0) < 3 Then
                If evento_m0 = valida_evento("PANICO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m0 = valida_evento("INCENDIO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m0 = valida_evento("ROBO") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m0 = valida_evento("ALARMA ACTIVADA") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m0 = valida_evento("APERTURA") Then
                    verifica_evento = True
                    Exit Function
                End If
                If evento_m0 = valida_evento("CIERRE") Then
                    verifica_evento = True
                    Exit Function
                End If
                verifica_evento = False
            Else
                verifica_evento = True
            End If
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.0 - VerificaEventos")
            ' Leaving here returns the Boolean default, False, so a failure rejects the event.
            Exit Function
        End Try
    End Function

    Private Function valida_evento(ByVal tipo_m0 As String) As String
        Try
            ' Any idioma value other than exactly "English" yields the Spanish label. A key
            ' outside the six cases matches nothing and leaves the result Nothing.
            Select Case tipo_m0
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
            errors_log(ex.Message, "Servidor - Module2.0 - Valida Evento")
            ' After an error the result is likewise Nothing, so verifica_evento's comparisons will
            ' not match.
            Exit Function
        End Try
    End Function

End Module
