Option Strict Off
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports Microsoft.Win32
Imports ADODB
Imports System.Text
Imports System.Security.Cryptography
Imports System.Net
Imports System.Collections.Specialized
Partial Module Module2
  ''' <summary>
  ''' Holds the most recent forwarding thread started by temp_dat_id_m0; each event replaces the
  ''' reference, so it points only at the latest worker and nothing here waits on it.
  ''' </summary>
  Public thread_app_ext As Thread
#Region "m0"
  ''' <summary>
  ''' Builds an ADODB text command whose parameters bind positionally to the "?" placeholders, so
  ''' the values must be passed in exactly the order the placeholders appear in the SQL. Every value
  ''' is sent as a wide-character string.
  ''' </summary>
  Private Function cmd_param_m0(ByVal cnx As Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As Command
    Dim cmd As Command = New Command
    cmd.ActiveConnection = cnx
    cmd.CommandText = sql
    cmd.CommandType = CommandTypeEnum.adCmdText
    For Each valor As Object In valores
      ' Nothing and DBNull both become an empty string, and any other value goes through CStr. A
      ' numeric id therefore arrives as its text form.
      Dim texto As String = If(valor Is Nothing OrElse IsDBNull(valor), "", CStr(valor))
      If texto Is Nothing Then texto = ""
      ' The declared size is the text length but never less than 1. For example, "abc" is declared
      ' with size 3, and "" with size 1, so an empty value still gets a positive size.
      cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(texto.Length, 1), texto))
    Next
    Return cmd
  End Function
  ''' <summary>
  ''' Keeps a single latest-event row per cuenta_mst and num_part pair, updating it when one exists
  ''' and inserting it otherwise. It returns True when it finishes without error, including when
  ''' val_cuenta_rpt skips the work. After an exception it logs and returns the default False.
  ''' </summary>
  Private Function hist_cuenta(ByVal fecha_hst_cta0 As String, ByVal hora_hst_cta0 As String, ByVal cuenta_mst_hst_cta0 As String, ByVal nom_cuenta_hst_cta0 As String, ByVal particion_hst_cta0 As String, ByVal num_part_hst_cta0 As String, ByVal codigo_hst_cta0 As String, ByVal tipo_hst_cta0 As String, ByVal descripcion_hst_cta As String) As Boolean
    Dim rs_hist_cuenta As Recordset = New Recordset
    Try
      ' History is only touched when val_cuenta_rpt returns False for the event code.
      If val_cuenta_rpt(codigo_hst_cta0) = False Then
        rs_hist_cuenta.Open(cmd_param_m0(dbs, "select cuenta_mst, num_part from hist_cuentas where cuenta_mst = ? and num_part = ?", cuenta_mst_hst_cta0, num_part_hst_cta0), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        ' A row already present for this account and partition number means the row is overwritten
        ' in place rather than duplicated.
        If Not rs_hist_cuenta.EOF Then
          cmd_param_m0(dbs, "update hist_cuentas set fecha = ?, hora = ?, nom_cuenta = ?, particion = ?, codigo = ?, tipo = ?, descripcion = ? where cuenta_mst = ? and num_part = ?", fecha_hst_cta0, hora_hst_cta0, nom_cuenta_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta, cuenta_mst_hst_cta0, num_part_hst_cta0).Execute()
        Else
          cmd_param_m0(dbs, "insert into hist_cuentas (fecha,hora,cuenta_mst,nom_cuenta,num_part,particion,codigo,tipo,descripcion) values(?,?,?,?,?,?,?,?,?)", fecha_hst_cta0, hora_hst_cta0, cuenta_mst_hst_cta0, nom_cuenta_hst_cta0, num_part_hst_cta0, particion_hst_cta0, codigo_hst_cta0, tipo_hst_cta0, descripcion_hst_cta).Execute()
        End If
        rs_hist_cuenta.Close()
      End If
      Return True
    Catch ex As Exception
      ' The recordset is closed only if it is still open (State greater than zero), so cleanup
      ' does not raise on a recordset that never opened.
      Err.Clear()
      If Not rs_hist_cuenta Is Nothing Then
        If rs_hist_cuenta.State > 0 Then
          rs_hist_cuenta.Close()
        End If
        rs_hist_cuenta = Nothing
      End If
      errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_cuentas")
      errors_log(ex.Message, "Servicio Eventos - Module2.0 - hist_cuentas -  " & cuenta_mst_hst_cta0 & " - " & nom_cuenta_hst_cta0 & " num_part: " & num_part_hst_cta0 & " codigo: " & codigo_hst_cta0 & " particion:" & particion_hst_cta0 & " descrip: " & descripcion_hst_cta)
    End Try
  End Function
  ''' <summary>
  ''' Takes a 14-slot object array in a fixed order (account, name, partition, type, priority, code,
  ''' description, partition number, color, state, procedure, receiver, line, popup id). It first
  ''' updates the history, then stores the event in temporales, and then hands the new row's id to a
  ''' background thread that may forward the event.
  ''' </summary>
  Private Sub temp_dat_id_m0(ByVal ParamArray array_temp_dat_id_m0() As Object)
    Dim cuenta_mst_x As Object = array_temp_dat_id_m0(0)
    Dim nom_cuenta_x As Object = array_temp_dat_id_m0(1)
    Dim particion_x As Object = array_temp_dat_id_m0(2)
    Dim tipo_x As Object = array_temp_dat_id_m0(3)
    Dim prioridad_x As Object = array_temp_dat_id_m0(4)
    Dim Codigo_x As Object = array_temp_dat_id_m0(5)
    Dim descripcion_x As Object = array_temp_dat_id_m0(6)
    Dim num_part_x As Object = array_temp_dat_id_m0(7)
    Dim color_x As Object = array_temp_dat_id_m0(8)
    Dim estado_x As Object = array_temp_dat_id_m0(9)
    Dim proc_ As Object = array_temp_dat_id_m0(10)
    Dim recep_ As Object = array_temp_dat_id_m0(11)
    Dim linea_ As Object = array_temp_dat_id_m0(12)
    Dim id_pop_up_ As Object = array_temp_dat_id_m0(13)
    Try
      ' The return value of hist_cuenta is ignored, so the temporales insert runs even if the
      ' history update failed.
      Call hist_cuenta(fecha_mon, hora_mon, cuenta_mst_x, nom_cuenta_x, particion_x, num_part_x, Codigo_x, tipo_x, descripcion_x)
      ' Date and time come from the shared fecha_mon and hora_mon rather than from the array.
      cmd_param_m0(dbs, "INSERT INTO temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,color,estado,procedimiento,receptor,linea,id_pop_up) VALUES(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_x, nom_cuenta_x, particion_x, tipo_x, prioridad_x, Codigo_x, descripcion_x, num_part_x, color_x, estado_x, proc_, recep_, linea_, id_pop_up_).Execute()
      Try
        Dim rs_ultimoId As Recordset = New Recordset
        Dim id_temp_dat As Long = 0
        Try
          rs_ultimoId.CursorLocation = CursorLocationEnum.adUseClient
          ' LAST_INSERT_ID is per connection in MySQL, so this reads the id generated by the
          ' insert just made on dbs, provided nothing else inserts on dbs in between.
          rs_ultimoId.Open("SELECT LAST_INSERT_ID() AS UltimoID", dbs, CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)

          If Not rs_ultimoId.EOF Then
            id_temp_dat = Convert.ToInt64(rs_ultimoId.Fields("UltimoID").Value)
          End If

        Catch ex As Exception
          ' If the id query fails, the error is passed to the handler below, which logs it, and the
          ' event is not forwarded.
          Throw
        Finally
          If Not rs_ultimoId Is Nothing Then
            If rs_ultimoId.State > 0 Then
              rs_ultimoId.Close()
            End If
            rs_ultimoId = Nothing
          End If
        End Try
        ' A 17-slot array (indices 0 to 16), of which 0 to 15 are filled. Slot 15 carries the new
        ' temporales id, not id_pop_up_, which is only stored in the database.
        Dim array_app_ext_m0(16) As String
        array_app_ext_m0(0) = fecha_mon
        array_app_ext_m0(1) = hora_mon
        array_app_ext_m0(2) = cuenta_mst_x
        array_app_ext_m0(3) = nom_cuenta_x
        array_app_ext_m0(4) = particion_x
        array_app_ext_m0(5) = tipo_x
        array_app_ext_m0(6) = prioridad_x
        array_app_ext_m0(7) = Codigo_x
        array_app_ext_m0(8) = descripcion_x
        array_app_ext_m0(9) = num_part_x
        array_app_ext_m0(10) = color_x
        array_app_ext_m0(11) = estado_x
        array_app_ext_m0(12) = proc_
        array_app_ext_m0(13) = recep_
        array_app_ext_m0(14) = linea_
        array_app_ext_m0(15) = id_temp_dat
        ' The event is forwarded on a new thread so the caller does not block on the database
        ' lookups or the HTTP post.
        thread_app_ext = New Thread(AddressOf send_url_app_ext_m0)
        thread_app_ext.Start(array_app_ext_m0)
      Catch ex As Exception
        Err.Clear()
        eventlog_control.WriteEntry("Sacar ultimo ID - temp_dat_id_m0 " & Codigo_x & " - " & ex.Message)
      End Try
    Catch ex As Exception
      Err.Clear()
      errors_log(ex.Message, "Servicio Eventos - Module2.0 - temp_dat_id_m0")
      errors_log(ex.Message, "Servicio Eventos - Module2.0 - temp_dat_id_m0 -  " & cuenta_mst_x & " - " & nom_cuenta_x & " num_part: " & num_part_x & " codigo: " & Codigo_x & " particion:" & particion_x & " descrip: " & descripcion_x)
      eventlog_control.WriteEntry("temp_dat_id_m0 " & Codigo_x & " - " & ex.Message)
    End Try
  End Sub
  ''' <summary>
  ''' Runs on the worker thread. It reads the 16 values in the order temp_dat_id_m0 packed them, and
  ''' only if app_ext_web_tipo has a row for this account and event type does it log the event to
  ''' the notification database and POST it to the single configured address.
  ''' </summary>
  Private Sub send_url_app_ext_m0(ByVal array_datos_m0 As Object)
    Dim fecha_x As String = array_datos_m0(0)
    Dim hora_x As String = array_datos_m0(1)
    Dim cuenta_mst_x As String = array_datos_m0(2)
    Dim nom_cuenta_x As String = array_datos_m0(3)
    Dim particion_x As String = array_datos_m0(4)
    Dim tipo_x As String = array_datos_m0(5)
    Dim prioridad_x As String = array_datos_m0(6)
    Dim Codigo_x As String = array_datos_m0(7)
    Dim descripcion_x As String = array_datos_m0(8)
    Dim num_part_x As String = array_datos_m0(9)
    Dim color_x As String = array_datos_m0(10)
    Dim estado_x As String = array_datos_m0(11)
    Dim proc_ As String = array_datos_m0(12)
    Dim recep_ As String = array_datos_m0(13)
    Dim linea_ As String = array_datos_m0(14)
    ' Slot 15, the temporales id, is converted back to a number and later posted under the key
    ' "indice".
    Dim id_pop_up_ As Double = array_datos_m0(15)
    Try
      Dim mensajer As String = ""
      Try
        Dim rs_ext_web As Recordset
        Dim rs_web_tip As Recordset = New Recordset
        rs_web_tip.Open(cmd_param_m0(dbs, "select * from app_ext_web_tipo where cuenta = ? and tipo = ?", cuenta_mst_x, tipo_x), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        If Not rs_web_tip.EOF Then
          ' Passes a nine-slot array whose last slot is Nothing; registro_notify_m0 reads only
          ' slots 0 to 7.
          registro_notify_m0({cuenta_mst_x, nom_cuenta_x, particion_x, tipo_x, prioridad_x, Codigo_x, descripcion_x, num_part_x, Nothing})
          Dim client As WebClient = Nothing
          Try
            ' These ServicePointManager settings are process-wide, so they also affect every other
            ' outgoing connection in the service.
            System.Net.ServicePointManager.Expect100Continue = True
            System.Net.ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            client = New WebClient()
            Dim nvc As New NameValueCollection()
            nvc.Add("fecha", fecha_x)
            nvc.Add("hora", hora_x)
            nvc.Add("cuenta", cuenta_mst_x)
            nvc.Add("nom_cuenta", nom_cuenta_x)
            nvc.Add("particion", particion_x)
            nvc.Add("tipo", tipo_x)
            nvc.Add("prioridad", prioridad_x)
            nvc.Add("codigo", Codigo_x)
            nvc.Add("descripcion", descripcion_x)
            nvc.Add("num_part", num_part_x)
            ' The color value is posted under the key "estacion".
            nvc.Add("estacion", color_x)
            nvc.Add("estado", estado_x)
            nvc.Add("procedimiento", proc_)
            nvc.Add("receptor", recep_)
            nvc.Add("linea", linea_)
            nvc.Add("indice", id_pop_up_)
            rs_ext_web = New Recordset
            ' Only the first row of app_ext_web is consulted for the address and the enable flag.
            rs_ext_web.Open("select * from app_ext_web", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            If Not rs_ext_web.EOF Then
              If Not IsDBNull(rs_ext_web.Fields("address").Value) Then
                If Not IsDBNull(rs_ext_web.Fields("enable").Value) Then
                  If Not rs_ext_web.Fields("address").Value.ToString = "" Then
                    ' The enable text is converted with CType. Values such as "True" or "1" enable
                    ' the post and "False" or "0" disable it, while any other text throws and is
                    ' caught below.
                    If CType(rs_ext_web.Fields("enable").Value.ToString, Boolean) Then
                      ' UploadValues sends the collection as a form-encoded POST and returns the
                      ' raw response body, which is decoded as UTF-8 and written to the event log.
                      Dim byteRes() As Byte = client.UploadValues(rs_ext_web.Fields("address").Value.ToString, "POST", nvc)
                      mensajer = (New UTF8Encoding).GetString(byteRes)
                      eventlog_control.WriteEntry("Respuesta - " & mensajer)
                    End If
                  End If
                End If
              End If
            End If
            rs_ext_web.Close()
            rs_ext_web = Nothing
          Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m0")
            errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m0")
            Err.Clear()
          Finally
            mensajer = ""
            If Not rs_ext_web Is Nothing Then
              If rs_ext_web.State > 0 Then
                rs_ext_web.Close()
              End If
              rs_ext_web = Nothing
            End If
            If Not client Is Nothing Then
              client.Dispose()
            End If
          End Try
        End If
        rs_web_tip.Close()
        rs_web_tip = Nothing
      Catch ex As Exception
        Err.Clear()
        eventlog_control.WriteEntry("Servicio Eventos - Reenvio App Ext _m0.1")
        errors_log(ex.Message, "Servicio Eventos - Reenvio App Ext _m0.1")
      End Try
    Catch ex As Exception
      Err.Clear()
    End Try
  End Sub
  ''' <summary>
  ''' Appends one row to hst_noty in the noty_tellatra schema, using its own connection opened by
  ''' carga_db. When the schema is missing from schemata, it first creates the schema and then the
  ''' table.
  ''' </summary>
  Public Sub registro_notify_m0(ByVal mensaje_m0 As Object)
    Dim cuenta_mst_x As String = mensaje_m0(0)
    Dim nom_cuenta_x As String = mensaje_m0(1)
    Dim particion_x As String = mensaje_m0(2)
    Dim tipo_x As String = mensaje_m0(3)
    Dim prioridad_x As String = mensaje_m0(4)
    Dim Codigo_x As String = mensaje_m0(5)
    Dim descripcion_x As String = mensaje_m0(6)
    Dim num_part_x As String = mensaje_m0(7)
    Dim rs_bd As Recordset = New Recordset
    Dim cnt_hstprd As Connection = New Connection
    Try
      ' Checks for the schema through the base_ver connection before any connection to
      ' noty_tellatra is attempted.
      rs_bd.Open("select schema_name from schemata WHERE schema_name = 'noty_tellatra'", base_ver)
      If Not rs_bd.EOF Then
        If carga_db(cnt_hstprd, "noty_tellatra") Then
          cmd_param_m0(cnt_hstprd, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_x, nom_cuenta_x, particion_x, tipo_x, prioridad_x, Codigo_x, descripcion_x, num_part_x).Execute()
        End If
      Else
        If crear_basdat(base_ver, "noty_tellatra") Then
          If carga_db(cnt_hstprd, "noty_tellatra") Then
            ' Every column is text except id, which MySQL SERIAL makes an auto-increment unsigned
            ' big integer. "If Not exists" lets the statement run again harmlessly.
            cnt_hstprd.Execute("CREATE TABLE If Not exists hst_noty (fecha  VARCHAR(25)  NULL,hora  VARCHAR(25)  NULL,cuenta_mst  VARCHAR(25)  NULL,nom_cuenta  VARCHAR(255)  NULL,particion  VARCHAR(100)  NULL,tipo  VARCHAR(100)  NULL,prioridad  VARCHAR(25)  NULL,codigo  VARCHAR(100)  NULL,descripcion  text  NULL,num_part  VARCHAR(25)  NULL,id serial,temp3  VARCHAR(255)  NULL,temp1  VARCHAR(255)  NULL,temp2  VARCHAR(255)  NULL,temp4  VARCHAR(255)  NULL)")
            cmd_param_m0(cnt_hstprd, "insert into hst_noty(fecha,hora,cuenta_mst,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part) VALUES(?,?,?,?,?,?,?,?,?,?)", fecha_mon, hora_mon, cuenta_mst_x, nom_cuenta_x, particion_x, tipo_x, prioridad_x, Codigo_x, descripcion_x, num_part_x).Execute()
          End If
        End If
      End If
      If Not rs_bd Is Nothing Then
        If rs_bd.State > 0 Then
          rs_bd.Close()
        End If
        rs_bd = Nothing
      End If
      If Not cnt_hstprd Is Nothing Then
        If cnt_hstprd.State > 0 Then
          cnt_hstprd.Close()
        End If
        cnt_hstprd = Nothing
      End If
    Catch ex As Exception
      If Not rs_bd Is Nothing Then
        If rs_bd.State > 0 Then
          rs_bd.Close()
        End If
        rs_bd = Nothing
      End If
      If Not cnt_hstprd Is Nothing Then
        If cnt_hstprd.State > 0 Then
          cnt_hstprd.Close()
        End If
        cnt_hstprd = Nothing
      End If
      errors_log(ex.Message, "Servicio Eventos - Module2.0 - registro_notify_m0")
      Err.Clear()
    End Try
  End Sub
#End Region
End Module
