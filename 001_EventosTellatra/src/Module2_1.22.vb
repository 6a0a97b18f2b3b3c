' Helpers that reduce an account identifier to letters and digits and decide whether an incoming
' event should be processed. verifica_evento accepts any event whose code has three or more
' characters. For shorter codes it accepts only six event names, which valida_evento gives in the
' language set by idioma. Errors are logged through errors_log and not rethrown.
Imports ADODB.DataTypeEnum
Imports ADODB.CursorOptionEnum
Imports ADODB.CursorLocationEnum
Imports ADODB.LockTypeEnum
Imports ADODB.ConnectModeEnum
Imports ADODB.CommandTypeEnum
Imports ADODB.ExecuteOptionEnum
Imports ADODB.ParameterDirectionEnum
Imports ADODB.FieldAttributeEnum
Imports ADODB.ObjectStateEnum
Partial Module Module2_1
    Dim thread_url_cam_m1 As Threading.Thread


    ''' <summary>
    ''' Keeps only letters and digits, scanning with the 1-based Mid, so "12-34 A" gives "1234A" and
    ''' an empty input gives an empty string. If anything throws, the input comes back unchanged.
    ''' </summary>
    Private Function val_cuenta_id(ByVal cuenta_m1 As String) As String
        Try
            Dim i As Integer
            Dim caracter As String = ""
            Dim cuenta As String = ""
            For i = 1 To Len(cuenta_m1)
                caracter = Mid(cuenta_m1, i, 1)
                If (Char.IsLetterOrDigit(caracter, 0)) Then
                    cuenta = cuenta + caracter
                End If
            Next i
            Return cuenta
        Catch ex As Exception
            Err.Clear()
            Return cuenta_m1
        End Try
    End Function

    ''' <summary>
    ''' The Case expressions are checked top to bottom, each calling valida_evento, so evento_m1
    ''' must match the name in the current language. With idioma "English", a short code with "ROBO"
    ''' returns False and one with "BURGLARY" returns True.
    ''' </summary>
    Private Function verifica_evento(ByVal codigo_m1 As String, ByVal evento_m1 As String) As Boolean
        Try
            If Len(codigo_m1) < 3 Then
                Select Case evento_m1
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
            ' After logging, the function ends without a Return, so the caller receives False.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - VerificaEventos")
        End Try
    End Function
    ''' <summary>
    ''' Returns the English name when idioma is "English" and the key itself otherwise. A key
    ''' outside these six yields Nothing.
    ''' </summary>
    Private Function valida_evento(ByVal tipo_m1 As String) As String
        Try
            Select Case tipo_m1
                Case "PANICO"
                    If idioma = "English" Then Return "PANIC" Else Return "PANICO"
                Case "INCENDIO"
                    If idioma = "English" Then Return "FIRE" Else Return "INCENDIO"
                Case "ROBO"
                    If idioma = "English" Then Return "BURGLARY" Else Return "ROBO"
                Case "ALARMA ACTIVADA"
                    If idioma = "English" Then Return "ALARM ON" Else Return "ALARMA ACTIVADA"
                Case "APERTURA"
                    If idioma = "English" Then Return "OPEN" Else Return "APERTURA"
                Case "CIERRE"
                    If idioma = "English" Then Return "CLOSE" Else Return "CIERRE"
            End Select
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module2.1 - Valida Evento")
        End Try
    End Function

End Module
