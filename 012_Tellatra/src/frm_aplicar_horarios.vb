' Lets the operator copy one setting, taken from whichever setup form is open, onto many account
' partitions at once. cargar_evento records the mode and fills ListView1 with one row per
' partition. In every mode except "bastones", nothing is written until Exit: the Exit handler asks
' for confirmation and runs the routine for that mode over the checked rows. Those routines build
' SQL against the shared connection dbs and usually log each change with hist_aud. In "bastones"
' mode, checking a row immediately reassigns the focused tag from frm_batones and closes the form.
Imports ADODB

Public Class frm_aplicar_horarios
    ''' <summary>
    ''' Recordset that cargar_evento fills ListView1 from. It stays open for the form's lifetime and
    ''' is released in FormClosed.
    ''' </summary>
    Dim rst_part As Recordset
    ''' <summary>
    ''' Mode string set by cargar_evento. The Exit handler and ItemCheck compare it against fixed
    ''' literals, so an unmatched value makes both do nothing.
    ''' </summary>
    Dim evento_local As String = ""

    ''' <summary>
    ''' Escapes a value for a single-quoted SQL literal by doubling each apostrophe, so "it's"
    ''' becomes "it''s". Every user or list value placed inside quotes in this form's SQL is passed
    ''' through here first. Booleans and formatted times are concatenated directly.
    ''' </summary>
    Private Shared Function texto_sql(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Exit applies the pending change and then closes. A write happens only when the list has
    ''' rows, at least one row is checked, the mode is one of the six handled below, and the
    ''' operator answers Yes.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.CheckedItems.Count > 0 Then
                Dim msg As String = ""
                ' Each branch shows a confirmation in the language from idioma and calls the
                ' matching bulk routine. "bastones" has no branch because that mode writes on
                ' ItemCheck instead.
                If evento_local = "horarios" Then
                    If idioma = "English" Then
                        msg = "The Schedules of the selected Accounts will be modified"
                    Else
                        msg = "Los Horarios de las Cuentas seleccionadas serán Modificados"
                    End If
                    If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        aplicar_horarios()
                    End If
                ElseIf evento_local = "inactividad" Then
                    If idioma = "English" Then
                        msg = "The Inactivity of the selected Accounts will be modified"
                    Else
                        msg = "La Inactividad de las Cuentas seleccionadas será Modificada"
                    End If
                    If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        inactividad()
                    End If
                ElseIf evento_local = "autotest" Then
                    If idioma = "English" Then
                        msg = "The Autotest of the selected Accounts will be modified"
                    Else
                        msg = "Los Autotest de las Cuentas seleccionadas serán Modificados"
                    End If
                    If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        auto_test()
                    End If
                ElseIf evento_local = "usuarios" Then
                    If idioma = "English" Then
                        msg = "The User of the selected Accounts will be modified"
                    Else
                        msg = "El Usuario de las Cuentas seleccionadas será Modificado"
                    End If
                    If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        usuarios()
                    End If
                ElseIf evento_local = "zonas" Then
                    If idioma = "English" Then
                        msg = "The Zone of the selected Accounts will be modified"
                    Else
                        msg = "La Zona de las Cuentas seleccionadas será Modificada"
                    End If
                    If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        zonas()
                    End If
                ElseIf evento_local = "emergentes" Then
                    If idioma = "English" Then
                        msg = "Emegent Number of the selected Accounts will be modified"
                    Else
                        msg = "El Numero Emergente de las Cuentas seleccionadas será Modificado"
                    End If
                    If MsgBox(msg, MsgBoxStyle.YesNo) = MsgBoxResult.Yes Then
                        emergentes()
                    End If
                End If
            End If
        End If
        ' Runs on every path, including No, no checked rows, or an error caught inside the
        ' routine, so Exit always dismisses the form.
        Me.Close()
    End Sub

    ''' <summary>
    ''' Copies the emergency-number row focused in frm_emergentes to each checked account. The
    ''' columns read from it are SubItems(1) numero, 2 nombre, 3 relacion, 4 prioridad and 5
    ''' observacion. Rows are matched by cuenta_mst and numero only; the partition is used only in
    ''' the audit entry. An exception ends the whole loop, and accounts already written keep their
    ''' changes.
    ''' </summary>
    Private Sub emergentes()
        Try
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                For i = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(i).Checked = True Then
                        Dim rst As New ADODB.Recordset
                        ' Existence probe only. Its result picks UPDATE or INSERT, and the
                        ' recordset itself is never edited.
                        rst.Open("select * from emergentes where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and numero = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(1).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        ' If the account already has this number, every field is overwritten.
                        ' Otherwise a new row is created, so running twice for one account gives
                        ' one row, not a duplicate.
                        If Not rst.EOF Then
                            dbs.Execute("update emergentes set numero = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(1).Text) & "', nombre = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(2).Text) &
                                        "', relacion = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(3).Text) & "', observacion = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(5).Text) &
                                        "' , prioridad = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(4).Text) & "' where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) &
                                        "' and numero = '" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(1).Text) & "'")
                        Else
                            ' The VALUES order must match the column list: prioridad takes
                            ' SubItems(4) and observacion takes SubItems(5), which is the reverse
                            ' of their screen order.
                            dbs.Execute("insert into emergentes (cuenta_mst,numero,nombre,relacion,prioridad,observacion ) VALUES ('" & texto_sql(ListView1.Items(i).Text) & "','" &
                                        texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(1).Text) & "','" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(2).Text) & "','" &
                                        texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(3).Text) & "','" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(4).Text) &
                                        "','" & texto_sql(frm_emergentes.ListView1.FocusedItem.SubItems(5).Text) & "')")
                        End If
                        ' Closed before the audit call so each loop iteration leaves no open
                        ' recordset behind.
                        rst.Close()
                        rst = Nothing
                        ' Logged for both update and insert. The last argument combines two labels
                        ' from Frmmon, and the fifth combines hora_mon with operador_trn.
                        If idioma = "English" Then
                            hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CONFIGURATION CHANGED", "EMERGENT NUMBER ADD / EDIT ", hora_mon & " - " & operador_trn & " -  Automatic Registration System",
                                 Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        Else
                            hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA NUMEROS EMERGENTES", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema",
                                 Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                        End If
                    End If

                Next
            End If
        Catch ex As Exception
            ' Shows the error and stops. Err.Clear resets the legacy VB error object in case later
            ' code reads it.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Upserts the user picked in frm_usr.ComboBox1 into each checked partition, keyed by
    ''' cuenta_mst, num_part and usr. Inserts also copy the account name and partition label from
    ''' the list row. The audit text says whether the user was modified or added.
    ''' </summary>
    Private Sub usuarios()
        Try
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                For i = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(i).Checked = True Then
                        Dim rst As New ADODB.Recordset
                        ' Existence probe only. The optimistic lock is never used because all
                        ' writes go through dbs.Execute.
                        rst.Open("select * from usuarios where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "' and usr = '" & texto_sql(frm_usr.ComboBox1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rst.EOF Then
                            ' Text boxes map to columns out of numeric order: TextBox3/TextBox5 go
                            ' to telefono1/telefono2, and TextBox4/TextBox6 go to titulo1/titulo2.
                            ' Keep the INSERT below in the same mapping.
                            dbs.Execute("Update usuarios set nombre = '" & texto_sql(frm_usr.TextBox1.Text) & "', direccion = '" & texto_sql(frm_usr.TextBox2.Text) &
                                        "', telefono1 = '" & texto_sql(frm_usr.TextBox3.Text) & "', telefono2 = '" & texto_sql(frm_usr.TextBox5.Text) &
                                        "', titulo1 = '" & texto_sql(frm_usr.TextBox4.Text) & "', titulo2 = '" & texto_sql(frm_usr.TextBox6.Text) &
                                        "', cargo = '" & texto_sql(frm_usr.TextBox7.Text) & "', clave = '" & texto_sql(frm_usr.TextBox8.Text) &
                                        "', nic = '" & texto_sql(frm_usr.TextBox9.Text) & "' where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "' and usr = '" & texto_sql(frm_usr.ComboBox1.Text) & "'")
                            If idioma = "English" Then
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CONFIGURATION CHANGE", "MODIFIED USER" & frm_usr.TextBox1.Text & " - " & frm_usr.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            Else
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CAMBIO CONFIGURACION", "MODIFICA USUARIO " & frm_usr.TextBox1.Text & " - " & frm_usr.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            End If
                        Else
                            ' nom_cuenta comes from SubItems(1) and particion from SubItems(3),
                            ' following the row layout built in cargar_evento.
                            dbs.Execute("insert into usuarios (cuenta_mst,usr,num_part,nom_cuenta,particion,nombre,direccion,telefono1,telefono2,titulo1,titulo2,cargo,clave,nic) values ('" & texto_sql(ListView1.Items(i).Text) & "','" &
                                         texto_sql(frm_usr.ComboBox1.Text) & "','" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "','" & texto_sql(ListView1.Items(i).SubItems(1).Text) & "','" & texto_sql(ListView1.Items(i).SubItems(3).Text) & "','" &
                                          texto_sql(frm_usr.TextBox1.Text) & "','" & texto_sql(frm_usr.TextBox2.Text) & "','" & texto_sql(frm_usr.TextBox3.Text) & "','" & texto_sql(frm_usr.TextBox5.Text) & "','" &
                                          texto_sql(frm_usr.TextBox4.Text) & "','" & texto_sql(frm_usr.TextBox6.Text) & "','" & texto_sql(frm_usr.TextBox7.Text) & "','" &
                                          texto_sql(frm_usr.TextBox8.Text) & "','" & texto_sql(frm_usr.TextBox9.Text) & "')")
                            If idioma = "English" Then
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CONFIGURATION CHANGE", "ADD USER" & frm_usr.TextBox1.Text & " - " & frm_usr.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System",
                                                          Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            Else
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CAMBIO CONFIGURACION", "AGREGA USUARIO " & frm_usr.TextBox1.Text & " - " & frm_usr.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            End If
                        End If
                        ' Reached on both branches, so the probe recordset is always closed before
                        ' the next row.
                        rst.Close()
                        rst = Nothing
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Upserts zone frm_zonas.ComboBox1 into each checked partition, keyed by cuenta_mst, num_part
    ''' and zona. The description, inactive flag and camera URL come from frm_zonas, and every write
    ''' is audited.
    ''' </summary>
    Private Sub zonas()
        Try
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                For i = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(i).Checked = True Then
                        Dim rst As New ADODB.Recordset
                        ' The probe only decides between UPDATE and INSERT. No fields are read
                        ' from it.
                        rst.Open("select * from zonas where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "' and zona = '" & texto_sql(frm_zonas.ComboBox1.Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rst.EOF Then
                            ' inactiva is stored as Boolean.ToString, the text "True" or "False",
                            ' so any reader of this column must compare against those strings.
                            dbs.Execute("update zonas set descripcion = '" & texto_sql(frm_zonas.TextBox1.Text) & "', inactiva = '" & frm_zonas.CheckBox1.Checked.ToString & "', url_cam = '" & texto_sql(frm_zonas.TextBox2.Text) & "' where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "' and zona = '" & texto_sql(frm_zonas.ComboBox1.Text) & "'")
                            If idioma = "English" Then
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CONFIGURATION CHANGE", "MODIFY ZONE " & frm_zonas.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            Else
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CAMBIO CONFIGURACION", "MODIFICA ZONA " & frm_zonas.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            End If
                        Else
                            ' Same key and values as the UPDATE, plus particion (SubItems(3)) and
                            ' nom_cuenta (SubItems(1)), which are set only when the row is
                            ' created.
                            dbs.Execute("insert into zonas (cuenta_mst,zona,num_part,particion,nom_cuenta,descripcion,inactiva,url_cam) values ('" & texto_sql(ListView1.Items(i).Text) & "','" & texto_sql(frm_zonas.ComboBox1.Text) & "','" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "','" & texto_sql(ListView1.Items(i).SubItems(3).Text) & "','" & texto_sql(ListView1.Items(i).SubItems(1).Text) & "','" & texto_sql(frm_zonas.TextBox1.Text) & "','" & frm_zonas.CheckBox1.Checked.ToString & "','" & texto_sql(frm_zonas.TextBox2.Text) & "')")
                            If idioma = "English" Then
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CONFIGURATION CHANGE", "ADD ZONE " & frm_zonas.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            Else
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CAMBIO CONFIGURACION", "AGREGA ZONA " & frm_zonas.ComboBox1.Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            End If
                        End If
                        rst.Close()
                        rst = Nothing
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Writes the inactivity value from frm_client.ComboBox5 and today's date into particiones for
    ''' each checked partition. No audit entry is made.
    ''' </summary>
    Private Sub inactividad()
        Try
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                For i = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(i).Checked = True Then
                        ' Val reads the leading number, so "0", an empty box or text such as
                        ' "none" gives 0 and the row is skipped. "24" passes and is stored as
                        ' typed.
                        If Val(frm_client.ComboBox5.Text) > 0 Then
                            ' fecha_inact is written as day/month/year text from the local clock.
                            ' The combo text is stored as is, not the number Val parsed.
                            dbs.Execute("update particiones set fecha_inact = '" & Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy") & "',inactividad = '" & texto_sql(frm_client.ComboBox5.Text) & "' where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "'")
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Delegates all schedule writing to frm_horarios.graba_horario, called once per checked
    ''' partition. The same picker values are passed each time, and only the account and partition
    ''' change.
    ''' </summary>
    Private Sub aplicar_horarios()
        Try
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                For i = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(i).Checked = True Then
                        ' 56 times formatted as "HH:mm:ss" are passed positionally: pickers 1 to
                        ' 42 in order, then 48, 49, 47 down to 43, then 55, 56, 54 down to 50.
                        ' Argument position, not picker number, decides what graba_horario
                        ' receives, so keep this order when adding pickers. The three CheckBox
                        ' controls themselves are passed, not their Checked values.
                        frm_horarios.graba_horario(Format(frm_horarios.DateTimePicker1.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker2.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker3.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker4.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker5.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker6.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker7.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker8.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker9.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker10.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker11.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker12.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker13.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker14.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker15.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker16.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker17.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker18.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker19.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker20.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker21.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker22.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker23.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker24.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker25.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker26.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker27.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker28.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker29.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker30.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker31.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker32.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker33.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker34.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker35.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker36.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker37.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker38.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker39.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker40.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker41.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker42.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker48.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker49.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker47.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker46.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker45.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker44.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker43.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker55.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker56.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker54.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker53.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker52.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker51.Value, "HH:mm:ss"), Format(frm_horarios.DateTimePicker50.Value, "HH:mm:ss"), frm_horarios.CheckBox3, frm_horarios.CheckBox1, frm_horarios.CheckBox2, ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text)
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Saves the auto-test settings from frm_client on each checked partition and keeps the
    ''' autotest table in step. An enabled test creates or refreshes that partition's autotest row,
    ''' and a disabled test deletes it. The shared recordset rst82 is used to find the existing row.
    ''' </summary>
    Private Sub auto_test()
        Try
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                Dim tem2 As Integer
                For i = 0 To ListView1.Items.Count - 1
                    If ListView1.Items(i).Checked = True Then
                        ' test and sincronico are Booleans concatenated into the SQL, so they are
                        ' stored as "True" or "False". intervalo is the picker's time of day as
                        ' "HH:mm:ss".
                        dbs.Execute("update particiones set test = '" & frm_client.CheckBox1.Checked & "', intervalo = '" & Format(frm_client.DateTimePicker1.Value, "HH:mm:ss") & "', sincronico = '" & frm_client.CheckBox2.Checked & "' where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "'")
                        ' Requery first so rst82 sees rows inserted for earlier partitions in this
                        ' loop or changed elsewhere since it was opened.
                        rst82.Requery()
                        ' The filter narrows rst82 to this account and partition. It must be
                        ' cleared afterward because other code shares rst82.
                        rst82.Filter = "cuenta_mst   = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "'"
                        ' tem2 is convert_hora's result for the interval plus 2. It depends only
                        ' on the picker, so every checked row gets the same value.
                        tem2 = convert_hora(Format(frm_client.DateTimePicker1.Value, "HH:mm:ss")) + 2
                        ' Four cases: row present and test off deletes; present and on updates;
                        ' absent and on inserts; absent and off does nothing.
                        If Not rst82.EOF Then
                            If frm_client.CheckBox1.Checked = False Then
                                ' Deletes only the current record, the first one under the filter,
                                ' through rst82 rather than SQL.
                                rst82.Delete()
                            Else
                                ' Restarts the cycle: hor_ini becomes the current local time,
                                ' temp1 resets to '0', temp2 takes tem2, and fecha takes
                                ' fecha_mon.
                                dbs.Execute("Update autotest SET hor_ini = '" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "', intervalo = '" & Format(frm_client.DateTimePicker1.Value, "HH:mm:ss") & "',nom_cuenta = '" & texto_sql(ListView1.Items(i).SubItems(1).Text) & "', particion = '" & texto_sql(ListView1.Items(i).SubItems(3).Text) & "',temp1 = '0',temp2 = '" & tem2 & "',sincronico = '" & frm_client.CheckBox2.Checked & "',fecha = '" & texto_sql(fecha_mon) & "' where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "'")
                            End If
                        Else
                            If frm_client.CheckBox1.Checked = True Then
                                ' Same values as the UPDATE, plus the key columns num_part and
                                ' cuenta_mst.
                                dbs.Execute("insert into autotest (hor_ini,intervalo,temp1,temp2,nom_cuenta,particion,num_part,cuenta_mst,sincronico,fecha) VALUES ('" & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & "','" & Format(frm_client.DateTimePicker1.Value, "HH:mm:ss") & "','0','" & tem2 & "','" & texto_sql(ListView1.Items(i).SubItems(1).Text) & "','" & texto_sql(ListView1.Items(i).SubItems(3).Text) & "','" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "','" & texto_sql(ListView1.Items(i).Text) & "','" & frm_client.CheckBox2.Checked & "','" & texto_sql(fecha_mon) & "')")
                            End If
                        End If
                        ' Cleared after each row so the next Requery and Filter start from the
                        ' full set.
                        rst82.Filter = ""
                    End If
                Next
            End If
        Catch ex As Exception
            ' Also cleared on error, so an exception does not leave rst82 filtered for other code.
            rst82.Filter = ""
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Closes rst_part only when it exists and is open. Calling Close on an unopened recordset
    ''' would raise an error.
    ''' </summary>
    Private Sub frm_aplicar_horarios_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If rst_part IsNot Nothing AndAlso rst_part.State = ObjectStateEnum.adStateOpen Then
            rst_part.Close()
        End If
        rst_part = Nothing
    End Sub

    ''' <summary>
    ''' Must run before the form is shown. It sets the mode that the Exit handler and ItemCheck
    ''' switch on, and it loads one row per partition. Any error is shown in a message, and the
    ''' list can be left partly filled.
    ''' </summary>
    Friend Sub cargar_evento(ByVal evento As String)
        Try
            ' Stored first because the title branches and the later handlers all read
            ' evento_local. evento and evento_local are equal from here on.
            evento_local = evento
            ' Only the English path relabels the menu items. Otherwise the designer text is kept.
            If idioma = "English" Then
                MarcarTodoToolStripMenuItem.Text = "Mark All"
                DesmarcarTodoToolStripMenuItem.Text = "Unmark All"
                SalirToolStripMenuItem.Text = "Exit"
                If evento = "horarios" Then
                    Me.Text = "Apply Schedules"
                ElseIf evento_local = "inactividad" Then
                    Me.Text = "Apply Inactivity"
                ElseIf evento_local = "autotest" Then
                    Me.Text = "Apply Auto Test"
                ElseIf evento_local = "usuarios" Then
                    Me.Text = "Apply Users"
                ElseIf evento_local = "zonas" Then
                    Me.Text = "Apply Zones"
                ElseIf evento_local = "bastones" Then
                    ' The title shows SubItems(1) and 2 of the row focused in frm_batones, so that
                    ' list must have a focused item when this mode is loaded.
                    Me.Text = "Apply Stick: " & frm_batones.ListView1.FocusedItem.SubItems(1).Text & " - " & frm_batones.ListView1.FocusedItem.SubItems(2).Text
                End If

            Else
                If evento = "horarios" Then
                    Me.Text = "Aplicar para Horarios"
                ElseIf evento_local = "inactividad" Then
                    Me.Text = "Aplicar para Inactividad"
                ElseIf evento_local = "autotest" Then
                    Me.Text = "Aplicar para Autotest"
                ElseIf evento_local = "usuarios" Then
                    Me.Text = "Aplicar para Usuarios"
                ElseIf evento_local = "zonas" Then
                    Me.Text = "Aplicar para Zonas"
                ElseIf evento_local = "bastones" Then
                    Me.Text = "Aplicar para Bastones: " & frm_batones.ListView1.FocusedItem.SubItems(1).Text & " - " & frm_batones.ListView1.FocusedItem.SubItems(2).Text
                End If

            End If
            ' Clearing first means calling cargar_evento again does not duplicate rows. All check
            ' marks are lost.
            ListView1.Items.Clear()
            rst_part = New Recordset
            ' rst_part stays open while the form is open and is closed in FormClosed.
            rst_part.Open("select num_part, particion, cuenta_mst, nom_cuenta from particiones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While Not rst_part.EOF
                ' Row layout relied on by every handler: Text is cuenta_mst, SubItems(1)
                ' nom_cuenta, SubItems(2) num_part, SubItems(3) particion.
                With ListView1.Items.Add(rst_part.Fields("cuenta_mst").Value.ToString)
                    ' The number given to Add only becomes the sub-item's initial text and is
                    ' replaced at once. The index is set by the order of the Add calls, because
                    ' the item text occupies index 0.
                    .SubItems.Add(1).Text = rst_part.Fields("nom_cuenta").Value.ToString
                    .SubItems.Add(2).Text = rst_part.Fields("num_part").Value.ToString
                    .SubItems.Add(3).Text = rst_part.Fields("particion").Value.ToString
                End With
                rst_part.MoveNext()
            Loop
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_aplicar_horarios_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Checks every row. Rows already checked are skipped, so only rows that actually change raise
    ''' ItemCheck, which in "bastones" mode writes to the database.
    ''' </summary>
    Private Sub MarcarTodoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MarcarTodoToolStripMenuItem.Click
        If ListView1.Items.Count > 0 Then
            Dim i As Integer
            For i = 0 To ListView1.Items.Count - 1
                If ListView1.Items(i).Checked = False Then
                    ListView1.Items(i).Checked = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Unchecks every checked row. In "bastones" mode each change raises ItemCheck, and that
    ''' handler clears the focused tag from every listed partition.
    ''' </summary>
    Private Sub DesmarcarTodoToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DesmarcarTodoToolStripMenuItem.Click
        If ListView1.Items.Count > 0 Then
            Dim i As Integer
            For i = 0 To ListView1.Items.Count - 1
                If ListView1.Items(i).Checked = True Then
                    ListView1.Items(i).Checked = False
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' In "bastones" mode this writes immediately. ItemCheck fires before the check state changes,
    ''' so Checked still holds the old value here.
    ''' </summary>
    Private Sub ListView1_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles ListView1.ItemCheck
        Try
            If evento_local = "bastones" Then
                If ListView1.Items.Count > 0 Then
                    Dim i As Integer
                    Dim rst As Recordset
                    ' First pass over all rows, checked or not: any partition holding the focused
                    ' tag has cuenta_mst and num_part blanked, and an audit entry is written.
                    For i = 0 To ListView1.Items.Count - 1
                        rst = New Recordset
                        ' tag is frm_batones' focused SubItems(1). A matching row means this
                        ' partition currently owns the tag.
                        rst.Open("select * from tag_gprs where cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "' and tag = '" & texto_sql(frm_batones.ListView1.FocusedItem.SubItems(1).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If Not rst.EOF Then
                            ' Detaches the tag by blanking its owner columns rather than deleting
                            ' the tag_gprs row.
                            dbs.Execute("update tag_gprs set cuenta_mst = '',num_part = '' where tag = '" & texto_sql(frm_batones.ListView1.FocusedItem.SubItems(1).Text) & "' and cuenta_mst = '" & texto_sql(ListView1.Items(i).Text) & "' and num_part = '" & texto_sql(ListView1.Items(i).SubItems(2).Text) & "'")
                            If idioma = "English" Then
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CONFIGURATION CHANGE", "MODIFI STICK " & frm_batones.ListView1.FocusedItem.SubItems(1).Text, hora_mon & " - " & operador_trn & " -  Automatic Registration System",
                                                          Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            Else
                                hist_aud(ListView1.Items(i).Text, ListView1.Items(i).SubItems(2).Text, "CAMBIO CONFIGURACION", "MODIFICA BASTON " & frm_batones.ListView1.FocusedItem.SubItems(1).Text, hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema",
                                         Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                            End If
                        End If
                        rst.Close()
                        rst = Nothing
                    Next
                    ' False here means the row is being checked. After the clearing pass the tag
                    ' goes to this row's partition. When a row is being unchecked, only the
                    ' clearing runs and the form stays open.
                    If ListView1.Items(e.Index).Checked = False Then
                        rst = New Recordset
                        rst.Open("select * from tag_gprs where cuenta_mst = '" & texto_sql(ListView1.Items(e.Index).Text) & "' and num_part = '" & texto_sql(ListView1.Items(e.Index).SubItems(2).Text) & "' and tag = '" & texto_sql(frm_batones.ListView1.FocusedItem.SubItems(1).Text) & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                        If rst.EOF Then
                            ' Filtered by tag alone, so every tag_gprs row with that tag moves to
                            ' this account and partition. It runs only when the probe finds no row
                            ' already assigned.
                            dbs.Execute("update tag_gprs set cuenta_mst = '" & texto_sql(ListView1.Items(e.Index).Text) & "',num_part = '" & texto_sql(ListView1.Items(e.Index).SubItems(2).Text) & "' where tag = '" & texto_sql(frm_batones.ListView1.FocusedItem.SubItems(1).Text) & "'")
                        End If
                        rst.Close()
                        rst = Nothing
                        ' Refreshes frm_batones so it shows the new owner before this form closes.
                        ' Closing means only one partition can be picked per opening.
                        frm_batones.actualiza_lv1()
                        Me.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

End Class
