' Manages client accounts from an operator form: crear_cli registers a new account number,
' Button2_Click removes an account together with its rows in many related tables, and the list
' view or modif_cli opens an existing account in frm_client. Every insert and delete here is built
' by crear_comando, which binds values to positional ? markers, and run by ejecutar_sql on the dbs
' or dbs_vigilancia connection. Creating and deleting both write an audit entry through hist_aud.
' Both also queue notices to each e-mail, SMS and Telegram destination set in the first
' administracion row. The form keeps recordsets open that FormClosed closes and releases.
Imports ADODB

Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Within this class it is only closed and released, in FormClosed, together with rst_clientes
    ''' and rst_particiones.
    ''' </summary>
    Dim rst_opr_cli As ADODB.Recordset

    ''' <summary>
    ''' TextBox2 holds the account number that Button2_Click deletes and is cleared after a
    ''' successful removal.
    ''' </summary>
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label

    ''' <summary>
    ''' Builds a text command whose ? markers are filled in order by valores, so the first value
    ''' binds the first ?, the second the second, and so on; the parameters are unnamed because ADO
    ''' matches them by position.
    ''' </summary>
    Private Function crear_comando(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = conexion
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' A Nothing value becomes an empty string, so every parameter gets a string value.
            Dim texto As String = If(valor, "")
            ' The size follows the text length but never drops below 1, for example "1234" gets
            ' size 4 and "" gets size 1, since ADO needs a positive size for variable-length
            ' parameter types.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(texto), 1), texto))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Runs a statement that returns no rows; valores reaches crear_comando as the same array, so
    ''' the ? markers are bound in the caller's order.
    ''' </summary>
    Private Sub ejecutar_sql(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As String)
        crear_comando(conexion, sql, valores).Execute()
    End Sub

    ''' <summary>
    ''' Registers an account: rejects short numbers, refuses a number that a cliente row already
    ''' uses, inserts a bare cliente row, audits it, queues notices, then opens the account in
    ''' frm_client for the operator to complete.
    ''' </summary>
    Friend Function crear_cli(ByVal cuenta As String) As Boolean
        Dim rst_administra As ADODB.Recordset = Nothing
        Try
            ' Len of Nothing is 0, so Nothing and "" are rejected here along with short values;
            ' "123" is refused while "1234" and "12345" both pass.
            If Len(cuenta) < 4 Then
                If idioma = "English" Then
                    MsgBox("Enter 4 Digit Accounts", vbExclamation)
                Else
                    MsgBox("Ingrese cuentas de 4 Dígitos", vbExclamation)
                End If
                Exit Function
            End If

            If cuenta = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Account Number to Identify the Client")
                Else
                    MsgBox("Ingrese el Número de Cuenta para Identificar al Cliente")
                End If
            Else
                Dim rst_clientes As New ADODB.Recordset
                Try

                    rst_clientes = New ADODB.Recordset
                    ' The account goes in as a bound parameter; a non-empty result means the
                    ' number is taken, so the recordset is closed and the method exits without
                    ' inserting.
                    rst_clientes.Open(crear_comando(dbs, "select * from cliente where cuenta = ?", cuenta), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    If rst_clientes.EOF = False Then
                        If idioma = "English" Then
                            MsgBox("Account is Already Assigned", vbExclamation)
                        Else
                            MsgBox("La Cuenta ya está Asignada", vbExclamation)
                        End If
                        If rst_clientes Is Nothing = False Then
                            If rst_clientes.State > 0 Then
                                rst_clientes.Close()
                            End If
                            rst_clientes = Nothing
                        End If
                        Exit Function
                    End If
                    If rst_clientes Is Nothing = False Then
                        If rst_clientes.State > 0 Then
                            rst_clientes.Close()
                        End If
                        rst_clientes = Nothing
                    End If
                    ' Only the account is stored; nombre, direccion and nota start empty and are
                    ' filled in through frm_client.
                    ejecutar_sql(dbs, "insert into cliente (cuenta,nombre,direccion,nota) values (?,'','','')", cuenta)

                    If idioma = "English" Then
                        ' The third text joins hora_mon and operador_trn with the registration
                        ' note, and the last joins the texts of Frmmon's Label3 and Label4.
                        hist_aud(cuenta, "001", "ADD CLIENT", "ADD CLIENT", hora_mon & " - " & operador_trn & " - Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(cuenta, "001", "AGREGA CLIENTE", "AGREGA CLIENTE", hora_mon & " - " & operador_trn & " - Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If


                    ' The new account is loaded into frm_client here and shown modally at the end
                    ' of the method.
                    frm_client.carga_cta(cuenta)

                    ' Notices run in their own Try, so any failure there is swallowed and the
                    ' recordset released while the dialog below still opens.
                    Try

                        rst_administra = New ADODB.Recordset
                        ' Only the first administracion row is read (there is no MoveNext); each
                        ' of its correo, sms and telegram columns, when non-empty, is a
                        ' destination.
                        rst_administra.Open("select * from administracion", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If rst_administra.EOF = False Then

                            ''Correo
                            If CType(rst_administra.Fields("correo").Value, Object).ToString <> "" Then
                                If idioma = "English" Then
                                    ' Queues an e-mail row with fixed texts in the interface
                                    ' language, priority '9' and code 'CNCT'; the four ? markers
                                    ' take the account, the address, fecha_mon and hora_mon in
                                    ' that order.
                                    ejecutar_sql(dbs, "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,'NEW ACCOUNT','NEW PARTITION','NEW ACCOUNT CREATION','9','CNCT','NEW ACCOUNT CREATION','001','',?,?,?)", cuenta, CType(rst_administra.Fields("correo").Value, Object).ToString, fecha_mon, hora_mon)
                                Else
                                    ejecutar_sql(dbs, "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,'NUEVA CUENTA','NUEVA PARTICION','CREACION DE NUEVA CUENTA','9','CNCT','CREACION DE NUEVA CUENTA','001','',?,?,?)", cuenta, CType(rst_administra.Fields("correo").Value, Object).ToString, fecha_mon, hora_mon)
                                End If

                            End If

                            ''Envía Aviso de Alerta Por SMS
                            If CType(rst_administra.Fields("sms").Value, Object).ToString <> "" Then
                                If idioma = "English" Then
                                    ' The Boolean from sms_msj does not change the flow in either
                                    ' language.
                                    If sms_msj(cuenta, "NEW ACCOUNT", "NEW PARTITION", "NEW ACCOUNT CREATION", "9", "CNCT", "NEW ACCOUNT CREATION", "001", CType(rst_administra.Fields("sms").Value, Object).ToString, "1", "") Then

                                    End If
                                Else
                                    sms_msj(cuenta, "NUEVA CUENTA", "NUEVA PARTICION", "CREACION DE NUEVA CUENTA", "9", "CNCT", "CREACION DE NUEVA CUENTA", "001", CType(rst_administra.Fields("sms").Value, Object).ToString, "1", "")
                                End If
                            End If

                            ''WHATS CONFIG
                            If IsDBNull(rst_administra.Fields("telegram").Value) = False Then
                                ' The Telegram target goes into num_sms1 of a whats_msj row marked
                                ' with service 'Telegram'.
                                If CType(rst_administra.Fields("telegram").Value, Object).ToString <> "" Then
                                    If idioma = "English" Then

                                        ejecutar_sql(dbs, "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,'NEW ACCOUNT','NEW PARTITION','NEW ACCOUNT CREATION','9  ','CNCT','NEW ACCOUNT CREATION','001','',?,?,?,'Telegram')", cuenta, fecha_mon, hora_mon, CType(rst_administra.Fields("telegram").Value, Object).ToString)

                                    Else

                                        ejecutar_sql(dbs, "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,'NUEVA CUENTA','NUEVA PARTICION','CREACION DE NUEVA CUENTA','9','CNCT','CREACION DE NUEVA CUENTA','001','',?,?,?,'Telegram')", cuenta, fecha_mon, hora_mon, CType(rst_administra.Fields("telegram").Value, Object).ToString)
                                    End If
                                End If
                            End If



                        End If
                        If rst_administra Is Nothing = False Then
                            rst_administra.Close()
                            If rst_administra.State > 0 Then
                                rst_administra = Nothing
                            End If
                        End If
                    Catch ex As Exception
                        Err.Clear()
                        If rst_administra Is Nothing = False Then
                            If rst_administra.State > 0 Then
                                rst_administra.Close()
                            End If
                            rst_administra = Nothing
                        End If
                    End Try


                    ' TextBox1 is cleared before the modal dialog, which blocks this method until
                    ' frm_client closes.
                    TextBox1.Text = ""

                    frm_client.TopLevel = True
                    frm_client.ShowDialog()

                Catch ex As Exception
                    ' Errors from the existence check, the insert or the audit are shown to
                    ' the operator and written to errors_log.
                    Err.Clear()
                    MsgBox(ex.Message)
                    errors_log(ex.Message, "Error Frmopclient - crear_cli")
                End Try
            End If

        Catch ex As Exception
            ' Failures outside the inner Try are only logged, with no message to the operator.
            Err.Clear()
            errors_log(ex.Message, "Error Frmopclient - crear_cli")
        End Try
    End Function

    ''' <summary>
    ''' Deletes the account in TextBox2 after a yes/no confirmation: it locates the client in
    ''' rst_clientes, removes its rows table by table, queues removal notices and writes an audit
    ''' entry.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            If TextBox2.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter Account Number to Delete")
                Else
                    MsgBox("Ingrese el Número de Cuenta a Eliminar")
                End If
                Exit Sub
            End If

            Dim resp As String

            If idioma = "English" Then
                resp = MsgBox("Want to Delete the Account and All Dour Data and Partitions...!!!", vbYesNo)
            Else
                resp = MsgBox("Desea Borrar la Cuenta y todos sus datos y Particiones...!!!", vbYesNo)
            End If

            If resp = vbYes Then
                ' Requery reruns rst_clientes's query, so accounts added since it was opened are
                ' included, and Find then searches forward from the first record; if nothing
                ' matches, the cursor ends at EOF.
                rst_clientes.Requery(-1)
                rst_clientes.Find("cuenta = '" & TextBox2.Text & "'")
                If rst_clientes.EOF Then
                    If idioma = "English" Then
                        MsgBox("The Entered Account was not Found...", MsgBoxStyle.Information)
                    Else
                        MsgBox("No se Encontró la Cuenta Ingresada...", MsgBoxStyle.Information)
                    End If

                Else


                    ' Each delete is a separate command with no enclosing transaction; if one
                    ' throws, the earlier deletes stay done and the outer Catch shows the message,
                    ' so notices, audit and list refresh are skipped.
                    ejecutar_sql(dbs, "DELETE FROM usuarios where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "DELETE FROM zonas where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from cliente where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "DELETE FROM horario where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "DELETE FROM particiones where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "DELETE FROM autotest where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from camaraIP where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from accesso_php where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from apertura where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from cierre where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from deshabilitada where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from panel where cuenta_mst = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from whats_msj_conf where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from whats_msj_tag_gprs_conf where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from correos_conf where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from correos_tag_gprs_conf where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from sms_msj_conf where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from sms_msj_tag_gprs_conf where cuenta = ?", TextBox2.Text)
                    ejecutar_sql(dbs, "delete from polling where cuenta = ?", TextBox2.Text)


                    ' The two dbs_vigilancia deletes are each wrapped on their own, so a failure
                    ' on either is ignored and the removal carries on.
                    Try
                        ejecutar_sql(dbs_vigilancia, "delete from control_reportes where cuenta_mst = ?", TextBox2.Text)
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        ejecutar_sql(dbs_vigilancia, "delete from control_ingreso where cuenta_mst = ?", TextBox2.Text)
                    Catch ex As Exception
                        Err.Clear()
                    End Try


                    Dim rst_administra As ADODB.Recordset
                    rst_administra = New ADODB.Recordset
                    ' Try with Finally and no Catch: an error in the notices still closes the
                    ' recordset, then goes to the outer Catch, skipping the audit and the success
                    ' message.
                    Try
                    rst_administra.Open("select * from administracion", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst_administra.EOF = False Then

                        ''Correo
                        If CType(rst_administra.Fields("correo").Value, Object).ToString <> "" Then
                            If idioma = "English" Then
                                ' The client's name comes from the row Find positioned on in
                                ' rst_clientes; removal notices use code 'ENCT' where creation
                                ' uses 'CNCT'.
                                ejecutar_sql(dbs, "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,'REMOVING PARTITION','REMOVING ACCOUNT','9','ENCT','REMOVING ACCOUNT','001','',?,?,?)", TextBox2.Text, CType(rst_clientes.Fields("nombre").Value, Object).ToString, CType(rst_administra.Fields("correo").Value, Object).ToString, fecha_mon, hora_mon)
                            Else
                                ejecutar_sql(dbs, "insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) VALUES (?,?,'ELIMINACION DE PARTICION','ELIMINACION DE CUENTA','9','ENCT','ELIMINACION DE CUENTA','001','',?,?,?)", TextBox2.Text, CType(rst_clientes.Fields("nombre").Value, Object).ToString, CType(rst_administra.Fields("correo").Value, Object).ToString, fecha_mon, hora_mon)
                            End If

                        End If

                        ''Envía Aviso de Alerta Por SMS
                        If CType(rst_administra.Fields("sms").Value, Object).ToString <> "" Then
                            If idioma = "English" Then
                                If sms_msj(TextBox2.Text, CType(rst_clientes.Fields("nombre").Value, Object).ToString, "REMOVING PARTITION", "REMOVING ACCOUNT", "9", "ENCT", "REMOVING ACCOUNT", "001", CType(rst_administra.Fields("sms").Value, Object).ToString, "1", "") Then

                                End If
                            Else
                                sms_msj(TextBox2.Text, CType(rst_clientes.Fields("nombre").Value, Object).ToString, "ELIMINACION DE PARTICION", "ELIMINACION DE CUENTA", "9", "ENCT", "ELIMINACION DE CUENTA", "001", CType(rst_administra.Fields("sms").Value, Object).ToString, "1", "")
                            End If
                        End If



                        ''WHATS CONFIG
                        If IsDBNull(rst_administra.Fields("telegram").Value) = False Then
                            If CType(rst_administra.Fields("telegram").Value, Object).ToString <> "" Then
                                If idioma = "English" Then

                                    ejecutar_sql(dbs, "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,'REMOVING PARTITION','REMOVING ACCOUNT','9  ','ENCT','REMOVING ACCOUNT','001','',?,?,?,'Telegram')", TextBox2.Text, CType(rst_clientes.Fields("nombre").Value, Object).ToString, fecha_mon, hora_mon, CType(rst_administra.Fields("telegram").Value, Object).ToString)

                                Else

                                    ejecutar_sql(dbs, "insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) VALUES (?,?,'ELIMINACION DE PARTICION','ELIMINACION DE CUENTA','9','ENCT','ELIMINACION DE  CUENTA','001','',?,?,?,'Telegram')", TextBox2.Text, CType(rst_clientes.Fields("nombre").Value, Object).ToString, fecha_mon, hora_mon, CType(rst_administra.Fields("telegram").Value, Object).ToString)
                                End If
                            End If
                        End If


                    End If
                    Finally
                    ' State above zero means the recordset is not closed, so Close is called only
                    ' on an open one.
                    If rst_administra.State > 0 Then
                        rst_administra.Close()
                    End If
                    rst_administra = Nothing
                    End Try

                    If idioma = "English" Then
                        ' Unlike crear_cli, the audit entry is written after the notices, once
                        ' every delete has run.
                        hist_aud(TextBox2.Text, "001", "DELETE CLIENT", "DELETE CLIENT", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(TextBox2.Text, "001", "ELIMINA CLIENTE", "ELIMINA CLIENTE", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If

                    ' The list is reloaded after the notices, which read the client's name from rst_clientes.
                    act_lv1()

                    TextBox2.Text = ""

                    If idioma = "English" Then
                        MsgBox("Account Removed Successfully")
                    Else
                        MsgBox("Se ha Eliminado la Cuenta Exitosamente")
                    End If

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Each recordset is closed only if open and then released, so recordsets that were never
    ''' opened or were already closed do not raise here.
    ''' </summary>
    Private Sub frm_opclient_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If Not rst_clientes Is Nothing Then
            If (rst_clientes.State > 0) Then
                rst_clientes.Close()
            End If
            rst_clientes = Nothing
        End If
        If Not rst_particiones Is Nothing Then
            If (rst_particiones.State > 0) Then
                rst_particiones.Close()
            End If
            rst_particiones = Nothing
        End If
        If Not rst_opr_cli Is Nothing Then
            If (rst_opr_cli.State > 0) Then
                rst_opr_cli.Close()
            End If
            rst_opr_cli = Nothing
        End If
        rst_opr_cli = Nothing
    End Sub

    ''' <summary>
    ''' Opens the focused account, not necessarily the selected one, in a modal editor. After the
    ''' editor closes, the item is marked selected again when its text equals a non-empty
    ''' cuenta_tmp.
    ''' </summary>
    Private Sub ListView1_DoubleClick(sender As Object, e As System.EventArgs) Handles ListView1.DoubleClick
        Try

            If ListView1.SelectedItems.Count > 0 Then


                modif_cli(ListView1.FocusedItem.Text)
                If ListView1.SelectedItems.Count > 0 Then
                    If cuenta_tmp <> "" Then
                        If ListView1.FocusedItem.Text = cuenta_tmp Then
                            ListView1.FocusedItem.Selected = True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same load-then-modal-show sequence that crear_cli runs after creating an account; the method
    ''' returns only when frm_client closes.
    ''' </summary>
    Friend Function modif_cli(ByVal cuenta As String) As Boolean

        frm_client.carga_cta(cuenta)
        frm_client.TopLevel = True
        frm_client.ShowDialog()

    End Function

    ''' <summary>
    ''' Enter on the list behaves like a double-click; the KeyEventArgs passes as the EventArgs
    ''' parameter because it derives from it.
    ''' </summary>
    Private Sub ListView1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ListView1.KeyDown
        If e.KeyCode = Keys.Enter Then
            ListView1_DoubleClick(sender, e)
        End If
    End Sub

    ''' <summary>
    ''' Enter in TextBox1 takes the same path as clicking Button1.
    ''' </summary>
    Private Sub TextBox1_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        If e.KeyCode = Keys.Enter Then
            Button1_Click(sender, e)
        End If
    End Sub

End Class
