Imports System.IO.Ports

Partial Module receiber_serial

    ''' <summary>
    ''' Frame handlers of ports 5 and 6 (AddHandler in conf_puerto5/conf_puerto6). They follow the
    ''' handlers of ports 1 to 4: the format is the first flag of the puerto row that reads "True", in the order
    ''' surgard, fbi, d6500, sia, ademco, Silent, and valida_code_s5/valida_code_s6 filter the frame.
    ''' </summary>
    Private Sub SerialPort5_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        recibe_trama_serial(serialport5, "5", AddressOf valida_code_s5, contador_serial5, contador_local_s5)
    End Sub

    Private Sub SerialPort6_DataReceived(sender As Object, e As SerialDataReceivedEventArgs)
        recibe_trama_serial(serialport6, "6", AddressOf valida_code_s6, contador_serial6, contador_local_s6)
    End Sub

    Private Sub recibe_trama_serial(ByVal puerto As SerialPort, ByVal num_puerto As String, ByVal valida_code As Func(Of String, String), ByRef contador_serial As Integer, ByRef contador_local As Integer)
        Dim rs As ADODB.Recordset = Nothing
        ' Flag, tipo and terminator of each format, in the order the flags are checked.
        Dim formatos As String() = {"surgard", "fbi", "d6500", "sia", "ademco", "Silent"}
        Dim tipos As String() = {"1", "3", "5", "7", "2", "4"}
        Dim fines As String() = {Chr(20), vbCr, Chr(20), Chr(19), vbCr, vbCr}
        Dim replica_txt As String = If(replica, "True", "False")
        Threading.Thread.Sleep(200)
        Try
            If valida_registro = False Then
                dbs.Execute("update puerto set estado" & num_puerto & " = 'False', mensaje" & num_puerto & " = 'Registro Tellatra Bloqueado'")
                Exit Sub
            End If
            rs = New ADODB.Recordset
            rs.Open("select surgard" & num_puerto & ",fbi" & num_puerto & ",d6500" & num_puerto & ",sia" & num_puerto & ",ademco" & num_puerto & ",Silent" & num_puerto & " from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs.EOF = False AndAlso puerto.BytesToRead > 0 Then
                For f As Integer = 0 To 5
                    If rs.Fields(formatos(f) & num_puerto).Value.ToString = "True" Then
                        Dim trama As String = ""
                        Do
                            Dim caracter As String = Chr(puerto.ReadChar)
                            ' Silent: double quotes become '*', single quotes and '{' are dropped.
                            If f = 5 AndAlso caracter = """" Then caracter = "*"
                            If f = 5 AndAlso (caracter = "'" OrElse caracter = "{") Then caracter = ""
                            trama &= caracter
                        Loop Until InStr(trama, fines(f)) > 0 OrElse Len(trama) > 500
                        ' SIA and Silent heartbeats are answered and counted, not stored: one '@' row per 11.
                        If (f = 3 AndAlso trama_sia(trama)) OrElse (f = 5 AndAlso heart_b(trama)) Then
                            puerto.Write(If(f = 3, trama_sia1(trama), Chr(6)))
                            If f = 5 Then contador_serial = 0
                            contador_local += 1
                            If contador_local > 10 Then
                                ejecuta_con_trama("insert into receiber_serial (trama,tipo,canal,replica) values ('@',?,?,?)", tipos(f), "S" & num_puerto, replica_txt)
                                contador_local = 0
                            End If
                            Exit For
                        End If
                        trama = valida_code(trama)
                        ejecuta_con_trama("insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", trama, tipos(f), "S" & num_puerto, replica_txt)
                        threaf_reg_arch = New Threading.Thread(AddressOf registra_fich)
                        threaf_reg_arch.Start(New String() {"Rcb-Serial" & num_puerto & " - " & Format(Now, "yyyy-MM-dd") & " - " & Format(Now, "dd/MM/yyyy") & " - " & trama, num_puerto})
                        ejecuta_con_trama("update puerto set estado" & num_puerto & " = 'True', mensaje" & num_puerto & " = ?", trama)
                        contador_serial = 0
                        ' SIA gets its reply frame; every other format gets the ACK byte.
                        If f = 3 Then
                            puerto.Write(trama_sia1(trama))
                        Else
                            puerto.Write(Chr(6))
                        End If
                        Exit For
                    End If
                Next
            End If
            If rs.State > 0 Then rs.Close()
        Catch ex As Exception
            If rs IsNot Nothing AndAlso rs.State > 0 Then rs.Close()
            If num_puerto = "5" Then conf_puerto5() Else conf_puerto6()
            contador_serial += 1
            ejecuta_con_trama("update puerto set estado" & num_puerto & " = 'False', mensaje" & num_puerto & " = ?", Format(Now, "dd/MM/yyyy") & " " & Format(Now, "HH:mm:ss") & " " & ex.Message)
            errors_log(ex.Message, "Servicio Receiber - receiber_Serial - Serial" & num_puerto & "_DataReceived")
        End Try
    End Sub

End Module
