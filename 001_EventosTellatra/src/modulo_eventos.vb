' Cleans account identifiers and filters alarm events by type for the event module. val_cuenta_id
' keeps only the letters and digits of an account string. verifica_evento passes every event whose
' code has three or more characters. Shorter codes pass only when the event text equals one of six
' event names, which valida_evento renders in English or Spanish from the shared idioma setting.
' Errors are written through errors_log.
Imports ADODB
Imports System.Threading
Partial Public Class modulo_eventos

    Dim thread_url_cam_m2 As Thread
    Dim thread_evento_m2 As Thread
    Dim thread_sms_whats As Thread

    Private Function val_cuenta_id(ByVal cuenta_m2 As String) As String

        Try

            Dim a, b As String
            a = ""
            b = ""

            Dim i As Integer
            ' Mid is 1-based, so the loop runs from 1 to Len; an empty input gives an empty
            ' result, and "12-34 A" gives "1234A".
            For i = 1 To Len(cuenta_m2)

                a = Mid(cuenta_m2, i, 1)
                If Char.IsLetterOrDigit(a, 0) Then
                    b = b + a
                End If

            Next i

            val_cuenta_id = b

        Catch ex As Exception

            Err.Clear()
            ' If anything fails, the caller gets the raw input back rather than an error.
            val_cuenta_id = cuenta_m2

        End Try

    End Function
    Private Function verifica_evento(ByVal codigo_m2 As String, ByVal evento_m2 As String) As Boolean

        Try

            ' Only codes of zero to two characters are filtered; with idioma "English", code "12"
            ' and event "FIRE" return True, while event "ZONE" falls through to False.
            If Len(codigo_m2) < 3 Then
                If evento_m2 = valida_evento("PANICO") Then
                    Return True
                End If
                If evento_m2 = valida_evento("INCENDIO") Then
                    Return True
                End If
                If evento_m2 = valida_evento("ROBO") Then
                    Return True
                End If
                If evento_m2 = valida_evento("ALARMA ACTIVADA") Then
                    Return True
                End If
                If evento_m2 = valida_evento("APERTURA") Then
                    Return True
                End If
                If evento_m2 = valida_evento("CIERRE") Then
                    Return True
                End If
                Return False
            End If

            Return True

        Catch ex As Exception
            ' No Return runs after a caught error, so the function yields the Boolean default
            ' False.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.2 - VerificaEventos")
        End Try

    End Function
    Private Function valida_evento(ByVal tipo_m2 As String) As String

        Try

            ' Any idioma other than "English" gives the Spanish label; a tipo outside these six
            ' cases leaves the result unassigned.
            Select Case tipo_m2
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
            errors_log(ex.Message, "Servidor - Module2.2 - Valida Evento")
        End Try


    End Function

End Class
