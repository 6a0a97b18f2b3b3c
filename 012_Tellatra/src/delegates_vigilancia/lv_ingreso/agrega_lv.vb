' Appends records of the ingreso table that the list does not show yet, in green on AliceBlue.
' After moving to the form's thread, it reads ingreso newest first through dbs_vigilancia. When
' the client box has text, only records whose cuenta_mst equals its last four characters are read.
' A record is added only when fila_con finds no row with its id in column 6, the column elimina_lv
' in this folder queries by. Errors end the pass silently and keep the rows already added.
Imports GMap.NET
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports ADODB
Imports RemotePhoneService
Namespace delegates_vigilancia.lv_ingreso
Public Module agrega_lv
    Private Delegate Sub Delegate_lv_ingreso_agr(ByVal form As Form, ByVal lv As ListView, ByVal cliente As ComboBox)
    Public Sub appendtext_agr_lv(ByVal form As Form, ByVal lv As ListView, ByVal cliente As ComboBox)
        Try
            If form Is Nothing = True Then
                Exit Sub
            ElseIf form.IsDisposed = True Then
                Exit Sub
            End If
            If lv Is Nothing = True Then
                Exit Sub
            ElseIf lv.IsDisposed = True Then
                Exit Sub
            End If
            ' Invoke is synchronous, so a worker thread waits here until the list has been filled.
            If form.InvokeRequired Then
                Dim d As New Delegate_lv_ingreso_agr(AddressOf appendtext_agr_lv)
                form.Invoke(d, New Object() {form, lv, cliente})
            Else
                Dim rst As Recordset
                Try

                    rst = New Recordset
                    ' For client text "Sur 0107" only cuenta_mst "0107" is read. With the box
                    ' empty, every account's records are read.
                    If cliente.Text <> "" Then
                        rst.Open("select * from ingreso where cuenta_mst = '" & Microsoft.VisualBasic.Right(cliente.Text, 4).Replace("'", "''") & "' order by fecha desc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Else
                        rst.Open("select * from ingreso order by fecha desc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    End If
                    While (rst.EOF = False)
                        Dim idd As String = rst.Fields("id").Value.ToString
                        ' The id is matched whole against the id column, SubItems(6), only.
                        ' Or does not short-circuit, so the lookup also runs on an empty list.
                        If lv.Items.Count <= 0 Or fila_con(lv, 6, idd) Is Nothing Then
                            Dim azul As Color = Color.Green
                            Dim blanco As Color = Color.AliceBlue

                            ' Columns follow the order of the adds: fecha 0, cliente 1, vigilante
                            ' 2, empresa 3, turno 4, puestos 5, id 6 and evento 7. The number
                            ' passed to each SubItems.Add is only placeholder text that is then
                            ' replaced.
                            With lv.Items.Add(rst.Fields("fecha").Value.ToString)
                                .SubItems.Add(1).Text = rst.Fields("cliente").Value.ToString
                                .SubItems.Add(2).Text = rst.Fields("vigilante").Value.ToString
                                .SubItems.Add(3).Text = rst.Fields("empresa").Value.ToString
                                .SubItems.Add(4).Text = rst.Fields("turno").Value.ToString
                                .SubItems.Add(5).Text = rst.Fields("puestos").Value.ToString
                                .SubItems.Add(6).Text = rst.Fields("id").Value.ToString
                                ' The test is made on the text from ToString, which is a String.
                                ' Column 7 is therefore added for every record, and a null evento
                                ' gives empty text.
                                If IsDBNull(rst.Fields("evento").Value.ToString) = False Then
                                    .SubItems.Add(7).Text = rst.Fields("evento").Value.ToString
                                End If
                                .ForeColor = azul
                                .BackColor = blanco

                            End With
                        End If
                        ' New rows land at the bottom, so only a first fill of an empty list shows
                        ' the newest record first.
                        rst.MoveNext()
                    End While
                    rst.Close()
                    rst = Nothing

                Catch ex As Exception

                    Err.Clear()
                    ' Rows added before the failure stay in the list; the recordset is closed only
                    ' if it is still open.
                    If Not rst Is Nothing Then

                        If rst.State > 0 Then

                            rst.Close()

                        End If
                        rst = Nothing
                    End If
                    Err.Clear()
                End Try
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Module
End Namespace
