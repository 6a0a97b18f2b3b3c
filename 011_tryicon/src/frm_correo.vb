' Shows the 300 highest-id rows of correos_hst from dbs1 in a ListView and keeps the list in step
' by polling every five seconds. Each refresh first appends records whose id is not already
' listed. It then checks every listed row against the database and removes rows whose id no longer
' exists. Errors during a refresh close any open recordset and are otherwise ignored, so the next
' tick simply tries again.
Imports System.Net.Mail
Imports ADODB
Imports System.Data.SqlClient

Public Class frm_correo
    Dim rst_correos_hst As ADODB.Recordset
    Private Sub actualiza_lv1()
        Try
            rst_correos_hst = New ADODB.Recordset
            ' Ordered by id descending so the newest 300 are fetched; rows already listed stay
            ' even after they fall outside that window, as long as their id still exists.
            rst_correos_hst.Open("select * from correos_hst order by id desc limit 300", dbs1, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Dim id As String
            While Not rst_correos_hst.EOF
                id = rst_correos_hst.Fields("id").Value.ToString
                If ListView1.Items.Count > 0 Then
                    ' The search is exact and includes subitems, so the id is compared against
                    ' every column's text, not only the id column.
                    If ListView1.FindItemWithText(id, True, 0, False) Is Nothing Then
                        With ListView1.Items.Add(Format(rst_correos_hst.Fields("fecha").Value, "dd/MM/yyyy"))
                            .SubItems.Add(1).Text = Format(rst_correos_hst.Fields("hora").Value, "HH:mm:ss")
                            .SubItems.Add(2).Text = rst_correos_hst.Fields("mensaje").Value.ToString
                            ' The id is kept in subitem 3, which both the duplicate search and the
                            ' removal pass read.
                            .SubItems.Add(3).Text = rst_correos_hst.Fields("id").Value.ToString
                        End With
                    End If
                Else
                    With ListView1.Items.Add(Format(rst_correos_hst.Fields("fecha").Value, "dd/MM/yyyy"))
                        .SubItems.Add(1).Text = Format(rst_correos_hst.Fields("hora").Value, "HH:mm:ss")
                        .SubItems.Add(2).Text = rst_correos_hst.Fields("mensaje").Value.ToString
                        .SubItems.Add(3).Text = rst_correos_hst.Fields("id").Value.ToString
                    End With
                End If
                rst_correos_hst.MoveNext()
            End While
            rst_correos_hst.Close()
            rst_correos_hst = Nothing
            If ListView1.Items.Count > 0 Then
                Dim i As Integer
                ' The upper bound is fixed when the loop starts, so after removals the guard below
                ' ends the loop once i reaches the reduced count.
                For i = 0 To ListView1.Items.Count - 1
                    If i >= ListView1.Items.Count Then
                        Exit For
                    End If
                    rst_correos_hst = New ADODB.Recordset
                    Dim cmd As New ADODB.Command
                    cmd.ActiveConnection = dbs1
                    cmd.CommandText = "select * from correos_hst where id = ? order by id desc limit 300"
                    cmd.Parameters.Append(cmd.CreateParameter("id", DataTypeEnum.adVarChar, ParameterDirectionEnum.adParamInput, 255, ListView1.Items(i).SubItems(3).Text))
                    rst_correos_hst.Open(cmd, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst_correos_hst.EOF Then
                        ListView1.Items(i).Remove()
                        ' Stepping back stops the next item, which has moved into index i, from
                        ' being skipped. Example: with three items and index 1 removed, i becomes
                        ' 0 and Next brings it back to 1 to check the former third item; at i = 2
                        ' the count of 2 ends the loop.
                        i = i - 1
                    End If

                    rst_correos_hst.Close()
                    rst_correos_hst = Nothing
                Next
            End If

        Catch ex As Exception
            If rst_correos_hst IsNot Nothing Then
                ' In ADO a State of 0 means closed, so only an open recordset is closed here.
                If rst_correos_hst.State > 0 Then
                    rst_correos_hst.Close()
                End If
                rst_correos_hst = Nothing
            End If
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_correo_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            actualiza_lv1()
            ' Polling starts only after the first refresh has filled the list, then repeats that
            ' refresh every 5000 ms.
            Timer1.Interval = 5000
            Timer1.Enabled = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        actualiza_lv1()
    End Sub
End Class
