Public Class Frm_averia
    ''' <summary>
    ''' Original date of a board entry reloaded by double-clicking it, as parsed from its "fecha"
    ''' column. An empty value means the next save is a new entry, stamped with fecha_mon and
    ''' hora_mon. Button1_Click and limpiar reset it to empty after each save or clear.
    ''' </summary>
    Dim hora_r As String
    Dim fecha_r As String
    ''' <summary>
    ''' Language helper; Frm_averia_Load calls it before anything else so the form's captions follow
    ''' the selected language.
    ''' </summary>
    Dim lengua As New lenguaje

    ''' <summary>
    ''' Filters keys typed into the agency combo. Letters and digits pass and lowercase is turned to
    ''' uppercase, so "a" arrives as "A". Control keys and separators pass. Among punctuation only
    ''' the apostrophe and the double quote are swallowed. Any other symbol is blocked.
    ''' </summary>
    Private Sub ComboBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            'numeros y letras
            e.Handled = False 'no intercepta la pulsacion
            ' Changing e.KeyChar here replaces the character the combo receives, so the stored
            ' text is always uppercase.
            If Char.IsLower(e.KeyChar) Then 'si es minuscula 
                'convierto a mayuscula
                e.KeyChar = UCase(e.KeyChar)
            End If
            'No son letras ni numeros (Teclas especiales como borrar, borrar palabras, copiar y pegar, escribir tildes y la letra ñ )
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
            'salto de linea con espacio
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            'signos de puntuacion
        ElseIf Char.IsPunctuation(e.KeyChar) Then 'signos de puntuacion
            ' e.Handled is still False when this runs, and the right side is True for every
            ' character except the apostrophe. So this test holds only for "'", and that key is
            ' swallowed.
            If e.Handled = Not e.KeyChar = Chr(Asc("'")) Then
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = Chr(Asc(Chr(34))) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub
    'Evento KeyPress del combo tecnico
    Private Sub ComboBox2_KeyPress(sender As Object, e As KeyPressEventArgs) Handles ComboBox2.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            'numeros y letras
            e.Handled = False 'no intercepta la pulsacion
            If Char.IsLower(e.KeyChar) Then 'si es minuscula
                'convierto a mayuscula
                e.KeyChar = UCase(e.KeyChar)
            End If
            'No son letras ni numeros (Teclas especiales como borrar, borrar palabras, copiar y pegar, escribir tildes y la letra ñ )
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
            'salto de linea con espacio
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            'Signos de puntuacion
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not e.KeyChar = Chr(Asc("'")) Then
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = Chr(Asc(Chr(34))) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
            'Otras teclas
        Else
            e.Handled = True
        End If
    End Sub

    'duplica las comillas simples de un valor antes de incluirlo en una sentencia SQL
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Saves the current entry to the pizarra table, then queues notices to the chosen technician.
    ''' Email goes to correos, SMS goes through sms_msj, and Telegram and WhatsApp go to whats_msj.
    ''' Each channel is used only when the technician has a non-null, non-empty value for it.
    ''' Afterwards the list is reloaded and the form cleared.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim rst6 As ADODB.Recordset = Nothing
        Dim rst5 As ADODB.Recordset = Nothing
        Dim rst As ADODB.Recordset = Nothing
        Dim rst2 As ADODB.Recordset = Nothing
        Try
            ' Both combos must hold text; the note in TextBox1 may be empty.
            If ComboBox1.Text = "" Then
                MsgBox("Ingrese una Agencia", MsgBoxStyle.Exclamation)
            ElseIf ComboBox2.Text = "" Then
                MsgBox("Ingrese un Técnico", MsgBoxStyle.Exclamation)
            Else
                ' Empty fecha_r and hora_r mean a brand-new entry, stamped with the current
                ' fecha_mon/hora_mon. Otherwise the entry was reloaded by double-click and keeps
                ' its original date and time.
                If fecha_r = "" And hora_r = "" Then
                    dbs.Execute("insert into pizarra (cliente,tecnico,novedad,fecha,hora) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(ComboBox2.Text) & "','" & sql_txt(TextBox1.Text) & "','" & fecha_mon & "','" & hora_mon & "')")
                Else
                    ' The reloaded date and time are parsed and re-rendered as dd/MM/yyyy and
                    ' HH:mm:ss. This keeps the stored text in one fixed layout that actualiza can
                    ' parse back.
                    Dim fechar As Date = FormatDateTime(Date.Parse(fecha_r), vbShortDate)
                    Dim horar As Date = FormatDateTime(Date.Parse(hora_r), vbLongTime)
                    dbs.Execute("insert into pizarra (cliente,tecnico,novedad,fecha,hora) values ('" & sql_txt(ComboBox1.Text) & "','" & sql_txt(ComboBox2.Text) & "','" & sql_txt(TextBox1.Text) & "','" & Format(fechar, "dd/MM/yyyy") & "','" & Format(horar, "HH:mm:ss") & "')")
                End If
                ' Technician items are built as "nombre - id" by actualiza_cb2. So the id is
                ' everything after the first "-". For "PEREZ - 12", InStr gives 7, Right takes
                ' 10-7=3 chars " 12", and Val yields 12. A name that itself holds a "-" would cut
                ' at that earlier dash.
                Dim ci_ag_tec As Integer = InStr(ComboBox2.Text, "-")
                Dim agen As Object
                ' Agency items are built as "nombre - cuenta" in Frm_averia_Load. Taking the last
                ' four characters assumes a four-character account code, e.g. "CENTRO - 0457"
                ' gives "0457".
                agen = Microsoft.VisualBasic.Right(ComboBox1.Text, 4)
                rst6 = New ADODB.Recordset
                ' If no technician row matches the id, the whole notification block is skipped.
                ' The board row above is still saved either way.
                rst6.Open("select * from tecnicos where id = " & Val(Microsoft.VisualBasic.Right(ComboBox2.Text, Len(ComboBox2.Text) - ci_ag_tec)) & "", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                If Not rst6.EOF Then
                    ' Stays empty when the client has no map data; the empty string is then
                    ' written as the url of every queued message.
                    Dim maps_ag As String = ""
                    rst5 = New ADODB.Recordset
                    rst5.Open("select cuenta,nombre,maps_google from cliente " & "where cuenta = '" & sql_txt(Microsoft.VisualBasic.Right(ComboBox1.Text, 4)) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                    If Not rst5.EOF Then
                        If Not IsDBNull(rst5.Fields("maps_google").Value) Then
                            If Not rst5.Fields("maps_google").Value.ToString = "" Then
                                Dim link_map As String = borra_space(rst5.Fields("maps_google").Value.ToString)
                                ' Builds a Google Maps query link from the client's maps_google
                                ' value after borra_space. EscapeDataString percent-encodes it so
                                ' commas and spaces in coordinates survive in the URL.
                                maps_ag = "https://www.google.com/maps?q=" & Uri.EscapeDataString(link_map).ToString
                            End If
                        End If
                    End If
                    rst5.Close()
                    rst5 = Nothing
                    ' Email channel: queues one correos row addressed to the technician's correo.
                    ' The row carries partition 001 data of the agency's account, code RT00 and
                    ' priority 1.
                    If Not IsDBNull(rst6.Fields("correo").Value) Then
                        If Not rst6.Fields("correo").Value.ToString = "" Then
                            rst = New ADODB.Recordset
                            ' Partition 001 of the account supplies cuenta, nom_cuenta, particion
                            ' and num_part for the message. If the account has no such partition,
                            ' nothing is queued for this channel.
                            rst.Open("select * from particiones where cuenta_mst = '" & sql_txt(agen) & "' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst.EOF Then
                                ' Only the tipo text differs between the language branches; every
                                ' other value is identical.
                                If idioma = "English" Then
                                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt(rst.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(rst.Fields("particion").Value.ToString) & "','" & "TECHNICAL REQUIREMENT" & "','" & "1" & "','" & "RT00" & "','" & sql_txt(TextBox1.Text) & "','" & sql_txt(rst.Fields("num_part").Value.ToString) & "','" & maps_ag & "','" & sql_txt(rst6.Fields("correo").Value.ToString) & "','" & fecha_mon & "','" & hora_mon & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                Else
                                    dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES ('" & sql_txt(rst.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(rst.Fields("particion").Value.ToString) & "','" & "REQUERIMIENTO TECNICO" & "','" & "1" & "','" & "RT00" & "','" & sql_txt(TextBox1.Text) & "','" & sql_txt(rst.Fields("num_part").Value.ToString) & "','" & maps_ag & "','" & sql_txt(rst6.Fields("correo").Value.ToString) & "','" & fecha_mon & "','" & hora_mon & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                End If
                            End If
                            rst.Close()
                            rst = Nothing
                        End If
                    End If
                    ' SMS channel: same partition lookup, but the message is handed to sms_msj
                    ' with the technician's telefono. Its boolean result is not acted on.
                    If Not IsDBNull(rst6.Fields("telefono").Value) Then
                        If Not rst6.Fields("telefono").Value.ToString = "" Then
                            rst2 = New ADODB.Recordset
                            rst2.Open("select * from particiones where cuenta_mst = '" & sql_txt(agen) & "' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst2.EOF Then
                                If idioma = "English" Then
                                    If sms_msj(rst2.Fields("cuenta_mst").Value.ToString, rst2.Fields("nom_cuenta").Value.ToString, rst2.Fields("particion").Value.ToString, "TECHNICAL REQUIREMENT", "1", "RT00", TextBox1.Text, rst2.Fields("num_part").Value.ToString, rst6.Fields("telefono").Value.ToString, "1", maps_ag) Then
                                    End If
                                Else
                                    If sms_msj(rst2.Fields("cuenta_mst").Value.ToString, rst2.Fields("nom_cuenta").Value.ToString, rst2.Fields("particion").Value.ToString, "REQUERIMIENTO TECNICO", "1", "RT00", TextBox1.Text, rst2.Fields("num_part").Value.ToString, rst6.Fields("telefono").Value.ToString, "1", maps_ag) Then
                                    End If
                                End If
                            End If
                            rst2.Close()
                            rst2 = Nothing
                        End If
                    End If
                    ' Telegram channel: queues a whats_msj row with the technician's telegram
                    ' value in num_sms1 and service set to "Telegram".
                    If Not IsDBNull(rst6.Fields("telegram").Value) Then
                        If Not rst6.Fields("telegram").Value.ToString = "" Then
                            rst = New ADODB.Recordset
                            rst.Open("select * from particiones where cuenta_mst = '" & sql_txt(agen) & "' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst.EOF Then
                                If idioma = "English" Then
                                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(rst.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(rst.Fields("particion").Value.ToString) & "','" & "TECHNICAL REQUIREMENT" & "','" & "1" & "','" & "RT00" & "','" & sql_txt(TextBox1.Text) & "','" & sql_txt(rst.Fields("num_part").Value.ToString) & "','" & maps_ag & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(rst6.Fields("telegram").Value.ToString) & "','" & "Telegram" & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                Else
                                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(rst.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(rst.Fields("particion").Value.ToString) & "','" & "REQUERIMIENTO TECNICO" & "','" & "1" & "','" & "RT00" & "','" & sql_txt(TextBox1.Text) & "','" & sql_txt(rst.Fields("num_part").Value.ToString) & "','" & maps_ag & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(rst6.Fields("telegram").Value.ToString) & "','" & "Telegram" & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                End If
                            End If
                            rst.Close()
                            rst = Nothing
                        End If
                    End If
                    ' WhatsApp channel: identical to the Telegram block except for the number
                    ' taken from the whatsapp field and service "Whatsapp".
                    If Not IsDBNull(rst6.Fields("whatsapp").Value) Then
                        If Not rst6.Fields("whatsapp").Value.ToString = "" Then
                            rst = New ADODB.Recordset
                            rst.Open("select * from particiones where cuenta_mst = '" & sql_txt(agen) & "' and num_part = '001'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst.EOF Then
                                If idioma = "English" Then
                                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(rst.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(rst.Fields("particion").Value.ToString) & "','" & "TECHNICAL REQUIREMENT" & "','" & "1" & "','" & "RT00" & "','" & sql_txt(TextBox1.Text) & "','" & sql_txt(rst.Fields("num_part").Value.ToString) & "','" & maps_ag & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(rst6.Fields("whatsapp").Value.ToString) & "','" & "Whatsapp" & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                Else
                                    dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES ('" & sql_txt(rst.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(rst.Fields("particion").Value.ToString) & "','" & "REQUERIMIENTO TECNICO" & "','" & "1" & "','" & "RT00" & "','" & sql_txt(TextBox1.Text) & "','" & sql_txt(rst.Fields("num_part").Value.ToString) & "','" & maps_ag & "','" & fecha_mon & "','" & hora_mon & "','" & sql_txt(rst6.Fields("whatsapp").Value.ToString) & "','" & "Whatsapp" & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                End If
                            End If
                            rst.Close()
                            rst = Nothing
                        End If
                    End If

                End If
                ' rst6 is closed only after all four channels have read its fields.
                rst6.Close()
                rst6 = Nothing
                actualiza()
                ' Clearing the reloaded date and time makes the next save a new entry. limpiar
                ' repeats this reset.
                fecha_r = ""
                hora_r = ""
                limpiar()
            End If
        Catch ex As Exception
            ' On any failure, every recordset still open is closed before the message is shown. A
            ' partial run may already have inserted the board row and some queued messages.
            If rst IsNot Nothing AndAlso rst.State > 0 Then rst.Close()
            If rst2 IsNot Nothing AndAlso rst2.State > 0 Then rst2.Close()
            If rst5 IsNot Nothing AndAlso rst5.State > 0 Then rst5.Close()
            If rst6 IsNot Nothing AndAlso rst6.State > 0 Then rst6.Close()
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Archives a reloaded entry instead of saving it back. The double-click already deleted the
    ''' row from pizarra. Writing it to the history and then clearing the form removes it for good.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' All three fields and both reloaded date and time must be set, which is true only
            ' after a double-click. Otherwise nothing is archived, but the form is still cleared.
            If Not ComboBox1.Text = "" And Not ComboBox2.Text = "" And Not TextBox1.Text = "" And Not fecha_r = "" And Not hora_r = "" Then
                Dim comen As String
                If idioma = "English" Then
                    comen = InputBox("Enter a Comment", "Comment")
                    ' An empty or cancelled comment exits before limpiar, so the reloaded entry
                    ' stays on the form. It can then be saved back or archived again.
                    If comen = "" Then
                        MsgBox("You must enter a Comment", vbCritical)
                        Exit Sub
                    End If
                Else
                    comen = InputBox("Ingrese un Comentario", "Comentario")
                    If comen = "" Then
                        MsgBox("Debe Ingresar Un Comentario", vbCritical)
                        Exit Sub
                    End If
                End If
                ' If this throws, the catch below shows the message and limpiar is skipped,
                ' leaving the entry on screen.
                histdat_piz(ComboBox1.Text, ComboBox2.Text, TextBox1.Text, fecha_r, hora_r, fecha_mon, hora_mon, comen)
            End If
            ' Clearing also resets fecha_r/hora_r, so the archived entry cannot be re-saved with
            ' its old stamp.
            limpiar()

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    'guardado de datos eliminados de la tabla pizarra en el historial de eliminacion
    Private Sub histdat_piz(agencia As String, tecnico As String, detalle As String, fecha_r As String,
                            hora_r As String, fecha As String, hora As String, comentario As String)
        Try
            ' The history row is written only when carga_errors_db returns True. It is written
            ' through dbs_err, which is closed and released straight after the insert.
            If carga_errors_db("pizarra_hst") = True Then
                Dim fechaISO As String
                ' The reloaded date is reformatted as yyyy-MM-dd. Date.Parse throws on text it
                ' cannot read, and that error reaches the caller through the catch below.
                fechaISO = Format(Date.Parse(fecha_r), "yyyy-MM-dd")
                dbs_err.Execute("insert into regis_piz (cliente,idtecnico,detalle,fecha_r,hora_r,fecha,hora,comentario,hora_t) values " &
                                "('" & sql_txt(agencia) & "','" & sql_txt(tecnico) & "','" & sql_txt(detalle) & "','" & fechaISO & "','" & hora & "','" & sql_txt(fecha_r) & "','" & sql_txt(hora_r) & "'," &
                                "'" & sql_txt(comentario) & "','" & hora & "')")
                ' dbs_err is closed and set to Nothing after each archive, so every call relies on
                ' carga_errors_db to supply a connection again.
                dbs_err.Close()
                dbs_err = Nothing
            End If
        Catch ex As Exception
            ' The connection is closed and the error is passed to the caller, so limpiar is not
            ' reached when the archive row was not written.
            If dbs_err IsNot Nothing AndAlso dbs_err.State > 0 Then
                dbs_err.Close()
                dbs_err = Nothing
            End If
            Err.Clear()
            Throw
        End Try
    End Sub
    'metodo para limpiar variables y texboxes
    Private Sub limpiar()
        ComboBox1.Text = ""
        ComboBox2.Text = ""
        TextBox1.Text = ""
        ' The list is refreshed from the table before the reloaded date and time are cleared.
        actualiza()
        ' Resetting these makes the next save use the current fecha_mon/hora_mon.
        fecha_r = ""
        hora_r = ""
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' On closing, a filled-in entry is saved through Button1_Click. This matters for an entry
    ''' reloaded by double-click, which is no longer in pizarra and would otherwise be lost.
    ''' </summary>
    Private Sub Frm_averia_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        On Error GoTo salida
        ' Any of the three fields empty means there is nothing worth saving.
        If ComboBox1.Text = "" Or ComboBox2.Text = "" Or TextBox1.Text = "" Then Exit Sub
        ' Button1_Click ignores its arguments, so passing Nothing for e is harmless.
        Button1_Click(Button1, Nothing)
        Exit Sub
