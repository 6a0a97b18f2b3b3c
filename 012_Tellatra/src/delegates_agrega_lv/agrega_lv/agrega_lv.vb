' Shows pending event rows from the temporales table in a ListView and adds only the rows that are
' not already listed. The entry point is apendtext. When it is called from another thread, it
' first moves the call to the form's thread. It then opens a connection through carga_db and picks
' one of three queries based on the shared filtrar_evento and omitir_evento values. Each row that
' passes the station, duplicate and null checks goes to tipo_prio1, which builds a twelve-column
' item coloured by its prioridad. Items added here keep indice in column 9, which is both the
' duplicate key here and the key the removal module checks against the table.
Namespace delegates_agrega_lv.agrega_lv
Public Module agrega_lv
    Private rst_99 As ADODB.Recordset
    Private rst_eli As ADODB.Recordset
    ''' <summary>
    ''' A missing or disposed form or list ends the call at once with no effect. When ver_estaciones
    ''' is 0, rows whose Color field is non-zero are hidden; any other value shows them. Errors are
    ''' caught and cleared at every level, so a bad row is skipped and a failed query simply adds
    ''' nothing more.
    ''' </summary>
    Sub apendtext(ByVal form As Form, ByVal lv1 As ListView, ByVal ver_estaciones As Integer)
        Try
            If form Is Nothing Then Exit Sub
            If form.IsDisposed Then Exit Sub
            If lv1 Is Nothing Then Exit Sub
            If lv1.IsDisposed Then Exit Sub
            ' Control.Invoke runs the same call on the thread that owns the form and waits for it
            ' to finish. This code therefore touches the list only on that thread, and the
            ' re-entered call takes the Else branch.
            If form.InvokeRequired Then
                Dim d As New DELappendText(AddressOf apendtext)
                form.Invoke(d, New Object() {form, lv1, ver_estaciones})
            Else
                Dim RST_TMP As ADODB.Recordset
                Dim cn As ADODB.Connection
                Try
                    ' A fresh connection is created for each call and closed at the end, both on
                    ' success and in the Catch below. Rows are read only when carga_db returns
                    ' True.
                    cn = New ADODB.Connection
                    If carga_db(cn, "tellatra") Then
                        RST_TMP = New ADODB.Recordset
                        ' filtrar_evento takes precedence. When it is set, only rows of that tipo
                        ' are read; otherwise a set omitir_evento excludes one tipo, and with both
                        ' empty all rows are read. Each query returns at most 300 rows, sorted
                        ' within each prioridad by fecha ascending and then by hora descending.
                        If filtrar_evento <> "" Then
                            ' The recordset is read-only, since the rows are only read. Rows arrive in
                            ' ascending prioridad, so 0 comes before 1 and 1 before 9.
                            RST_TMP.Open(comando_param(cn, "select * from temporales where tipo = ? ORDER BY prioridad ASC, fecha,hora desc limit 300", "tipo", filtrar_evento), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                        Else
                            If omitir_evento <> "" Then
                                ' The tipo value is bound as a parameter through comando_param
                                ' rather than joined into the SQL text. Open's connection argument
                                ' is left empty because the command already carries its
                                ' connection.
                                RST_TMP.Open(comando_param(cn, "select * from temporales where tipo != ? ORDER BY prioridad ASC, fecha,hora desc limit 300", "tipo", omitir_evento), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            Else
                                ' With no filter there is no command object, so the plain SQL
                                ' string needs the connection passed to Open directly.
                                RST_TMP.Open("select * from temporales ORDER BY prioridad ASC, fecha,hora desc limit 300", cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            End If

                        End If

                        Dim indice As String
                        While Not RST_TMP.EOF
                            ' A DBNull indice gives an empty string here, and that row is still
                            ' dropped later by the null check on indice.
                            indice = RST_TMP.Fields("indice").Value.ToString
                            ' Every skip inside this Try uses Exit Try, which lands on MoveNext,
                            ' so one bad row does not stop the loop.
                            Try
                                If ver_estaciones = 0 AndAlso Val(RST_TMP.Fields("Color").Value.ToString) <> 0 Then Exit Try ' no mostrar estaciones
                                ' verificamos si este evento ya esta en la grilla
                                If lv1.Items.Count > 0 Then
                                    ' The count is checked before each row, not after adding, so
                                    ' the list can hold 301 items. At 300 the test 300 > 300 fails
                                    ' and one more row can be added; on the next row the count of
                                    ' 301 passes the test, and the call closes its recordset and
                                    ' connection and returns.
                                    If lv1.Items.Count > 300 Then
                                        RST_TMP.Close()
                                        RST_TMP = Nothing
                                        cn.Close()
                                        cn = Nothing
                                        Exit Sub
                                    End If
                                    ' Val(indice).ToString normalises the key the same way
                                    ' tipo_prio1 writes column 9 from a Long. A stored "0042"
                                    ' becomes "42" in both places, so the comparison lines up. Any
                                    ' non-Nothing result from fila_con is taken to mean the row is
                                    ' already listed.
                                    If fila_con(lv1, 9, Val(indice).ToString) IsNot Nothing Then Exit Try ' ya esta el registro, no necesito mas busquedas
                                End If
                                ' A row is shown only when all twelve columns handed to tipo_prio1
                                ' are non-null. A null in any of them skips the row silently.
                                If IsDBNull(RST_TMP.Fields("hora").Value) = False Then
                                    If IsDBNull(RST_TMP.Fields("cuenta_mst").Value) = False Then
                                        If IsDBNull(RST_TMP.Fields("nom_cuenta").Value) = False Then
                                            If IsDBNull(RST_TMP.Fields("particion").Value) = False Then
                                                If IsDBNull(RST_TMP.Fields("num_part").Value) = False Then
                                                    If IsDBNull(RST_TMP.Fields("prioridad").Value) = False Then
                                                        If IsDBNull(RST_TMP.Fields("codigo").Value) = False Then
                                                            If IsDBNull(RST_TMP.Fields("tipo").Value) = False Then
                                                                If IsDBNull(RST_TMP.Fields("descripcion").Value) = False Then
                                                                    If IsDBNull(RST_TMP.Fields("receptor").Value) = False Then
                                                                        If IsDBNull(RST_TMP.Fields("linea").Value) = False Then
                                                                            If IsDBNull(RST_TMP.Fields("indice").Value) = False Then
                                                                                Try
                                                                                    ' Date.Parse reads hora with the current culture,
                                                                                    ' and only its time part is shown. prioridad and
                                                                                    ' indice arrive as text and are converted to Integer
                                                                                    ' and Long on the call. A non-numeric value
                                                                                    ' therefore throws, and the row is dropped by the
                                                                                    ' Catch below.
                                                                                    tipo_prio1(Date.Parse(RST_TMP.Fields("hora").Value.ToString), _
                                                                                                   RST_TMP.Fields("cuenta_mst").Value.ToString, _
                                                                                                   RST_TMP.Fields("nom_cuenta").Value.ToString, _
                                                                                                   RST_TMP.Fields("particion").Value.ToString, _
                                                                                                   RST_TMP.Fields("num_part").Value.ToString, _
                                                                                                   RST_TMP.Fields("prioridad").Value.ToString, _
                                                                                                   RST_TMP.Fields("codigo").Value.ToString, _
                                                                                                   RST_TMP.Fields("tipo").Value.ToString, _
                                                                                                   RST_TMP.Fields("descripcion").Value.ToString, _
                                                                                                   RST_TMP.Fields("indice").Value.ToString, _
                                                                                                   lv1, _
                                                                                                   RST_TMP.Fields("receptor").Value.ToString, _
                                                                                                   RST_TMP.Fields("linea").Value.ToString)
                                                                                Catch ex As Exception
                                                                                    Err.Clear()
                                                                                End Try
                                                                            End If
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                                Err.Clear()
                            End Try
                            RST_TMP.MoveNext()
                        End While
                        ' This point is reached only when the loop ends normally; the early return
                        ' above and the Catch below close things themselves.
                        RST_TMP.Close()
                        RST_TMP = Nothing
                    End If
                    cn.Close()
                    cn = Nothing
                Catch ex As Exception

                    Err.Clear()

                    ' A State above 0 means the object is open, so only open objects are closed.
                    ' Either object may still be Nothing if the failure came before it was
                    ' created.
                    If RST_TMP IsNot Nothing Then
                        If RST_TMP.State > 0 Then RST_TMP.Close()
                        RST_TMP = Nothing
                    End If
                    If cn IsNot Nothing Then
                        If cn.State > 0 Then cn.Close()
                        cn = Nothing
                    End If

                End Try
            End If
        Catch ex As Exception

            ' Failures in the guards or in the marshalled Invoke end up here and are discarded.
            Err.Clear()

        End Try
    End Sub
    ''' <summary>
    ''' Builds a command with one input varchar parameter that fills the single ? in sql. The
    ''' declared size is the value's length but at least 1, so an empty or Nothing value, for which
    ''' Len gives 0, still gets size 1.
    ''' </summary>
    Private Function comando_param(ByVal cn As ADODB.Connection, ByVal sql As String, ByVal nombre As String, ByVal valor As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter(nombre, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Return cmd
    End Function
    ''' <summary>
    ''' The signature must match apendtext exactly so that Invoke can pass the three-element
    ''' argument array back to it.
    ''' </summary>
    Private Delegate Sub DELappendText(ByVal form As Form, ByVal lv1 As ListView, ByVal ver_estaciones As Integer)
    ''' <summary>
    ''' Adds one item whose own text is the prioridad and whose subitems fill columns 1 to 11.
    ''' Priorities 1 to 9 each get their own fore colour on an AliceBlue background, and 0 gets a
    ''' black background.
    ''' </summary>
    Private Function tipo_prio1(ByVal hora As Date, ByVal cuenta_mst As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal num_part As String, ByVal prioridad As Integer, ByVal codigo As String, ByVal tipo As String, ByVal descripcion As String, ByVal indice As Long, ByVal lv1 As ListView, ByVal receptor As String, ByVal linea As String) As Boolean
        Try
            Dim estado_foreColor As Color
            Dim estado_backColor As Color = Color.AliceBlue
            ' Select Case True runs the first Case whose comparison is true. There is no Case
            ' Else, so a prioridad outside 0 to 9, such as 10 or -1, leaves the list unchanged.
            Select Case True
                Case prioridad = 1
                    estado_foreColor = Color.Red
                    With lv1.Items.Add(prioridad.ToString)
                        ' The number passed to Add is only the new subitem's first text and is
                        ' replaced at once; the column comes from the order of the calls. The
                        ' item's own text is subitem 0, so this call lands in column 1.
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        ' Column 9 holds indice. Both the duplicate check in apendtext and the
                        ' removal module read it from here, so moving it breaks both.
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                ' Cases 2 to 9 repeat the column layout of case 1, and only the fore colour
                ' differs. A change to the columns has to be made in every case, including case 0.
                Case prioridad = 2
                    estado_foreColor = Color.DarkGreen

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                Case prioridad = 3
                    estado_foreColor = Color.DarkOrange

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                Case prioridad = 4
                    estado_foreColor = Color.DarkBlue

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                Case prioridad = 5
                    estado_foreColor = Color.SlateBlue

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                Case prioridad = 6
                    estado_foreColor = Color.DarkViolet

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                Case prioridad = 7
                    estado_foreColor = Color.DarkOliveGreen

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With

                Case prioridad = 8
                    estado_foreColor = Color.DarkGoldenrod

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With


                Case prioridad = 9
                    estado_foreColor = Color.Gray

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .ForeColor = estado_foreColor
                        .BackColor = estado_backColor
                    End With


                ' Priority 0 sets only the background, to black, so its text keeps the list's
                ' default fore colour.
                Case prioridad = 0
                    estado_backColor = Color.Black

                    With lv1.Items.Add(prioridad.ToString)
                        .SubItems.Add(1).Text = Format(hora, "HH:mm:ss")
                        .SubItems.Add(2).Text = cuenta_mst
                        .SubItems.Add(3).Text = nom_cuenta
                        .SubItems.Add(4).Text = particion
                        .SubItems.Add(5).Text = num_part
                        .SubItems.Add(6).Text = codigo
                        .SubItems.Add(7).Text = tipo
                        .SubItems.Add(8).Text = descripcion
                        .SubItems.Add(9).Text = indice.ToString
                        .SubItems.Add(10).Text = receptor
                        .SubItems.Add(11).Text = linea
                        .BackColor = estado_backColor
                    End With

            End Select
        Catch ex As Exception

            ' Any failure while building the item is discarded. An item already added by
            ' lv1.Items.Add stays in the list even if a later subitem step fails.
            Err.Clear()

        End Try
    End Function
End Module
End Namespace
