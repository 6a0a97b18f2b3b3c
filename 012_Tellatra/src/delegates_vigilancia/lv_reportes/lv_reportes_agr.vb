Imports GMap.NET
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports ADODB
Imports RemotePhoneService
Namespace delegates_vigilancia.lv_reportes
Public Module lv_reportes_agr
    Private Delegate Sub Delegate_lv_reportess_agr(ByVal form As Form, ByVal lv As ListView, ByVal cliente As ComboBox)
    ''' <summary>
    ''' Adds no_reportes rows, ordered by cliente descending, skipping ids already listed. With a
    ''' client selected, only that account's rows are read.
    ''' </summary>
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

            ' A call from a worker thread is re-run on the UI thread through Invoke.
            If form.InvokeRequired Then
                Dim d As New Delegate_lv_reportess_agr(AddressOf appendtext_agr_lv)
                form.Invoke(d, New Object() {form, lv, cliente})
            Else
                Dim rst As Recordset
                Try
                    rst = New Recordset

                    If cliente.Text <> "" Then
                        ' The account code is the last four characters of the client text. Quotes
                        ' are doubled to stay inside the SQL literal.
                        rst.Open("select * from no_reportes where cuenta_mst = '" & Microsoft.VisualBasic.Right(cliente.Text, 4).Replace("'", "''") & "' order by cliente desc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    Else
                        rst.Open("select * from no_reportes order by cliente desc", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                    End If

                    While (rst.EOF = False)
                        Dim idd As String = rst.Fields("id").Value.ToString
                        ' The id is compared exactly, as text, with the id column of each
                        ' listed row.
                        If fila_con(lv, 3, idd) Is Nothing Then
                            Dim azul As Color = Color.Cyan
                            Dim blanco As Color = Color.AliceBlue
                            ' Columns are positional: cliente, empresa, puesto, id. The numbers
                            ' given to Add are only initial text that .Text replaces, so id lands
                            ' at SubItems(3), which the delete pass reads.
                            With lv.Items.Add(rst.Fields("cliente").Value.ToString)
                                .SubItems.Add(1).Text = rst.Fields("empresa").Value.ToString
                                .SubItems.Add(1).Text = rst.Fields("puesto").Value.ToString
                                .SubItems.Add(3).Text = rst.Fields("id").Value.ToString
                                .ForeColor = azul
                                .BackColor = blanco

                            End With
                        End If
                        rst.MoveNext()
                    End While
                    rst.Close()
                    rst = Nothing
                Catch ex As Exception

                    ' Errors are swallowed. Rows added before the failure stay in the list.
                    Err.Clear()
                    If Not rst Is Nothing Then

                        If rst.State > 0 Then

                            rst.Close()

                        End If
                        rst = Nothing

                    End If
                End Try
            End If

        Catch ex As Exception

            Err.Clear()
        End Try
    End Sub
End Module
End Namespace
