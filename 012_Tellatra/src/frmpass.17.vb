Imports System
Imports System.Data.OleDb
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.IsolatedStorage
Imports ADODB
Imports System.Runtime.InteropServices
Imports System.Management
Imports System.Globalization

Imports System.Security.AccessControl
Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox

    Dim lengua As New lenguaje
    Dim rst_pass As ADODB.Recordset
    Dim e As Object
#Region "Recorremos el menu y leemos permisos"
    ''' <summary>
    ''' valor must be exactly "True" or "False"; any other text leaves the matching item as it was.
    ''' </summary>
    Private Sub recorrerSubmenu(ByVal Osubmenuitems As ToolStripItemCollection, ByVal sOption As String, ByVal valor As String)
        Dim UnSubmenu As ToolStripMenuItem
        For Each UnSubmenu In Osubmenuitems
            If UnSubmenu.Name = sOption Then
                If valor = "True" Then
                    UnSubmenu.Enabled = True
                ElseIf valor = "False" Then
                    UnSubmenu.Enabled = False
                End If

            End If
        Next

    End Sub
#End Region

    Private Sub frmpass_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        fecha_mon = Format(Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
        hora_mon = Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")


        ' When bt_cancel is 1, Cancel stays disabled; Load applies the same check.
        If bt_cancel = 1 Then
            Button2.Enabled = False
        End If

    End Sub

    Private Sub frmpass_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

#Region "Set idioma de la aplicación"
        Try

            ' These set the default for threads that don't set their own culture; the
            ' CurrentCulture read further down belongs to the running thread and is not changed by
            ' them.
            System.Globalization.CultureInfo.DefaultThreadCurrentCulture = New CultureInfo("es-ES")
            System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = New CultureInfo("es-ES")


            ' The list includes this process, so a length above 1 means another process with the
            ' same name is running.
            Dim procesosInstancias As Process() = Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)

            If procesosInstancias.Length > 1 Then
                'valida que no sea una instancia de la aplicacion lo que se está ejecutando
                If idioma = "English" Then
                    MsgBox("The application is already in use", vbCritical, "Error")
                Else
                    MsgBox("La Aplicación ya está en uso", vbCritical, "Error")
                End If
                ' End stops the process at once, without raising any form closing events.
                Beep()
                End

            End If
            TextBox1.Text = ""
            TextBox2.Text = ""

            Dim registroValido As Boolean = Procesos.VerificaRegistro()
            If registroValido = False Then
                Application.Exit()
            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try

#End Region

#Region "Da permiso de escritura al usuario en la carpeta de la aplicación"
        Try
            Dim micarpetamik As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra"
            Dim dirinfo As DirectoryInfo
            dirinfo = New DirectoryInfo(micarpetamik)
            Dim dirsec As DirectorySecurity = dirinfo.GetAccessControl()
            Dim rulain As FileSystemAccessRule
            Dim cultura As String = System.Globalization.CultureInfo.CurrentCulture.ToString

            ' Both branches grant the same rule, so every culture gets the grant.
            If cultura.StartsWith("en") Then
                rulain = New FileSystemAccessRule(Environment.UserDomainName & "\" & Environment.UserName, FileSystemRights.WriteData, AccessControlType.Allow)
            Else
                rulain = New FileSystemAccessRule(Environment.UserDomainName & "\" & Environment.UserName, FileSystemRights.WriteData, AccessControlType.Allow)
            End If

            dirsec.AddAccessRule(rulain)
            ' Changing the folder's ACL can fail without rights to do so; that failure is ignored
            ' and sign-in continues.
            dirinfo.SetAccessControl(dirsec)


        Catch ex As Exception
            Err.Clear()
        End Try
#End Region

        ' base_dat runs only while server_rst is closed, so activating or reloading the window
        ' doesn't reopen it.
        If server_rst.State = ADODB.ObjectStateEnum.adStateClosed Then
            base_dat()
        End If

        lengua.lgj_frm_pass()

        If bt_cancel = 1 Then
            Button2.Enabled = False
        End If

        TextBox1.Text = ""
        TextBox2.Text = ""

    End Sub

    ''' <summary>
    ''' Recordsets are closed before their connections, and each only while State &gt; 0. Both paths
    ''' reach End, so Cancel always exits.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try

            If Not rst_pass Is Nothing Then
                If rst_pass.State > 0 Then
                    rst_pass.Close()
                    rst_pass = Nothing
                End If
            End If

            If Not server_rst Is Nothing Then
                If server_rst.State > 0 Then
                    server_rst.Close()
                    server_rst = Nothing
                End If
            End If

            If Not serv_cn Is Nothing Then
                If serv_cn.State > 0 Then
                    serv_cn.Close()
                    serv_cn = Nothing
                End If
            End If

            If Not dbs Is Nothing Then
                If dbs.State > 0 Then
                    dbs.Close()
                    dbs = Nothing
                End If
            End If
            End

        Catch ex As Exception
            Err.Clear()
            End

        End Try
    End Sub

    ''' <summary>
    ''' Signs in the operator whose number (operador.indice) and password match, applies the
    ''' operator's rights to the monitor's menus and opens the monitor.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            Dim cmd_pass As New ADODB.Command
            cmd_pass.ActiveConnection = dbs
            cmd_pass.CommandText = "select * from operador where indice = ?"
            cmd_pass.Parameters.Append(cmd_pass.CreateParameter("indice", ADODB.DataTypeEnum.adInteger, ADODB.ParameterDirectionEnum.adParamInput, 4, CInt(Val(TextBox1.Text))))
            rst_pass = New ADODB.Recordset
            rst_pass.Open(cmd_pass, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If rst_pass.EOF OrElse IsDBNull(rst_pass.Fields("pasword").Value) OrElse rst_pass.Fields("pasword").Value.ToString <> TextBox2.Text Then
                rst_pass.Close()
                If idioma = "English" Then
                    MsgBox("Wrong user or password", vbExclamation, "TellaTra")
                Else
                    MsgBox("Usuario o contraseña incorrectos", vbExclamation, "TellaTra")
                End If
                TextBox2.Text = ""
                TextBox1.Focus()
                Exit Sub
            End If

            operador_trn = rst_pass.Fields("nombre").Value.ToString
            Frmmon.Label3.Text = operador_trn
            Frmmon.Label4.Text = rst_pass.Fields("indice").Value.ToString

            ' Rights a, b, c, d and h of operador are the Configuración, Bitácora, Reportes,
            ' Administrador de Clientes and Desactivar Cuentas check boxes of frm_opr; e, f and g are
            ' read by the monitor's account menu when it opens.
            recorrerSubmenu(Frmmon.MenuStrip1.Items, "ConfiguraciónToolStripMenuItem", rst_pass.Fields("a").Value.ToString)
            recorrerSubmenu(Frmmon.MenuStrip1.Items, "BitácoraToolStripMenuItem", rst_pass.Fields("b").Value.ToString)
            recorrerSubmenu(Frmmon.MenuStrip1.Items, "ReportesToolStripMenuItem", rst_pass.Fields("c").Value.ToString)
            recorrerSubmenu(Frmmon.MenuStrip1.Items, "AdministradorDeClientesToolStripMenuItem", rst_pass.Fields("d").Value.ToString)
            recorrerSubmenu(Frmmon.AdministradorDeClientesToolStripMenuItem.DropDownItems, "DesactivarCuentasToolStripMenuItem", rst_pass.Fields("h").Value.ToString)
            rst_pass.Close()

            TextBox1.Text = ""
            TextBox2.Text = ""
            Me.Hide()
            Frmmon.Show()
            Frmmon.in_opr()

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

#Region "Validar de textBox"
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsNumber(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            ' Control keys such as Backspace are let through so the box can be edited.
            e.Handled = False
        Else
            e.Handled = True
        End If

    End Sub

#Region "click derecho"
    Private Sub ConfiguraciónToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConfiguraciónToolStripMenuItem.Click
        Frm_server.ShowDialog()
    End Sub

#End Region

    Private Sub TextBox2_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox2.KeyPress
        ' Verificamos si el caracter que se pulso es una letra, digito, separado, puntuaciones u cualquier caracter que
        ' aun no esta controlado
        If Char.IsLetterOrDigit(e.KeyChar) Then
            ' Si es letra o digito entonces lo dejamos escribir
            e.Handled = False
            ' Validamos si es letra
            If (Char.IsLower(e.KeyChar) = True) Then
                ' Le asignamos a la variable e.KeyChar el board en mayuscula
                e.KeyChar = UCase(e.KeyChar)
            End If
        Else
            ' Si no es digito ni letra
            ' Verificamos si el caracter que se pulso es el SpaceBar o el BackSpace
            If Char.IsControl(e.KeyChar) Then
                ' si es control entonces dejamos escribir
                e.Handled = False
            ElseIf Char.IsSeparator(e.KeyChar) Then
                ' si es un espacio entonces dejamos escribir
                e.Handled = False
            ElseIf Char.IsPunctuation(e.KeyChar) Then
                ' Si es signo de puntuacion bloqueamos el apostrofe y las comillas
                If e.Handled = (e.KeyChar <> "'"c) Then
                    ' Handled is still False at this point, so the test holds only for an
                    ' apostrophe; the next one holds only for a double quote. Other punctuation
                    ' passes, while symbols such as + or $ fall to the final branch and are
                    ' dropped.
                    e.Handled = True
                ElseIf e.Handled = (e.KeyChar <> Chr(34)) Then
                    e.Handled = True
                Else
                    e.Handled = False
                End If
            Else
                ' Si ninguna de las opciones, caracteres no deseados
                e.Handled = True
            End If
        End If
    End Sub
#End Region


    ''' <summary>
    ''' Pasted text raises no KeyPress, so this handler is the only filter that sees it.
    ''' </summary>
    Private Sub TextBox2_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBox2.TextChanged
        TextBox2.Text = valida_textbox(TextBox2.Text)


    End Sub

End Class
