' Loads one client account into the form and lets the user view, start or delete its partitions,
' using ADODB recordsets on the shared connection dbs. On load the controls are cleared, the
' lookup lists are filled (cities from the ciudad table, table names from rst19, fixed number
' ranges for station and inactivity), and the client row matching the account in Label1 fills the
' header fields. Choosing a partition in ComboBox3 requeries and filters rst91, which is opened
' during load, to show that partition's settings or to offer a blank one. Deleting a partition
' removes its rows from seven tables before an audit entry is written, and KeyPress handlers limit
' what the text boxes accept.
Imports ADODB
Imports System.Data.SqlClient

Partial Public Class frm_client
    Inherits System.Windows.Forms.Form

    Private Sub frm_client_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' This call sits before the Try, so an exception from it is not caught by this handler.
        lengua.lgj_frm_client()
        Try
            ComboBox1.Items.Clear()
            ComboBox3.Items.Clear()
            ComboBox4.Items.Clear()
            ComboBox5.Items.Clear()
            ComboBox2.Items.Clear()

            ' Each list gets a blank first entry, so an empty choice is always available.
            ComboBox1.Items.Add("")
            ComboBox3.Items.Add("")
            ComboBox4.Items.Add("")
            ComboBox2.Items.Add("")
            ComboBox5.Items.Add("")

            RadioButton1.Checked = False
            RadioButton2.Checked = False

            TextBox9.Text = ""

            Label18.Text = ""
            Label19.Text = ""
            Label20.Text = ""
            Label21.Text = ""
            Label22.Text = ""
            Label23.Text = ""
            Label24.Text = ""
            Label25.Text = ""
            Label26.Text = ""

            TextBox1.Text = ""
            TextBox2.Text = ""
            TextBox4.Text = ""
            TextBox3.Text = ""

            TextBox5.Text = ""
            TextBox6.Text = ""
            TextBox7.Text = ""
            TextBox8.Text = ""
            TextBox10.Text = ""
            TextBox11.Text = ""

            ' The station list holds "0" through "9999", 10,000 entries after the blank, and the
            ' value loaded further down is shaped to match one of them.
            For i = 0 To 9999
                ComboBox2.Items.Add(CStr(i))
            Next

            For i = 1 To 9
                ComboBox5.Items.Add(CStr(i))
            Next

            CheckBox1.Checked = False
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            CheckBox4.Checked = False

            ' Every later lookup, filter, delete parameter and audit entry reads the account from
            ' Label1, not from cuenta_tmp.
            Label1.Text = cuenta_tmp
            ' Parsing "00:00:00" gives midnight, so the interval picker starts at zero time.
            DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), vbLongTime)
            ' Converting to UTC and back yields the current local time, so the monitoring start
            ' defaults to today as day/month/year until a stored date replaces it.
            DateTimePicker2.Text = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")


            ' rst91 has to be open before a partition is chosen, because the selection handler
            ' requeries and filters it rather than opening it.
            rst82 = New Recordset

            rst91 = New Recordset
            Try
                rst82.Open("select * from autotest", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                rst91.Open("select * from particiones", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' rst9 is only refreshed here, not opened; if this or either Open fails, the rest
                ' of this block is skipped and the error is dropped.
                rst9.Requery()

            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                rst81 = New Recordset
                rst81.Open("select * from ciudad", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Do While Not rst81.EOF
                    ' Null and empty city names are skipped, so the blank added above is the only
                    ' empty entry.
                    If Not IsDBNull(rst81.Fields("nombre").Value) Then
                        If rst81.Fields("nombre").Value.ToString <> "" Then
                            ComboBox1.Items.Add(rst81.Fields("nombre").Value.ToString())
                        End If

                    End If
                    rst81.MoveNext()
                Loop
            Catch ex As Exception
                Err.Clear()
            End Try


            Try
                ' rst19 is requeried rather than opened, and each row's tabla value becomes a
                ' choice in ComboBox4.
                rst19.Requery()
                Do While Not rst19.EOF
                    ComboBox4.Items.Add(rst19.Fields("tabla").Value.ToString())
                    rst19.MoveNext()
                Loop
            Catch ex As Exception
                Err.Clear()
            End Try

            Try
                rst69 = New Recordset
                rst69.Open("select * from cliente", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                ' Find starts at the first row after Open and stops on the first row whose cuenta
                ' equals the quoted account text; with no match EOF is true and the cleared fields
                ' stay empty.
                rst69.Find("cuenta = '" + Label1.Text + "'", 0, SearchDirectionEnum.adSearchForward)

                If Not rst69.EOF Then

                    If Not IsDBNull(rst69.Fields("nombre").Value) Then
                        TextBox1.Text = rst69.Fields("nombre").Value.ToString()
                    End If

                    If Not IsDBNull(rst69.Fields("direccion").Value) Then
                        TextBox2.Text = rst69.Fields("direccion").Value.ToString()
                    End If

                    If Not IsDBNull(rst69.Fields("ciudad").Value) Then
                        ComboBox1.Text = rst69.Fields("ciudad").Value.ToString()
                    End If

                    If Not IsDBNull(rst69.Fields("nota").Value) Then
                        TextBox3.Text = rst69.Fields("nota").Value.ToString()
                    End If

                    If Not IsDBNull(rst69.Fields("estacion").Value) Then
                        ' Val drops leading zeros, so a stored "0025" becomes 25 and shows as
                        ' "25", which matches an entry in the station list.
                        ComboBox2.Text = Val(rst69.Fields("estacion").Value.ToString())
                    End If

                    If Not IsDBNull(rst69.Fields("clave_gen").Value) Then
                        TextBox8.Text = rst69.Fields("clave_gen").Value.ToString()
                    End If

                    If Not IsDBNull(rst69.Fields("maps_google").Value) Then
                        TextBox10.Text = rst69.Fields("maps_google").Value.ToString()
                    End If

                    ' Each of these fields has its own handler, so a missing column or a value
                    ' that won't convert to Boolean skips only that field.
                    Try
                        If Not IsDBNull(rst69.Fields("ruc").Value) Then
                            RadioButton1.Checked = rst69.Fields("ruc").Value
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst69.Fields("cid").Value) Then
                            RadioButton2.Checked = rst69.Fields("cid").Value
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst69.Fields("num_id").Value) Then
                            TextBox9.Text = rst69.Fields("num_id").Value.ToString()
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst69.Fields("cent_cost").Value) Then
                            TextBox11.Text = rst69.Fields("cent_cost").Value.ToString()
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst69.Fields("ini_monitoreo").Value) Then
                            ' The stored value is parsed as a date and shown as a short date,
                            ' replacing the default set earlier.
                            DateTimePicker2.Text = FormatDateTime(Date.Parse(rst69.Fields("ini_monitoreo").Value.ToString()), DateFormat.ShortDate)
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try
                End If
            Catch ex As Exception
                Err.Clear()
            End Try
            ' item_part runs whether or not a client row was found; it is also called again after
            ' a partition is deleted.
            item_part()

        Catch ex As Exception
            ' Only errors outside the inner handlers reach here; any of the four recordsets
            ' reporting an open state (State > 0) is closed before the message is shown.
            If rst69.State > 0 Then rst69.Close()
            If rst81.State > 0 Then rst81.Close()
            If rst82.State > 0 Then rst82.Close()
            If rst91.State > 0 Then rst91.Close()
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub ComboBox4_Leave(sender As Object, e As EventArgs) Handles ComboBox4.Leave
        tabla_call()
    End Sub

    Private Sub FotosToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles FotosToolStripMenuItem.Click
        frm_img1.TopLevel = True
        frm_img1.ShowDialog()

    End Sub

    ''' <summary>
    ''' The statement must have two ? placeholders with the account first and the partition second,
    ''' since ADO binds the appended parameters by position. The values are read from Label1 and
    ''' ComboBox3 at each call.
    ''' </summary>
    Private Sub borra_part_sql(sql As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter("cuenta_mst", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Label1.Text))
        cmd.Parameters.Append(cmd.CreateParameter("num_part", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, ComboBox3.Text))
        cmd.Execute()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Try
            ' Without a partition the deletes would run with an empty num_part, so the handler
            ' stops here.
            If ComboBox3.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter the Partition to Delete")
                Else
                    MsgBox("Ingrese la partición a Eliminar")
                End If
                Exit Sub
            End If

            If idioma = "English" Then
                borra = MsgBox("You Want Delete Partition", vbYesNo, "Delete Partition")
            Else
                borra = MsgBox("Desea Eliminar la Partición", vbYesNo, "Borrar Partición")
            End If

            ' 6 is the Yes answer; any other answer leaves the data untouched.
            If borra = 6 Then
                ' All deletes share one handler. If one fails, the ones after it are skipped, the
                ' earlier ones stay done, and the error goes on to the message below.
                Try
                    borra_part_sql("delete from usuarios where cuenta_mst = ? and num_part = ?")
                    borra_part_sql("delete from zonas  where cuenta_mst = ? and num_part = ?")
                    borra_part_sql("delete from horario where cuenta_mst = ? and num_part = ?")
                    borra_part_sql("delete from particiones where cuenta_mst = ? and  num_part = ?")

                    borra_part_sql("delete from autotest where  cuenta_mst = ? and num_part = ?")
                    borra_part_sql("delete from apertura where  cuenta_mst = ? and num_part = ?")
                    borra_part_sql("delete from cierre where  cuenta_mst = ? and num_part = ?")

                Catch ex As Exception
                    Throw
                End Try

                ' The audit entry is written once the deletes succeeded.
                If idioma = "English" Then
                    ' The audit entry records the account, partition, action labels, time and
                    ' operator text, and two labels read from Frmmon.
                    hist_aud(Label1.Text, ComboBox3.Text, "CONFIGURATION CHANGE", "DELETE PARTITION", hora_mon + " - " + operador_trn + " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(Label1.Text, ComboBox3.Text, "CAMBIO CONFIGURACION", "ELIMINA PARTICION", hora_mon + " - " + operador_trn + " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
                item_part()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Focus is sent back to the partition list, so the partition name can't be typed before a
    ''' partition is chosen.
    ''' </summary>
    Private Sub TextBox4_GotFocus(sender As Object, e As EventArgs) Handles TextBox4.GotFocus
        If ComboBox3.Text = "" Then
            ComboBox3.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Letters and digits pass and lowercase letters are turned to upper case, so the partition
    ''' name is always entered in capitals.
    ''' </summary>
    Private Sub TextBox4_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox4.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
            If Char.IsLower(e.KeyChar) Then
                e.KeyChar = UCase(e.KeyChar)
            End If
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            ' e.Handled is False on entry, so this test is True only when the key is an apostrophe
            ' (Chr(39)), and the next only for a double quote (Chr(34)); both are blocked. A "-"
            ' fails both tests and ends with Handled False, so it is accepted.
            If (e.Handled = Not (e.KeyChar = Chr(39))) Then
                e.Handled = True
            ElseIf (e.Handled = Not (e.KeyChar = Chr(34))) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    Private Sub ComboBox3_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox3.SelectedIndexChanged
        Try
            ' These two are cleared first so a partition whose sincronico or llamada is null
            ' doesn't keep the previous partition's tick.
            CheckBox2.Checked = False
            CheckBox3.Checked = False
            If ComboBox3.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Choose the Partition Number")
                Else
                    MsgBox("Elija el Número de Partición")
                End If
            Else
                ' Requery picks up rows written since load, then the filter keeps only rows whose
                ' account and partition match the quoted control texts.
                rst91.Requery()
                rst91.Filter = "cuenta_mst = '" + Label1.Text + "' and num_part = '" + ComboBox3.Text + "'"

                If Not rst91.EOF Then
                    ComboBox4.Enabled = True
                    ComboBox5.Enabled = True

                    ' A null here shows as empty text, because DBNull converts to an empty string.
                    TextBox4.Text = rst91.Fields("particion").Value.ToString()
                    If Not IsDBNull(rst91.Fields("tabla").Value) Then
                        If rst91.Fields("tabla").Value.ToString() <> "" Then
                            ComboBox4.Text = rst91.Fields("tabla").Value.ToString()
                            ' tabla_call runs for a stored table just as it does when the user
                            ' leaves ComboBox4.
                            tabla_call()
                        Else
                            ComboBox4.Text = ""
                        End If
                    Else
                        ComboBox4.Text = ""
                    End If

                    TextBox5.Text = rst91.Fields("telefono1").Value.ToString()
                    TextBox6.Text = rst91.Fields("telefono2").Value.ToString()
                    TextBox7.Text = rst91.Fields("telefono3").Value.ToString()
                    ' The text is converted to Boolean with no handler of its own, so a failed
                    ' conversion goes to the outer handler and the fields after it are not loaded.
                    CheckBox1.Checked = rst91.Fields("test").Value.ToString()

                    Try
                        If Not IsDBNull(rst91.Fields("inactividad").Value) Then
                            ComboBox5.Text = rst91.Fields("inactividad").Value.ToString()
                        Else
                            ComboBox5.Text = ""
                        End If

                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst91.Fields("sincronico").Value) Then
                            CheckBox2.Checked = rst91.Fields("sincronico").Value.ToString()
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst91.Fields("llamada").Value) Then
                            CheckBox3.Checked = rst91.Fields("llamada").Value
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    Try
                        If Not IsDBNull(rst91.Fields("ctr_apertura").Value) Then
                            If rst91.Fields("ctr_apertura").Value.ToString() <> "" Then
                                CheckBox4.Checked = rst91.Fields("ctr_apertura").Value
                            End If
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try


                    Try
                        ' A stored interval the picker can't accept is dropped by the catch,
                        ' leaving the previous value.
                        DateTimePicker1.Text = rst91.Fields("intervalo").Value.ToString()
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                Else
                    If idioma = "English" Then
                        ' On Yes the fields are cleared and enabled so a new partition can be
                        ' entered under the chosen number; on No focus returns to the partition
                        ' list.
                        borra = MsgBox("There is not Create a New Partition", vbYesNo, "Create Partition")
                    Else
                        borra = MsgBox("No Existe la Partición Crear una Nueva", vbYesNo, "Crear Partición")
                    End If

                    If borra = 6 Then
                        TextBox4.Text = ""
                        ComboBox4.Enabled = True
                        ComboBox5.Enabled = True
                        ComboBox4.Text = ""
                        ComboBox5.Text = ""
                        TextBox5.Text = ""
                        TextBox6.Text = ""
                        TextBox7.Text = ""
                        DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), vbLongTime)
                        CheckBox1.Checked = False
                        CheckBox2.Checked = False
                        CheckBox3.Checked = False
                        CheckBox4.Checked = False

                    Else
                        ComboBox3.Focus()
                    End If
                End If
            End If
            ' The filter is cleared on both the normal and the error path, so the next selection
            ' starts from the full recordset.
            rst91.Filter = ""
        Catch ex As Exception
            rst91.Filter = ""
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Same rule as the partition name box, but letters keep their case.
    ''' </summary>
    Private Sub TextBox1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = Not (e.KeyChar = Chr(39))) Then
                e.Handled = True
            ElseIf (e.Handled = Not (e.KeyChar = Chr(34))) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Only digits, control keys, separators and punctuation other than quotes pass, so letters
    ''' can't be typed into the phone number.
    ''' </summary>
    Private Sub TextBox5_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TextBox5.KeyPress
        If Char.IsDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If (e.Handled = Not (e.KeyChar = Chr(39))) Then
                e.Handled = True
            ElseIf (e.Handled = Not (e.KeyChar = Chr(34))) Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            e.Handled = True
        End If
    End Sub

End Class
