' Holds helpers for incoming alarm events. One strips an account number down to letters and
' digits, one decides whether an event passes, and one maps a Spanish event key to its label in
' the language held in idioma. The event check compares against those mapped labels, so both read
' the same idioma setting.
Partial Module Module2_3

    Private thread_url_cam_m3 As Threading.Thread

#Region "procedimientos y  funciones servidor"

    Private Function val_cuenta_id(ByVal cuenta_m3 As String) As String

        Try
            Dim i As Integer
            Dim char_aux As String = ""
            Dim Aux1 As String = ""

            ' Mid is 1-based, so i runs from 1 to Len. An empty or Nothing account gives Len 0,
            ' the loop is skipped and an empty string comes back. Example: "12-3A/" gives "123A".
            For i = 1 To Len(cuenta_m3)

                char_aux = Mid(cuenta_m3, i, 1)

                If Char.IsLetterOrDigit(char_aux, 0) = True Then

                    Aux1 = Aux1 & char_aux

                End If
            Next i

            Return Aux1

        Catch ex As Exception
            Err.Clear()
            ' On any error the account is returned unchanged rather than partly filtered.
            Return cuenta_m3
        End Try

    End Function


    Private Function verifica_evento(ByVal codigo_m3 As String, ByVal evento_m3 As String) As Boolean

        Try
            ' Codes of three or more characters always pass. Shorter codes pass only when the
            ' event label is one of the six below.
            If Len(codigo_m3) < 3 Then
                ' Each Case calls valida_evento, so labels are compared in the current language.
                ' For example, with idioma "English" the event "FIRE" matches but "INCENDIO" does
                ' not.
                Select Case evento_m3
                    Case valida_evento("PANICO")
                        Return True

                    Case valida_evento("INCENDIO")
                        Return True

                    Case valida_evento("ROBO")
                        Return True

                    Case valida_evento("ALARMA ACTIVADA")

                        Return True

                    Case valida_evento("APERTURA")

                        Return True

                    Case valida_evento("CIERRE")

                        Return True

                    Case Else
                        Return False
                End Select
            Else
                Return True
            End If
        Catch ex As Exception
            ' After logging, control falls off the end, so the caller gets False.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.3 - VerificaEventos")
        End Try

    End Function


    Private Function valida_evento(ByVal tipo_m3 As String) As String
        Try
            ' Any idioma other than "English" yields the Spanish key itself. A key not listed
            ' falls through, and the function returns Nothing.
            Select Case tipo_m3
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
            errors_log(ex.Message, "Servidor - Module2.3 - Valida Evento")
        End Try
    End Function


#End Region


End Module
