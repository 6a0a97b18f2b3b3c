''' <summary>
''' SKY PATROL account table: the tracker tags in tag_gprs and the account each one reports under
''' (the table the SKY PATROL receiver of 005 looks frames up in).
''' </summary>
Public Class Frm_accTable
    Private Sub Frm_accTable_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            If idioma = "English" Then
                Me.Text = "SKY PATROL - Account Table"
                ColumnHeader2.Text = "Account"
                ColumnHeader3.Text = "Name"
                ColumnHeader4.Text = "Partition"
            End If
            Dim rs_tag As New ADODB.Recordset
            rs_tag.Open("select * from tag_gprs order by tag", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            Do While rs_tag.EOF = False
                Dim item_tag As ListViewItem = Me.ListView1.Items.Add(rs_tag.Fields("tag").Value.ToString)
                item_tag.SubItems.Add(rs_tag.Fields("cuenta_mst").Value.ToString)
                item_tag.SubItems.Add(rs_tag.Fields("nombre").Value.ToString)
                item_tag.SubItems.Add(rs_tag.Fields("num_part").Value.ToString)
                rs_tag.MoveNext()
            Loop
            rs_tag.Close()
            rs_tag = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
End Class
