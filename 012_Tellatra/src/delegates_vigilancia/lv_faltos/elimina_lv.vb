' Prunes rows from a list when their record is gone from the no_ingreso table. The call moves to
' the form's thread, then checks each row's id from SubItems(5) against the table through
' dbs_vigilancia. When the client box has text, cuenta_mst must also equal the last four
' characters of that text. Rows with no match are removed in place, and any error stops the pass
' and is discarded.
Imports GMap.NET
Imports System.Data.SqlClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports ADODB
Imports RemotePhoneService
Namespace delegates_vigilancia.lv_faltos
Public Module elimina_lv
    Private rst_eli As Recordset
    Private Delegate Sub DELappendText_lv_faltos_elim(ByVal form As Form, ByVal lv1 As ListView, ByVal cliente As ComboBox)
    Public Sub apendtext_elimina_lv(ByVal form As Form, ByVal lv1 As ListView, ByVal cliente As ComboBox)
        Try
            If form Is Nothing = True Then
                Exit Sub
            ElseIf form.IsDisposed = True Then
                Exit Sub
            End If

            If lv1 Is Nothing = True Then
                Exit Sub
            ElseIf lv1.IsDisposed = True Then
                Exit Sub
            End If

            If form.InvokeRequired Then
                Dim d As New DELappendText_lv_faltos_elim(AddressOf apendtext_elimina_lv)
                form.Invoke(d, New Object() {form, lv1, cliente})
            Else
                Dim rst_elimina_fal As Recordset
                Try
                    If lv1.Items.Count > 0 Then

                        ' The upper bound is fixed when the loop starts, so after removals it
                        ' passes the real count and the check below ends the loop. With three rows
                        ' where row 0 is removed, i steps back to -1, the next pass re-reads index
                        ' 0, and the loop stops at i = 2.
                        For i As Integer = 0 To lv1.Items.Count - 1
                            If i >= lv1.Items.Count Then
                                Exit For

                            End If

                            rst_elimina_fal = New Recordset
                            ' For client text "Norte 0042" the account compared is "0042". Single
                            ' quotes are doubled before the values enter the query.
                            If cliente.Text <> "" Then
                                rst_elimina_fal.Open("select id,cuenta_mst from no_ingreso where id = '" & lv1.Items(i).SubItems(5).Text.Replace("'", "''") & "' and cuenta_mst = '" & Microsoft.VisualBasic.Right(cliente.Text, 4).Replace("'", "''") & "'", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
                            Else
                                rst_elimina_fal.Open("select id from no_ingreso where id = '" & lv1.Items(i).SubItems(5).Text.Replace("'", "''") & "'", dbs_vigilancia, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)

                            End If
                            If rst_elimina_fal.EOF = True Then

                                lv1.Items(i).Remove()
                                ' Stepping back keeps the row that slid into index i from being
                                ' skipped.
                                i = i - 1

                            End If

                            rst_elimina_fal.Close()
                            rst_elimina_fal = Nothing

                        Next

                    End If

                Catch ex As Exception
                    ' Rows after the failing one stay unchecked; the recordset is closed first if
                    ' it is still open.
                    If Not rst_elimina_fal Is Nothing Then

                        If rst_elimina_fal.State > 0 Then

                            rst_elimina_fal.Close()

                        End If
                        rst_elimina_fal = Nothing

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
