' Runs as a hidden, disabled and minimized form whose only visible parts are the tray icon
' NotifyIcon1 and its context menu. Its start handlers all follow one pattern: open a read-only
' recordset on puerto_ip or puerto_ip_gps through the shared connection dbs and, if the table has
' a row, set one conectar_ column to 'True' on every row. Form1_Load allows only one running
' instance of the program. Form1_FormClosed closes and releases the form-level ADODB objects
' (server_rst, dbs, serv_cn, base_ver) before ending the process.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Private Sub start_receiber_pm_click(sender As Object, e As EventArgs)
        ' This local recordset shadows the form-level server_rst, so the field that
        ' Form1_FormClosed closes is not touched here.
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            ' The query only tests whether puerto_ip holds any row; no field of the recordset is
            ' read.
            server_rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                ' The update has no WHERE clause, so every row gets the string 'True'. On an empty
                ' table the flag is never written.
                dbs.Execute("Update puerto_ip set conectar_pm = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            ' A nonzero State means the recordset is open. A failure inside Open skips Close,
            ' while a failure in Execute still closes the recordset. The exception is swallowed
            ' without any message.
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' This handler uses the same check-then-flag steps as start_receiber_pm_click, but writes
    ''' conectar_ademco_listen.
    ''' </summary>
    Private Sub start_receiber_ademco_listen_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip set conectar_ademco_listen = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' This handler uses the same pattern; only the flagged column (conectar_ip2) differs.
    ''' </summary>
    Private Sub start_receiber_ip2_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip set conectar_ip2 = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' This handler uses the same pattern for conectar_ip3; it does not read or depend on the other
    ''' flags.
    ''' </summary>
    Private Sub start_receiber_ip3_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip set conectar_ip3 = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' This handler uses the same pattern for conectar_risco.
    ''' </summary>
    Private Sub start_receiber_risco_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip set conectar_risco = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' This handler uses the same pattern for conectar_sia.
    ''' </summary>
    Private Sub start_receiber_sia_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip set conectar_sia = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Here both the emptiness check and the update use puerto_ip_gps instead of puerto_ip. An
    ''' empty GPS table leaves conectar_ebs unchanged.
    ''' </summary>
    Private Sub start_receiber_gps_ebs_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip_gps set conectar_ebs = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' This handler uses the same GPS-table pattern as the previous one, flagging conectar_sky.
    ''' </summary>
    Private Sub start_receiber_gps_sky_click(sender As Object, e As EventArgs)
        Dim server_rst As ADODB.Recordset
        server_rst = New ADODB.Recordset
        Try
            server_rst.Open("select * from puerto_ip_gps", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If server_rst.EOF = False Then
                dbs.Execute("Update puerto_ip_gps set conectar_sky = 'True'")
            End If
            server_rst.Close()
            server_rst = Nothing
        Catch ex As Exception
            If server_rst IsNot Nothing AndAlso server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Despite the name, this handler only shows Frm_accTable. Any exception is reported in a tray
    ''' balloon shown for 5000 ms (5 seconds), not in a dialog.
    ''' </summary>
    Private Sub AccTable_receiber_gps_sky_click(sender As Object, e As EventArgs)
        Try
            Frm_accTable.Show()
        Catch ex As Exception
            NotifyIcon1.BalloonTipText = "Error " + ex.Message
            NotifyIcon1.ShowBalloonTip(5000)
            Err.Clear()
        End Try
    End Sub

    Private Sub Form1_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed

        ' ExitThread ends this thread's message loop. The cleanup below still runs because it is
        ' part of the same handler call.
        System.Windows.Forms.Application.ExitThread()

        ' Each shared object is closed only when it exists and its State is nonzero (open), and is
        ' then set to Nothing. This keeps Close from being called on a closed or missing object.
        If Not server_rst Is Nothing Then
            If server_rst.State > 0 Then server_rst.Close()
            server_rst = Nothing
        End If

        If Not dbs Is Nothing Then
            If dbs.State > 0 Then dbs.Close()
            dbs = Nothing
        End If

        If Not serv_cn Is Nothing Then
            If serv_cn.State > 0 Then serv_cn.Close()
            serv_cn = Nothing
        End If


        If Not base_ver Is Nothing Then
            If base_ver.State > 0 Then base_ver.Close()
            base_ver = Nothing
        End If

        ' Application.Exit followed by End terminates the process immediately, so nothing runs
        ' after this handler.
        Application.Exit()
        End
    End Sub


    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' The count includes this process, so a value above 1 means another process with the same
        ' name is already running. For example, two running copies give 2, and the newer one
        ' quits.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then

            ' Any idioma value other than exactly "English" gets the Spanish message.
            If idioma = "English" Then
                MsgBox("The application is already in use", MsgBoxStyle.Critical, "Error")
            Else
                MsgBox("La Aplicación ya está en uso", MsgBoxStyle.Critical, "Error")
            End If

            ' End stops the process during Load, before the form is shown, and Form1_FormClosed
            ' does not run.
            Beep()
            End
        End If
    End Sub

    ''' <summary>
    ''' This handler is left empty, and the form is created with Enabled = False anyway.
    ''' </summary>
    Private Sub Form1_DoubleClick(sender As Object, e As EventArgs) Handles Me.DoubleClick

    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally ensures the base Form is disposed even if disposing components throws.
        ' NotifyIcon1 and ContextMenuStrip1 were created inside components, so they are disposed
        ' with it.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.NotifyIcon1 = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.SuspendLayout()
        '
        'NotifyIcon1
        '
        Me.NotifyIcon1.ContextMenuStrip = Me.ContextMenuStrip1
        Me.NotifyIcon1.Icon = CType(resources.GetObject("NotifyIcon1.Icon"), System.Drawing.Icon)
        Me.NotifyIcon1.Text = "NotifyIcon1"
        Me.NotifyIcon1.Visible = True
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        Me.ContextMenuStrip1.Size = New System.Drawing.Size(153, 26)
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(284, 262)
        Me.ControlBox = False
        Me.Enabled = False
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Form1"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Control Tellatra"
        Me.WindowState = System.Windows.Forms.FormWindowState.Minimized
        Me.ResumeLayout(False)

    End Sub

End Class
