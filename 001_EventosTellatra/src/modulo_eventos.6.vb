' Queues outgoing alert notifications for one tag event with optional coordinates. The event goes
' first to recipients configured for its account and tag, then to recipients of each group linked
' to the account. The single Sub unpacks a 15-slot positional array and builds an optional map
' link. It then runs independent passes in a fixed order: tag-level email, SMS and messaging, then
' the same three channels for each group. Email and messaging recipients become rows inserted into
' correos and whats_msj, SMS recipients are handed to sms_msj, and each messaging row is followed
' by a carga_db_app call. Each pass has its own Try, so a failure is logged and the later passes
' still run.
Partial Public Class modulo_eventos

  ''' <summary>
  ''' Prepares a value for embedding between single quotes in the SQL text built below.
  ''' Concatenating with an empty string turns Nothing into an empty string and any other value into
  ''' its string form. Each apostrophe is then doubled, so O'Neil becomes O''Neil and stays one
  ''' literal.
  ''' </summary>
  Private Function texto_sql(ByVal valor As Object) As String
    Dim texto As String = "" & valor
    Return texto.Replace("'", "''")
  End Function

  ''' <summary>
  ''' Expects an array indexed 0 to 14 in the order read below. A shorter array throws before any
  ''' Try is entered, so that exception reaches the caller.
  ''' </summary>
  Private Sub send_sms_msj_whats_group_gps(array_send_sms_msj_whats_gps_m2)
    Dim rts_c As ADODB.Recordset
    Dim rts_d As ADODB.Recordset
    Dim rts_tag_conf As ADODB.Recordset
    Dim rts_sms_tag As ADODB.Recordset
    Dim rts_sms_tag_tipo As ADODB.Recordset
    Dim rts_whats_tag As ADODB.Recordset
    Dim rts_corr_tipos As ADODB.Recordset
    Dim rts_whats_tipos As ADODB.Recordset
    Dim cuenta As Object
    Dim num_part As Object
    Dim nom_cuenta As Object
    Dim tag As Object
    Dim tipo As Object
    Dim fecha As Object
    Dim hora As Object
    Dim lat As Object
    Dim lon As Object
    Dim prioridad As Object
    Dim particion As Object
    Dim codigo As Object
    Dim descrip As Object
    Dim zona As Object
    Dim nom_tag As Object
    Dim url_map As String
    Dim mylongitude As String
    Dim fecha_g As Date
    Dim hora_g As Date
    ' The UTC round trip returns local time again. Queued rows carry this server time of queueing,
    ' not the event's own fecha and hora. Date and time come from one read of Now.
    Dim customUtcfgt As DateTime = Now
    customUtcfgt = customUtcfgt.ToUniversalTime()
    fecha_g = customUtcfgt.ToLocalTime()
    ' Only the time part of hora_g and the day part of fecha_g are used; both are formatted at
    ' every insert.
    hora_g = customUtcfgt.ToLocalTime()

    ' Slot 3 is the tag that selects the tag-level configuration, and slot 8 is the event tipo
    ' matched against every type table. Slot 14 is the tag name, used only in tag-level
    ' descriptions; the group passes take the name from the tag's configuration row instead.
    cuenta = array_send_sms_msj_whats_gps_m2(0)
    num_part = array_send_sms_msj_whats_gps_m2(1)
    nom_cuenta = array_send_sms_msj_whats_gps_m2(2)
    tag = array_send_sms_msj_whats_gps_m2(3)
    lat = array_send_sms_msj_whats_gps_m2(4)
    lon = array_send_sms_msj_whats_gps_m2(5)
    fecha = array_send_sms_msj_whats_gps_m2(6)
    hora = array_send_sms_msj_whats_gps_m2(7)
    tipo = array_send_sms_msj_whats_gps_m2(8)
    prioridad = array_send_sms_msj_whats_gps_m2(9)
    codigo = array_send_sms_msj_whats_gps_m2(10)
    descrip = array_send_sms_msj_whats_gps_m2(11)
    particion = array_send_sms_msj_whats_gps_m2(12)
    zona = array_send_sms_msj_whats_gps_m2(13)
    nom_tag = array_send_sms_msj_whats_gps_m2(14)

    mylongitude = ""
    url_map = ""
    ' A link is built only when both coordinates are non-empty; otherwise url_map stays empty and
    ' every queued row stores an empty url. A Nothing coordinate compares equal to the empty
    ' string under VB rules.
    If lat <> "" And lon <> "" Then
      mylongitude = borra_space(lat & "," & lon)
      ' EscapeDataString percent-encodes the comma: if borra_space returns 19.4,-99.1, the query
      ' value becomes 19.4%2C-99.1.
      url_map = "https://www.google.com/maps?q=" & Uri.EscapeDataString(mylongitude).ToString()
    End If

    Try
      ' Each configuration row for this account and tag is one address. It is queued only when a
      ' type row exists for that configuration id and this event tipo.
      rts_corr_tipos = New ADODB.Recordset
      rts_corr_tipos.Open("select * from correos_tag_gprs_conf where cuenta = '" & texto_sql(cuenta) & "' and tag = '" & texto_sql(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
      While rts_corr_tipos.EOF = False
        rts_c = New ADODB.Recordset
        rts_c.Open("select * from correos_tag_gprs_tipo where tag = '" & texto_sql(tag) & "' and id_mail = '" & texto_sql(rts_corr_tipos.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        ' Only existence is tested, so several matching type rows still yield one correos row per
        ' address.
        If rts_c.EOF = False Then
          ' The description joins event text, tag name and zone, e.g. Alarma - Puerta - (3). The
          ' slash in dd/MM/yyyy is the current culture's date separator, and HH gives 24-hour time
          ' such as 14:05:09.
          dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip & " - " & nom_tag & " - (" & zona & ")") & "','" & texto_sql(num_part) & "','" & texto_sql(url_map.ToString) & "','" & texto_sql(rts_corr_tipos.Fields("mail").Value.ToString()) & "','" & Format(fecha_g, "dd/MM/yyyy") & "','" & Format(hora_g, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
        End If
        ' Closed on every iteration, so at most one inner recordset is open alongside the outer
        ' one.
        rts_c.Close()
        rts_corr_tipos.MoveNext()
      End While
      ' A State above zero means the recordset is still open; it is closed here before the Finally
      ' drops the reference.
      If Not rts_corr_tipos Is Nothing Then
        If rts_corr_tipos.State > 0 Then
          rts_corr_tipos.Close()
        End If
      End If
    Catch ex As Exception
      ' Any failure ends this pass: the remaining addresses are skipped, the error is logged with
      ' the event identifiers, and execution continues with the SMS pass.
      Err.Clear()
      errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Correo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
      If Not rts_corr_tipos Is Nothing Then
        If rts_corr_tipos.State > 0 Then
          rts_corr_tipos.Close()
        End If
      End If
      ' rts_c can still be open when the insert itself threw between Open and Close.
      If Not rts_c Is Nothing AndAlso rts_c.State > 0 Then rts_c.Close()
    Finally
      rts_corr_tipos = Nothing
    End Try

    Try
      ' The SMS pass uses the same matching rule as email but is keyed by id_sms. Instead of an
      ' insert, sms_msj receives the configuration row's num_sms and puerto.
      rts_sms_tag = New ADODB.Recordset
      rts_sms_tag.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & texto_sql(cuenta) & "' and tag = '" & texto_sql(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
      While rts_sms_tag.EOF = False
        rts_sms_tag_tipo = New ADODB.Recordset
        rts_sms_tag_tipo.Open("select * from sms_msj_tag_gprs_tipo where tag = '" & texto_sql(tag) & "' and id_sms = '" & texto_sql(rts_sms_tag.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        If rts_sms_tag_tipo.EOF = False Then
          ' The SMS description has its own shape: with descrip Alarma, nom_tag Puerta and zona 3
          ' it reads Alarma - (Puerta - (3).
          Call sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip & " - (" & nom_tag & " - (" & zona & ")", num_part, rts_sms_tag.Fields("num_sms").Value.ToString(), rts_sms_tag.Fields("puerto").Value.ToString, url_map.ToString)
        End If
        rts_sms_tag_tipo.Close()
        rts_sms_tag.MoveNext()
      End While
      If Not rts_sms_tag Is Nothing Then
        If rts_sms_tag.State > 0 Then
          rts_sms_tag.Close()
        End If
      End If
    Catch ex As Exception
      Err.Clear()
      errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs SMS" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
      If Not rts_sms_tag Is Nothing Then
        If rts_sms_tag.State > 0 Then
          rts_sms_tag.Close()
        End If
      End If
      ' Closes the type recordset left open when sms_msj or a field read threw partway through an
      ' iteration.
      If Not rts_sms_tag_tipo Is Nothing AndAlso rts_sms_tag_tipo.State > 0 Then rts_sms_tag_tipo.Close()
    Finally
      rts_sms_tag = Nothing
    End Try

    Try
      ' Unlike the email and SMS passes, each configuration row here has its own inner Try. A
      ' failing row is therefore skipped without logging, and the loop moves on to the next one.
      rts_whats_tag = New ADODB.Recordset
      rts_whats_tag.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & texto_sql(cuenta) & "' and tag = '" & texto_sql(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
      While rts_whats_tag.EOF = False
        ' send_whatsapp is tested after send_telegram, so a row with both flags True is queued as
        ' Whatsapp. A row with neither flag set, or with NULLs, gets an empty service. The test
        ' matches the exact text True, which a Boolean column value yields.
        Dim sends As String = ""
        If IsDBNull(rts_whats_tag.Fields("send_telegram").Value) = False Then
          If rts_whats_tag.Fields("send_telegram").Value.ToString <> "" Then
            If rts_whats_tag.Fields("send_telegram").Value.ToString = "True" Then
              sends = "Telegram"
            End If
          End If
        End If
        If IsDBNull(rts_whats_tag.Fields("send_whatsapp").Value) = False Then
          If rts_whats_tag.Fields("send_whatsapp").Value.ToString <> "" Then
            If rts_whats_tag.Fields("send_whatsapp").Value.ToString = "True" Then
              sends = "Whatsapp"
            End If
          End If
        End If
        Try
          rts_whats_tipos = New ADODB.Recordset
          rts_whats_tipos.Open("select * from whats_msj_tag_gprs_tipo where tag = '" & texto_sql(tag) & "' and id_sms = '" & texto_sql(rts_whats_tag.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
          If rts_whats_tipos.EOF = False Then
            ' sends is always one of three fixed strings, so it is concatenated directly. num_sms1
            ' carries the configuration row's number.
            dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip & " - (" & nom_tag & " - (" & zona & ")") & "','" & texto_sql(num_part) & "','" & texto_sql(url_map.ToString) & "','" & Format(fecha_g, "dd/MM/yyyy") & "','" & Format(hora_g, "HH:mm:ss") & "','" & texto_sql(rts_whats_tag.Fields("num_sms").Value.ToString) & "','" & sends & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
            ' Called once per queued messaging row with the raw event fields; the email and SMS
            ' passes never call it.
            carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
          End If
          If Not rts_whats_tipos Is Nothing Then
            If rts_whats_tipos.State > 0 Then
              rts_whats_tipos.Close()
            End If
          End If
        Catch ex As Exception
          Err.Clear()
          If Not rts_whats_tipos Is Nothing Then
            If rts_whats_tipos.State > 0 Then
              rts_whats_tipos.Close()
            End If
          End If
        Finally
          rts_whats_tipos = Nothing
        End Try
        ' MoveNext sits outside the inner Try, so the loop advances even after a swallowed row
        ' error.
        rts_whats_tag.MoveNext()
      End While
      If Not rts_whats_tag Is Nothing Then
        If rts_whats_tag.State > 0 Then
          rts_whats_tag.Close()
        End If
      End If
    Catch ex As Exception
      Err.Clear()
      errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Whats" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
      If Not rts_whats_tag Is Nothing Then
        If rts_whats_tag.State > 0 Then
          rts_whats_tag.Close()
        End If
      End If
    Finally
      rts_whats_tag = Nothing
    End Try
    'GRUPO


    Try
      ' The join lists every group linked to this account through grupos1.cuenta_mst, and each
      ' group's nombre then drives the same three channels. Nothing compares against the tag-level
      ' passes, so a recipient configured both for the tag and for a group gets two rows.
      rts_d = New ADODB.Recordset
      rts_d.Open("select * from grupos, grupos1 where grupos1.cuenta_mst = '" & texto_sql(cuenta) & "' and grupos1.id_grupo =  grupos.id", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
      While rts_d.EOF = False
        Try
          rts_corr_tipos = New ADODB.Recordset
          ' Group email addresses are keyed by group name rather than by account and tag.
          rts_corr_tipos.Open("select * from correos_group_conf where grupo = '" & texto_sql(rts_d.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
          While rts_corr_tipos.EOF = False
            Try
              rts_c = New ADODB.Recordset
              rts_c.Open("select * from correos_group_tipo where grupo = '" & texto_sql(rts_d.Fields("nombre").Value.ToString) & "' and id_mail = '" & texto_sql(rts_corr_tipos.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
              If rts_c.EOF = False Then
                rts_tag_conf = New ADODB.Recordset
                ' A group address is queued only if the account's tag also has an email
                ' configuration. The first such row supplies the tag name in the description in
                ' place of nom_tag.
                rts_tag_conf.Open("select * from correos_tag_gprs_conf where cuenta = '" & texto_sql(cuenta) & "' and tag = '" & texto_sql(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rts_tag_conf.EOF = False Then
                  dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip & " - " & rts_tag_conf.Fields("nombre").Value.ToString & " - (" & zona & ")") & "','" & texto_sql(num_part) & "','" & texto_sql(url_map.ToString) & "','" & texto_sql(rts_corr_tipos.Fields("mail").Value.ToString()) & "','" & Format(fecha_g, "dd/MM/yyyy") & "','" & Format(hora_g, "HH:mm:ss") & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                End If
                rts_tag_conf.Close()
              End If
              If Not rts_c Is Nothing Then
                If rts_c.State > 0 Then
                  rts_c.Close()
                End If
              End If
            Catch ex As Exception
              ' Per-address errors are swallowed without logging, and the loop goes on to the next
              ' address.
              Err.Clear()
              If Not rts_c Is Nothing Then
                If rts_c.State > 0 Then
                  rts_c.Close()
                End If
              End If
              If Not rts_tag_conf Is Nothing AndAlso rts_tag_conf.State > 0 Then rts_tag_conf.Close()
            Finally
              rts_c = Nothing
            End Try
            rts_corr_tipos.MoveNext()
          End While
          If Not rts_corr_tipos Is Nothing Then
            If rts_corr_tipos.State > 0 Then
              rts_corr_tipos.Close()
            End If
          End If
        Catch ex As Exception
          Err.Clear()
          ' The group's SMS and messaging passes still run after this, because each has its own
          ' Try.
          errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs CorreoGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
          If Not rts_corr_tipos Is Nothing Then
            If rts_corr_tipos.State > 0 Then
              rts_corr_tipos.Close()
            End If
          End If
        Finally
          rts_corr_tipos = Nothing
        End Try
        Try
          rts_sms_tag = New ADODB.Recordset
          rts_sms_tag.Open("select * from sms_msj_group_conf where grupo = '" & texto_sql(rts_d.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
          While rts_sms_tag.EOF = False
            Try
              rts_sms_tag_tipo = New ADODB.Recordset
              ' Uses the same gating as group email: a group type row must match, and the
              ' account's tag must have an SMS configuration.
              rts_sms_tag_tipo.Open("select * from sms_msj_group_tipo where grupo = '" & texto_sql(rts_d.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rts_sms_tag.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
              If rts_sms_tag_tipo.EOF = False Then
                rts_tag_conf = New ADODB.Recordset
                rts_tag_conf.Open("select * from sms_msj_tag_gprs_conf where cuenta = '" & texto_sql(cuenta) & "' and tag = '" & texto_sql(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If rts_tag_conf.EOF = False Then
                  ' The tag name comes from the first tag SMS configuration row, while the number
                  ' and puerto come from the group row.
                  Call sms_msj(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, descrip & " - (" & rts_tag_conf.Fields("nombre").Value.ToString & " - (" & zona & ")", num_part, rts_sms_tag.Fields("num_sms").Value.ToString(), rts_sms_tag.Fields("puerto").Value.ToString, url_map.ToString)
                End If
                rts_tag_conf.Close()
              End If
              If Not rts_sms_tag_tipo Is Nothing Then
                If rts_sms_tag_tipo.State > 0 Then
                  rts_sms_tag_tipo.Close()
                End If
              End If
            Catch ex As Exception
              ' This inner Try has no Finally, so rts_sms_tag_tipo keeps its reference until it is
              ' reassigned; an error skips only the current address.
              Err.Clear()
              If Not rts_sms_tag_tipo Is Nothing Then
                If rts_sms_tag_tipo.State > 0 Then
                  rts_sms_tag_tipo.Close()
                End If
              End If
              If Not rts_tag_conf Is Nothing AndAlso rts_tag_conf.State > 0 Then rts_tag_conf.Close()
            End Try
            rts_sms_tag.MoveNext()
          End While
          If Not rts_sms_tag Is Nothing Then
            If rts_sms_tag.State > 0 Then
              rts_sms_tag.Close()
            End If
          End If
        Catch ex As Exception
          Err.Clear()
          errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs SmsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
          If Not rts_sms_tag Is Nothing Then
            If rts_sms_tag.State > 0 Then
              rts_sms_tag.Close()
            End If
          End If
        Finally
          rts_sms_tag = Nothing
        End Try
        Try
          rts_whats_tag = New ADODB.Recordset
          ' The service is chosen from the group configuration row by the same
          ' Telegram-then-Whatsapp order used in the tag-level pass.
          rts_whats_tag.Open("select * from whats_msj_group_conf where grupo = '" & texto_sql(rts_d.Fields("nombre").Value.ToString) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
          While rts_whats_tag.EOF = False
            Dim sends As String = ""
            If IsDBNull(rts_whats_tag.Fields("send_telegram").Value) = False Then
              If rts_whats_tag.Fields("send_telegram").Value.ToString <> "" Then
                If rts_whats_tag.Fields("send_telegram").Value.ToString = "True" Then
                  sends = "Telegram"
                End If
              End If
            End If
            If IsDBNull(rts_whats_tag.Fields("send_whatsapp").Value) = False Then
              If rts_whats_tag.Fields("send_whatsapp").Value.ToString <> "" Then
                If rts_whats_tag.Fields("send_whatsapp").Value.ToString = "True" Then
                  sends = "Whatsapp"
                End If
              End If
            End If
            Try
              rts_whats_tipos = New ADODB.Recordset
              rts_whats_tipos.Open("select * from whats_msj_group_tipo where grupo = '" & texto_sql(rts_d.Fields("nombre").Value.ToString) & "' and id_sms = '" & texto_sql(rts_whats_tag.Fields("id").Value.ToString) & "' and tipo = '" & texto_sql(tipo) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
              If rts_whats_tipos.EOF = False Then
                Try
                  rts_tag_conf = New ADODB.Recordset
                  ' Gates on the account's tag messaging configuration, whose first row names the
                  ' tag; the destination number still comes from the group row.
                  rts_tag_conf.Open("select * from whats_msj_tag_gprs_conf where cuenta = '" & texto_sql(cuenta) & "' and tag = '" & texto_sql(tag) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                  If rts_tag_conf.EOF = False Then
                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & texto_sql(cuenta) & "','" & texto_sql(nom_cuenta) & "','" & texto_sql(particion) & "','" & texto_sql(tipo) & "','" & texto_sql(prioridad) & "','" & texto_sql(codigo) & "','" & texto_sql(descrip & " - (" & rts_tag_conf.Fields("nombre").Value.ToString & " - (" & zona & ")") & "','" & texto_sql(num_part) & "','" & texto_sql(url_map.ToString) & "','" & Format(fecha_g, "dd/MM/yyyy") & "','" & Format(hora_g, "HH:mm:ss") & "','" & texto_sql(rts_whats_tag.Fields("num_sms").Value.ToString) & "','" & sends & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                    ' Also runs for group rows, so an event that matches both tag and group
                    ' messaging rules calls it more than once.
                    carga_db_app(codigo, descrip, cuenta, nom_cuenta, num_part, particion, tipo)
                  End If
                  If Not rts_tag_conf Is Nothing Then
                    If rts_tag_conf.State > 0 Then
                      rts_tag_conf.Close()
                    End If
                  End If
                Catch ex As Exception
                  Err.Clear()
                  If Not rts_tag_conf Is Nothing Then
                    If rts_tag_conf.State > 0 Then
                      rts_tag_conf.Close()
                    End If
                  End If
                Finally
                  rts_tag_conf = Nothing
                End Try
              End If
              If Not rts_whats_tipos Is Nothing Then
                If rts_whats_tipos.State > 0 Then
                  rts_whats_tipos.Close()
                End If
              End If
            Catch ex As Exception
              Err.Clear()
              If Not rts_whats_tipos Is Nothing Then
                If rts_whats_tipos.State > 0 Then
                  rts_whats_tipos.Close()
                End If
              End If
            Finally
              rts_whats_tipos = Nothing
            End Try
            rts_whats_tag.MoveNext()
          End While
          If Not rts_whats_tag Is Nothing Then
            If rts_whats_tag.State > 0 Then
              rts_whats_tag.Close()
            End If
          End If
        Catch ex As Exception
          Err.Clear()
          errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs WhatsGrupo" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
          If Not rts_whats_tag Is Nothing Then
            If rts_whats_tag.State > 0 Then
              rts_whats_tag.Close()
            End If
          End If
        Finally
          rts_whats_tag = Nothing
        End Try
        ' Advancing the group cursor sits outside the three channel Trys, so every group is
        ' visited even when its passes fail.
        rts_d.MoveNext()
      End While
      If Not rts_d Is Nothing Then
        If rts_d.State > 0 Then
          rts_d.Close()
        End If
      End If

    Catch ex As Exception
      Err.Clear()
      ' Reached when the group query, its iteration or its close fails; any groups not yet visited
      ' are then skipped.
      errors_log(ex.Message, "Servidor - Module2.2 - SendSmsWhatsGroupGprs Grupos" & cuenta & " - " & nom_cuenta & " num_part: " & num_part & " codigo: " & codigo & " particion:" & particion & " descrip: " & descrip)
      If Not rts_d Is Nothing Then
        If rts_d.State > 0 Then
          rts_d.Close()
        End If
      End If
    Finally
      rts_d = Nothing
    End Try
  End Sub

End Class
