' Mirrors the SMS history form for the whats_msj_hst table, keeping a ListView of date, time,
' message and id current. On load and then every five seconds, actualiza_lv1 merges in the 100
' newest rows that are not already listed. It then queries each listed id one by one and removes
' items whose row no longer exists. Every query reuses the single form-level recordset, so the
' error handler can close whichever one was open.
Imports ADODB
Public Class frm_telegram

    ''' <summary>
    ''' This is declared at form level rather than inside the method so that the Catch block can
    ''' reach and close the recordset that was open when a failure happened.
    ''' </summary>
    Dim rst_telegram_hst As Recordset
    Private Sub actualiza_lv1()
        Dim ars As Integer
        Try
            rst_telegram_hst = New Recordset
            ' Only the 100 newest ids are merged. Older items already listed stay until their row
            ' disappears.
            rst_telegram_hst.Open("select * from whats_msj_hst order by id desc limit 100", dbs1, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
            Do While rst_telegram_hst.EOF = False
                Dim vid As String = rst_telegram_hst.Fields("id").Value.ToString
                If ListView1.Items.Count > 0 Then
                    ' The match is exact and covers subitems too, so the id column at index 3 is
                    ' among the texts compared.
                    Dim fSea As ListViewItem = ListView1.FindItemWithText(vid, True, 0, False)
                    If fSea Is Nothing Then
                        Dim lvi As ListViewItem = ListView1.Items.Add(Format(rst_telegram_hst.Fields("fecha").Value, "dd/MM/yyyy"))
                        lvi.SubItems.Add(1).Text = Format(rst_telegram_hst.Fields("hora").Value, "HH:mm:ss")
                        lvi.SubItems.Add(2).Text = rst_telegram_hst.Fields("mensaje").Value.ToString
                        lvi.SubItems.Add(3).Text = rst_telegram_hst.Fields("id").Value.ToString

                    End If
                Else
                    Dim lvi As ListViewItem = ListView1.Items.Add(Format(rst_telegram_hst.Fields("fecha").Value, "dd/MM/yyyy"))
                    lvi.SubItems.Add(1).Text = Format(rst_telegram_hst.Fields("hora").Value, "HH:mm:ss")
                    lvi.SubItems.Add(2).Text = rst_telegram_hst.Fields("mensaje").Value.ToString
                    lvi.SubItems.Add(3).Text = rst_telegram_hst.Fields("id").Value.ToString
                End If
                rst_telegram_hst.MoveNext()
            Loop
            rst_telegram_hst.Close()
            rst_telegram_hst = Nothing

            If ListView1.Items.Count > 0 Then
                For ars = 0 To ListView1.Items.Count - 1
                    If ars >= ListView1.Items.Count Then
                        Exit For
                    End If
                    rst_telegram_hst = New Recordset
                    ' Val turns the listed id text into a number, which is then quoted into the
                    ' filter. This issues one query per listed item on every tick.
                    rst_telegram_hst.Open("select * from whats_msj_hst where id = '" & Val(ListView1.Items(ars).SubItems.Item(3).Text) & "' order by id desc limit 100", dbs1, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                    If rst_telegram_hst.EOF = True Then
                        ListView1.Items(ars).Remove()
                        ' Moving back one lets Next land on the item that slid into the removed
                        ' item's place.
                        ars = ars - 1
                    End If
                    rst_telegram_hst.Close()
                    rst_telegram_hst = Nothing
                Next
            End If

        Catch ex As Exception
            If rst_telegram_hst Is Nothing = False Then
                ' A State above zero means the recordset is still open, so Close is only called in
                ' that case.
                If rst_telegram_hst.State > 0 Then
                    rst_telegram_hst.Close()
                End If
                rst_telegram_hst = Nothing
            End If
            Err.Clear()
        End Try
    End Sub

    Private Sub frm_telegram_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    Private Sub frm_telegram_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Call actualiza_lv1()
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
