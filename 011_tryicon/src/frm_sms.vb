' Keeps a list of stored SMS records current, filled from the sms_msj_hst table. The form's load
' event runs actualiza_lv1 once and then starts Timer1, which runs it again every five seconds.
' Each run adds rows that are not yet listed. It then checks each listed id against the table and
' drops any whose row is gone. Errors are swallowed, so the list stays as far as the run got.
Imports ADODB
Public Class frm_sms

    Dim rst_sms_hst As Recordset

    Private Sub actualiza_lv1()
        Dim ars As Integer
        Try
            rst_sms_hst = New Recordset
            ' Reads the 300 highest ids, newest first. On the first load the list is in descending
            ' id order, but later ticks append new rows at the bottom.
            rst_sms_hst.Open("select * from sms_msj_hst order by id desc limit 300", dbs1, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While rst_sms_hst.EOF = False
                Dim vid As String = rst_sms_hst.Fields("id").Value.ToString
                If ListView1.Items.Count > 0 Then
                    ' Searches for an exact match, not a prefix, from index 0 across the item text
                    ' and every subitem. An id that appears in any column counts as already
                    ' listed.
                    Dim fSea As ListViewItem = ListView1.FindItemWithText(vid, True, 0, False)
                    If fSea Is Nothing Then
                        Dim lvi As ListViewItem = ListView1.Items.Add(rst_sms_hst.Fields("modem").Value.ToString)
                        lvi.SubItems.Add(1).Text = Format(rst_sms_hst.Fields("fecha").Value, "dd/MM/yyyy")
                        lvi.SubItems.Add(2).Text = Format(rst_sms_hst.Fields("hora").Value, "HH:mm:ss")
                        lvi.SubItems.Add(3).Text = rst_sms_hst.Fields("mensaje").Value.ToString
                        ' The id goes into subitem 4, which is where the cleanup pass below reads
                        ' it back.
                        lvi.SubItems.Add(4).Text = rst_sms_hst.Fields("id").Value.ToString
                    End If
                Else
                    Dim lvi As ListViewItem = ListView1.Items.Add(rst_sms_hst.Fields("modem").Value.ToString)
                    lvi.SubItems.Add(1).Text = Format(rst_sms_hst.Fields("fecha").Value, "dd/MM/yyyy")
                    lvi.SubItems.Add(2).Text = Format(rst_sms_hst.Fields("hora").Value, "HH:mm:ss")
                    lvi.SubItems.Add(3).Text = rst_sms_hst.Fields("mensaje").Value.ToString
                    lvi.SubItems.Add(4).Text = rst_sms_hst.Fields("id").Value.ToString
                End If
                rst_sms_hst.MoveNext()
            Loop
            rst_sms_hst.Close()
            rst_sms_hst = Nothing

            If ListView1.Items.Count > 0 Then
                ' The loop's upper bound is fixed when the loop starts, so after removals this
                ' guard stops the index from running past the shrunken list.
                For ars = 0 To ListView1.Items.Count - 1
                    If ars >= ListView1.Items.Count Then
                        Exit For
                    End If
                    rst_sms_hst = New Recordset
                    rst_sms_hst.Open("select * from sms_msj_hst where id = '" & Val(ListView1.Items(ars).SubItems.Item(4).Text) & "' order by id desc limit 100", dbs1, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst_sms_hst.EOF = True Then
                        ListView1.Items(ars).Remove()
                        ' Stepping back makes Next revisit the same index, which now holds the
                        ' following item. With three items and item 0 removed, ars goes to -1 and
                        ' then 0, and the guard exits once ars reaches 2.
                        ars = ars - 1
                    End If
                    rst_sms_hst.Close()
                    rst_sms_hst = Nothing
                Next
            End If
        Catch ex As Exception
            If rst_sms_hst Is Nothing = False Then
                If rst_sms_hst.State > 0 Then
                    rst_sms_hst.Close()
                End If
                rst_sms_hst = Nothing
            End If
            Err.Clear()
        End Try
    End Sub
    Private Sub frm_sms_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Call actualiza_lv1()
            ' An interval of 5000 ms means the tick handler refreshes the list every five seconds.
            Timer1.Interval = 5000
            Timer1.Enabled = True
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Call actualiza_lv1()
    End Sub
End Class
