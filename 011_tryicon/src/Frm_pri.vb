''' <summary>
''' Shows the web access requests stored in the accesso_php table, and lets the user issue a numeric
''' key for one request or delete it. A timer started on load refreshes the list every ten seconds.
''' Each refresh rebuilds the ListView from the table, listing only rows that still have no clave
''' and a non-empty nombres. Issuing a key queues a message row in correos, writes the key into the
''' request's clave, refreshes the list and opens Frm_cuentas modally. All database work goes
''' through the shared connection dbs, and both buttons find the chosen row by the id kept in
''' subitem 8 of the focused item.
''' </summary>
Public Class Frm_pri
    Dim lengua As New lenguaje
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        ' The timer is stopped while the database work runs, so a slow refresh cannot be
        ' re-entered by the next tick; it restarts once that work ends, whether or not it succeeds.
        Timer1.Enabled = False
        Try
            ' Each tick writes a row whose cuenta is '@'. The refresh on the next line deletes
            ' every such row it reaches, so these rows never appear in the list.
            dbs.Execute("insert into accesso_php (cuenta)values('@')")
            actualiza_lv1()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)
        Finally
            Timer1.Enabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds the list on each call. Subitems are added in a fixed order, so their indexes are 1
    ''' apellidos, 2 empresa, 3 cargo, 4 usuario, 5 correo, 6 telefono1, 7 telefono2, 8 id and 9
    ''' mensaje. Button1 and Button2 read usuario, correo and id by those indexes, so this order
    ''' must not change.
    ''' </summary>
    Private Sub actualiza_lv1()

        Dim rat As New ADODB.Recordset
        Dim itm As ListViewItem
        Dim idr As Long
        ListView1.Items.Clear()
        Try
            ' Rows are deleted through dbs while this cursor is still open.
            rat.Open("select * from accesso_php", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rat.EOF = False
                idr = rat("id").Value
                ' Rows whose cuenta is '@' are removed instead of shown. A null cuenta becomes an
                ' empty string through ToString and is handled as an ordinary row.
                If rat("cuenta").Value.ToString = "@" Then
                    dbs.Execute("delete from accesso_php where id = " & idr)
                Else
                    ' Only rows whose clave is still null are listed, so once Button1 stores a key
                    ' the row drops out on the next refresh. The beep sounds for every row with a
                    ' null clave, even one that is later skipped because its nombres is empty.
                    If IsDBNull(rat("clave").Value) Then
                        Beep()

                        If IsDBNull(rat("nombres").Value) = False Then
                            If Not rat("nombres").Value = "" Then
                                ' The item's own text is nombres, which is index 0 of SubItems, so
                                ' the first added subitem gets index 1.
                                itm = ListView1.Items.Add(rat("nombres").Value.ToString)

                                If IsDBNull(rat("apellidos").Value) = False Then
                                    If rat("apellidos").Value.ToString <> "" Then
                                        ' Add receives the index number converted to text as its
                                        ' first value, and that text is replaced at once. A null
                                        ' or empty column gives an empty subitem, so every listed
                                        ' item has all nine subitems.
                                        itm.SubItems.Add(1).Text = rat("apellidos").Value.ToString
                                    Else
                                        itm.SubItems.Add(1).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(1).Text = ""
                                End If



                                If IsDBNull(rat("empresa").Value) = False Then
                                    If rat("empresa").Value.ToString <> "" Then
                                        itm.SubItems.Add(2).Text = rat("empresa").Value.ToString
                                    Else
                                        itm.SubItems.Add(2).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(2).Text = ""
                                End If



                                If IsDBNull(rat("cargo").Value) = False Then
                                    If rat("cargo").Value.ToString <> "" Then
                                        itm.SubItems.Add(3).Text = rat("cargo").Value.ToString
                                    Else
                                        itm.SubItems.Add(3).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(3).Text = ""
                                End If

                                If IsDBNull(rat("usuario").Value) = False Then
                                    If rat("usuario").Value.ToString <> "" Then
                                        itm.SubItems.Add(4).Text = rat("usuario").Value.ToString
                                    Else
                                        itm.SubItems.Add(4).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(4).Text = ""
                                End If


                                If IsDBNull(rat("correo").Value) = False Then
                                    If rat("correo").Value.ToString <> "" Then
                                        itm.SubItems.Add(5).Text = rat("correo").Value.ToString
                                    Else
                                        itm.SubItems.Add(5).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(5).Text = ""
                                End If

                                If IsDBNull(rat("telefono1").Value) = False Then
                                    If rat("telefono1").Value.ToString <> "" Then
                                        itm.SubItems.Add(6).Text = rat("telefono1").Value.ToString
                                    Else
                                        itm.SubItems.Add(6).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(6).Text = ""
                                End If

                                If IsDBNull(rat("telefono2").Value) = False Then
                                    If rat("telefono2").Value.ToString <> "" Then
                                        itm.SubItems.Add(7).Text = rat("telefono2").Value.ToString
                                    Else
                                        itm.SubItems.Add(7).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(7).Text = ""
                                End If

                                If IsDBNull(rat("id").Value) = False Then
                                    If rat("id").Value.ToString <> "" Then
                                        itm.SubItems.Add(8).Text = rat("id").Value.ToString
                                    Else
                                        itm.SubItems.Add(8).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(8).Text = ""
                                End If

                                If IsDBNull(rat("mensaje").Value) = False Then
                                    If rat("mensaje").Value.ToString <> "" Then
                                        itm.SubItems.Add(9).Text = rat("mensaje").Value.ToString
                                    Else
                                        itm.SubItems.Add(9).Text = ""

                                    End If
                                Else
                                    itm.SubItems.Add(9).Text = ""
                                End If
                                itm = Nothing
                            End If
                        End If

                    End If
                End If
                rat.MoveNext()
            Loop
            rat.Close()
            rat = Nothing

        Catch ex As Exception
            ' Any error ends the refresh and leaves the rows added so far. An open recordset has
            ' State above zero and is closed here. The error is shown to the user.
            If rat.State > 0 Then rat.Close()
            MsgBox(ex.Message, MsgBoxStyle.Exclamation)

        End Try
    End Sub
    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Letters, digits and control characters such as Backspace pass through. Any other
        ' character is discarded by marking the event handled.
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            e.Handled = False
        Else
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' Runs sql on dbs with each ? placeholder bound, in order, to the matching string in valores
    ''' as a text input parameter. The parameter size is the string length but at least one, so
    ''' 'abc' gets size 3 and an empty string still gets size 1.
    ''' </summary>
    Private Sub EjecutarConParametros(ByVal sql As String, ByVal ParamArray valores() As String)
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql
        cmd.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As String In valores
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next
        cmd.Execute()
    End Sub
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then

                Dim otp As Long
                ' Four bytes from the cryptographic generator make one unsigned 32-bit value.
                Dim bytesAzar(3) As Byte
                Using rng As New System.Security.Cryptography.RNGCryptoServiceProvider
                    rng.GetBytes(bytesAzar)
                End Using
                ' The remainder lies between 0 and 88888888, so the key ranges from 11111112 to
                ' 100000000. For example, a value of 5 gives 99999995.
                otp = 100000000 - (BitConverter.ToUInt32(bytesAzar, 0) Mod 88888889UI)


                ' 'English' selects the English text, and any other idioma selects the Spanish
                ' text. The four parameters fill prioridad, codigo, descripcion and mail in that
                ' order: a line naming the usuario from subitem 4, the key, a user and password
                ' text, and the correo from subitem 5.
                Select Case idioma
                    Case "English"
                        EjecutarConParametros("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,mail) VALUES ('0000','MONITORING SYSTEM','PRINCIPAL','ASSIGN OF WEB ACCESS KEY',?,?,?,'001',?)", "Your System User is: " & Me.ListView1.FocusedItem.SubItems(4).Text & vbCrLf, CStr(otp), "User: " & Me.ListView1.FocusedItem.SubItems(4).Text & vbCrLf & "Password: " & otp & vbCrLf, Me.ListView1.FocusedItem.SubItems(5).Text)

                    Case Else
                        EjecutarConParametros("insert into correos (cuenta,nom_cuenta,particion,tipo,prioridad,codigo,descripcion,num_part,mail) VALUES ('0000','SISTEMA DE MONITOREO','PRINCIPAL','ASIGNACION DE CLAVE DE ACCESSO WEB',?,?,?,'001',?)", "Su Usuario del Sistema es : " & Me.ListView1.FocusedItem.SubItems(4).Text & vbCrLf, CStr(otp), "Usuario: " & Me.ListView1.FocusedItem.SubItems(4).Text & vbCrLf & "Password: " & otp & vbCrLf, Me.ListView1.FocusedItem.SubItems(5).Text)


                End Select
                ' Storing the key in clave takes the request out of the list on the refresh below.
                ' The row is matched by the id held in subitem 8.
                EjecutarConParametros("update accesso_php set clave = ? where id = ?", CStr(otp), Me.ListView1.FocusedItem.SubItems(8).Text)


                actualiza_lv1()
                ' Frm_cuentas opens modally in every branch, whether or not a key was issued.
                Frm_cuentas.TopLevel = True
                Frm_cuentas.ShowDialog()
            Else
                Frm_cuentas.TopLevel = True
                Frm_cuentas.ShowDialog()
            End If

        Else
            Frm_cuentas.TopLevel = True
            Frm_cuentas.ShowDialog()
        End If
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        ' Nothing happens without a selection. On Yes, the request row with the focused item's id
        ' is deleted and the list is rebuilt.
        If ListView1.Items.Count > 0 Then
            If ListView1.SelectedItems.Count > 0 Then
                Dim ans As String

                Select Case idioma
                    Case "English"
                        ans = MsgBox("You Want to Delete the Application List Web Access", MsgBoxStyle.YesNo, "Warning")


                    Case Else
                        ans = MsgBox("Desea Eliminar la Solicitud del Listado de Acceso Web", MsgBoxStyle.YesNo, "Advertencia")
                End Select

                If ans = MsgBoxResult.Yes Then
                    EjecutarConParametros("Delete from accesso_php where id = ?", Me.ListView1.FocusedItem.SubItems(8).Text)
                    actualiza_lv1()


                End If
            End If
        End If
    End Sub

    Private Sub Frm_pri_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' An interval of 10000 milliseconds gives one refresh every ten seconds. A tick pauses the
        ' timer only while its own work runs.
        Timer1.Interval = 10000
        Timer1.Enabled = True
    End Sub

    
End Class
