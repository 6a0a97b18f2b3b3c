' Edits one customer account, keyed by the text in Label1, and that account's numbered partitions.
' Partition rows come from the shared recordset rst91. It is requeried and filtered by account to
' fill the partition combo, and by account plus partition number to decide between UPDATE and
' INSERT on save. Every write goes through comando_sql with positional parameters. After a
' partition save the form reruns inactividad, auto_test and update_dat, reloads the combo and adds
' a horario row if none exists. Saving the customer updates the cliente row, refreshes the open
' client list and closes the form, whose closing handlers release the recordsets.
Imports ADODB

Partial Public Class frm_client
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Partition recordset that must already be open when item_part or Button4_Click run, since
    ''' both call Requery first. Its Filter is set per use and reset to empty on every exit path of
    ''' those methods, so later loops see unfiltered rows.
    ''' </summary>
    Private rst91 As Recordset
    ''' <summary>
    ''' Holds the partition combo text across Items.Clear, so the number the user typed or picked is
    ''' put back after the list is rebuilt.
    ''' </summary>
    Private borra As String

    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBox3 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox2 As System.Windows.Forms.ComboBox

    ''' <summary>
    ''' Builds a text command on the shared connection dbs with one adVarWChar input parameter per
    ''' value, appended in order, so values must be listed in the same order as the ? placeholders.
    ''' Callers either Execute it or pass it to Recordset.Open. Booleans arrive as CStr results such
    ''' as "True".
    ''' </summary>
    Private Function comando_sql(ByVal sql As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = CommandTypeEnum.adCmdText
        For Each valor As String In valores
            ' Size is the string length with a floor of 1, since a zero size on a variable-length
            ' parameter makes Append fail. For example, "abc" gets size 3 and "" gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(Len(valor), 1), valor))
        Next
        Return cmd
    End Function

    ''' <summary>
    ''' Clears the partition detail fields and rebuilds ComboBox3 with the num_part of every
    ''' partition row of the current account. It keeps the combo's text, so the selection handler
    ''' can reload details afterwards.
    ''' </summary>
    Private Sub item_part()
        Try
            borra = ComboBox3.Text
            ComboBox3.Items.Clear()

            TextBox4.Text = ""

            ComboBox4.Text = ""

            TextBox5.Text = ""

            TextBox6.Text = ""

            TextBox7.Text = ""
            ComboBox5.Text = ""

            CheckBox1.Checked = False
            CheckBox4.Checked = False
            ' Requery first so rows just inserted by Button4_Click appear in the list.
            rst91.Requery()
            rst91.Filter = "cuenta_mst = '" & Label1.Text & "'"
            Do While rst91.EOF = False
                ComboBox3.Items.Add(rst91.Fields("num_part").Value.ToString)
                rst91.MoveNext()
            Loop
            rst91.Filter = ""
            ComboBox3.Text = borra
        Catch ex As Exception
            ' Reset here too, because the filter may still be set when an error occurs inside the
            ' loop.
            rst91.Filter = ""
            MsgBox(ex.Message())
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Autotest cannot be enabled without a chosen partition. Unchecking it resets the interval to
    ''' midnight, which Button4_Click treats as "no interval", and clears synchro, matching the save
    ''' rule that synchro needs autotest.
    ''' </summary>
    Private Sub CheckBox1_Click1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click
        If CheckBox1.Checked = True And ComboBox3.Text = "" Then
            If idioma = "English" Then
                MsgBox("Choose or Create a Partition", MsgBoxStyle.Exclamation)
            Else
                MsgBox("Elija o Cree una Partición", MsgBoxStyle.Exclamation)
            End If
            DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime)
            CheckBox1.Checked = False
            Exit Sub
        End If
        If CheckBox1.Checked = False Then
            If DateTimePicker1.Text <> FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime) Then
                DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime)
            End If
            CheckBox2.Checked = False
        End If
    End Sub
    ''' <summary>
    ''' Lets through only digits and control characters such as Backspace; any other key is
    ''' swallowed.
    ''' </summary>
    Private Sub ComboBox3_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles ComboBox3.KeyPress

        If Char.IsDigit(e.KeyChar) = True Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) = True Then
            e.Handled = False
        Else
            e.Handled = True
        End If

    End Sub
    ''' <summary>
    ''' A number shorter than 3 characters keeps focus in the combo, so "7" shows the message.
    ''' Otherwise it calls the selection handler, so a typed number loads like a picked one.
    ''' </summary>
    Private Sub ComboBox3_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles ComboBox3.Leave
        If Len(ComboBox3.Text) < 3 Then
            If idioma = "English" Then
                MsgBox("Enter 3 Digit Partition", MsgBoxStyle.Exclamation)
            Else
                MsgBox("Ingrese 3 Dígitos para Partición", MsgBoxStyle.Exclamation)
            End If
            ComboBox3.Focus()
        Else
            Call ComboBox3_SelectedIndexChanged(ComboBox3, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Empties the combo, then closes each of the four recordsets only if its State is not closed
    ''' (0). Errors are swallowed so the form still closes.
    ''' </summary>
    Private Sub frm_client_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Try
            ComboBox3.Text = ""
            If rst69.State > 0 Then rst69.Close()
            If rst91.State > 0 Then rst91.Close()
            If rst82.State > 0 Then rst82.Close()
            If rst81.State > 0 Then rst81.Close()
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    Private Sub frm_client_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' F2 runs the same partition save as Button4.
        If e.KeyCode = Keys.F2 Then Call Button4_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Validates in order and stops at the first missing item, saving nothing. Otherwise it upserts
    ''' the partition row for Label1 plus ComboBox3, writes an audit entry in the current language,
    ''' then refreshes dependent data and the form.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Try
            If ComboBox3.Text = "" Then
                If idioma = "English" Then MsgBox("Enter The Partition Number") Else MsgBox("Ingrese el nùmero de Particiòn")
            ElseIf TextBox4.Text = "" Then
                    If idioma = "English" Then MsgBox("Enter the Name of the Partition") Else MsgBox("Ingrese el Nombre de la Particiòn")
            ElseIf ComboBox4.Text = "" Then
                    If idioma = "English" Then MsgBox("Enter the Table Number") Else MsgBox("Ingrese el Nùmero de Tabla")
            ElseIf TextBox4.Text = "" Then
                        If idioma = "English" Then MsgBox("Enter the Name of the Partition") Else MsgBox("Ingrese el Nombre de la Particiòn")
            ElseIf CheckBox1.Checked = True And DateTimePicker1.Text = FormatDateTime(Date.Parse("00:00:00"), DateFormat.LongTime) Then
                If idioma = "English" Then
                    MsgBox("Enter the Interval Test")
                Else
                    MsgBox("Ingrese el Intervalo del Test")
                End If
            ElseIf CheckBox2.Checked = True And CheckBox1.Checked = False Then
                If idioma = "English" Then
                    MsgBox("To Enable Synchro Must Enable Autotest")
                Else
                    MsgBox("Para Habilitar Sincrónico debe habilitar Autotest")
                End If
            Else
                ' Requery so the existence check reads the current table, not a stale snapshot.
                rst91.Requery()
                rst91.Filter = "cuenta_mst = '" & Label1.Text & "' and num_part = '" & ComboBox3.Text & "'"
                If rst91.EOF = False Then
                    ' Existing row: values follow the placeholder order, with the interval as
                    ' HH:mm:ss (for example 01:30:00) and check boxes as "True"/"False".
                    comando_sql("UPDATE particiones Set particion = ?, tabla = ?, nom_cuenta = ?, test = ?, intervalo = ?, telefono1 = ?, telefono2 = ?, sincronico = ?, telefono3 = ?,inactividad = ?, llamada = ?, ctr_apertura = ? WHERE cuenta_mst = ? and num_part = ?", TextBox4.Text, ComboBox4.Text, TextBox1.Text, CStr(CheckBox1.Checked), Format(DateTimePicker1.Value, "HH:mm:ss"), TextBox5.Text, TextBox6.Text, CStr(CheckBox2.Checked), TextBox7.Text, ComboBox5.Text, CStr(CheckBox3.Checked), CStr(CheckBox4.Checked), Label1.Text, ComboBox3.Text).Execute()
                    If idioma = "English" Then
                        hist_aud(Label1.Text, ComboBox3.Text, "CONFIGURATION CHANGE", "CHANGE DATA PARTITION", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(Label1.Text, ComboBox3.Text, "CAMBIO CONFIGURACION", "CAMBIO DATOS PARTICION", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If
                ElseIf rst91.EOF = True Then
                    ' The column order here differs from the UPDATE: llamada comes before
                    ' sincronico. The values follow that order, so CheckBox3 then CheckBox2.
                    comando_sql("insert into particiones (num_part,particion,cuenta_mst,tabla,nom_cuenta,test,intervalo,telefono1,telefono2,telefono3,inactividad,llamada,sincronico,ctr_apertura) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?)", ComboBox3.Text, TextBox4.Text, Label1.Text, ComboBox4.Text, TextBox1.Text, CStr(CheckBox1.Checked), Format(DateTimePicker1.Value, "HH:mm:ss"), TextBox5.Text, TextBox6.Text, TextBox7.Text, ComboBox5.Text, CStr(CheckBox3.Checked), CStr(CheckBox2.Checked), CStr(CheckBox4.Checked)).Execute()
                    If idioma = "English" Then
                        hist_aud(Label1.Text, ComboBox3.Text, "CONFIGURATION CHANGE", "CREATING A NEW PARTITION", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    Else
                        hist_aud(Label1.Text, ComboBox3.Text, "CAMBIO CONFIGURACION", "CREACION NUEVA PARTICION", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
                    End If

                End If
                ' The filter is cleared before the helpers run, since item_part requeries and
                ' filters rst91 itself.
                rst91.Filter = ""
                Call inactividad()
                Call auto_test()
                Call update_dat()
                Call item_part()
                ' item_part emptied the detail fields, including TextBox4, which the horario
                ' insert below reads after this call.
                Call ComboBox3_SelectedIndexChanged(ComboBox3, Nothing)

                ' Opened only to test whether a schedule row exists for this account and
                ' partition; a new one gets just its key and name columns.
                rst83.Open(comando_sql("select * from horario where cuenta_mst = ? and num_part = ?", Label1.Text, ComboBox3.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                If rst83.EOF = True Then
                    comando_sql("insert into horario (cuenta_mst,particion,num_part,nom_cuenta) VALUES (?,?,?,?)", Label1.Text, TextBox4.Text, ComboBox3.Text, TextBox1.Text).Execute()
                End If
                rst83.Close()
            End If
        Catch ex As Exception
            ' Closes rst83 only if the failure happened after it was opened.
            If rst83.State > 0 Then rst83.Close()
            rst91.Filter = ""
            MsgBox(ex.Message())
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Schedule dialog. It needs both a partition number and a name, as do the user and zone
    ''' buttons.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If ComboBox3.Text = "" Then
            If idioma = "English" Then MsgBox("Enter Number of Partition") Else MsgBox("Ingrese el número de Partición")
        ElseIf TextBox4.Text = "" Then
            If idioma = "English" Then MsgBox("Enter the Name of the Partition") Else MsgBox("Ingrese el Nombre de la Particiòn")
        Else
            frm_horarios.ShowDialog()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        If ComboBox3.Text = "" Then
            If idioma = "English" Then MsgBox("Enter Number of Partition") Else MsgBox("Ingrese el número de Partición")
        ElseIf TextBox4.Text = "" Then
            If idioma = "English" Then MsgBox("Enter the Name of the Partition") Else MsgBox("Ingrese el Nombre de la Particiòn")
        Else
            frm_usr.ShowDialog()
        End If
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        If ComboBox3.Text = "" Then
            If idioma = "English" Then MsgBox("Enter Number of Partition") Else MsgBox("Ingrese el número de Partición")
        ElseIf TextBox4.Text = "" Then
            If idioma = "English" Then MsgBox("Enter the Name of the Partition") Else MsgBox("Ingrese el Nombre de la Particiòn")
        Else
            ' Loads the zones for this account and partition before the dialog is shown modally.
            frm_zonas.cargar_zonas(Label1.Text, ComboBox3.Text)
            frm_zonas.ShowDialog()
        End If
    End Sub

    ''' <summary>
    ''' Saves the customer record, which needs a customer name. On success it refreshes the client
    ''' list form if open, then closes this form.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click

        If TextBox1.Text = "" Then
            If idioma = "English" Then
                MsgBox("Enter the Customer Name")
            Else
                MsgBox("Ingrese el Nombre del Cliente")
            End If
        Else
            Try
                Dim if_est As String

                if_est = ComboBox2.Text

                ' An empty station becomes 0, converted to the string "0" when assigned to if_est.
                If if_est = "" Then if_est = 0

                ' Start date is sent as yyyy-MM-dd. cid and ruc store the two radio buttons'
                ' states as "True"/"False".
                comando_sql("Update cliente SET nombre = ?, direccion = ?,ciudad = ?, nota = ?, estacion = ?, maps_google = ?, clave_gen =  ?, ini_monitoreo = ?, cid = ?, ruc = ?, num_id = ?, cent_cost = ? where cuenta = ?", TextBox1.Text, TextBox2.Text, ComboBox1.Text, TextBox3.Text, if_est, TextBox10.Text, TextBox8.Text, Format(DateTimePicker2.Value, "yyyy-MM-dd"), RadioButton2.Checked.ToString, RadioButton1.Checked.ToString, TextBox9.Text, TextBox11.Text, Label1.Text).Execute()
                update_dat1()
                Dim objetoTest As Form
                ' Refreshes the list only when a form with frm_opclient's Name is among the open
                ' forms.
                For Each objetoTest In Application.OpenForms
                    If objetoTest.Name = frm_opclient.Name Then
                        frm_opclient.act_lv1()
                    End If
                Next

                Call Me.Close()
            Catch ex As Exception
                MsgBox(ex.Message())
                Err.Clear()
            End Try
        End If

    End Sub
    ''' <summary>
    ''' Closes all four recordsets without checking State, unlike FormClosing.
    ''' </summary>
    Private Sub frm_client_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        rst69.Close()
        rst91.Close()
        rst82.Close()
        rst81.Close()
    End Sub

End Class
