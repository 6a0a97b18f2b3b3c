''' <summary>
''' Keeps a list of disabled accounts. Entering an account and pressing Button1 switches off its
''' polling rows, records it in deshabilitada, queues email, SMS and Telegram notices and writes
''' history. Button2 deletes the selected record and sends the matching enable notices. Two
''' recordsets hold the state: rst80 reads deshabilitada and fills ListView1 through actualiza_lv1,
''' and rst93 reads particiones and is filtered to one account's partition 001 to get its name. Load
''' must open both before the first refresh, each successful change requeries and redraws the list,
''' and FormClosed closes them. Messages and stored wording follow idioma, English or Spanish.
''' </summary>
Public Class frm_desh

    ''' <summary>
    ''' Language helper used only by Load, through its lgj_frm_desh call.
    ''' </summary>
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Recordset over particiones, recreated and opened in Load. Both handlers requery it and
    ''' filter it to one account's partition 001. They clear Filter afterwards, on success and in
    ''' their Catch, so it is not left narrowed to a single account.
    ''' </summary>
    Dim rst93 As New ADODB.Recordset


    ''' <summary>
    ''' Prepares a value for a single-quoted SQL literal by doubling each apostrophe, so a'b becomes
    ''' a''b. Text-box and table values built into the statements and filters below pass through it.
    ''' </summary>
    Private Function sql_txt(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Rebuilds ListView1 from rst80, the deshabilitada rows. Requery refetches the table so
    ''' inserts and deletes run through dbs appear. Each row then becomes one item with columns for
    ''' date, time, account, name and operator. Button1 and Button2 read column 2 (account) and
    ''' column 3 (name) back.
    ''' </summary>
    Private Sub actualiza_lv1()
        Try

            ListView1.Items.Clear()
            rst80.Requery()

            Do Until rst80.EOF
                ' The stored date text is parsed and shown in short date form. A value Date.Parse
                ' cannot read throws, and the Catch leaves the list holding only the rows added
                ' before it.
                With ListView1.Items.Add(FormatDateTime(Date.Parse(rst80.Fields("fecha").Value.ToString), DateFormat.ShortDate))
                    ' SubItems.Add receives the number converted to text, and the .Text assignment
                    ' then replaces it, so the numbers only mark the column order.
                    .SubItems.Add(1).Text = rst80.Fields("hora").Value.ToString
                    .SubItems.Add(2).Text = rst80.Fields("cuenta_mst").Value.ToString
                    .SubItems.Add(3).Text = rst80.Fields("nom_cuenta").Value.ToString
                    .SubItems.Add(4).Text = rst80.Fields("opr").Value.ToString
                End With
                rst80.MoveNext()
            Loop
            ' Leaves the rebuilt list with nothing selected, so Button2 needs a fresh selection.
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    ListView1.SelectedItems.Clear()
                End If
            End If
        Catch ex As Exception
            ' The error is shown and swallowed, and the caller carries on with whatever rows were
            ' loaded.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub


    ''' <summary>
    ''' Disables the typed account. Each statement executes at once with no transaction: polling is
    ''' switched off, a deshabilitada row is written, then notices and history follow. An exception
    ''' partway leaves the earlier writes in place and only shows a message. One example is a
    ''' fecha_mon or hora_mon that Date.Parse or CDate cannot read.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If TextBox1.Text = "" Then
            If idioma = "English" Then
                MsgBox("Enter the Account to Disable", vbExclamation)
            Else
                MsgBox("Ingrese la Cuenta a Deshabilitar", vbExclamation)
            End If
            Exit Sub
        End If

        Try
            ' Rejects an account that is already listed by comparing column 2 of each item with
            ' the typed text. This is a plain string match against what actualiza_lv1 last loaded,
            ' not a query of the table.
            Dim cont As Integer
            If ListView1.Items.Count > 0 Then
                For cont = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(cont).SubItems(2).Text = TextBox1.Text Then
                        If idioma = "English" Then
                            MsgBox("The Account Already Exists", vbExclamation)
                        Else
                            MsgBox("La Cuenta ya está Ingresada", vbExclamation)
                        End If
                        Exit Sub
                    End If
                Next

            End If


            ' Every polling row for the account gets activo set to the text 'False', even when the
            ' account is then not found in particiones.
            dbs.Execute("update polling set activo = 'False' where cuenta = '" & sql_txt(TextBox1.Text) & "'")

            ' Requery refetches particiones, then the filter keeps only partition 001 of the
            ' account, and EOF means no such row. Example: typing 1234 gives the filter cuenta_mst
            ' = '1234' and num_part = '001'.
            rst93.Requery()
            rst93.Filter = "cuenta_mst = '" & sql_txt(TextBox1.Text) & "' and num_part = '001'"
            If rst93.EOF Then
                ' Not-found branch: the account is still recorded with NOT FOUND or NO ENCONTRADO
                ' as its name. History is written, but no notices are queued.
                Dim nombre_clt As String
                If idioma = "English" Then
                    nombre_clt = "NOT FOUND"
                Else
                    nombre_clt = "NO ENCONTRADO"
                End If
                dbs.Execute("insert into deshabilitada (fecha,hora,cuenta_mst,nom_cuenta,opr) " _
                            & "VALUES ('" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(TextBox1.Text) & "','" &
                            nombre_clt & "','" & sql_txt(Frmmon.Label4.Text) & "')")
                If idioma = "English" Then
                    ' hist_dat receives one array of history values, and its return value is not
                    ' acted on.
                    If hist_dat({TextBox1.Text, "001", "CTDH", "ACCOUNT DISABLED", "9", "ACCOUNT DISABLED", "NOT FOUND", "NOT FOUND", Date.Parse(hora_mon), Date.Parse(fecha_mon), hora_mon & " - " & operador_trn & " -  Automatic Registration System", "0", "0", "", Nothing}) Then
                    End If

                Else
                    If hist_dat({TextBox1.Text, "001", "CTDH", "CUENTA DESHABILITADA", "9", "CUENTA DESHABILITADA", "NO ENCONTRADO", "NO ENCONTRADO", Date.Parse(hora_mon), Date.Parse(fecha_mon), hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", "0", "0", "", Nothing}) Then
                    End If
                End If
            Else


                ' Found branch: the account and name stored come from the filtered particiones row
                ' rather than from the text box.
                dbs.Execute("insert into deshabilitada (fecha,hora,cuenta_mst,nom_cuenta,opr) " _
                            & "VALUES ('" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" &
                            sql_txt(rst93.Fields("nom_cuenta").Value.ToString) & "','" & sql_txt(Frmmon.Label4.Text) & "')")

                Dim rst94 As New ADODB.Recordset
                ' Only the first administracion row is read; each non-empty channel field (correo,
                ' sms, telegram) queues one notice.
                rst94.Open("select * from administracion", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                ' An empty administracion table skips all three notices, and the recordset is
                ' still closed below.
                If Not rst94.EOF Then
                    ' The email notice is a correos row with the correo address, account, name,
                    ' partition 001, priority 9, code DNCT and the current fecha_mon and hora_mon.
                    If rst94.Fields("correo").Value.ToString <> "" Then
                        If idioma = "English" Then

                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) " _
                                       & "VALUES ('" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst93.Fields("nom_cuenta").Value.ToString) &
                                       "','DISABLE PARTITION','DISABLE ACCOUNT','9','DNCT','DISABLE ACCOUNT','001','','" & sql_txt(rst94.Fields("correo").Value.ToString) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                        Else

                            dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) " _
                                       & "VALUES ('" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst93.Fields("nom_cuenta").Value.ToString) &
                                       "','PARTICION DESACTIVADA','DESACTIVACION DE CUENTA','9','DNCT','DESACTIVACION DE CUENTA','001','','" & sql_txt(rst94.Fields("correo").Value.ToString) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                        End If
                    End If

                    If rst94.Fields("sms").Value.ToString <> "" Then
                        If idioma = "English" Then
                            ' sms_msj receives the account, name, the language's texts and the sms
                            ' value. Its result is ignored in both languages.
                            If sms_msj(rst93.Fields("cuenta_mst").Value.ToString, rst93.Fields("nom_cuenta").Value.ToString, "DISABLE PARTITION", "DISABLE ACCOUNT", "9", "CNCT", "DISABLE ACCOUNT", "001", rst94.Fields("sms").Value.ToString, "1", "") Then
                            End If
                        Else
                            sms_msj(rst93.Fields("cuenta_mst").Value.ToString, rst93.Fields("nom_cuenta").Value.ToString, "PARTICION DESACTIVADA", "DESACTIVACION DE CUENTA", "9", "CNCT", "DESACTIVACION DE CUENTA", "001", rst94.Fields("sms").Value.ToString, "1", "")

                        End If

                    End If
                    ' Telegram notices go to whats_msj with service 'Telegram' and the telegram
                    ' value as num_sms1. A DBNull field is skipped before the empty-text test.
                    If Not IsDBNull(rst94.Fields("telegram").Value) Then
                        If rst94.Fields("telegram").Value.ToString <> "" Then
                            If idioma = "English" Then

                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) " _
                                            & "VALUES ('" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst93.Fields("nom_cuenta").Value.ToString) &
                                            "','DISABLE PARTITION','DISABLE ACCOUNT','9  ','DNCT','DISABLED ACCOUNT','001','','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rst94.Fields("telegram").Value.ToString) & "','Telegram')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                            Else
                                dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) " _
                                           & "VALUES ('" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst93.Fields("nom_cuenta").Value.ToString) &
                                           "','PARTICION DESACTIVADA','DESACTIVACION DE CUENTA','9','DNCT','DESACTIVACION DE CUENTA','001','','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rst94.Fields("telegram").Value.ToString) & "','Telegram')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                            End If

                        End If
                    End If
                End If
                ' The settings recordset is closed before the history calls, which still read the
                ' filtered rst93 row.
                rst94.Close()
                rst94 = Nothing
                If idioma = "English" Then
                    ' re_hist_dat records the disable with the partition's own num_part and
                    ' particion values. hist_aud adds an audit entry built from hora_mon,
                    ' operador_trn and the Frmmon Label3 and Label4 texts.
                    re_hist_dat(rst93.Fields("cuenta_mst").Value.ToString, rst93.Fields("num_part").Value.ToString, "CTDH", "ACCOUNT DISABLED", CInt("9"), "ACCOUNT DISABLED", rst93.Fields("nom_cuenta").Value.ToString, rst93.Fields("particion").Value.ToString, CDate(hora_mon), CDate(fecha_mon), "", "0", "0", "")
                    hist_aud(rst93.Fields("cuenta_mst").Value.ToString, rst93.Fields("num_part").Value.ToString, "ACCOUNT DISABLED", "DISABLE ACCOUNT", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                Else
                    re_hist_dat(rst93.Fields("cuenta_mst").Value.ToString, rst93.Fields("num_part").Value.ToString, "CTDH", "CUENTA DESHABILITADA", CInt("9"), "CUENTA DESHABILITADA", rst93.Fields("nom_cuenta").Value.ToString, rst93.Fields("particion").Value.ToString, CDate(hora_mon), CDate(fecha_mon), "", "0", "0", "")
                    hist_aud(rst93.Fields("cuenta_mst").Value.ToString, rst93.Fields("num_part").Value.ToString, "CUENTA DESHABILITADA", "DESHABILITA CUENTA", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                End If
            End If


            ' Clearing the filter, redrawing the list and emptying the box ready the form for the
            ' next account. The duplicate check above relies on this refresh to see the new row.
            rst93.Filter = ""
            actualiza_lv1()
            TextBox1.Text = ""
            TextBox1.Focus()

        Catch ex As Exception
            MsgBox(ex.Message)
            ' The filter is cleared here as well, so a failure does not leave rst93 narrowed to
            ' one account.
            rst93.Filter = ""
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Re-enables an account by deleting its deshabilitada record. An empty list does nothing, and
    ''' a list with no selection shows a warning. After a Yes answer, the account and name come from
    ''' columns 2 and 3 of ListView1.FocusedItem.
    ''' </summary>
    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        Try
            If ListView1.Items.Count > 0 Then
                If ListView1.SelectedItems.Count > 0 Then
                    Dim answe As String
                    If idioma = "English" Then
                        answe = MsgBox("You Want Delete Record?", MsgBoxStyle.YesNo, "Remove")
                    Else
                        answe = MsgBox("Desea Eliminar el Registro", MsgBoxStyle.YesNo, "Eliminar")
                    End If
                    ' Only a Yes answer continues; No returns without changes.
                    If answe = vbYes Then

                        rst93.Requery()

                        ' Same lookup as in Button1: finding partition 001 of the focused account
                        ' decides whether notices are sent and which particion value goes into the
                        ' history.
                        rst93.Filter = "cuenta_mst = '" & sql_txt(ListView1.FocusedItem.SubItems(2).Text) & "' and num_part = '001'"
                        If Not rst93.EOF Then
                            ' The delete removes every deshabilitada row with that account,
                            ' whatever its date or time.
                            dbs.Execute("DELETE from deshabilitada where cuenta_mst = '" & sql_txt(ListView1.FocusedItem.SubItems(2).Text) & "'")

                            Dim rst94 As New ADODB.Recordset
                            rst94.Open("select * from administracion", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If Not rst94.EOF Then
                                If rst94.Fields("correo").Value.ToString <> "" Then
                                    If idioma = "English" Then
                                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) " _
                   & "VALUES ('" & sql_txt(ListView1.FocusedItem.SubItems(2).Text) & "','" & sql_txt(ListView1.FocusedItem.SubItems(3).Text) & "','ENABLED PARTITION','ENABLED ACCOUNT','9','DNCT','ENABLED ACCOUNT','001','','" & sql_txt(rst94.Fields("correo").Value.ToString) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                    Else
                                        dbs.Execute("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,mail,fecha,hora) " _
                   & "VALUES ('" & sql_txt(ListView1.FocusedItem.SubItems(2).Text) & "','" & sql_txt(ListView1.FocusedItem.SubItems(3).Text) & "','PARTICION ACTIVADA','ACTIVACION DE CUENTA','9','DNCT','ACTIVACION DE CUENTA','001','','" & sql_txt(rst94.Fields("correo").Value.ToString) & "','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                    End If
                                End If

                                If rst94.Fields("sms").Value.ToString <> "" Then
                                    If idioma = "English" Then

                                        If sms_msj(ListView1.FocusedItem.SubItems(2).Text, ListView1.FocusedItem.SubItems(3).Text, "ENABLED PARTITION", "ENABLED ACCOUNT", "9", "CNCT", "ENABLED ACCOUNT", "001", rst94.Fields("sms").Value.ToString, "1", "") Then
                                        End If
                                    Else

                                        sms_msj(ListView1.FocusedItem.SubItems(2).Text, ListView1.FocusedItem.SubItems(3).Text, "PARTICION ACTIVADA", "ACTIVACION DE CUENTA", "9", "CNCT", "ACTIVACION DE CUENTA", "001", rst94.Fields("sms").Value.ToString, "1", "")
                                    End If

                                End If
                                ' The email and SMS notices take the account and name from the
                                ' list's columns, while these Telegram rows take them from the
                                ' filtered rst93 row.
                                If Not IsDBNull(rst94.Fields("telegram").Value) Then
                                    If rst94.Fields("telegram").Value.ToString <> "" Then
                                        If idioma = "English" Then
                                            dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) " _
                                                        & "VALUES ('" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst93.Fields("nom_cuenta").Value.ToString) &
                                                        "','ENABLED PARTITION','ENABLED ACCOUNT','9  ','DNCT','ENABLED ACCOUNT','001','','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rst94.Fields("telegram").Value.ToString) & "','Telegram')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)

                                        Else
                                            dbs.Execute("insert into whats_msj (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,url,fecha,hora,num_sms1,service) " _
                                               & "VALUES ('" & sql_txt(rst93.Fields("cuenta_mst").Value.ToString) & "','" & sql_txt(rst93.Fields("nom_cuenta").Value.ToString) &
                                               "','PARTICION ACTIVA','ACTIVACION DE CUENTA','9','DNCT','ACTIVACION DE CUENTA','001','','" & sql_txt(fecha_mon) & "','" & sql_txt(hora_mon) & "','" & sql_txt(rst94.Fields("telegram").Value.ToString) & "','Telegram')", ADODB.RecordTypeEnum.adSimpleRecord, ADODB.CommandTypeEnum.adCmdText)
                                        End If

                                    End If
                                End If
                            End If
                            rst94.Close()
                            rst94 = Nothing
                            If idioma = "English" Then

                                ' The enable history uses 001 as num_part and the particion name
                                ' read from rst93.
                                re_hist_dat(ListView1.FocusedItem.SubItems(2).Text, "001", "CTDH", "ENABLED ACCOUNT", CInt("9"), "ENABLED ACCOUNT", ListView1.FocusedItem.SubItems(3).Text,
                                            rst93.Fields("particion").Value.ToString, CDate(hora_mon), CDate(fecha_mon), "", "0", "0", "")
                            Else
                                re_hist_dat(ListView1.FocusedItem.SubItems(2).Text, "001", "CTDH", "CUENTA HABILITADA", CInt("9"), "CUENTA HABILITADA", ListView1.FocusedItem.SubItems(3).Text,
                                            rst93.Fields("particion").Value.ToString, CDate(hora_mon), CDate(fecha_mon), "", "0", "0", "")
                            End If
                        Else
                            ' Account not in particiones: the record is still removed and no
                            ' notices are sent. History gives the partition as NOT FOUND or NO
                            ' ENCONTRADO.
                            dbs.Execute("DELETE from deshabilitada where cuenta_mst = '" & sql_txt(ListView1.FocusedItem.SubItems(2).Text) & "'")

                            If idioma = "English" Then

                                re_hist_dat(ListView1.FocusedItem.SubItems(2).Text, "001", "CTDH", "ENABLED ACCOUNT", CInt("9"), "ENABLED ACCOUNT", ListView1.FocusedItem.SubItems(3).Text, "NOT FOUND", CDate(hora_mon), CDate(fecha_mon), "", "0", "0", "")
                            Else
                                re_hist_dat(ListView1.FocusedItem.SubItems(2).Text, "001", "CTDH", "CUENTA HABILITADA", CInt("9"), "CUENTA HABILITADA", ListView1.FocusedItem.SubItems(3).Text, "NO ENCONTRADO", CDate(hora_mon), CDate(fecha_mon), "", "0", "0", "")
                            End If


                        End If
                        ' Reset and refresh as in Button1. The focused item no longer exists once
                        ' actualiza_lv1 clears the list.
                        rst93.Filter = ""
                        actualiza_lv1()
                        TextBox1.Text = ""
                        TextBox1.Focus()
                    End If
                Else
                    If idioma = "English" Then
                        MsgBox("Select the Register to Remove", vbExclamation)
                    Else
                        MsgBox("Seleccione el Registro a Eliminar", vbExclamation)
                    End If

                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            rst93.Filter = ""
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_desh_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' A State above 0 means the recordset is open (0 is closed), so Close runs only on open
        ' recordsets. Both references are then dropped, and Load creates new ones when the form
        ' opens again.
        If rst80.State > 0 Then
            rst80.Close()
        End If
        rst80 = Nothing
        If rst93.State > 0 Then
            rst93.Close()
        End If
        rst93 = Nothing
    End Sub

    Private Sub frm_desh_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_desh()
        TextBox1.Text = ""
        ListView1.Items.Clear()
        ' Fresh recordsets on every load, because FormClosed sets both to Nothing.
        rst93 = New ADODB.Recordset
        rst80 = New ADODB.Recordset
        ' Both recordsets must be open before actualiza_lv1, which requeries rst80.
        rst93.Open("select * from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        rst80.Open("select * from deshabilitada", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        actualiza_lv1()
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Lets letters, digits and control keys such as Backspace through and discards every other
    ''' typed character. Pasted text does not pass through KeyPress and is handled only by
    ''' TextChanged.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As System.Object, e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        Else
            If Char.IsControl(e.KeyChar) Then
                e.Handled = False
            Else
                e.Handled = True
            End If
        End If
    End Sub

    Private Sub TextBox1_TextAlignChanged(sender As Object, e As System.EventArgs) Handles TextBox1.TextAlignChanged

    End Sub

    Private Sub TextBox1_TextChanged(sender As System.Object, e As System.EventArgs) Handles TextBox1.TextChanged
        ' On every change, typed or pasted, the whole text is replaced by what valida_textbox
        ' returns for it.
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    ''' <summary>
    ''' Exports the deshabilitada table to an .xls file the user picks.
    ''' </summary>
    Private Sub ExportarExcelToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles ExportarExcelToolStripMenuItem.Click
        Try
            If idioma = "English" Then
                SaveFileDialog1.Filter = "Exel File xls|*.xls"
                SaveFileDialog1.Title = "Save as"
            Else
                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                SaveFileDialog1.Title = "Guardar Como"
            End If
            ' A cancelled dialog clears FileName, which the dialog would otherwise keep from the
            ' last chosen name.
            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""

            If SaveFileDialog1.FileName <> "" Then
                ' Requery first so the export includes changes made since the last list refresh.
                ' reporte_excel receives the rst80 recordset and the chosen path.
                rst80.Requery()
                reporte_excel(rst80, SaveFileDialog1.FileName)
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If

            End If

        Catch ex As Exception
            ' Export failures are shown to the user.
            MsgBox(ex.Message)
            Err.Clear()

        End Try
    End Sub

End Class
