''' <summary>
''' Alarm event report (Frmmon's Monitoreo de Alarmas menu): the history of the chosen accounts
''' (Delegates_reporte_hist, Button1) or the count of their events by type (Delegates_reporte_estad, Button2),
''' by group, client and partitions (RadioButton1) or by the accounts ticked in ListView1 (RadioButton2).
''' </summary>
Public Class frm_repf

    Private lengua As New lenguaje
    Private rst_cliente As ADODB.Recordset
    Private rst_particion As ADODB.Recordset

    Private Sub frm_repf_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_repf()
        Try
            DateTimePicker1.Value = Now.Date
            DateTimePicker2.Value = Now.Date
            DateTimePicker3.Value = Now.Date
            DateTimePicker4.Value = Now.Date.AddSeconds(86399)
            RadioButton1.Checked = True
            ComboBox1.Items.Clear()
            ComboBox2.Items.Clear()
            ListBox1.Items.Clear()
            ListBox2.Items.Clear()
            ListView1.Items.Clear()
            ComboBox1.Items.Add("")
            ComboBox2.Items.Add("")
            rst_cliente = New ADODB.Recordset
            rst_cliente.Open("select * from cliente order by cuenta asc", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            rst_particion = New ADODB.Recordset
            rst_particion.Open("select * from particiones order by cuenta_mst, num_part", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            While rst_cliente.EOF = False
                ComboBox2.Items.Add(rst_cliente.Fields("nombre").Value.ToString & " - " & rst_cliente.Fields("cuenta").Value.ToString)
                rst_cliente.MoveNext()
            End While
            While rst_particion.EOF = False
                With ListView1.Items.Add(rst_particion.Fields("cuenta_mst").Value.ToString)
                    .SubItems.Add(rst_particion.Fields("nom_cuenta").Value.ToString)
                    .SubItems.Add(rst_particion.Fields("num_part").Value.ToString)
                End With
                rst_particion.MoveNext()
            End While
            Dim rst_lista As New ADODB.Recordset
            rst_lista.Open("select nombre from grupos order by nombre", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            While rst_lista.EOF = False
                ComboBox1.Items.Add(rst_lista.Fields("nombre").Value.ToString)
                rst_lista.MoveNext()
            End While
            rst_lista.Close()
            rst_lista.Open("select nombre from tipos order by nombre", dbs, ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
            While rst_lista.EOF = False
                ListBox2.Items.Add(rst_lista.Fields("nombre").Value.ToString)
                rst_lista.MoveNext()
            End While
            rst_lista.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' The partitions of the chosen client ("num_part - particion"; the reports read the first three characters).
    ''' </summary>
    Private Sub ComboBox2_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles ComboBox2.SelectedIndexChanged
        ListBox1.Items.Clear()
        If ComboBox2.Text = "" Then Exit Sub
        rst_particion.Filter = "cuenta_mst = '" & Strings.Right(ComboBox2.Text, 4) & "'"
        While rst_particion.EOF = False
            ListBox1.Items.Add(rst_particion.Fields("num_part").Value.ToString & " - " & rst_particion.Fields("particion").Value.ToString)
            rst_particion.MoveNext()
        End While
        rst_particion.Filter = ""
    End Sub

    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        If fechas_validas() Then
            Delegates_reporte_hist.reporte_hist.Container_hst.appendText(Me, ComboBox1, ComboBox2, ListBox1, ListBox2, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, CheckBox1, CheckBox2, SaveFileDialog1, ProgressBar1, Label9, RadioButton1, RadioButton2, ListView1)
        End If
    End Sub

    Private Sub Button2_Click(sender As System.Object, e As System.EventArgs) Handles Button2.Click
        If fechas_validas() Then
            Delegates_reporte_estad.reporte_estad.Container_est.appendText(Me, ComboBox1, ComboBox2, ListBox1, ListBox2, DateTimePicker1, DateTimePicker2, DateTimePicker3, DateTimePicker4, CheckBox1, CheckBox2, SaveFileDialog1, rst_cliente, rst_particion, RadioButton1, RadioButton2, ListView1)
        End If
    End Sub

    Private Function fechas_validas() As Boolean
        If DateTimePicker1.Value.Date > DateTimePicker2.Value.Date Then
            If idioma = "English" Then
                MsgBox("Correct the Date Range")
            Else
                MsgBox("Corrija el Intervalo de Fechas")
            End If
            Return False
        End If
        Return True
    End Function

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_repf_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If rst_cliente IsNot Nothing AndAlso rst_cliente.State > 0 Then rst_cliente.Close()
        If rst_particion IsNot Nothing AndAlso rst_particion.State > 0 Then rst_particion.Close()
    End Sub
End Class
