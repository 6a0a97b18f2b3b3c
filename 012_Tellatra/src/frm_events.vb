' Shows a single alarm event to an operator and lets them attend it, leave it pending, dial its
' contact numbers or open related data. Load and the timer read the labels, indice_evt and
' procedimiento_evt, so these need their values before the form is shown. Load localizes the form,
' starts a two-second timer that keeps marking the event's temporales_bkp row, fills the
' classification list and turns the camera buttons cyan when matching records exist. Button8
' writes the event to history and Button7 puts it back into temporales with priority 9. Both then
' delete the backup row and close the form, and closing stops the timers.
Imports System.Data.DataTable
Imports System.Data.OleDb
Imports System.Data.Sql
Imports System.Data.SqlClient
Imports ADODB
Imports AxAXVLC
Imports System.Media
Imports JustRemotePhone.RemotePhoneService
Imports TAPI3Lib

Public Class frm_events
    ''' <summary>
    ''' Localization helper. Load calls lgj_frm_events on it before anything else runs, so the
    ''' captions and controls appear in the active language.
    ''' </summary>
    Private lengua As New lenguaje
    ''' <summary>
    ''' frm_dat_ev is a single shared form. Each button loads a different view into it from the
    ''' account, partition and name labels and then shows it modally, so that view replaces whatever
    ''' the previous button loaded.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try

            frm_dat_ev.historia(Label2.Text, Label5.Text, Label3.Text, Label6.Text)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            frm_dat_ev.zonas(Label2.Text, Label5.Text, Label3.Text, Label6.Text)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Try
            frm_dat_ev.usuarios(Label2.Text, Label5.Text, Label3.Text, Label6.Text, 1)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Try
            frm_dat_ev.horario(Label2.Text, Label5.Text, Label3.Text, Label6.Text)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Key of the event's row in temporales_bkp. reg_stacion marks that row, and Button8 and
    ''' Button7 delete it.
    ''' </summary>
    Dim indice_evt As String
    ''' <summary>
    ''' Storing the key and marking the row right away means the row is flagged before the first
    ''' Timer2 tick, which comes two seconds after Load.
    ''' </summary>
    Friend Sub carga_indice(indice As String)
        indice_evt = indice
        reg_stacion()
    End Sub

    ''' <summary>
    ''' Procedure text for the event. Load shows it automatically when Label21 is "1", and Button14
    ''' shows it on request.
    ''' </summary>
    Dim procedimiento_evt As String = ""
    Friend Sub carga_procedimiento(procedimiento As String)
        procedimiento_evt = ""
        procedimiento_evt = procedimiento
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        Try
            frm_coment.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Form-level recordset that Button13 uses to walk the event's rows in temporales. It is
    ''' released when the form closes.
    ''' </summary>
    Dim rst_enlace_ap As New Recordset
    ''' <summary>
    ''' Stopping Timer2 ends the periodic reg_stacion updates once the event is attended or left
    ''' pending. The Cyan highlights that Load gives Button10 and Button19 are cleared here.
    ''' </summary>
    Private Sub frm_events_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        rst_enlace_ap = Nothing
        Timer2.Stop()
        Timer1.Stop()
        Button10.BackColor = Color.Cornsilk
        Button19.BackColor = Color.Cornsilk
    End Sub

    ''' <summary>
    ''' Each function key runs the matching button handler directly. Only F10 sets SuppressKeyPress,
    ''' so the other keys still reach the focused control after their action runs.
    ''' </summary>
    Private Sub frm_events_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.F10 Then
            Dim obj_button As Object
            obj_button = Button8
            ' Passing Nothing as the event args is safe because none of the called handlers read
            ' e.
            Button8_Click(obj_button, Nothing)
            e.SuppressKeyPress = True
        ElseIf e.KeyCode = Keys.F11 Then
            Dim obj_button As Object
            obj_button = Button7
            Button7_Click(obj_button, Nothing)
        ElseIf e.KeyCode = Keys.F4 Then
            Dim obj_button As Object
            obj_button = Button6
            Button6_Click(obj_button, Nothing)
        ElseIf e.KeyCode = Keys.F2 Then
            Dim obj_button As Object
            obj_button = Button1
            Button1_Click(obj_button, Nothing)
        ElseIf e.KeyCode = Keys.F3 Then
            Dim obj_button As Object
            obj_button = Button2
            Button2_Click(obj_button, Nothing)
        ElseIf e.KeyCode = Keys.F6 Then
            Dim obj_button As Object
            obj_button = Button3
            Button3_Click(obj_button, Nothing)
        ElseIf e.KeyCode = Keys.F7 Then
            Dim obj_button As Object
            obj_button = Button4
            Button4_Click(obj_button, Nothing)
        ElseIf e.KeyCode = Keys.F9 Then
            Dim obj_button As Object
            obj_button = Button5
            Button5_Click(obj_button, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Opens the image viewer for this account, using the account number and name labels.
    ''' </summary>
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Try
            frm_img.carga_img(Label2.Text, Label3.Text)
            frm_img.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Builds an ADODB command whose parameters are all adVarChar inputs, appended in the same
    ''' order as the ? placeholders in sql. For example, the values "123" and "045" bind to the
    ''' first and second ? as strings of size 3.
    ''' </summary>
    Private Function comando_sql(conexion As ADODB.Connection, sql As String, ParamArray valores() As String) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = sql
        For Each valor As String In valores
            ' A Nothing value is sent as an empty string, so CreateParameter always receives a
            ' String.
            Dim texto As String = If(valor, "")
            ' The size is raised to at least 1 because ADO rejects a variable-length parameter
            ' with size 0. This keeps empty values usable.
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, texto.Length), texto))
        Next
        Return comando
    End Function

    ''' <summary>
    ''' Sets reg_estacion to 'True' on this event's temporales_bkp row. It runs once from
    ''' carga_indice and then on every Timer2 tick. Any failure is discarded, so a lost database
    ''' connection only skips that tick.
    ''' </summary>
    Private Sub reg_stacion()
        Try
            comando_sql(dbs, "update temporales_bkp set reg_estacion = 'True' where indice  = ?", indice_evt).Execute()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Run order matters here: the language is applied first, then the timer starts, then the
    ''' classification list is filled. The procedure dialog and the two database lookups come last.
    ''' </summary>
    Private Sub frm_events_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim rst As New Recordset

        lengua.lgj_frm_events()

        ' Every 2000 ms Timer2_Tick calls reg_stacion again. FormClosed stops the timer.
        Timer2.Interval = 2000
        Timer2.Enabled = True

        carga_cb2()

        ' Label21 "1" together with a non-empty procedure opens the procedure dialog modally. The
        ' rest of Load waits until the operator closes it.
        If Label21.Text = "1" Then
            If procedimiento_evt <> "" Then
                Frm_procedimiento_evt.carga_procedimeinto(procedimiento_evt)
                Frm_procedimiento_evt.TopLevel = True
                Frm_procedimiento_evt.ShowDialog()
            End If
        End If

        ' Any camaraIP row for the account turns Button10 cyan. Only the presence of a row is
        ' checked, not its contents.
        rst.Open(comando_sql(dbs, "select * from camaraIP where cuenta_mst = ?", Label2.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
        If Not rst.EOF Then
            Button10.BackColor = Color.Cyan
        End If
        rst.Close()

        Dim db As Object = New ADODB.Connection
        Dim rst1 As Recordset = Nothing
        Dim rst2 As Recordset = Nothing
        Try
            rst1 = New Recordset
            ' The images_log schema is looked up through base_ver before any connection to it is
            ' attempted. If the schema is missing, image checking is skipped and Button19 keeps
            ' its color.
            rst1.Open("select schema_name from schemata WHERE schema_name = 'images_log'", base_ver)

            If Not rst1.EOF Then
                ' carga_db opens db on images_log, and Existe confirms that the images_hst table
                ' is there. The query runs only when both succeed.
                If carga_db(db, "images_log") Then
                    If Existe("images_hst", "images_log") Then
                        rst2 = New Recordset
                        ' num_part is inserted as Val of Label5, so only a number reaches the SQL.
                        ' For example, "03" becomes 3 and non-numeric text becomes 0.
                        rst2.Open(comando_sql(db, "select * from images_hst where cuenta_mst = ? and num_part = " & Val(Label5.Text), Label2.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                        If Not rst2.EOF Then
                            Button19.BackColor = Color.Cyan
                        End If
                        If Not rst2 Is Nothing Then
                            If rst2.State > 0 Then rst2.Close()
                            rst2 = Nothing
                        End If
                    End If
                    If Not db Is Nothing Then
                        If db.State > 0 Then db.Close()
                        db = Nothing
                    End If
                End If
            End If
            If Not rst1 Is Nothing Then
                If rst1.State > 0 Then rst1.Close()
                rst1 = Nothing
            End If
        Catch ex As Exception
            If Not rst2 Is Nothing Then
                If rst2.State > 0 Then rst2.Close()
                rst2 = Nothing
            End If
            If Not db Is Nothing Then
                If db.State > 0 Then db.Close()
                db = Nothing
            End If
            If Not rst1 Is Nothing Then
                If rst1.State > 0 Then rst1.Close()
                rst1 = Nothing
            End If
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Fills ComboBox1 with the names of the groups linked to the account through grupos1. The
    ''' previous items are cleared first, so calling it again replaces the list.
    ''' </summary>
    Friend Sub carga_cb1(cuenta_mst As String)
        Dim rst_grp As New Recordset
        ComboBox1.Items.Clear()
        ' The blank first item lets the box show no group.
        ComboBox1.Items.Add("")
        rst_grp.Open(comando_sql(dbs, "select * from grupos, grupos1 where grupos1.cuenta_mst = ? and grupos1.id_grupo =  grupos.id", cuenta_mst), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
        Do While Not rst_grp.EOF
            ComboBox1.Items.Add(rst_grp.Fields("nombre").Value.ToString)
            rst_grp.MoveNext()
        Loop
        rst_grp.Close()
    End Sub

    ''' <summary>
    ''' Loads the classification names into ComboBox2. If the query fails, only the blank item is
    ''' left.
    ''' </summary>
    Private Sub carga_cb2()
        Try
            ComboBox2.Items.Clear()
            ' The blank item lets the operator leave the classification empty. The save handlers
            ' then store "Unclassified" or "Sin Clasificar" instead.
            ComboBox2.Items.Add("")
            Dim rst_cb As New Recordset
            rst_cb.Open("select nombre from clacificar", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While Not rst_cb.EOF
                ComboBox2.Items.Add(rst_cb.Fields("nombre").Value.ToString)
                rst_cb.MoveNext()
            Loop
            rst_cb.Close()
            rst_cb = Nothing
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Dials the number shown in Label14; an empty label does nothing. When telefono is set, the
    ''' remote phone application places the call. Otherwise the call goes through TAPI's
    ''' RequestMakeCall, with a call comment in the active language. Errors are discarded.
    ''' </summary>
    Private Sub Label14_Click(sender As Object, e As EventArgs) Handles Label14.Click
        Dim objApp As RequestMakeCall
        Dim doubleInc As Double
        Dim objAppDeap As JustRemotePhone.RemotePhoneService.Application
        Dim doubleSeg As Double
        Dim now As Date
        Dim Salir As Date
        Dim Salir2 As Date

        Try
            If Label14.Text <> "" Then
                objApp = New RequestMakeCallClass 'creamos un nuevo objeto
                objAppDeap = New JustRemotePhone.RemotePhoneService.Application("JustPhone")

                ' In the English branch, the remote path runs only when the application state is
                ' Running_Closed. In any other state no call is placed.
                If idioma = "English" Then
                    If telefono Then
                        If objAppDeap.State = ApplicationState.Running_Closed Then
                            ' The connection is started, and then the code waits about two seconds
                            ' after now before calling Phone.Call, which gives the connection time
                            ' to open.
                            objAppDeap.BeginConnect(True)
                            doubleInc = 1.1574074074074073E-05
                            doubleSeg = 2.0
                            now = DateAndTime.Now()
                            now = now.AddSeconds(doubleInc)
                            Salir2 = now.AddSeconds(doubleSeg)
                            ' The wait pumps window messages with DoEvents, so the form keeps
                            ' repainting. This also means other handlers can run during these two
                            ' seconds.
                            Do While DateTime.Compare(DateAndTime.Now(), Salir2) <= 0
                                System.Windows.Forms.Application.DoEvents()
                            Loop
                            objAppDeap.Phone.Call(Label14.Text)
                            objAppDeap.BeginDisconnect()
                            objAppDeap = Nothing
                        End If
                    Else
                        ' The TAPI request passes the application name twice and a localized
                        ' comment. This text is the only difference from the Spanish branch below.
                        objApp.MakeCall(Label14.Text, "Tellatra", "Tellatra", "Operator-Assisted Dialing")
                    End If
                Else
                    If telefono Then
                        objAppDeap.BeginConnect(True)
                        doubleInc = 1.1574074074074073E-05
                        doubleSeg = 2.0
                        now = DateAndTime.Now()
                        now = now.AddSeconds(doubleInc)
                        Salir = now.AddSeconds(doubleSeg)
                        Do While DateTime.Compare(DateAndTime.Now(), Salir) <= 0
                            System.Windows.Forms.Application.DoEvents()
                        Loop
                        objAppDeap.Phone.Call(Label14.Text)
                        objAppDeap.BeginDisconnect()
                        objAppDeap = Nothing
                    Else
                        objApp.MakeCall(Label14.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador")
                    End If
                End If

                objApp = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Same dialing logic as Label14_Click, applied to the number in Label15.
    ''' </summary>
    Private Sub Label15_Click(sender As Object, e As EventArgs) Handles Label15.Click
        Dim objApp As RequestMakeCall
        Dim doubleInc As Double
        Dim objAppDeap As JustRemotePhone.RemotePhoneService.Application
        Dim doubleSeg As Double
        Dim now As Date
        Dim Salir As Date
        Dim Salir2 As Date

        Try
            If Label15.Text <> "" Then
                objApp = New RequestMakeCallClass
                objAppDeap = New JustRemotePhone.RemotePhoneService.Application("JustPhone")

                If idioma = "English" Then
                    If telefono Then
                        If objAppDeap.State = ApplicationState.Running_Closed Then
                            objAppDeap.BeginConnect(True)
                            doubleInc = 1.1574074074074073E-05
                            doubleSeg = 2.0
                            now = DateAndTime.Now()
                            now = now.AddSeconds(doubleInc)
                            Salir2 = now.AddSeconds(doubleSeg)
                            Do While DateTime.Compare(DateAndTime.Now(), Salir2) <= 0
                                System.Windows.Forms.Application.DoEvents()
                            Loop
                            objAppDeap.Phone.Call(Label15.Text)
                            objAppDeap.BeginDisconnect()
                            objAppDeap = Nothing
                        End If
                    Else
                        objApp.MakeCall(Label15.Text, "Tellatra", "Tellatra", "Operator-Assisted Dialing")
                    End If
                Else
                    If telefono Then
                        objAppDeap.BeginConnect(True)
                        doubleInc = 1.1574074074074073E-05
                        doubleSeg = 2.0
                        now = DateAndTime.Now()
                        now = now.AddSeconds(doubleInc)
                        Salir = now.AddSeconds(doubleSeg)
                        Do While DateTime.Compare(DateAndTime.Now(), Salir) <= 0
                            System.Windows.Forms.Application.DoEvents()
                        Loop
                        objAppDeap.Phone.Call(Label15.Text)
                        objAppDeap.BeginDisconnect()
                        objAppDeap = Nothing
                    Else
                        objApp.MakeCall(Label15.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador")
                    End If
                End If

                objApp = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Same dialing logic as Label14_Click, applied to the number in Label16.
    ''' </summary>
    Private Sub Label16_Click(sender As Object, e As EventArgs) Handles Label16.Click
        Dim objApp As RequestMakeCall
        Dim doubleInc As Double
        Dim objAppDeap As JustRemotePhone.RemotePhoneService.Application
        Dim doubleSeg As Double
        Dim now As Date
        Dim Salir As Date
        Dim Salir2 As Date

        Try
            If Label16.Text <> "" Then
                objApp = New RequestMakeCallClass
                objAppDeap = New JustRemotePhone.RemotePhoneService.Application("JustPhone")

                If idioma = "English" Then

                    If telefono Then
                        If objAppDeap.State = ApplicationState.Running_Closed Then
                            objAppDeap.BeginConnect(True)
                            doubleInc = 1.1574074074074073E-05
                            doubleSeg = 2.0
                            now = DateAndTime.Now()
                            now = now.AddSeconds(doubleInc)
                            Salir2 = now.AddSeconds(doubleSeg)
                            Do While DateTime.Compare(DateAndTime.Now(), Salir2) <= 0
                                System.Windows.Forms.Application.DoEvents()
                            Loop
                            objAppDeap.Phone.Call(Label16.Text)
                            objAppDeap.BeginDisconnect()
                            objAppDeap = Nothing
                        End If
                    Else
                        objApp.MakeCall(Label16.Text, "Tellatra", "Tellatra", "Operator-Assisted Dialing")
                    End If
                Else
                    If telefono Then
                        objAppDeap.BeginConnect(True)
                        doubleInc = 1.1574074074074073E-05
                        doubleSeg = 2.0
                        now = DateAndTime.Now()
                        now = now.AddSeconds(doubleInc)
                        Salir = now.AddSeconds(doubleSeg)
                        Do While DateTime.Compare(DateAndTime.Now(), Salir) <= 0
                            System.Windows.Forms.Application.DoEvents()
                        Loop
                        objAppDeap.Phone.Call(Label16.Text)
                        objAppDeap.BeginDisconnect()
                        objAppDeap = Nothing
                    Else
                        objApp.MakeCall(Label16.Text, "Tellatra", "Tellatra", "Marcado Asistido por Operador")
                    End If
                End If

                objApp = Nothing
            End If
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub
    
    Private Sub Label48_Click(sender As Object, e As EventArgs) Handles Label48.Click

    End Sub
    ''' <summary>
    ''' Loads the reminder view for the account into the shared frm_dat_ev and shows it modally.
    ''' </summary>
    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        Try
            frm_dat_ev.recordatorios(Label2.Text, Label3.Text)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Unlike the other dialogs, the IP camera list opens with Show, so it is modeless and this
    ''' form stays usable while it is open.
    ''' </summary>
    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        Try
            Frm_lst_IP.carga_IP(Label2.Text, Label3.Text, Boolean.Parse("True"))
            Frm_lst_IP.Show()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Opens the link dialog for the event and passes the chosen classification and the current
    ''' comment. It first enforces the same required-classification rule as Button8.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Try

            Dim rst As Recordset
            Dim rst1 As Recordset

            ' Classification is required only when clacifi_obl has a row with obligatorio 'True',
            ' clacificar has at least one name and ComboBox2 is empty. If these queries throw, the
            ' error is discarded and the handler continues, so a database fault never blocks the
            ' action.
            Try
                rst = New Recordset
                rst.Open("select obligatorio from clacifi_obl where obligatorio = 'True'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rst.EOF Then
                    rst1 = New Recordset
                    rst1.Open("select nombre from clacificar", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If Not rst1.EOF Then
                        If ComboBox2.Text = "" Then
                            If idioma = "English" Then
                                MsgBox("Choose Clasification", vbExclamation)
                            Else
                                MsgBox("Debe Elegir Clasificación", vbExclamation)
                            End If
                            rst1.Close()
                            rst1 = Nothing
                            rst.Close()
                            rst = Nothing
                            Exit Sub
                        End If
                    End If
                    rst1.Close()
                    rst1 = Nothing
                End If
                rst.Close()
                rst = Nothing
            Catch ex As Exception
                Err.Clear()
            End Try

            Dim comentario As String
            comentario = TextBox1.Text

            Dim clasificacion As String
            clasificacion = ""
            ' An empty selection falls back to the localized "Unclassified" label. Button13,
            ' Button8 and Button7 use the same fallback.
            If ComboBox2.Text <> "" Then
                clasificacion = ComboBox2.Text
            Else
                If idioma = "English" Then
                    clasificacion = "Unclassified"
                Else
                    clasificacion = "Sin Clasificar"
                End If
            End If

            Frm_enlace.enlaces_cta(Label2.Text, Label3.Text, Label5.Text, Label6.Text, False, clasificacion, comentario)
            Frm_enlace.ShowDialog()

        Catch
            Err.Clear()
        End Try
    End Sub

    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        Try

            frm_dat_ev.est_part(Label2.Text, Label5.Text, Label3.Text, Label6.Text)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Once the form is visible, the reminders dialog opens modally if Frmmon.frm_rec is 1.
    ''' </summary>
    Private Sub frm_events_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If Frmmon.frm_rec = 1 Then
            Frm_Recordatorios1.TopLevel = True
            Frm_Recordatorios1.ShowDialog()
        End If
    End Sub
    Private Sub label45_Click(sender As Object, e As EventArgs) Handles label45.Click

    End Sub

    ''' <summary>
    ''' Moves every other pending row of this account and partition from temporales into history,
    ''' using the operator's comment. A comment is required before anything is written.
    ''' </summary>
    Private Sub Button13_Click(sender As Object, e As EventArgs) Handles Button13.Click
        Try
            If TextBox1.Text = "" Then
                If idioma = "English" Then
                    MsgBox("Enter a Comment", vbExclamation)
                Else
                    MsgBox("Ingrese un Comentario", vbExclamation)
                End If
                Exit Sub
            End If

            Dim comentario As String
            comentario = TextBox1.Text
            Dim clasificacion As String
            clasificacion = ""
            If ComboBox2.Text <> "" Then
                clasificacion = ComboBox2.Text
            Else
                If idioma = "English" Then
                    clasificacion = "Unclassified"
                Else
                    clasificacion = "Sin Clasificar"
                End If
            End If
            rst_enlace_ap = New Recordset
            ' Rows are matched on both cuenta_mst and num_part, so other partitions of the same
            ' account are left alone.
            rst_enlace_ap.Open(comando_sql(dbs, "Select * from temporales where cuenta_mst = ? and num_part = ?", Label2.Text, Label5.Text), , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Do While Not rst_enlace_ap.EOF
                ' Rows with priority "9", which is the value Button7 inserts for events left
                ' pending, are skipped and stay in temporales.
                If rst_enlace_ap.Fields("prioridad").Value.ToString <> "9" Then
                    Dim descomentario As String
                    If idioma = "English" Then
                        ' The stored comment is the monitor time, the operator, the typed comment
                        ' and a fixed localized note. Frmmon.Label3 is appended when the row is
                        ' written.
                        descomentario = hora_mon & " - " & operador_trn & " - " & comentario & "Automatic Event Log by Link Opening by the Operator "
                    Else
                        descomentario = hora_mon & " - " & operador_trn & " - " & comentario & " -  Registro Automático del Evento por Enlace Apertura por el Operador "
                    End If
                    ' The fifteen values follow the same order as Button8's history call. hora and
                    ' fecha are parsed back into dates, so a row holding an unparseable value
                    ' throws and stops the loop with a message.
                    hist_dat({rst_enlace_ap.Fields("cuenta_mst").Value.ToString, rst_enlace_ap.Fields("num_part").Value.ToString, rst_enlace_ap.Fields("codigo").Value.ToString, rst_enlace_ap.Fields("tipo").Value.ToString, rst_enlace_ap.Fields("prioridad").Value.ToString, rst_enlace_ap.Fields("descripcion").Value.ToString, rst_enlace_ap.Fields("nom_cuenta").Value.ToString, rst_enlace_ap.Fields("particion").Value.ToString, DateTime.Parse(rst_enlace_ap.Fields("hora").Value.ToString), DateTime.Parse(rst_enlace_ap.Fields("fecha").Value.ToString), descomentario & Frmmon.Label3.Text, rst_enlace_ap.Fields("receptor").Value.ToString, rst_enlace_ap.Fields("linea").Value.ToString, clasificacion, Nothing})
                    ' Deleting the current row and then calling MoveNext lets the loop step past
                    ' the removed record.
                    rst_enlace_ap.Delete(AffectEnum.adAffectCurrent)
                End If
                rst_enlace_ap.MoveNext()
            Loop
            rst_enlace_ap.Close()

        Catch ex As Exception
            Err.Clear()
            ' Errors here are shown to the operator, and the recordset is closed.
            MsgBox(ex.Message)
            If Not rst_enlace_ap Is Nothing Then
                If rst_enlace_ap.State > 0 Then rst_enlace_ap.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reopens the procedure dialog with the stored text, whatever the value of Label21.
    ''' </summary>
    Private Sub Button14_Click(sender As Object, e As EventArgs) Handles Button14.Click
        Frm_procedimiento_evt.carga_procedimeinto(procedimiento_evt)
        Frm_procedimiento_evt.TopLevel = True
        Frm_procedimiento_evt.ShowDialog()
    End Sub
    Private Sub TextBox1_TextChanged(sender As Object, e As EventArgs)
        TextBox1.Text = valida_textbox(TextBox1.Text)

    End Sub

    ''' <summary>
    ''' Opens the follow-up form for the account modally as a top-level window.
    ''' </summary>
    Private Sub Button15_Click(sender As Object, e As EventArgs) Handles Button15.Click
        Try
            frm_seguimiento.carga_seguimiento(Label2.Text, Label3.Text)
            frm_seguimiento.TopLevel = True
            frm_seguimiento.ShowDialog()
        Catch ex As Exception
            Err.Clear()

        End Try

    End Sub

    Private Sub Button16_Click(sender As Object, e As EventArgs) Handles Button16.Click
        Try
            frm_dat_ev.datos_panel(Label2.Text, Label3.Text)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Same shared-form pattern, with the fixed argument 3 passed to emergentes.
    ''' </summary>
    Private Sub Button17_Click(sender As Object, e As EventArgs) Handles Button17.Click
        Try
            frm_dat_ev.emergentes(Label2.Text, Label3.Text, 3)
            frm_dat_ev.ShowDialog()
        Catch ex As Exception
            Err.Clear()

        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the temporales_bkp mark every two seconds while the form is open.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        reg_stacion()
    End Sub

    ''' <summary>
    ''' Only loads data into frm_cam_list; this handler shows no window itself. Errors are shown to
    ''' the operator.
    ''' </summary>
    Private Sub Button19_Click(sender As Object, e As EventArgs) Handles Button19.Click
        Try
            frm_cam_list.carga_ip(Label2.Text, Label5.Text, Label3.Text)
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub Label13_Click(sender As Object, e As EventArgs) Handles Label13.Click

    End Sub

    ''' <summary>
    ''' Attends and closes the event. It checks the classification rule and the comment rule, writes
    ''' history, optionally writes the log, updates the monitor status bar, deletes the backup row
    ''' and closes. Any exception shows a message and leaves the form open.
    ''' </summary>
    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        Try
            Dim rst As Recordset
            Dim rst1 As Recordset

            Try
                rst = New Recordset
                rst.Open("select obligatorio from clacifi_obl where obligatorio = 'True'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                If Not rst.EOF Then
                    rst1 = New Recordset
                    rst1.Open("select nombre from clacificar", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If Not rst1.EOF Then
                        If ComboBox2.Text = "" Then
                            If idioma = "English" Then
                                MsgBox("Choose Clasification", vbExclamation)
                            Else
                                MsgBox("Debe Elegir Clasificación", vbExclamation)
                            End If
                            rst1.Close()
                            rst1 = Nothing
                            rst.Close()
                            rst = Nothing

                            Exit Sub
                        End If
                    End If
                    rst1.Close()
                    rst1 = Nothing
                End If
                rst.Close()
                rst = Nothing
            Catch ex As Exception
                Err.Clear()
            End Try

            ' A comment is required whenever either priority label holds "1" or "2".
            If Label21.Text = "1" Or Label21.Text = "2" Or Label46.Text = "1" Or Label46.Text = "2" Then
                If TextBox1.Text = "" Then
                    If idioma = "English" Then
                        MsgBox("Enter a Comment", vbExclamation)
                    Else
                        MsgBox("Ingrese un Comentario", vbExclamation)
                    End If
                    Exit Sub
                End If
            End If

            ' A positive value in Label46 replaces Label21 before saving. For example, Label21 "5"
            ' with Label46 "2" is recorded with priority "2". When Label46 is blank or "0",
            ' Label21 is kept.
            If Val(Label46.Text) > 0 Then
                Label21.Text = Label46.Text
            End If

            Dim clasificacion As String
            clasificacion = ""
            If ComboBox2.Text <> "" Then
                clasificacion = ComboBox2.Text
            Else
                If idioma = "English" Then
                    clasificacion = "Unclassified"
                Else
                    clasificacion = "Sin Clasificar"
                End If
            End If

            ' The history comment is Label56 and the typed comment joined by a newline. Label20
            ' and Label19 must parse as time and date, or the save fails before anything is
            ' written.
            hist_dat({Label2.Text, Label5.Text, Label18.Text, Label23.Text, Label21.Text, Label25.Text, Label3.Text, Label6.Text, DateTime.Parse(Label20.Text), DateTime.Parse(Label19.Text), Label56.Text & vbNewLine & TextBox1.Text, Label53.Text, Label55.Text, clasificacion, Nothing})
            ' When CheckBox1 is ticked, the same event is also passed to Frmmon.bitc_dat_e with a
            ' final "0".
            If CheckBox1.Checked = "True" Then
                Frmmon.bitc_dat_e(Label2.Text, Label5.Text, Label18.Text, Label23.Text, Label21.Text, Label25.Text, Label3.Text, Label6.Text, Label56.Text & vbNewLine & TextBox1.Text, CDate(Label20.Text), CDate(Label19.Text), "0")
            End If

            ' The monitor's status bar shows the event just handled, with its priority field set
            ' to "9".
            Frmmon.ToolStripStatusLabel1.Text = FormatDateTime(DateTime.Parse(Label20.Text), DateFormat.LongTime)
            Frmmon.ToolStripStatusLabel2.Text = Label2.Text
            Frmmon.ToolStripStatusLabel3.Text = Label3.Text
            Frmmon.ToolStripStatusLabel4.Text = Label5.Text
            Frmmon.ToolStripStatusLabel5.Text = Label6.Text
            Frmmon.ToolStripStatusLabel6.Text = CStr(9)
            Frmmon.ToolStripStatusLabel7.Text = Label18.Text
            Frmmon.ToolStripStatusLabel8.Text = Label23.Text
            Frmmon.ToolStripStatusLabel9.Text = Label25.Text

            ' The backup row is deleted only after history has been written. If an earlier step
            ' throws, the row survives and the form stays open.
            comando_sql(dbs, "delete from temporales_bkp where indice = ?", indice_evt).Execute()
            Button13.Enabled = False
            ' Disabling Button13 before closing also marks the event as done for any later read of
            ' its state.
            Me.Close()
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Toggles the GroupBox2 panel. The button turns OrangeRed when the panel is hidden and
    ''' DarkGreen when it is shown.
    ''' </summary>
    Private Sub Button18_Click(sender As Object, e As EventArgs) Handles Button18.Click
        If GroupBox2.Visible Then
            GroupBox2.Visible = False
            Button18.BackColor = Color.OrangeRed
        ElseIf Not GroupBox2.Visible Then
            GroupBox2.Visible = True
            Button18.BackColor = Color.DarkGreen
        End If


    End Sub
    ''' <summary>
    ''' Leaves the event pending by inserting it back into temporales with priority 9, then deletes
    ''' the backup row and closes.
    ''' </summary>
    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click

        ' A priority of "1" or "2" is copied into Label46, which the insert stores in the com
        ' column. This keeps the original priority even though the row is saved as 9.
        If Label21.Text = "1" Or Label21.Text = "2" Then
            Label46.Text = Label21.Text
        End If
        Try
            Dim ind As String
            Dim clasificacion As String
            ' estado becomes "O" while Button13 is still enabled, and empty once it has been
            ' disabled.
            If Button13.Enabled Then
                ind = "O"
            Else
                ind = ""
            End If
            clasificacion = ""
            If ComboBox2.Text <> "" Then
                clasificacion = ComboBox2.Text
            Else
                If idioma = "English" Then
                    clasificacion = "Unclassified"
                Else
                    clasificacion = "Sin Clasificar"
                End If
            End If
            ' The nineteen values match the nineteen columns in order. The date is stored in
            ' short-date format, the time in long-time format, and prioridad is always "9".
            comando_sql(dbs, "insert into temporales (fecha,hora,cuenta_mst,nom_cuenta,particion,num_part,codigo,prioridad,tipo,descripcion,atencion_tmp,comentario,com,color,procedimiento,receptor,linea,estado,clacificar) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)", FormatDateTime(DateTime.Parse(Label19.Text), DateFormat.ShortDate), FormatDateTime(DateTime.Parse(Label20.Text), DateFormat.LongTime), Label2.Text, Label3.Text, Label6.Text, Label5.Text, Label18.Text, CStr(9), Label23.Text, Label25.Text, Label56.Text, TextBox1.Text, Label46.Text, Label50.Text, procedimiento_evt, Label53.Text, Label55.Text, ind, clasificacion).Execute()
            Frmmon.ToolStripStatusLabel1.Text = FormatDateTime(DateTime.Parse(Label20.Text), DateFormat.LongTime)
            Frmmon.ToolStripStatusLabel2.Text = Label2.Text
            Frmmon.ToolStripStatusLabel3.Text = Label3.Text
            Frmmon.ToolStripStatusLabel4.Text = Label5.Text
            Frmmon.ToolStripStatusLabel5.Text = Label6.Text
            Frmmon.ToolStripStatusLabel6.Text = CStr(9)
            Frmmon.ToolStripStatusLabel7.Text = Label18.Text
            Frmmon.ToolStripStatusLabel8.Text = Label23.Text
            Frmmon.ToolStripStatusLabel9.Text = Label25.Text


            ' The backup row is removed only after the insert succeeds, so a failed insert leaves
            ' both the row and the form in place.
            comando_sql(dbs, "delete from temporales_bkp where indice = ?", indice_evt).Execute()
            Button13.Enabled = False
            Me.Close()
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_events_MarginChanged(sender As Object, e As EventArgs) Handles MyBase.MarginChanged

    End Sub
End Class
