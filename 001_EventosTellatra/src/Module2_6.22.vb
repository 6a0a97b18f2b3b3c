' Cleans account IDs down to letters and digits, and decides whether an incoming event is accepted
' based on its code length and a fixed set of event names. Event names come from valida_evento in
' the language selected by idioma, so acceptance depends on that setting.
Imports ADODB
Imports System.Threading

Partial Module Module2_6

    Private thread_url_cam_m6 As Thread

#Region "Validadcion de IDs alternativos y 2GSM"

    ''' <summary>
    ''' Builds the result one character at a time with 1-based Mid, keeping only letters and digits:
    ''' "12-AB 3" becomes "12AB3". An empty input gives "". If anything throws, the original string
    ''' is returned unchanged.
    ''' </summary>
    Private Function val_cuenta_id(cuenta_m6 As String) As String

        Try
            Dim cuenta_final_m6 As String = ""
            Dim Char_cuenta_m6 As String = ""
            For i_cuenta_m6 As Integer = 1 To Len(cuenta_m6)
                Char_cuenta_m6 = Mid(cuenta_m6, i_cuenta_m6, 1)
                If Char.IsLetterOrDigit(Char_cuenta_m6, 0) = True Then
                    cuenta_final_m6 = cuenta_final_m6 & Char_cuenta_m6
                End If
            Next
            Return cuenta_final_m6
        Catch ex As Exception
            Err.Clear()
            Return cuenta_m6
        End Try

    End Function

#End Region

#Region "Validación de eventos"

    ''' <summary>
    ''' Codes of three or more characters are always accepted. Shorter codes pass only when the
    ''' event equals one of six names in the current language. For example, code "12" with event
    ''' "FIRE" passes under English, but "INCENDIO" does not. On an exception the function falls
    ''' through and returns the Boolean default, False.
    ''' </summary>
    Private Function verifica_evento(codigo_m6 As String, evento_m6 As String) As Boolean

        Try

            ' Len of Nothing is 0, so a null code is treated as short and checked against the
            ' event names.
            If Len(codigo_m6) < 3 Then
                If evento_m6 = valida_evento("PANICO") Then
                    Return True
                ElseIf evento_m6 = valida_evento("INCENDIO") Then
                    Return True
                ElseIf evento_m6 = valida_evento("ROBO") Then
                    Return True
                ElseIf evento_m6 = valida_evento("ALARMA ACTIVADA") Then
                    Return True
                ElseIf evento_m6 = valida_evento("APERTURA") Then
                    Return True
                ElseIf evento_m6 = valida_evento("CIERRE") Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If

        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.6 - VerificaEventos")
        End Try

    End Function

    ''' <summary>
    ''' Returns the English name when idioma is "English" and the Spanish key otherwise. A key
    ''' outside the six cases leaves the Select and returns Nothing.
    ''' </summary>
    Private Function valida_evento(tipo_m6 As String) As String

        Try

            Select Case tipo_m6
                Case "PANICO"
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
            errors_log(ex.Message, "Servidor - Module2.6 - Valida Evento")
        End Try

    End Function

#End Region


End Module
