Imports ADODB
''' <summary>
''' Report of the digital board's archived tasks (pizarra_hst.regis_piz, written by Frm_averia's Button2): by
''' the task's date (fecha_r, yyyy-MM-dd) between the two pickers, for one client or, left blank, all; to Excel
''' (CheckBox1) or to the reporte_averia report (Frm_reportes.cargar_reporte_averia, table rpt_averia).
''' </summary>
Public Class Frm_rep_averia
    Dim lengua As New lenguaje

    Private Sub Frm_rep_averia_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_rep_averia()
        Try
            ComboBox1.Items.Clear()
            ComboBox1.Items.Add("")
            Dim rst As New ADODB.Recordset
            rst.Open("select cuenta,nombre from cliente order by nombre", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst.EOF
                ' The board stores its client as "nombre - cuenta" (Frm_averia's ComboBox1).
                ComboBox1.Items.Add(rst.Fields("nombre").Value.ToString & " - " & rst.Fields("cuenta").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim rst As New ADODB.Recordset
        Try
            If DateTimePicker1.Value.Date > DateTimePicker2.Value.Date Then
                If idioma = "English" Then
                    MsgBox("The Date Range is Wrong")
                Else
                    MsgBox("El intervalo de Fechas es Incorrecto")
                End If
                Exit Sub
            End If
            If carga_errors_db("pizarra_hst") = False Then Exit Sub
            Dim cmd As New ADODB.Command
            cmd.ActiveConnection = dbs_err
            If ComboBox1.Text <> "" Then
                cmd.CommandText = "select cliente,idtecnico,detalle,fecha,hora,fecha_r,hora_r,comentario from regis_piz where fecha_r between ? and ? and cliente = ? order by fecha_r"
            Else
                cmd.CommandText = "select cliente,idtecnico,detalle,fecha,hora,fecha_r,hora_r,comentario from regis_piz where fecha_r between ? and ? order by fecha_r"
            End If
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Format(DateTimePicker1.Value, "yyyy-MM-dd")))
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, Format(DateTimePicker2.Value, "yyyy-MM-dd")))
            If ComboBox1.Text <> "" Then cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, ComboBox1.Text))
            rst.Open(cmd, , CursorTypeEnum.adOpenStatic, LockTypeEnum.adLockReadOnly)
            If rst.EOF Then
                If idioma = "English" Then
                    MsgBox("There are no Records")
                Else
                    MsgBox("No Existen Registros")
                End If
            ElseIf CheckBox1.Checked Then
                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                SaveFileDialog1.Title = "Guardar Como"
                If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                If Not SaveFileDialog1.FileName = "" Then
                    reporte_excel(rst, SaveFileDialog1.FileName)
                ElseIf idioma = "English" Then
                    MsgBox("No file Selected", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                End If
            Else
                Dim ds As New reportviewer
                carga_logo(ds)
                Do While Not rst.EOF
                    Dim fila As DataRow = ds.Tables("rpt_averia").NewRow()
                    fila("cuenta_mst") = Microsoft.VisualBasic.Right(rst.Fields("cliente").Value.ToString, 4)
                    fila("cliente") = rst.Fields("cliente").Value.ToString
                    fila("idtecnico") = rst.Fields("idtecnico").Value.ToString
                    fila("detalle") = rst.Fields("detalle").Value.ToString
                    fila("comentario") = rst.Fields("comentario").Value.ToString
                    For Each campo As String In {"fecha", "hora", "fecha_r", "hora_r"}
                        Dim valor As Date
                        If Date.TryParse(rst.Fields(campo).Value.ToString, valor) Then fila(campo) = valor
                    Next
                    ds.Tables("rpt_averia").Rows.Add(fila)
                    rst.MoveNext()
                Loop
                Frm_reportes.cargar_reporte_averia(ds)
                Frm_reportes.TopLevel = True
                Frm_reportes.ShowDialog()
            End If
            rst.Close()
            dbs_err.Close()
        Catch ex As Exception
            If rst.State > 0 Then rst.Close()
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
