' On load, the form makes sure the database db_img and the table logo_tellatra exist. If the table
' is empty it adds one row with enable 'False'; otherwise it shows any logo stored in that row.
' Choosing a file re-encodes the picture as JPEG bytes, writes them with enable 'True' into the
' first row, and shows the picture. The load handler creates dbs_i, both the button and the
' preview read through it, and FormClosed closes it, so the button depends on load having run
' first.
Imports ADODB

''' <summary>
''' Lets staff pick a logo, stores it in the single row of table logo_tellatra in database db_img, and
''' shows it.
''' </summary>
Public Class Frm_img_logo
    ''' <summary>
    ''' Connection to db_img, created in the load handler with client-side cursors and closed in
    ''' FormClosed.
    ''' </summary>
    Dim dbs_i As ADODB.Connection
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try

            ' Any idioma value other than "English" gets the Spanish filter and title.
            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            ' Clearing FileName first means a cancelled dialog leaves it empty, which the check
            ' below treats as no file chosen.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString <> "" Then

                Dim bm = System.Drawing.Image.FromFile(OpenFileDialog1.FileName)

                Dim ms As New System.IO.MemoryStream
                ' Saving with ImageFormat.Jpeg converts BMP input too, so the stored bytes are
                ' JPEG whichever file type was picked.
                bm.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim foto As Byte() = ms.ToArray()

                Dim rs As New ADODB.Recordset
                Try
                    rs.Open("SELECT * FROM logo_tellatra", dbs_i, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    ' Only an existing row is updated, and the load handler guarantees one; if the
                    ' table were empty, nothing would be written.
                    If Not rs.EOF Then

                        rs.Fields("enable").Value = "True"
                        rs.Fields("logo").Value = foto
                        rs.Update()

                    End If
                Catch ex As Exception
                    Err.Clear()
                    MsgBox(ex.Message, MsgBoxStyle.OkOnly)
                    If rs IsNot Nothing Then
                        If rs.State > 0 Then
                            rs.CancelUpdate()
                        End If
                    End If
                Finally
                    If rs IsNot Nothing Then

                        If rs.State > 0 Then
                            rs.Close()
                        End If
                        rs = Nothing
                    End If
                    ' This runs in Finally, so the preview shows the chosen image even when the
                    ' database write failed.
                    PictureBox1.Image = bm
                    ms.Close()
                    ms = Nothing

                End Try


            Else

                If idioma = "English" Then
                    MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                End If
            End If


        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub

    Private Sub Frm_img_logo_KeyUp(sender As Object, e As KeyEventArgs) Handles MyBase.KeyUp

    End Sub

    Private Sub Frm_img_logo_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        PictureBox1.Image = Nothing
        Dim rsd As ADODB.Recordset

        Try

            dbs_i = New ADODB.Connection
            dbs_i.CursorLocation = CursorLocationEnum.adUseClient

            Dim db_img As String = "db_img"

            Dim rs As New ADODB.Recordset

            Try
                ' Looks the schema up by name through base_ver; if no row comes back, crear_basdat
                ' runs before carga_db, otherwise carga_db runs directly with dbs_i.
                rs.Open("select schema_name from schemata WHERE schema_name = '" & db_img & "'", base_ver, CursorTypeEnum.adOpenUnspecified, LockTypeEnum.adLockUnspecified)
                If rs.EOF Then
                    If crear_basdat(base_ver, db_img) Then
                        If carga_db(dbs_i, db_img) Then

                        End If
                    End If
                Else

                    carga_db(dbs_i, db_img)

                End If
                ' Runs after either branch so the table exists before the read below; errors in
                ' this block are cleared without a message.
                dbs_i.Execute("create table if Not exists logo_tellatra (id serial,  enable varchar(10) null,logo LONGBLOB)")
            Catch ex As Exception
                Err.Clear()
            Finally
                rs.Close()
                rs = Nothing
            End Try

            rsd = New ADODB.Recordset
            rsd.Open("select * from logo_tellatra", dbs_i, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)

            ' An empty table gets a single row with enable 'False' and a NULL logo, which is the
            ' row Button1 later fills.
            If rsd.EOF Then
                dbs_i.Execute("insert into logo_tellatra (enable)values('False')")
            Else

                ' A NULL logo leaves the picture box empty, as cleared at the top of this handler.
                If Not IsDBNull(rsd.Fields("logo").Value) Then
                    imagen_prv(rsd)
                End If

            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        Finally

            If rsd IsNot Nothing Then

                If rsd.State > 0 Then

                    rsd.Close()
                End If
                rsd = Nothing
            End If
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Takes the logo field of the current row as a byte array, decodes it through a MemoryStream
    ''' and shows it in PictureBox1; decoding errors appear in a message box.
    ''' </summary>
    Private Sub imagen_prv(rst As ADODB.Recordset)

        Dim stm1 As New ADODB.Stream

        Try

            stm1.Type = ADODB.StreamTypeEnum.adTypeBinary
            stm1.Open()
            Dim fotoA As Byte() = rst.Fields("logo").Value

            ' The MemoryStream stays open because Image.FromStream needs its stream for as long as
            ' the image is in use.
            Dim ms As New System.IO.MemoryStream(fotoA)
            PictureBox1.Image = Image.FromStream(ms)
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        Finally
            If stm1 IsNot Nothing Then
                If stm1.State > 0 Then
                    stm1.Close()
                End If
                stm1 = Nothing
            End If
        End Try

    End Sub


    Private Sub Frm_img_logo_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        Try
            ' Closes the connection that the load handler opened for the other handlers.
            dbs_i.Close()
            dbs_i = Nothing

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
        End Try
    End Sub
End Class
