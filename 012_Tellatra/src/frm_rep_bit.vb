Public Class frm_rep_bit

    Private lengua As New lenguaje

    Private Sub frm_rep_bit_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        lengua.lgj_frm_rep_bit()
        DateTimePicker1.Value = Now.Date
        DateTimePicker2.Value = Now.Date
        DateTimePicker3.Value = Now.Date
        DateTimePicker4.Value = Now.Date.AddSeconds(86399)
        CheckBox1.Checked = False
    End Sub

    ''' <summary>
    ''' The bitácora (bit_Tellatra.historia, written by Frmmon.bitc_dat_e when an operator attends an alarm) from the
    ''' start date and time to the end date and time: to an .xls file when CheckBox1 is checked, else to the report.
    ''' </summary>
    Private Sub Button1_Click(sender As System.Object, e As System.EventArgs) Handles Button1.Click
        Dim dbs_bit As New ADODB.Connection
        Try
            If DateTimePicker1.Value.Date > DateTimePicker2.Value.Date Then
                If idioma = "English" Then
                    MsgBox("Correct the Date Range")
                Else
                    MsgBox("Corrija el Intervalo de Fechas")
                End If
                Exit Sub
            End If
            Cursor = Cursors.WaitCursor
            If carga_db(dbs_bit, "bit_Tellatra") Then
                Dim cmd As New ADODB.Command
                cmd.ActiveConnection = dbs_bit
                cmd.CommandText = "select * from historia where concat(fecha,' ',hora) between ? and ? order by fecha, hora"
                cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 19, Format(DateTimePicker1.Value, "yyyy-MM-dd") & " " & Format(DateTimePicker3.Value, "HH:mm:ss")))
                cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 19, Format(DateTimePicker2.Value, "yyyy-MM-dd") & " " & Format(DateTimePicker4.Value, "HH:mm:ss")))
                Dim rst_bit As New ADODB.Recordset
                rst_bit.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic, ADODB.LockTypeEnum.adLockReadOnly)
                If rst_bit.EOF Then
                    If idioma = "English" Then
                        MsgBox("No Records Found")
                    Else
                        MsgBox("No Existen Registros")
                    End If
                ElseIf CheckBox1.Checked Then
                    If idioma = "English" Then
                        SaveFileDialog1.Filter = "Exel File xls|*.xls"
                        SaveFileDialog1.Title = "Save as"
                    Else
                        SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                        SaveFileDialog1.Title = "Guardar Como"
                    End If
                    If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                    If SaveFileDialog1.FileName <> "" Then
                        reporte_excel(rst_bit, SaveFileDialog1.FileName)
                    End If
                Else
                    Dim bitacora As New reportviewer
                    carga_logo(bitacora)
                    Dim tabla As DataTable = bitacora.Tables("rpt_bitacora")
                    While rst_bit.EOF = False
                        Dim fila As DataRow = tabla.NewRow
                        For Each columna As DataColumn In tabla.Columns
                            fila(columna.ColumnName) = rst_bit.Fields(columna.ColumnName).Value.ToString
                        Next
                        tabla.Rows.Add(fila)
                        rst_bit.MoveNext()
                    End While
                    Frm_reportes.cargar_bitacora(bitacora)
                    Frm_reportes.TopLevel = True
                    Frm_reportes.ShowDialog()
                End If
                rst_bit.Close()
                dbs_bit.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
        Cursor = Cursors.Default
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_rep_bit_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class
