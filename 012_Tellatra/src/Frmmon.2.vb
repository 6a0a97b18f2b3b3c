' Polls the database on a background thread and opens camera pop-up windows for pending pop-up
' requests. abrir_popup loops every two seconds while CheckBox2 is checked, reading pop_up_cam
' rows, matching them to temporales rows and recording each opened window in vt_pop_up under a
' random four-digit index. abre_formulario picks a viewer and hands the data to a pop-up
' container, and FormularioActivo checks open forms against vt_pop_up so a request already on
' screen is not opened again. inicia_pop_up starts the polling thread, and abrir_popup calls it
' again to restart itself after an uncaught failure. limpia_evt separately blanks the fields of
' frm_events.
Imports System.Threading
Imports System.Management
Imports AxAXVLC
Imports ADODB

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    '----------------Limpia variables de eventos---------------------------
    Private Sub limpia_evt()
        ' Resets every listed label and TextBox1 to empty and unchecks CheckBox1, so no value from
        ' a previous event remains on frm_events.
        frm_events.Label2.Text = ""
        frm_events.Label3.Text = ""
        frm_events.Label5.Text = ""
        frm_events.Label6.Text = ""
        frm_events.Label8.Text = ""
        frm_events.Label10.Text = ""
        frm_events.Label53.Text = ""
        frm_events.Label55.Text = ""
        frm_events.Label14.Text = ""
        frm_events.Label15.Text = ""
        frm_events.Label16.Text = ""
        frm_events.Label18.Text = ""
        frm_events.Label19.Text = ""
        frm_events.Label20.Text = ""
        frm_events.Label21.Text = ""
        frm_events.Label23.Text = ""
        frm_events.Label25.Text = ""
        frm_events.Label26.Text = ""
        frm_events.Label29.Text = ""
        frm_events.Label30.Text = ""
        frm_events.Label31.Text = ""
        frm_events.Label32.Text = ""
        frm_events.Label33.Text = ""
        frm_events.Label34.Text = ""
        frm_events.Label35.Text = ""
        frm_events.Label36.Text = ""
        frm_events.Label37.Text = ""
        frm_events.Label38.Text = ""
        frm_events.Label39.Text = ""
        frm_events.Label40.Text = ""
        frm_events.Label41.Text = ""
        frm_events.CheckBox1.Checked = False
        frm_events.label45.Text = ""
        frm_events.Label46.Text = ""
        frm_events.Label48.Text = ""
        frm_events.Label50.Text = ""
        frm_events.Label51.Text = ""
        frm_events.Label56.Text = ""
        frm_events.TextBox1.Text = ""
    End Sub
