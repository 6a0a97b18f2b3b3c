Namespace Rastreador_GPS_Gmap_Tellatra
''' <summary>
''' Position history of one device on one day, from the history the events service keeps in schema
''' hst_gps, table historia (one row per position report, id_disp and fecha dd/MM/yyyy), read through dbs1.
''' </summary>
Public Class frm_gps_hst
    Dim lengua As New lenguaje

    Private Function consulta(sql As String, ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs1
        cmd.CommandText = sql
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        Return cmd
    End Function

    Private Sub frm_gps_hst_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            lengua.lgj_frm_gps_hst()
            ListView1.Items.Clear()
            ComboBox1.Items.Clear()
            Dim rst As New ADODB.Recordset
            rst.Open("select id_disp, name from disp_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                ComboBox1.Items.Add(rst.Fields("id_disp").Value.ToString & " - " & rst.Fields("name").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
            If dbs1 Is Nothing Then dbs1 = New ADODB.Connection
            If dbs1.State = ADODB.ObjectStateEnum.adStateClosed Then carga_db(dbs1, "hst_gps")
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            ListView1.Items.Clear()
            If ComboBox1.Text = "" Then Exit Sub
            Dim rst As New ADODB.Recordset
            rst.Open(consulta("select fecha, hora, latitud, longitud, descripcion from historia where id_disp = ? and fecha = ? order by id", Split(ComboBox1.Text, " - ", 2)(0), Format(DateTimePicker1.Value, "dd/MM/yyyy")), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do Until rst.EOF
                Dim lvi1 As ListViewItem = ListView1.Items.Add(rst.Fields("fecha").Value.ToString)
                lvi1.SubItems.Add(If(IsDBNull(rst.Fields("hora").Value), "", Format(rst.Fields("hora").Value, "HH:mm:ss")))
                lvi1.SubItems.Add(rst.Fields("latitud").Value.ToString)
                lvi1.SubItems.Add(rst.Fields("longitud").Value.ToString)
                lvi1.SubItems.Add(rst.Fields("descripcion").Value.ToString)
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
End Class
End Namespace
