''' <summary>
''' The stations at work: one estaciones row per ticked station number (1 to 9 and 0), the rows the
''' monitor's station lamps and the event service read.
''' </summary>
Public Class frm_estaciones

    Private Function casilla(ByVal numero As Integer) As CheckBox
        Return Me.Controls("CheckBox" & If(numero = 0, 10, numero))
    End Function

    Private Function crea_comando(ByVal sql As String, ByVal valor As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter(, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Len(valor), valor))
        Return cmd
    End Function

    Private Sub frm_estaciones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            For numero As Integer = 0 To 9
                casilla(numero).Checked = False
            Next
            Dim rst As New ADODB.Recordset
            rst.Open("select * from estaciones", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rst.EOF = False
                Dim numero As String = rst.Fields("numero").Value.ToString
                If numero.Length = 1 AndAlso Char.IsDigit(numero(0)) Then casilla(CInt(numero)).Checked = True
                rst.MoveNext()
            Loop
            rst.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            For numero As Integer = 0 To 9
                Dim rst As New ADODB.Recordset
                rst.Open(crea_comando("select * from estaciones where numero = ?", CStr(numero)), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                Dim existe As Boolean = Not rst.EOF
                rst.Close()
                If casilla(numero).Checked And Not existe Then
                    crea_comando("insert into estaciones (numero) values (?)", CStr(numero)).Execute()
                ElseIf Not casilla(numero).Checked And existe Then
                    crea_comando("delete from estaciones where numero = ?", CStr(numero)).Execute()
                End If
            Next
            If idioma = "English" Then
                hist_aud("0000", "001", "CONFIGURATION CHANGE", "MODIFY STATIONS", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            Else
                hist_aud("0000", "001", "CAMBIO CONFIGURACION", "MODIFICA ESTACIONES", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text & " - " & Frmmon.Label4.Text)
            End If
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_estaciones_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.Close()
    End Sub
End Class
