' Removes from a ListView the items whose event row no longer exists in the temporales table.
' apendtext moves to the form's thread when needed and opens one connection through carga_db. For
' each item it looks up the indice stored in column 9, the same column the adding module writes,
' and an empty result removes the item.
Namespace delegates_elimina_lv.elimina_lv
Public Module elimina_lv
    Private rst_eli As ADODB.Recordset

    ' elimina los eventos borrados realmente de la base de datos temporales.
    Sub apendtext(ByVal form As Form, ByVal lv1 As ListView)
        Try
            If form Is Nothing Then Exit Sub
            If form.IsDisposed Then Exit Sub
            If lv1 Is Nothing Then Exit Sub
            If lv1.IsDisposed Then Exit Sub

            If form.InvokeRequired Then
                Dim d As New DELappendText(AddressOf apendtext)
                form.Invoke(d, New Object() {form, lv1})
            Else
                Dim cn As ADODB.Connection
                Dim RST_99 As ADODB.Recordset

                Try

                ' With no items, no connection is opened at all.
                If lv1.Items.Count > 0 Then
                    cn = New ADODB.Connection
                    If carga_db(cn, "tellatra") Then
                        Dim i As Integer
                        ' The upper bound is fixed when the loop starts, so after removals i can
                        ' pass the live count, and the check below then stops the loop.
                        ' Decrementing i after a removal re-examines the item that slid into slot
                        ' i. For example, with three items where the middle one is gone, i goes 1,
                        ' 0, 1 and checks the former third item; then i = 2 meets Count 2 and the
                        ' loop exits.
                        For i = 0 To lv1.Items.Count - 1
                            If i >= lv1.Items.Count Then
                                Exit For
                            End If
                            RST_99 = New ADODB.Recordset
                            ' Each item costs one query, with its indice text bound as a varchar
                            ' parameter.
                            RST_99.Open(comando_param(cn, "select indice from temporales where indice = ?", "indice", lv1.Items.Item(i).SubItems.Item(9).Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                            If RST_99.EOF = True Then
                                lv1.Items.Item(i).Remove()
                                i = i - 1
                            End If
                            RST_99.Close()
                            RST_99 = Nothing
                        Next
                    End If

                    cn.Close()
                    cn = Nothing
                End If
                Catch ex As Exception
                    ' Items already removed before a failure stay removed.
                    Err.Clear()
                    If RST_99 IsNot Nothing Then
                        If RST_99.State > 0 Then RST_99.Close()
                        RST_99 = Nothing
                    End If
                    If cn IsNot Nothing Then
                        If cn.State > 0 Then cn.Close()
                        cn = Nothing
                    End If

                End Try


            End If

        Catch ex As Exception

            Err.Clear()

        End Try
    End Sub
    Private Function comando_param(ByVal cn As ADODB.Connection, ByVal sql As String, ByVal nombre As String, ByVal valor As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = cn
        cmd.CommandText = sql
        cmd.Parameters.Append(cmd.CreateParameter(nombre, ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Return cmd
    End Function
    Private Delegate Sub DELappendText(ByVal form As Form, ByVal lv1 As ListView)

End Module
End Namespace