#Region "Pop_up_camaras"
    '----------------try pop up-----------------
    Private Sub abrir_popup()
        ' Declared outside the loop so the outer Catch can close whichever recordsets are still
        ' open when it runs.
        Dim rst As ADODB.Recordset
        Dim rst3 As ADODB.Recordset
        Dim rst1 As ADODB.Recordset
        Try
            ' Endless polling loop with no exit condition; it runs until an exception escapes the
            ' inner Try or the thread ends.
            Do
                Try
                    ' The checkbox is read on each pass, so unchecking it pauses polling without
                    ' stopping the thread.
                    If CheckBox2.Checked = True Then
                        rst = New ADODB.Recordset
                        rst.Open("select * from pop_up_cam", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        Do While rst.EOF = False
                            ' The id field text is converted implicitly to Double; a non-numeric
                            ' id throws, and the inner Catch then skips the rest of this pass.
                            Dim id_pop_up As Double = rst.Fields("id").Value.ToString
                            rst1 = New ADODB.Recordset
                            rst1.Open("select indice, id_pop_up, descripcion,cuenta_mst, nom_cuenta from temporales where id_pop_up = '" & id_pop_up & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ' A request is opened only while a temporales row still refers to it;
                            ' otherwise the Else branch deletes it.
                            If rst1.EOF = False Then
                                rst3 = New ADODB.Recordset
                                rst3.Open("select * from vt_pop_up where id_pop_up_vt = '" & id_pop_up & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                If rst3.EOF = False Then
                                    Try

                                        ' FormularioActivo is asked about the recorded index; if
                                        ' it reports a matching pop-up is open, nothing is opened
                                        ' for this row on this pass.
                                        If FormularioActivo(rst3.Fields("indice_vt").Value.ToString()) = False Then
                                            ' Random.Next excludes its upper bound, so the index
                                            ' is 9001 to 9998 and always four digits, which
                                            ' FormularioActivo relies on when it reads the first
                                            ' four characters of a form name.
                                            Dim ind As Integer = New Random().Next(9001, 9999)
                                            ' The row is inserted before the window is opened, so
                                            ' the index is recorded even if abre_formulario then
                                            ' fails.
                                            dbs.Execute("insert into vt_pop_up (indice_vt,id_pop_up_vt) values ('" & ind & "','" & id_pop_up & "')")
                                            ' Slots 0 to 11 are filled in the order
                                            ' abre_formulario reads them; slot 12 stays Nothing.
                                            Dim variables(12) As String
                                            Try
                                                variables(0) = rst.Fields("zona").Value.ToString
                                                variables(1) = rst.Fields("chrome").Value.ToString
                                                variables(2) = rst.Fields("vlc_player").Value.ToString
                                                variables(3) = rst.Fields("direccion_ip").Value.ToString
                                                variables(4) = rst.Fields("area").Value.ToString
                                                variables(5) = rst.Fields("usuario").Value.ToString
                                                variables(6) = rst.Fields("password").Value.ToString
                                                variables(7) = rst.Fields("grabador").Value.ToString
                                                variables(8) = rst1.Fields("descripcion").Value.ToString
                                                variables(9) = rst1.Fields("cuenta_mst").Value.ToString
                                                variables(10) = rst1.Fields("nom_cuenta").Value.ToString
                                                ' With index 9123 the form name is
                                                ' "9123_pop_up_frm".
                                                variables(11) = ind & "_pop_up_frm"
                                                abre_formulario(variables)
                                            Catch ex4 As Exception
                                                Err.Clear()
                                            End Try

                                        End If
                                    Catch ex3 As Exception
                                        Err.Clear()
                                    End Try
                                Else
                                    ' No vt_pop_up row exists yet, so the request is opened
                                    ' without calling FormularioActivo.
                                    Dim ind As Integer = New Random().Next(9001, 9999)
                                    dbs.Execute("insert into vt_pop_up (indice_vt,id_pop_up_vt) values ('" & ind & "','" & id_pop_up & "')")
                                    Dim variables(12) As String
                                    Try
                                        variables(0) = rst.Fields("zona").Value.ToString
                                        variables(1) = rst.Fields("chrome").Value.ToString
                                        variables(2) = rst.Fields("vlc_player").Value.ToString
                                        variables(3) = rst.Fields("direccion_ip").Value.ToString
                                        variables(4) = rst.Fields("area").Value.ToString
                                        variables(5) = rst.Fields("usuario").Value.ToString
                                        variables(6) = rst.Fields("password").Value.ToString
                                        variables(7) = rst.Fields("grabador").Value.ToString
                                        variables(8) = rst1.Fields("descripcion").Value.ToString
                                        variables(9) = rst1.Fields("cuenta_mst").Value.ToString
                                        variables(10) = rst1.Fields("nom_cuenta").Value.ToString
                                        variables(11) = ind & "_pop_up_frm"
                                        abre_formulario(variables)
                                    Catch ex5 As Exception
                                        Err.Clear()
                                    End Try
                                End If
                                rst3.Close()
                                rst3 = Nothing
                            Else
                                ' Removes the request and every vt_pop_up row that points to it
                                ' once no temporales row remains.
                                dbs.Execute("delete from pop_up_cam where id = '" & id_pop_up & "'")
                                dbs.Execute("delete from vt_pop_up where id_pop_up_vt = '" & id_pop_up & "'")
                            End If
                            rst1.Close()
                            rst1 = Nothing
                            rst.MoveNext()
                        Loop
                        rst.Close()
                        rst = Nothing
                    End If
                Catch ex4 As Exception
                    ' A failure anywhere in one pass abandons the remaining rows of that pass;
                    ' they are tried again after the sleep.
                    Err.Clear()
                End Try
                ' Sets the two-second polling interval between passes.
                Thread.Sleep(2000)
            Loop

        Catch ex As Exception
            Err.Clear()
            ' Reached only by exceptions thrown outside the inner Try, such as from Thread.Sleep.
            ' Each recordset is closed only if its State shows it open.
            If Not rst Is Nothing Then
                If rst.State > 0 Then
                    rst.Close()
                End If
                rst = Nothing
            End If
            If Not rst3 Is Nothing Then
                If rst3.State > 0 Then
                    rst3.Close()
                End If
                rst3 = Nothing
            End If
            If Not rst1 Is Nothing Then
                If rst1.State > 0 Then
                    rst1.Close()
                End If
                rst1 = Nothing
            End If
            ' Starts a fresh thread running this method, so polling continues while the current
            ' thread returns.
            inicia_pop_up()
        End Try

    End Sub
    '----------------Inicia el try para la comprobación de cada nuevo pop_up------------

    Private Sub inicia_pop_up()
        Try
            ' thread_pop_up always holds the most recently started polling thread.
            thread_pop_up = New System.Threading.Thread(AddressOf abrir_popup)
            thread_pop_up.Start()
        Catch ex As Exception
            Err.Clear()

            ' Retries once with a new thread; an exception here is not caught and reaches the
            ' caller.
            thread_pop_up = New System.Threading.Thread(AddressOf abrir_popup)
            thread_pop_up.Start()
        End Try
    End Sub
    '---------------------------------¿Abre el formulario web para sistema integrado?----------------------------------------
    Private Function abre_formulario(ByVal variables) As Boolean
        ' Expects at least twelve elements in the order built by abrir_popup: zone, chrome flag,
        ' VLC flag, address, area, user, password, recorder flag, description, account number,
        ' account name and form name.
        Dim px1 As String = variables(0)
        Dim px2 As String = variables(1)
        Dim px3 As String = variables(2)
        Dim px4 As String = variables(3)
        Dim px5 As String = variables(4)
        Dim px6 As String = variables(5)
        Dim px7 As String = variables(6)
        Dim px8 As String = variables(7)
        Dim px9 As String = variables(8)
        Dim px10 As String = variables(9)
        Dim px11 As String = variables(10)
        Dim px12 As String = variables(11)
        Try
            Dim nav As String = ""
            ' The flags are compared with the text "True". VLC is checked second, so it wins when
            ' both flags are set, and "iexplorer" is used when neither is set.
            If px2 = "True" Then
                nav = "chome"
            End If
            If px3 = "True" Then
                nav = "vlc_player"
            End If
            If nav = "" Then
                nav = "iexplorer"
            End If
            ' Order of the data passed to the container: address, account number, account name,
            ' area, form name; slot 5 is left Nothing.
            Dim var(5) As String
            var(0) = px4
            var(1) = px10
            var(2) = px11
            var(3) = px5
            var(4) = px12
            ' A non-empty zone limits the pop-up to the matching user value; an empty zone falls
            ' through to the recorder check.
            If Not px1 = "" Then
                ' Val reads the leading number, so "3" and "3 norte" both give 3, and text with no
                ' leading digits gives 0.
                Dim val_frm As Integer = CInt(Val(px1))
                Dim valor_usuario As Integer = Valor_usr(px9)
                ' The window opens only when the zone number equals what Valor_usr returns for the
                ' description; otherwise the result stays False.
                If val_frm = valor_usuario Then
                    ' VLC requests go to pop_up_cam_frm2 with the plain address; browser requests
                    ' go to pop_up_cam_frm1.
                    If True = (nav = "vlc_player") Then
                        Delegates_pop_up_cam.pop_up_cam_frm2.Container_pop_up.appendtext(Me, var)
                        abre_formulario = True
                    ElseIf True = (nav = "iexplorer" Or nav = "chome") Then
                        ' Credentials are put into the URL only when both user and password are
                        ' non-empty; otherwise the plain address is sent.
                        If Not px6 = "" Then
                            If Not px7 = "" Then
                                Dim var1(5) As String
                                ' User U, password P and address A give "http://U:P@A".
                                var1(0) = "http://" & px6 & ":" & px7 & "@" & px4
                                var1(1) = px10
                                var1(2) = px11
                                var1(3) = px5
                                var1(4) = px12
                                Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Me, var1)
                                abre_formulario = True
                            Else
                                Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Me, var)
                                abre_formulario = True
                            End If
                        Else
                            Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Me, var)
                            abre_formulario = True
                        End If
                    End If
                End If
            Else
                ' With no zone, a pop-up opens only when the recorder flag is "True"; the branches
                ' below repeat the zone case.
                If px8 = "True" Then
                    If True = (nav = "vlc_player") Then
                        Delegates_pop_up_cam.pop_up_cam_frm2.Container_pop_up.appendtext(Me, var)
                        abre_formulario = True
                    ElseIf True = (nav = "iexplorer" Or nav = "chome") Then
                        If Not px6 = "" Then
                            If Not px7 = "" Then
                                Dim var1(5) As String
                                var1(0) = "http://" & px6 & ":" & px7 & "@" & px4
                                var1(1) = px10
                                var1(2) = px11
                                var1(3) = px5
                                var1(4) = px12
                                Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Me, var1)
                                abre_formulario = True
                            Else
                                Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Me, var)
                                abre_formulario = True
                            End If
                        Else
                            Delegates_pop_up_cam.pop_up_cam_frm1.Container_pop_up.appendtext(Me, var)
                            abre_formulario = True
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error leaves the function returning False, the default for a Boolean result that
            ' was never assigned.
            Err.Clear()
        End Try


    End Function
    '-----------------Revisa si el formulario esta abierto para pop_up_camaras-------------------------------
    Private Function FormularioActivo(ByVal NmbFormulario As String) As Boolean
        Try
            Dim frm As Form
            ' Only forms whose names contain "pop_up_frm" are checked; any other open form is
            ' ignored.
            For Each frm In Application.OpenForms
                If InStr(frm.Name, "pop_up_frm") > 0 Then
                    ' The form's index is taken from the first four characters of its name, so
                    ' "9123_pop_up_frm" gives 9123 and is compared numerically with the requested
                    ' index.
                    If Val(Strings.Left(frm.Name, 4)) = Val(NmbFormulario) Then
                        Return True
                    Else
                        ' For a pop-up whose index differs, the code checks whether that index is
                        ' still recorded in vt_pop_up.
                        Dim rst1 As ADODB.Recordset
                        rst1 = New ADODB.Recordset
                        rst1.Open("select indice_vt from vt_pop_up where indice_vt = '" & (Val(Strings.Left(frm.Name, 4))) & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                        If Not rst1.EOF Then
                            rst1.Close()
                            rst1 = Nothing
                            ' True is returned as soon as any open pop-up has a recorded index,
                            ' whichever request it belongs to, so one open pop-up blocks new ones
                            ' while its row exists.
                            Return True
                        End If
                        rst1.Close()
                        rst1 = Nothing
                    End If
                End If
            Next
            ' Reached when no pop-up form is open or none of them matched.
            Return False
        Catch ex As Exception
            Err.Clear()
            ' A query or enumeration error is reported as no open form, so the caller may open a
            ' new window.
            Return False
        End Try
    End Function

#End Region
End Class
