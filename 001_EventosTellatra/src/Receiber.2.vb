Option Strict Off
Option Explicit On
Imports System.Threading
Partial Public Module Receiber
    ''' <summary>
    ''' The handlers of each kind in the ten copies of the event module; reparte_cid takes the
    ''' copies in turn, one event each.
    ''' </summary>
    Private ReadOnly alarmas As Action(Of Object())() = {AddressOf Module2.alarm_CID, AddressOf Module2_1.alarm_CID, AddressOf Module2_2.alarm_CID, AddressOf Module2_3.alarm_CID, AddressOf Module2_4.alarm_CID, AddressOf Module2_5.alarm_CID, AddressOf Module2_6.alarm_CID, AddressOf Module2_7.alarm_CID, AddressOf Module2_8.alarm_CID, AddressOf Module2_9.alarm_CID}
    Private ReadOnly aperturas As Action(Of Object())() = {AddressOf Module2.apertura_CID, AddressOf Module2_1.apertura_CID, AddressOf Module2_2.apertura_CID, AddressOf Module2_3.apertura_CID, AddressOf Module2_4.apertura_CID, AddressOf Module2_5.apertura_CID, AddressOf Module2_6.apertura_CID, AddressOf Module2_7.apertura_CID, AddressOf Module2_8.apertura_CID, AddressOf Module2_9.apertura_CID}
    Private ReadOnly aperturas_nt As Action(Of Object())() = {AddressOf Module2.apertura_NT, AddressOf Module2_1.apertura_NT, AddressOf Module2_2.apertura_NT, AddressOf Module2_3.apertura_NT, AddressOf Module2_4.apertura_NT, AddressOf Module2_5.apertura_NT, AddressOf Module2_6.apertura_NT, AddressOf Module2_7.apertura_NT, AddressOf Module2_8.apertura_NT, AddressOf Module2_9.apertura_NT}
    Private ReadOnly cierres As Action(Of Object())() = {AddressOf Module2.cierre_CID, AddressOf Module2_1.cierre_CID, AddressOf Module2_2.cierre_CID, AddressOf Module2_3.cierre_CID, AddressOf Module2_4.cierre_CID, AddressOf Module2_5.cierre_CID, AddressOf Module2_6.cierre_CID, AddressOf Module2_7.cierre_CID, AddressOf Module2_8.cierre_CID, AddressOf Module2_9.cierre_CID}
    Private ReadOnly cierres_nt As Action(Of Object())() = {AddressOf Module2.cierre_NT, AddressOf Module2_1.cierre_NT, AddressOf Module2_2.cierre_NT, AddressOf Module2_3.cierre_NT, AddressOf Module2_4.cierre_NT, AddressOf Module2_5.cierre_NT, AddressOf Module2_6.cierre_NT, AddressOf Module2_7.cierre_NT, AddressOf Module2_8.cierre_NT, AddressOf Module2_9.cierre_NT}
    Private ReadOnly autotests As Action(Of Object())() = {AddressOf Module2.autotest_CID, AddressOf Module2_1.autotest_CID, AddressOf Module2_2.autotest_CID, AddressOf Module2_3.autotest_CID, AddressOf Module2_4.autotest_CID, AddressOf Module2_5.autotest_CID, AddressOf Module2_6.autotest_CID, AddressOf Module2_7.autotest_CID, AddressOf Module2_8.autotest_CID, AddressOf Module2_9.autotest_CID}
    Private ReadOnly llamadas As Func(Of String, String, String, String, String, String, String, Boolean)() = {AddressOf Module2.event_call, AddressOf Module2_1.event_call, AddressOf Module2_2.event_call, AddressOf Module2_3.event_call, AddressOf Module2_4.event_call, AddressOf Module2_5.event_call, AddressOf Module2_6.event_call, AddressOf Module2_7.event_call, AddressOf Module2_8.event_call, AddressOf Module2_9.event_call}
    Dim copia_evento As Integer = 0
    ''' <summary>
    ''' id of the last receiber_serial row taken.
    ''' </summary>
    Dim ultimo_id As Long = 0

    ''' <summary>
    ''' Takes, in id order, each row the receivers write into receiber_serial after the service
    ''' started and hands its frame to the parser of its kind: tipo 16 (NETIO) to buscod_netio,
    ''' every other kind to bus_cod_surgard_pm. Each pass sets control_servicios.evento_rcb_ser to
    ''' 'True'. An error is logged and the loop goes on after 1 s.
    ''' </summary>
    Friend Sub lee_receiber_serial()
        Dim rs_rcb As ADODB.Recordset
        rs_rcb = dbs.Execute("select coalesce(max(id), 0) as ultimo from receiber_serial")
        ultimo_id = rs_rcb.Fields("ultimo").Value
        rs_rcb.Close()
        While True
            Try
                rs_rcb = New ADODB.Recordset
                rs_rcb.Open(comando_sql(dbs, "select id,trama,tipo,canal from receiber_serial where id > ? order by id", ultimo_id), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs_rcb.EOF = False
                    ultimo_id = rs_rcb.Fields("id").Value
                    If rs_rcb.Fields("tipo").Value.ToString = "16" Then
                        buscod_netio(rs_rcb.Fields("trama").Value.ToString, rs_rcb.Fields("canal").Value.ToString)
                    Else
                        bus_cod_surgard_pm(rs_rcb.Fields("trama").Value.ToString, rs_rcb.Fields("canal").Value.ToString)
                    End If
                    rs_rcb.MoveNext()
                End While
                rs_rcb.Close()
                rs_rcb.Open("select evento_rcb_ser from control_servicios", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_rcb.EOF = False Then
                    dbs.Execute("update control_servicios set evento_rcb_ser ='True'")
                Else
                    dbs.Execute("insert into control_servicios(evento_rcb_ser) value ('True')")
                End If
                rs_rcb.Close()
            Catch ex As Exception
                Err.Clear()
                errors_log(ex.Message, "Servicio Eventos - Receiber - lee_receiber_serial")
            End Try
            Thread.Sleep(1000)
        End While
    End Sub

    ''' <summary>
    ''' Hands one event to its handler in the next copy of the event module. The partition is
    ''' kept with three digits, 0 counting as 1. A disabled account only gets its history row
    ''' (cuenta_deshabilita). The code is matched with bus_cod1 against the codes of the
    ''' partition's table (particiones.tabla); that row gives the type, priority, description and
    ''' procedure where the caller gave none, and its flags the kind: autotest, entrada (opening),
    ''' salida (closing), nin_tra (no operator work: straight to history), no_busca_zona (no zone
    ''' lookup). An unknown account, partition or code goes to event_call, which writes it as it
    ''' stands. The station (cliente.estacion, when it is in estaciones, else "0") goes with it.
    ''' A GPRS baton's report (canal SKY, written by 005 under its tag's account) carries the
    ''' account's tag_gprs tag as abonado, which alarm_CID hands to baston_gprs.
    ''' </summary>
    Friend Sub reparte_cid(cuenta As String, num_part As String, codigo As String, zona As String, tipo As String, prioridad As String, descrip As String, canal As String, receptor As String, linea As String, abonado As String, longitud As String, latitud As String, id_disp_gps As String, bosch_p1 As String, bosch_p2 As String, bosch_p3 As String, bosch_p4 As String, bosch_p5 As String, bosch_p6 As String, bosch_p7 As String, bosch_p8 As String, bosch_p9 As String, bosch_p10 As String, bosch_p11 As String, text_mens_voz As String)
        Dim rs_part As New ADODB.Recordset
        Dim rs_cod As New ADODB.Recordset
        Dim copia As Integer
        Try
            If Val(num_part) = 0 Then num_part = "1"
            num_part = Format(Val(num_part), "000")
            If cuenta_deshabilita(cuenta, num_part, codigo, zona, canal, receptor, linea) Then Exit Sub
            If abonado = "" AndAlso canal = "SKY" Then
                rs_part.Open(comando_sql(dbs, "select tag from tag_gprs where cuenta_mst = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rs_part.EOF = False Then abonado = rs_part.Fields("tag").Value.ToString
                rs_part.Close()
            End If
            copia = copia_evento
            copia_evento = (copia_evento + 1) Mod 10
            rs_part.Open(comando_sql(dbs, "select nom_cuenta,particion,tabla from particiones where cuenta_mst = ? and num_part = ?", cuenta, num_part), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_part.EOF = False Then
                rs_cod.Open(comando_sql(dbs, "select * from tabla where tabla = ?", rs_part.Fields("tabla").Value.ToString), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                While rs_cod.EOF = False AndAlso bus_cod1(codigo, rs_cod.Fields("codigo").Value.ToString) = False
                    rs_cod.MoveNext()
                End While
            End If
            If rs_part.EOF OrElse rs_cod.EOF Then
                llamadas(copia)(cuenta, num_part, codigo, zona, canal, receptor, linea)
                Exit Sub
            End If
            Dim nom_cuenta As String = rs_part.Fields("nom_cuenta").Value.ToString
            Dim particion As String = rs_part.Fields("particion").Value.ToString
            If tipo = "" Then tipo = rs_cod.Fields("tipo").Value.ToString
            If prioridad = "" Then prioridad = rs_cod.Fields("prioridad").Value.ToString
            If descrip = "" Then descrip = rs_cod.Fields("descripcion").Value.ToString
            Dim procedimiento As String = rs_cod.Fields("procedimiento").Value.ToString
            Dim estacion As String = "0"
            Dim rs_est As New ADODB.Recordset
            rs_est.Open(comando_sql(dbs, "select estacion from cliente where cuenta = ? and estacion in (select numero from estaciones)", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_est.EOF = False Then estacion = rs_est.Fields("estacion").Value.ToString
            rs_est.Close()
            If rs_cod.Fields("autotest").Value.ToString = "True" Then
                autotests(copia)(New Object() {cuenta, num_part, codigo, zona, tipo, prioridad, descrip, nom_cuenta, particion, estacion, receptor, linea})
            ElseIf rs_cod.Fields("entrada").Value.ToString = "True" AndAlso rs_cod.Fields("nin_tra").Value.ToString = "True" Then
                aperturas_nt(copia)(New Object() {cuenta, num_part, codigo, zona, tipo, prioridad, descrip, nom_cuenta, particion, estacion, canal, receptor, linea, text_mens_voz, 0})
            ElseIf rs_cod.Fields("entrada").Value.ToString = "True" Then
                aperturas(copia)(New Object() {cuenta, num_part, codigo, zona, tipo, prioridad, descrip, nom_cuenta, particion, estacion, canal, procedimiento, receptor, linea, text_mens_voz, 0})
            ElseIf rs_cod.Fields("salida").Value.ToString = "True" AndAlso rs_cod.Fields("nin_tra").Value.ToString = "True" Then
                cierres_nt(copia)(New Object() {cuenta, num_part, codigo, zona, tipo, prioridad, descrip, nom_cuenta, particion, canal, receptor, linea, text_mens_voz, 0})
            ElseIf rs_cod.Fields("salida").Value.ToString = "True" Then
                cierres(copia)(New Object() {cuenta, num_part, codigo, zona, tipo, prioridad, descrip, nom_cuenta, particion, estacion, canal, procedimiento, receptor, linea, text_mens_voz, 0})
            Else
                alarmas(copia)(New Object() {cuenta, num_part, codigo, zona, tipo, prioridad, descrip, nom_cuenta, particion, estacion, abonado, canal, procedimiento, receptor, linea, rs_cod.Fields("no_busca_zona").Value.ToString = "True", text_mens_voz, fecha_mon, hora_mon, longitud, latitud, id_disp_gps, bosch_p1, bosch_p2, bosch_p3, bosch_p4, bosch_p5, bosch_p6, bosch_p7, bosch_p8, bosch_p9, bosch_p10, bosch_p11})
            End If
        Finally
            If rs_part.State > 0 Then rs_part.Close()
            If rs_cod.State > 0 Then rs_cod.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Keeps the letters and digits of the account read from the frame, so "#123" gives "123".
    ''' </summary>
    Private Function valida_cta(cuenta As String) As String
        valida_cta = ""
        For Each letra As Char In cuenta
            If Char.IsLetterOrDigit(letra) Then valida_cta = valida_cta & letra
        Next
    End Function

    ''' <summary>
    ''' The digits right after "ri" (the partition mark), so "|Nri1" gives "1" and "ri01" gives
    ''' "01"; "" when there is none.
    ''' </summary>
    Private Function sacar_part(texto As String) As String
        sacar_part = ""
        Dim pos As Integer = InStr(texto, "ri")
        If pos = 0 Then Exit Function
        pos = pos + 2
        While pos <= Len(texto) AndAlso IsNumeric(Mid(texto, pos, 1))
            sacar_part = sacar_part & Mid(texto, pos, 1)
            pos = pos + 1
        End While
    End Function

    ''' <summary>
    ''' True when the account falls in the account range (cta_ini to cta_fin) of a partner company
    ''' that forwards its signals (empresas.forwarding); False otherwise and on error.
    ''' </summary>
    Private Function Verif_cta_sg_empresas(cuenta As String) As Boolean
        Dim rs_emp As New ADODB.Recordset
        Try
            rs_emp.Open(comando_sql(dbs, "select forwarding from empresas where ? between cta_ini and cta_fin and forwarding <> ''", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Verif_cta_sg_empresas = rs_emp.EOF = False
            rs_emp.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Receiber - Verif_cta_sg_empresas")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Forwards a partner company's frame: arreglo holds account, frame, kind (15 PM, 16 NETIO)
    ''' and channel. The frame is written into receiber_serial of the database the company's
    ''' forwarding names, where that company's own service takes it.
    ''' </summary>
    Private Sub envia_codigo_sg(arreglo As Object)
        Dim rs_emp As New ADODB.Recordset
        Dim cn_emp As New ADODB.Connection
        Try
            rs_emp.Open(comando_sql(dbs, "select forwarding from empresas where ? between cta_ini and cta_fin and forwarding <> ''", arreglo(0)), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rs_emp.EOF = False Then
                If carga_db(cn_emp, rs_emp.Fields("forwarding").Value.ToString) Then
                    comando_sql(cn_emp, "insert into receiber_serial (trama,tipo,canal,replica) values (?,?,?,?)", arreglo(1), arreglo(2), arreglo(3), replica).Execute()
                    cn_emp.Close()
                End If
            End If
            rs_emp.Close()
        Catch ex As Exception
            Err.Clear()
            errors_log(ex.Message, "Servicio Eventos - Receiber - envia_codigo_sg " & arreglo(0))
        End Try
    End Sub
End Module