salida:
        MsgBox(Err.Description)
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Sets the language, ensures both tables exist, then fills the agency combo, the technician
    ''' combo and the board list, in that order.
    ''' </summary>
    Private Sub Frm_averia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_averia()
        Try
            ListView1.Items.Clear()
            ComboBox1.Text = ""
            ComboBox2.Text = ""
            TextBox1.Text = ""
            ' The id column is serial; ListView1_DoubleClick and actualiza rely on it to identify
            ' rows.
            dbs.Execute("CREATE TABLE if not exists pizarra (fecha  VARCHAR(255)  NULL,hora  VARCHAR(255)  NULL," &
                        "id serial,tecnico  VARCHAR(255)  NULL,estacion  VARCHAR(255)  NULL,novedad  VARCHAR(1000)  NULL,cliente  VARCHAR(255)  NULL)")
            ' Adds id to an older pizarra created without it. When the column already exists the
            ' statement fails, and that error is deliberately swallowed.
            Try
                dbs.Execute("alter table pizarra add id serial")
            Catch ex As Exception
                Err.Clear()
            End Try
            dbs.Execute("CREATE TABLE  if not exists regis_piz (cliente  VARCHAR(255)  NULL,fecha  VARCHAR(255)  NULL,hora  TIME  NULL," &
                        "detalle  VARCHAR(1000)  NULL,estacion  VARCHAR(255)  NULL,comentario  VARCHAR(1000)  NULL," &
                        "fecha_r  VARCHAR(255)  NULL,hora_r  VARCHAR(255)  NULL,hora_t  VARCHAR(255)  NULL," &
                        "idtecnico  VARCHAR(255)  NULL,indice  serial)")
            ' The leading empty item lets the user pick "no agency", which Button1_Click then
            ' rejects.
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            rst7.Requery()
            While Not rst7.EOF
                ' The "nombre - cuenta" layout is what Button1_Click depends on when it takes the
                ' last four characters as the account.
                ComboBox1.Items.Add(rst7.Fields("nombre").Value.ToString & " - " & rst7.Fields("cuenta").Value.ToString)
                rst7.MoveNext()
            End While
            actualiza_cb2()
            actualiza()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    'actualizar el combo de tecnicos
    Friend Sub actualiza_cb2()
        ComboBox2.Items.Clear()
        ComboBox2.Items.Add("")
        Dim rst As New ADODB.Recordset
        ' Only technicians whose estacion is '0' are offered. Items use "nombre - id", the layout
        ' Button1_Click parses for the id.
        rst.Open("select * from tecnicos " & "where estacion = '0'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        While Not rst.EOF
            ComboBox2.Items.Add(rst.Fields("nombre").Value.ToString & " - " & rst.Fields("id").Value.ToString)
            rst.MoveNext()
        End While
        rst.Close()
        rst = Nothing
    End Sub
    ''' <summary>
    ''' Rebuilds ListView1 from every pizarra row. Columns are technician, date, time, client, note
    ''' and the row id, and the id column is what ListView1_DoubleClick reads back.
    ''' </summary>
    Private Sub actualiza()
        Dim rst As New ADODB.Recordset
        Try
            ListView1.Items.Clear()
            rst.Open("select * from pizarra", dbs)
            While Not rst.EOF
                ' Rows with a null cliente are skipped and never shown.
                If Not IsDBNull(rst.Fields("cliente").Value) Then
                    ' A fecha or hora that Date.Parse cannot read throws. The catch then shows the
                    ' error and leaves the list filled only up to that row.
                    Dim fecha_r As String = FormatDateTime(Date.Parse(rst.Fields("fecha").Value.ToString), vbShortDate)
                    Dim hora_r As String = FormatDateTime(Date.Parse(rst.Fields("hora").Value.ToString), vbLongTime)
                    ' Each SubItems.Add creates a column whose text is then overwritten; the
                    ' numbers passed only seed the initial text.
                    With ListView1.Items.Add(rst.Fields("tecnico").Value.ToString)
                        .SubItems.Add(1).Text = fecha_r
                        .SubItems.Add(2).Text = hora_r
                        .SubItems.Add(3).Text = rst.Fields("cliente").Value.ToString
                        If Not IsDBNull(rst.Fields("novedad").Value) Then
                            .SubItems.Add(4).Text = rst.Fields("novedad").Value.ToString
                        Else
                            .SubItems.Add(4).Text = ""
                        End If
                        ' Sub-item 5 holds the database id that double-click uses to find the row.
                        .SubItems.Add(5).Text = rst.Fields("id").Value.ToString
                    End With
                End If
                rst.MoveNext()
            End While
            rst.Close()
            rst = Nothing
        Catch ex As Exception
            If rst.State > 0 Then
                rst.Close()
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Takes an entry off the board for editing. It saves any entry already on the form, loads the
    ''' selected row into the fields and fecha_r/hora_r, and deletes the row. Button1 later
    ''' reinserts it with its original stamp, or Button2 archives it.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Dim rst As New ADODB.Recordset

        Try
            Dim id_sel As String = ""
            ' The id is captured first because Button1_Click below calls actualiza, which clears
            ' and refills the list and loses the selection.
            If ListView1.SelectedItems.Count > 0 Then id_sel = ListView1.FocusedItem.SubItems(5).Text
            If Not ComboBox1.Text = "" And Not ComboBox2.Text = "" And Not TextBox1.Text = "" Then

                ' Saving the pending entry first keeps it from being overwritten by the loaded
                ' one.
                Button1_Click(Button1, Nothing)

            End If
            If ListView1.Items.Count > 0 Then
                If Not id_sel = "" Then
                    rst.Open("select * from pizarra", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    While Not rst.EOF
                        ' Rows are scanned one by one and compared as text until the id matches.
                        ' Only the first match is loaded and deleted.
                        If rst.Fields("id").Value.ToString = id_sel Then
                            If Not IsDBNull(rst.Fields("cliente").Value) Then
                                ComboBox1.Text = rst.Fields("cliente").Value.ToString
                            End If
                            If Not IsDBNull(rst.Fields("tecnico").Value) Then
                                ComboBox2.Text = rst.Fields("tecnico").Value.ToString
                            End If
                            If Not IsDBNull(rst.Fields("novedad").Value) Then
                                TextBox1.Text = rst.Fields("novedad").Value.ToString
                            End If
                            If Not IsDBNull(rst.Fields("fecha").Value) Then
                                fecha_r = FormatDateTime(Date.Parse(rst.Fields("fecha").Value.ToString), vbShortDate)
                            End If
                            If Not IsDBNull(rst.Fields("hora").Value) Then
                                hora_r = rst.Fields("hora").Value.ToString
                            End If
                            ' The row is removed from pizarra at once. Until Button1 or FormClosed
                            ' saves it back, it exists only on this form.
                            rst.Delete(ADODB.AffectEnum.adAffectCurrent)
                            If ListView1.FocusedItem IsNot Nothing Then ListView1.FocusedItem.Remove()
                            Exit While
                        End If
                        rst.MoveNext()
                    End While
                    rst.Close()
                    rst = Nothing
                    ' Reloads the list so it matches the table after the deletion.
                    actualiza()
                End If
            End If

        Catch ex As Exception
            If rst.State > 0 Then
                rst.Close()
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ReportesToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ReportesToolStripMenuItem.Click
        Frm_rep_averia.TopLevel = True
        Frm_rep_averia.ShowDialog()
    End Sub

    ''' <summary>
    ''' F7 runs the note through Word's spell checker via late-bound COM automation and writes the
    ''' corrected text back into TextBox1.
    ''' </summary>
    Private Sub TextBox1_KeyDown(sender As Object, e As KeyEventArgs) Handles TextBox1.KeyDown
        Dim k As New Object
        Dim libro As String
        Dim valor_r As String
        Try
            If e.KeyCode = Keys.F7 Then
                Dim wordApp As Object
                ' Needs Word installed; if it is not, CreateObject throws and the catch shows the
                ' message.
                wordApp = CreateObject("Word.Application")
                wordApp.WordBasic.FileNew()
                wordApp.WordBasic.Insert(TextBox1.Text)
                ' Runs the interactive spelling check on the inserted text before it is read back.
                wordApp.WordBasic.ToolsSpelling()
                wordApp.WordBasic.EditSelectAll()
                ' The whole corrected text is stored in a document variable and then read back as
                ' a string.
                wordApp.WordBasic.SetDocumentVar("MyVar", wordApp.WordBasic.Selection)
                wordApp.Visible = False
                valor_r = wordApp.WordBasic.GetDocumentVar("MyVar")
                ' The last character is dropped because the selection of the whole document ends
                ' with Word's final paragraph mark, e.g. "HOLA"+CR becomes "HOLA".
                TextBox1.Text = Microsoft.VisualBasic.Left(valor_r, Len(valor_r) - 1)
                ' Passing 0 closes the scratch document without saving it, before Word is quit.
                wordApp.Documents.Close(0)
                wordApp.Quit()
                wordApp = Nothing
                TextBox1.Focus()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Turns each lone CR into CR+LF. For "AB"+CR+"C" it finds j=3, rebuilds "AB"+vbCrLf+"C", and
    ''' moves i to j+2 to skip the inserted pair.
    ''' </summary>
    Private Function retString(ByVal seleccion As String) As String
        Dim i As Integer = 1
        Do While i < Len(seleccion)
            Dim j As Integer = InStr(i, seleccion, Chr(13))
            If j = 0 Then Exit Do
            seleccion = Microsoft.VisualBasic.Left(seleccion, j - 1) & vbCrLf & Mid$(seleccion, j + 1)
            i = j + 2
        Loop
        retString = seleccion
    End Function

    ''' <summary>
    ''' Same key filter as the combos, without the uppercase conversion. The note keeps its case,
    ''' while apostrophes, double quotes and other symbols are blocked.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            'numeros y letras
            e.Handled = False 'no intercepta la pulsacion
            'No son letras ni numeros (Teclas especiales como borrar, borrar palabras, copiar y pegar, escribir tildes y la letra ñ )
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
            'salto de linea con espacio
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
            'Signos de puntuacion
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' As in the combo handlers, with e.Handled still False this holds only for the
            ' apostrophe.
            If e.Handled = Not e.KeyChar = Chr(Asc("'")) Then
                e.Handled = True
            ElseIf e.Handled = Not e.KeyChar = Chr(Asc(Chr(34))) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
            'Otras teclas
        Else
            e.Handled = True
        End If
    End Sub


    ''' <summary>
    ''' Opens the technician form modally after calling its carg_var with "averia".
    ''' </summary>
    Private Sub ToolStripMenuItem1_Click(sender As Object, e As EventArgs) Handles ToolStripMenuItem1.Click
        Frm_tecnicos.carg_var("averia")
        Frm_tecnicos.TopLevel = True
        Frm_tecnicos.ShowDialog()
    End Sub

    ''' <summary>
    ''' Exports every pizarra row to an .xls file through reporte_excel. Nothing is written when the
    ''' table is empty or no file is chosen, and the user is told why in the selected language.
    ''' </summary>
    Private Sub ExportarListaExcelToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles ExportarListaExcelToolStripMenuItem.Click
        Dim rstp As ADODB.Recordset
        Try
            rstp = New ADODB.Recordset
            rstp.Open("select * from pizarra", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rstp.EOF Then
                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                SaveFileDialog1.Title = "Guardar Como"
                ' A cancelled dialog blanks the file name, so cancel and an empty name both lead
                ' to the "no file" message.
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                If Not SaveFileDialog1.FileName = "" Then
                    reporte_excel(rstp, SaveFileDialog1.FileName)
                Else
                    If idioma = "English" Then
                        MsgBox("No file Selected", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                    End If
                End If
            Else
                If idioma = "English" Then
                    MsgBox("There are no Records")
                Else
                    MsgBox("No Existen Registros")
                End If
            End If
            rstp.Close()
            rstp = Nothing

        Catch ex As Exception
            If rstp IsNot Nothing AndAlso rstp.State > 0 Then
                rstp.Close()
            End If
            rstp = Nothing
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Every change to the note is passed through valida_textbox and its result written back into
    ''' the box.
    ''' </summary>
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)

    End Sub
End Class
