Imports ADODB
''' <summary>
''' The client record of an account as Frm_est_hst shows it beside the account's last event: New(cuenta), then
''' datos_cliente() reads the cliente row into Registro_Cliente (address, city, identification number).
''' </summary>
Public Class cliente_datos
    Private cuenta As String
    Public Registro_Cliente As New registro_cli

    Public Class registro_cli
        Public direccion As String = ""
        Public ciudad As String = ""
        Public identificacion As String = ""
    End Class

    Public Sub New(ByVal cuenta_cli As String)
        cuenta = cuenta_cli
    End Sub

    Public Sub datos_cliente()
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = "select direccion,ciudad,num_id from cliente where cuenta = ?"
        cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, 255, cuenta))
        Dim rst As New ADODB.Recordset
        rst.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        If Not rst.EOF Then
            Registro_Cliente.direccion = rst.Fields("direccion").Value.ToString
            Registro_Cliente.ciudad = rst.Fields("ciudad").Value.ToString
            Registro_Cliente.identificacion = rst.Fields("num_id").Value.ToString
        End If
        rst.Close()
    End Sub
End Class
