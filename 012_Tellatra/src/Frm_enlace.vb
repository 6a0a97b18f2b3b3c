' Shows the events read from the temporales table for one account and partition, or for one event
' type, lets the operator tick them, and on closing routes each event by its tick. enlaces_cta
' reads the matching rows and removes each one from Frmmon's grid. It copies each row into an
' in-memory recordset, shows it in ListView1 and then deletes those rows from temporales. The
' in-memory copy keeps the full rows until FormClosed, which finds each list item by its indice.
' Ticked rows go to hist_dat and unticked ones go back through temp_dat.
Imports ADODB
Public Class Frm_enlace

    ''' <summary>
    ''' Called once at the start of enlaces_cta and used by no other member here.
    ''' </summary>
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Cursor over temporales that enlaces_cta opens to fill the form; it is closed there, or in
    ''' its Catch, and released in FormClosed.
    ''' </summary>
    Dim rst_enlace As New Recordset
    ''' <summary>
    ''' Disconnected recordset built from appended fields with no connection. It keeps each shown
    ''' event after its temporales row is deleted, and FormClosed searches it by indice.
    ''' </summary>
    Dim rst1_ado As New Recordset

    ''' <summary>
    ''' Closing raises FormClosed, which processes the ticked and unticked events, so leaving by
    ''' this menu does not discard them.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Fills the form from temporales. The account and partition number are used only when the
    ''' global filtrar_evento is empty, and clacificar and comentarios are stamped on every copied
    ''' row.
    ''' </summary>
    Sub enlaces_cta(cuenta_mst As String, nom_cuenta As String, num_part As String, particion As String,
                    pendientes As Boolean, clacificar As String, comentarios As String)

        lengua.lgj_frm_enlace()

        Try
            ListView1.Items.Clear()
            ' New objects on each call, so the list and the copy hold only this call's events.
            rst_enlace = New Recordset
            rst1_ado = New Recordset
            ' Every column is text except indice, a Double, which is the value FormClosed's Find
            ' compares against; receptor and linea are limited to 5 characters.
            With rst1_ado.Fields
                .Append("cuenta_mst", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("fecha", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("hora", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("particion", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("nom_cuenta", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("tipo", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("codigo", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("descripcion", DataTypeEnum.adLongVarChar, 1000, FieldAttributeEnum.adFldIsNullable)
                .Append("procedimiento", DataTypeEnum.adLongVarChar, 1000, FieldAttributeEnum.adFldIsNullable)
                .Append("num_part", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("prioridad", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("num_est", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("receptor", DataTypeEnum.adVarWChar, 5, FieldAttributeEnum.adFldIsNullable)
                .Append("comentario", DataTypeEnum.adLongVarChar, 1000, FieldAttributeEnum.adFldIsNullable)
                .Append("clacificar", DataTypeEnum.adVarWChar, 255, FieldAttributeEnum.adFldIsNullable)
                .Append("linea", DataTypeEnum.adVarWChar, 5, FieldAttributeEnum.adFldIsNullable)
                .Append("indice", DataTypeEnum.adDouble, 32, FieldAttributeEnum.adFldUnspecified)
            End With
            ' Open with no source or connection turns the appended fields into an empty, updatable
            ' local recordset.
            rst1_ado.Open()
            ' Three filters: with no type filter, one account and partition excluding priority 9;
            ' with a filter, every row of that type when pendientes is set, otherwise only those
            ' not priority 9. Doubling quotes keeps a value such as ab'c inside the literal as
            ' ab''c.
            If filtrar_evento = "" Then
                rst_enlace.Open("select * from temporales where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "' and prioridad != '9'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            Else
                If pendientes Then
                    rst_enlace.Open("select * from temporales where tipo = '" & Replace(filtrar_evento, "'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                Else
                    rst_enlace.Open("select * from temporales where tipo = '" & Replace(filtrar_evento, "'", "''") & "' and prioridad != '9'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                End If
            End If
            ' Each row read leaves Frmmon's grid and enters this form, so an event is not shown in
            ' both places.
            While rst_enlace.EOF = False
                Dim itmX As System.Windows.Forms.ListViewItem
                Dim i_ndice As String
                ' Eliminar evento del Grid
                If Frmmon.ListView1.Items.Count > 0 Then
                    i_ndice = rst_enlace.Fields("indice").Value.ToString
                    ' The indice is matched whole against subitem 9, where agrega_lv writes it.
                    itmX = fila_con(Frmmon.ListView1, 9, i_ndice)
                    If Not itmX Is Nothing Then
                        Frmmon.ListView1.Items.Remove(itmX)
                    End If
                    itmX = Nothing
                End If

                ' AddNew without Update; ADO saves the pending row when the next AddNew is called
                ' or the cursor moves, such as FormClosed's MoveFirst.
                With rst1_ado
                    .AddNew()
                    .Fields("cuenta_mst").Value = rst_enlace.Fields("cuenta_mst").Value.ToString
                    .Fields("fecha").Value = rst_enlace.Fields("fecha").Value.ToString
                    .Fields("hora").Value = rst_enlace.Fields("hora").Value.ToString
                    .Fields("particion").Value = rst_enlace.Fields("particion").Value.ToString
                    .Fields("nom_cuenta").Value = rst_enlace.Fields("nom_cuenta").Value.ToString
                    .Fields("tipo").Value = rst_enlace.Fields("tipo").Value.ToString
                    .Fields("codigo").Value = rst_enlace.Fields("codigo").Value.ToString
                    .Fields("descripcion").Value = rst_enlace.Fields("descripcion").Value.ToString
                    .Fields("num_part").Value = rst_enlace.Fields("num_part").Value.ToString
                    .Fields("prioridad").Value = rst_enlace.Fields("prioridad").Value.ToString
                    ' num_est takes the source row's color column, and FormClosed passes it on to
                    ' temp_dat as num_est.
                    .Fields("num_est").Value = rst_enlace.Fields("color").Value.ToString
                    .Fields("procedimiento").Value = rst_enlace.Fields("procedimiento").Value.ToString
                    .Fields("receptor").Value = rst_enlace.Fields("receptor").Value.ToString
                    .Fields("linea").Value = rst_enlace.Fields("linea").Value.ToString
                    ' Either branch stores the argument or an empty string, so every row of one
                    ' call gets the same classification and comment.
                    If clacificar <> "" Then
                        .Fields("clacificar").Value = clacificar
                    Else
                        .Fields("clacificar").Value = ""
                    End If
                    If comentarios <> "" Then
                        .Fields("comentario").Value = comentarios
                    Else
                        .Fields("comentario").Value = ""
                    End If
                    ' indice is the key that ties a list item back to this row; the text is
                    ' converted into the Double field.
                    .Fields("indice").Value = rst_enlace.Fields("indice").Value.ToString
                End With

                ' Agregar evento a la lista
                With ListView1
                    ' hora is parsed again to show a long time. If Date.Parse cannot read it, the
                    ' exception goes to the Catch after this row is already in rst1_ado, and the
                    ' delete below is skipped, so the rows stay in temporales.
                    Dim objitemx = .Items.Add(FormatDateTime(Date.Parse(rst_enlace.Fields("hora").Value.ToString), DateFormat.LongTime))
                    objitemx.SubItems.Add(1).Text = rst_enlace.Fields("cuenta_mst").Value.ToString
                    objitemx.SubItems.Add(2).Text = rst_enlace.Fields("nom_cuenta").Value.ToString
                    objitemx.SubItems.Add(3).Text = rst_enlace.Fields("codigo").Value.ToString
                    objitemx.SubItems.Add(4).Text = rst_enlace.Fields("tipo").Value.ToString
                    objitemx.SubItems.Add(5).Text = rst_enlace.Fields("descripcion").Value.ToString
                    ' Column 6 holds indice, which FormClosed reads to find the row in rst1_ado.
                    objitemx.SubItems.Add(6).Text = rst_enlace.Fields("indice").Value.ToString
                End With
                rst_enlace.MoveNext()
            End While
            rst_enlace.Close()
            ' Borrar eventos de la tabla temporales
            If filtrar_evento = "" Then
                dbs.Execute("delete from temporales where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "' and prioridad != '9'")
            Else
                If pendientes Then
                    dbs.Execute("delete from temporales where tipo = '" & Replace(filtrar_evento, "'", "''") & "'")
                Else
                    dbs.Execute("delete from temporales where tipo = '" & Replace(filtrar_evento, "'", "''") & "' and prioridad != '9'")
                End If
            End If
        Catch ex As Exception
            ' A State above zero means the cursor is still open, since adStateClosed is 0.
            If rst_enlace.State > 0 Then rst_enlace.Close()
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Routes each event by its tick. Ticked events go to hist_dat with an automatic comment, and
    ''' unticked ones go to temp_dat with their original fields. Then the in-memory copy is closed
    ''' and both recordsets are released.
    ''' </summary>
    Private Sub Frm_enlace_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Dim i As Integer

        Try
            If ListView1.Items.Count > 0 Then
                For i = 0 To ListView1.Items.Count - 1 Step 1
                    If ListView1.Items(i).Checked = True Then
                        ' Find searches forward from the current row, so the cursor is rewound
                        ' first. rst1_ado has at least as many rows as the list, so there is
                        ' always a first row.
                        rst1_ado.MoveFirst()
                        ' Val turns the column text into a number for the criterion; for example,
                        ' text 42 gives indice like '42'. A miss leaves EOF true and the event is
                        ' skipped.
                        rst1_ado.Find("indice like '" & Val(ListView1.Items.Item(i).SubItems(6).Text) & "'", 0, SearchDirectionEnum.adSearchForward)
                        If rst1_ado.EOF = False Then
                            ' Slots 0 to 13 are filled in the order hist_dat receives them.
                            Dim registros_procesar(14) As String
                            registros_procesar(0) = rst1_ado.Fields("cuenta_mst").Value.ToString
                            registros_procesar(1) = rst1_ado.Fields("num_part").Value.ToString
                            registros_procesar(2) = rst1_ado.Fields("codigo").Value.ToString
                            registros_procesar(3) = rst1_ado.Fields("tipo").Value.ToString
                            registros_procesar(4) = rst1_ado.Fields("prioridad").Value.ToString
                            registros_procesar(5) = rst1_ado.Fields("descripcion").Value.ToString
                            registros_procesar(6) = rst1_ado.Fields("nom_cuenta").Value.ToString
                            registros_procesar(7) = rst1_ado.Fields("particion").Value.ToString
                            registros_procesar(8) = rst1_ado.Fields("hora").Value.ToString
                            registros_procesar(9) = rst1_ado.Fields("fecha").Value.ToString
                            ' The history comment joins hora, operador_trn, the stored comment, a
                            ' fixed sentence and the text of Frmmon.Label3, separated by dashes.
                            registros_procesar(10) = rst1_ado.Fields("hora").Value.ToString & " - " & operador_trn & " - " & rst1_ado.Fields("comentario").Value.ToString & "  -  Registro Automático del Evento por Enlace Habilitado por el Operador " & Frmmon.Label3.Text
                            registros_procesar(11) = rst1_ado.Fields("receptor").Value.ToString
                            registros_procesar(12) = rst1_ado.Fields("linea").Value.ToString
                            registros_procesar(13) = rst1_ado.Fields("clacificar").Value.ToString
                            ' Nothing runs on either result; each ticked event is passed once per
                            ' close.
                            If hist_dat(registros_procesar) Then
                            End If
                        End If
                    Else
                        If ListView1.Items(i).Checked = False Then
                            rst1_ado.MoveFirst()
                            ' Unlike the ticked branch, the column text goes into the criterion as
                            ' is, without Val.
                            rst1_ado.Find("indice like '" & ListView1.Items.Item(i).SubItems(6).Text & "'", 0, SearchDirectionEnum.adSearchForward)
                            If rst1_ado.EOF = False Then
                                ' prioridad goes through CInt, so text that is not a whole number
                                ' throws into the Catch and the remaining items are not processed.
                                temp_dat(rst1_ado.Fields("cuenta_mst").Value.ToString, rst1_ado.Fields("nom_cuenta").Value.ToString, rst1_ado.Fields("particion").Value.ToString,
                                    rst1_ado.Fields("tipo").Value.ToString, CInt(rst1_ado.Fields("prioridad").Value.ToString), rst1_ado.Fields("codigo").Value.ToString,
                                    rst1_ado.Fields("descripcion").Value.ToString, rst1_ado.Fields("num_part").Value.ToString, rst1_ado.Fields("num_est").Value.ToString,
                                    rst1_ado.Fields("fecha").Value.ToString, rst1_ado.Fields("hora").Value.ToString, rst1_ado.Fields("procedimiento").Value.ToString,
                                    rst1_ado.Fields("receptor").Value.ToString, rst1_ado.Fields("linea").Value.ToString)
                            End If
                        End If
                    End If
                Next
            End If
            ' After this, events not passed on above are no longer held by this form.
            rst1_ado.Close()
            rst1_ado = Nothing
            rst_enlace = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Escape leads to the same FormClosed processing as the Salir menu.
    ''' </summary>
    Private Sub Frm_enlace_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Ticks every item, so on close every event goes to hist_dat.
    ''' </summary>
    Private Sub MarcarTodoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MarcarTodoToolStripMenuItem.Click
        Dim i As Integer

        If ListView1.Items.Count > 0 Then
            For i = 0 To ListView1.Items.Count - 1
                If Not ListView1.Items(i).Checked Then
                    ListView1.Items(i).Checked = True
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Empty; the list is filled only when enlaces_cta is called.
    ''' </summary>
    Private Sub Frm_enlace_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub

    ''' <summary>
    ''' Unticks every item, so on close every event is passed back through temp_dat.
    ''' </summary>
    Private Sub DesmarcarTodoToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles DesmarcarTodoToolStripMenuItem.Click
        Dim i As Integer

        If ListView1.Items.Count > 0 Then
            For i = 0 To ListView1.Items.Count - 1
                If ListView1.Items(i).Checked Then
                    ListView1.Items(i).Checked = False
                End If
            Next
        End If
    End Sub

    Private Sub Frm_enlace_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate

    End Sub

    Private Sub Frm_enlace_Click(sender As Object, e As EventArgs) Handles Me.Click

    End Sub
End Class
