' Keeps up to eight pictures per client account as JPEG bytes in the imagenes table of the db_img
' schema. On load, the form makes sure the schema, the table and a row for the account in
' frm_client.Label1 exist. It then fills each picture box whose ubicacionN column is not null,
' through imagen_prv. Each of the eight buttons repeats one flow for its slot: ensure the schema,
' let the user pick a JPG or BMP, re-encode it as JPEG, and write the file name and bytes into
' nombreN and ubicacionN of that account's row, then show it and record an audit entry. Queries go
' through cmd_imagenes, which binds values to ? placeholders on the shared dbs_i connection, and
' each handler closes dbs_i again before it finishes.
Imports ADODB
Imports System
Imports System.IO



''' <summary>
''' Slot N ties ButtonN, PictureBoxN and the columns nombreN and ubicacionN together by number, for
''' N from 1 to 8. Adding or renumbering a slot means changing all four, plus the CREATE TABLE text
''' in Load.
''' </summary>
Public Class frm_img1
    Dim lengua As New lenguaje
    ''' <summary>
    ''' Connection shared by every handler and by cmd_imagenes. Load replaces it with a fresh
    ''' object. Each handler readies it through carga_db and closes it before returning, so it is
    ''' normally open only while a handler runs.
    ''' </summary>
    Dim dbs_i As New ADODB.Connection
    ''' <summary>
    ''' Recordset reused by Load and all eight buttons. The dynamic, optimistic cursor lets field
    ''' assignments be written back with Update. Every success path closes it before the connection,
    ''' and the Catch blocks close it if State shows it open.
    ''' </summary>
    Dim rst_img As New ADODB.Recordset
    Dim fd As ADODB.Field
    ''' <summary>
    ''' Form-level stream that the Catch blocks close when its State is not zero and that FormClosed
    ''' releases. Button3 and imagen_prv each declare a local stream of the same name, which hides
    ''' this field inside those two methods.
    ''' </summary>
    Dim mystream As New ADODB.Stream

    ''' <summary>
    ''' Slot 1: stores the chosen picture in nombre1/ubicacion1 of the current account's row and
    ''' shows it in PictureBox1. Buttons 2 to 8 repeat this flow step for step and differ only in
    ''' the column pair, the picture box and the audit text.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim rstblank As New Recordset
        Dim baseruta As String
        Try

            ' Schema name looked up in the catalog query below and passed to crear_basdat and
            ' carga_db. Load and every button use the same literal.
            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            ' An empty result means the schema is not there yet. In that case crear_basdat is
            ' called with base_ver, and carga_db runs only if crear_basdat returns True; when the
            ' schema already exists, carga_db runs directly. Every later query goes through dbs_i,
            ' so the rest of the handler relies on carga_db having readied that connection.
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            ' The probe recordset is only needed for the EOF test, so it is closed before the
            ' dialog opens.
            rstblank.Close()

            ' idioma chooses English or Spanish texts for the dialog, the messages and the audit
            ' entry. Any value other than "English" gets the Spanish strings.
            If idioma = "English" Then
                ' Two filter entries, JPG and BMP; the first is selected when the dialog opens.
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            ' Clearing FileName first is what makes cancelling detectable. The result of
            ' ShowDialog is not read, so a cancelled dialog is recognised only because FileName
            ' stays "" and the else branch shows the no-file message.
            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim Image_Pic As Image
                ' Image.FromFile keeps the source file open for as long as the Image lives, and
                ' this Image stays alive as PictureBox1's picture.
                Image_Pic = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                ' Every upload is re-encoded as JPEG, so ubicacion1 holds JPEG bytes even for a
                ' BMP. For example, picking casa.bmp stores "casa.bmp" in nombre1 but JPEG data in
                ' ubicacion1.
                Image_Pic.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                ' The byte array comes from the MemoryStream's buffer and is taken before ms is
                ' closed further down.
                Dim arrImage() As Byte = ms.GetBuffer()
                ' The account key is bound through cmd_imagenes instead of being pasted into the
                ' SQL. Because no connection argument is passed, Open uses the command's
                ' ActiveConnection, which is dbs_i. Only the three columns this slot needs are
                ' fetched.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre1,ubicacion1 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' EOF means no row exists for this account. Then nothing is written, but the
                ' picture is still shown and the audit entry still recorded below. Load normally
                ' inserts the row, so a match is expected.
                If Not rst_img.EOF Then
                    ' SafeFileName is the bare file name without its folder, so only the name goes
                    ' into nombre1.
                    rst_img.Fields.Item("nombre1").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion1").Value = arrImage
                    ' With the optimistic lock, the two assigned fields are sent to the server
                    ' only at this Update call.
                    rst_img.Update()
                End If
                ' The recordset is closed before the connection it runs on. Both are reopened on
                ' the next click.
                rst_img.Close()
                dbs_i.Close()
                ' The Image decoded from the file is shown directly, not one read back from the
                ' database.
                PictureBox1.Image = Image_Pic
                ' Closing ms does not affect arrImage or Image_Pic, because the bytes were already
                ' written to the row and the Image was loaded from the file.
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    ' Audit entry for the account in frm_client.Label1 with frm_client.ComboBox3's
                    ' text. The action and detail strings name slot 1 in the chosen language, and
                    ' the remaining arguments combine hora_mon, operador_trn and Frmmon's two
                    ' labels.
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 1", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 1", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                ' Reached when the dialog was cancelled or closed without a choice, as explained
                ' where FileName is reset.
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            ' Cleanup when any step throws. State 0 is closed, so only an open recordset is
            ' touched.
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    ' A non-zero EditMode means field assignments are still pending. CancelUpdate
                    ' drops them so Close does not meet a half-edited row; the BOF/EOF test first
                    ' makes sure there is a current row.
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            ' The connection is closed last, after anything using it, so the next click starts
            ' from a closed dbs_i.
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            ' The message already showed the error text. Clearing Err keeps the legacy error
            ' object from still holding it.
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Slot 2: same flow as Button1, writing nombre2/ubicacion2 and showing the result in
    ''' PictureBox2.
    ''' </summary>
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Dim rstblank As New Recordset
        Dim baseruta As String
        Try
            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            ' The schema check and the ordering of crear_basdat and carga_db are the same as in
            ' Button1.
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim img As Image
                img = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                img.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrimg() As Byte = ms.GetBuffer()
                ' This handler fetches only cuenta_mst, nombre2 and ubicacion2 for the account, so
                ' the other slots' blobs are not read.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre2,ubicacion2 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre2").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion2").Value = arrimg
                    rst_img.Update()
                End If
                rst_img.Close()
                ' dbs_i is closed on every successful path, so a later handler cannot find it left
                ' open by this one.
                dbs_i.Close()
                PictureBox2.Image = img
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    ' The audit text says IMAGE 2; it is the only thing that tells slot 2 apart
                    ' from the other slots in the audit record.
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 2", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 2", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If

            End If
        Catch ex As Exception
            ' Same cleanup order as Button1: cancel pending edits, close the recordset, close the
            ' stream, then close the connection.
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Slot 3: same flow as Button1 for nombre3/ubicacion3 and PictureBox3.
    ''' </summary>
    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Dim rstblank As New Recordset
        Dim baseruta As String
        ' This local stream hides the form-level mystream. The State check in this method's Catch
        ' block therefore looks at this local object, not the field.
        Dim mystream As New ADODB.Stream

        Try

            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim img As Image
                img = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                img.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrimg() As Byte = ms.GetBuffer()
                ' Column pair nombre3/ubicacion3 for the current account, with the key bound as a
                ' parameter.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre3,ubicacion3 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre3").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion3").Value = arrimg
                    rst_img.Update()
                End If
                rst_img.Close()
                dbs_i.Close()
                ' The picture shown comes from the file just read, so it appears even if no
                ' account row was found.
                PictureBox3.Image = img
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 3", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 3", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            ' Refers to the local mystream declared at the top of this method.
            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Slot 4: same flow as Button1 for nombre4/ubicacion4 and PictureBox4.
    ''' </summary>
    Private Sub Button4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4.Click
        Dim rstblank As New Recordset
        Dim baseruta As String
        Try

            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()


            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim Image_Pic As Image
                Image_Pic = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                Image_Pic.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrImage() As Byte = ms.GetBuffer()
                ' Only the slot-4 columns are opened, under the same dynamic, optimistic cursor
                ' settings as the other buttons.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre4,ubicacion4 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre4").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion4").Value = arrImage
                    ' Sends the new name and JPEG bytes for slot 4 to the account's row.
                    rst_img.Update()
                End If
                rst_img.Close()
                dbs_i.Close()
                PictureBox4.Image = Image_Pic
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 4", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 4", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            ' Same cleanup as the other buttons: pending edits are cancelled only while a current
            ' row exists.
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Slot 5: same flow as Button1 for nombre5/ubicacion5 and PictureBox5.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        Dim rstblank As New Recordset
        Dim baseruta As String

        Try

            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim Image_Pic As Image
                Image_Pic = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                Image_Pic.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrImage() As Byte = ms.GetBuffer()
                ' Column pair nombre5/ubicacion5, bound to the account in frm_client.Label1.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre5,ubicacion5 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre5").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion5").Value = arrImage
                    rst_img.Update()
                End If
                rst_img.Close()
                dbs_i.Close()
                ' The Image stays attached to PictureBox5 and keeps its source file open while it
                ' is shown.
                PictureBox5.Image = Image_Pic
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 5", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 5", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            ' Cleanup mirrors Button1, so all eight buttons leave rst_img and dbs_i closed after
            ' an error.
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Slot 6: same flow as Button1 for nombre6/ubicacion6 and PictureBox6.
    ''' </summary>
    Private Sub Button6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6.Click
        Dim rstblank As New Recordset
        Dim baseruta As String

        Try

            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim Image_Pic As Image
                Image_Pic = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                Image_Pic.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrImage() As Byte = ms.GetBuffer()
                ' Column pair nombre6/ubicacion6 for the current account.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre6,ubicacion6 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre6").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion6").Value = arrImage
                    rst_img.Update()
                End If
                rst_img.Close()
                dbs_i.Close()
                ' PictureBox6 takes the newly chosen picture.
                PictureBox6.Image = Image_Pic
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 6", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 6", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Slot 7: same flow as Button1 for nombre7/ubicacion7 and PictureBox7.
    ''' </summary>
    Private Sub Button7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7.Click
        Dim rstblank As New Recordset
        Dim baseruta As String

        Try

            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim Image_Pic As Image
                Image_Pic = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                Image_Pic.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrImage() As Byte = ms.GetBuffer()
                ' Column pair nombre7/ubicacion7 for the current account.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre7,ubicacion7 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre7").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion7").Value = arrImage
                    rst_img.Update()
                End If
                rst_img.Close()
                dbs_i.Close()
                ' PictureBox7 takes the newly chosen picture.
                PictureBox7.Image = Image_Pic
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 7", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 7", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Slot 8, the last one: same flow as Button1 for nombre8/ubicacion8 and PictureBox8.
    ''' </summary>
    Private Sub Button8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8.Click
        Dim rstblank As New Recordset
        Dim baseruta As String

        Try

            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            If idioma = "English" Then
                OpenFileDialog1.Filter = "Image File JPG|*.jpg|Image File BMP|*.bmp"
                OpenFileDialog1.Title = "Select a File"
            Else
                OpenFileDialog1.Filter = "Archivo de Imágen JPG|*.jpg|Archivos de Imágen BMP|*.bmp"
                OpenFileDialog1.Title = "Seleccione un Archivo"
            End If

            OpenFileDialog1.FileName = ""
            OpenFileDialog1.ShowDialog()

            If OpenFileDialog1.FileName.ToString() <> "" Then
                Dim Image_Pic As Image
                Image_Pic = Image.FromFile(OpenFileDialog1.FileName)
                Dim ms As New MemoryStream
                Image_Pic.Save(ms, System.Drawing.Imaging.ImageFormat.Jpeg)
                Dim arrImage() As Byte = ms.GetBuffer()
                ' Column pair nombre8/ubicacion8, the highest slot defined in the table.
                rst_img.Open(cmd_imagenes("select cuenta_mst,nombre8,ubicacion8 from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_img.EOF Then
                    rst_img.Fields.Item("nombre8").Value = OpenFileDialog1.SafeFileName
                    rst_img.Fields.Item("ubicacion8").Value = arrImage
                    rst_img.Update()
                End If
                rst_img.Close()
                dbs_i.Close()
                ' PictureBox8 takes the newly chosen picture.
                PictureBox8.Image = Image_Pic
                ms.Close()
                ms = Nothing
                If idioma = "English" Then
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CONFIGURATION CHANGED", "ADD / EDIT IMAGE 8", hora_mon & " - " & operador_trn & " -  Automatic Registration System", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                Else
                    hist_aud(frm_client.Label1.Text, frm_client.ComboBox3.Text, "CAMBIA CONFIGURACION", "AGREGA / MODIFICA IMAGEN 8", hora_mon & " - " & operador_trn & " -  Registro Automático del Sistema", Frmmon.Label3.Text + " - " + Frmmon.Label4.Text)
                End If
            Else
                If idioma = "English" Then
                    MsgBox("No File Selected", vbExclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", vbExclamation)
                End If
            End If
        Catch ex As Exception
            ' Same cleanup order as the other seven buttons.
            If rst_img.State > 0 Then
                If Not rst_img.BOF And Not rst_img.EOF = True Then
                    If rst_img.EditMode > 0 Then rst_img.CancelUpdate()
                End If
                rst_img.Close()
            End If

            If mystream.State > 0 Then mystream.Close()
            If dbs_i.State > 0 Then dbs_i.Close()

            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Closing the form raises FormClosed, which releases the ADO objects.
    ''' </summary>
    Private Sub SalirToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Closes the recordset and connection only if their State shows them open, then drops the
    ''' references. Nothing here writes to the database.
    ''' </summary>
    Private Sub frm_img1_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If rst_img.State > 0 Then rst_img.Close()
        If dbs_i.State > 0 Then dbs_i.Close()
        rst_img = Nothing
        dbs_i = Nothing
        mystream = Nothing
    End Sub

    ''' <summary>
    ''' Runs once when the form opens. It prepares the schema, the table and the account row, then
    ''' shows any stored pictures. Every button afterwards assumes this work is done, above all the
    ''' row for frm_client.Label1.
    ''' </summary>
    Private Sub frm_img1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Called before any database work.
        lengua.lgj_frm_img1()

        ' The listed boxes are cleared so that, once imagen_prv fills the slots with data, a slot
        ' whose column is null shows nothing.
        PictureBox1.Image = Nothing
        PictureBox2.Image = Nothing
        PictureBox3.Image = Nothing
        PictureBox4.Image = Nothing
        PictureBox5.Image = Nothing
        PictureBox7.Image = Nothing
        PictureBox8.Image = Nothing

        ' Fresh ADO objects replace the ones created with the field declarations. All later
        ' handlers on this form use these new instances.
        rst_img = New Recordset
        dbs_i = New Connection

        Dim rstblank As New Recordset
        Dim baseruta, c1, c2 As String
        Try
            c1 = frm_client.Label1.Text
            c2 = frm_client.TextBox1.Text

            ' Set on the shared connection object before carga_db readies it, so recordsets opened
            ' through dbs_i use the client-batch cursor location, in Load and in later clicks
            ' alike.
            dbs_i.CursorLocation = CursorLocationEnum.adUseClientBatch
            baseruta = "db_img"
            '---Crea la base sino existe --------
            rstblank.Open("select schema_name from schemata WHERE schema_name = '" & baseruta & "'", Tellatra.Module1.base_ver)
            ' The same schema check and creation order as in the buttons. The CREATE TABLE below
            ' depends on dbs_i being ready after this.
            If rstblank.EOF() Then
                If crear_basdat(Tellatra.Module1.base_ver, baseruta) Then
                    If carga_db(dbs_i, baseruta) Then
                    End If
                End If
            Else
                carga_db(dbs_i, baseruta)
            End If
            rstblank.Close()

            ' Creates the table only when it does not exist. It has one row per account, keyed in
            ' practice by cuenta_mst, with eight pairs of columns: nombreN for the file name and
            ' ubicacionN for the image bytes. Every column except id may be null, so a freshly
            ' inserted row starts with every slot empty.
            dbs_i.Execute("create table if not exists imagenes (cuenta_mst  varchar(255)  null," & _
                                                          "nom_cuenta  varchar(255)  null," & _
                                                          "id serial," & _
                                                          "nombre1  varchar(255)  null," & _
                                                          "nombre2  varchar(255)  null," & _
                                                          "nombre3  varchar(255)  null," & _
                                                          "nombre4  varchar(255)  null," & _
                                                          "nombre5  varchar(255)  null," & _
                                                          "nombre6  varchar(255)  null," & _
                                                          "nombre7  varchar(255)  null," & _
                                                          "nombre8  varchar(255)  null," & _
                                                          "ubicacion1  LONGBLOB," & _
                                                          "ubicacion2  LONGBLOB," & _
                                                          "ubicacion3  LONGBLOB," & _
                                                          "ubicacion4  LONGBLOB," & _
                                                          "ubicacion5  LONGBLOB," & _
                                                          "ubicacion6  LONGBLOB," & _
                                                          "ubicacion7  LONGBLOB," & _
                                                          "ubicacion8  LONGBLOB)")

            Try
                ' On a table that already has id, this ALTER fails; the inner Catch swallows the
                ' error so Load continues. On an existing table without the column, it adds id.
                dbs_i.Execute("alter table imagenes add id serial")
            Catch ex As Exception
                Err.Clear()
            End Try


            ' Loads the whole row, including all eight blobs, for the account shown in
            ' frm_client.Label1.
            rst_img.Open(cmd_imagenes("select * from imagenes where cuenta_mst = ?", frm_client.Label1.Text), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' First visit for this account: a row holding only cuenta_mst and nom_cuenta (taken
            ' from frm_client.TextBox1) is inserted through a separate command. Requery then
            ' re-runs the select so rst_img is positioned on that new row before its fields are
            ' read.
            If rst_img.EOF Then
                cmd_imagenes("insert into imagenes(cuenta_mst,nom_cuenta) values (?,?)", frm_client.Label1.Text, frm_client.TextBox1.Text).Execute()
                rst_img.Requery()
            End If
            ' Each slot is decoded only when its column is not null. For a new row all eight
            ' checks fail, so no box gets an image.
            If Not IsDBNull(rst_img.Fields.Item("ubicacion1").Value) Then
                imagen_prv("1", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion2").Value) Then
                imagen_prv("2", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion3").Value) Then
                imagen_prv("3", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion4").Value) Then
                imagen_prv("4", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion5").Value) Then
                imagen_prv("5", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion6").Value) Then
                imagen_prv("6", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion7").Value) Then
                imagen_prv("7", rst_img)
            End If
            If Not IsDBNull(rst_img.Fields.Item("ubicacion8").Value) Then
                imagen_prv("8", rst_img)
            End If
            ' Both objects are closed once the pictures are decoded. imagen_prv keeps its own
            ' MemoryStream, so the displayed images do not depend on rst_img.
            rst_img.Close()
            dbs_i.Close()


        Catch ex As Exception
            ' If the schema, DDL or row steps fail, whatever was opened is closed and the error
            ' text is shown. The form stays open with empty boxes.
            If rst_img.State > 0 Then rst_img.Close()
            If dbs_i.State > 0 Then dbs_i.Close()
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
    ''' <summary>
    ''' Decodes one slot's stored bytes into its picture box. numero is compared as text: "1" to "8"
    ''' choose the column ubicacionN and PictureBoxN, and any other value decodes nothing. Callers
    ''' check the column for null first, because converting DBNull to Byte() throws and ends in the
    ''' message box.
    ''' </summary>
    Private Sub imagen_prv(ByVal numero As String, ByVal rst As ADODB.Recordset)
        Dim mystream As New ADODB.Stream
        Try
            ' A local binary stream is opened here and closed at the end; the image data itself
            ' goes through a MemoryStream.
            mystream.Type = ADODB.StreamTypeEnum.adTypeBinary
            mystream.Open()

            If numero = "1" Then

                ' The field's value is converted to a byte array. The bytes are whatever a button
                ' stored, which is JPEG data.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion1").Value
                ' The MemoryStream is not closed, because an Image made by FromStream needs its
                ' stream for as long as the Image is in use, and here that is while PictureBox1
                ' shows it.
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox1.Image = img
            ElseIf numero = "2" Then
                ' Slot 2 follows the same pattern as slot 1, reading ubicacion2 into PictureBox2.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion2").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox2.Image = img
            ElseIf numero = "3" Then
                ' Slot 3 reads ubicacion3 into PictureBox3.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion3").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox3.Image = img

            ElseIf numero = "4" Then
                ' Slot 4 reads ubicacion4 into PictureBox4.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion4").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox4.Image = img
            ElseIf numero = "5" Then
                ' Slot 5 reads ubicacion5 into PictureBox5.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion5").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox5.Image = img
            ElseIf numero = "6" Then
                ' Slot 6 reads ubicacion6 into PictureBox6.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion6").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox6.Image = img
            ElseIf numero = "7" Then
                ' Slot 7 reads ubicacion7 into PictureBox7.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion7").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox7.Image = img
            ElseIf numero = "8" Then
                ' Slot 8 reads ubicacion8 into PictureBox8.
                Dim Arrimag As Byte() = rst.Fields.Item("ubicacion8").Value
                Dim ms As New MemoryStream(Arrimag)
                Dim img As Image
                img = Image.FromStream(ms)
                PictureBox8.Image = img
            End If

            ' The local stream is closed only if still open, then released, on the normal path.
            If Not mystream Is Nothing Then
                If mystream.State > 0 Then mystream.Close()
                mystream = Nothing
            End If
        Catch ex As Exception
            ' On error, the same release runs before the message. An unreadable blob therefore
            ' leaves its box empty while Load goes on with the other slots.
            If Not mystream Is Nothing Then
                If mystream.State > 0 Then mystream.Close()
                mystream = Nothing
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Builds a command on dbs_i whose ? placeholders are filled in order by valores. For example,
    ''' ("insert ... values (?,?)", account, name) appends two parameters, and the first binds to
    ''' cuenta_mst. Each value goes in as a varchar input parameter of size 255. With no values the
    ''' command has no parameters. The command is returned unexecuted, so the caller either runs
    ''' Execute or passes it to Recordset.Open.
    ''' </summary>
    Private Function cmd_imagenes(ByVal sql_txt As String, ByVal ParamArray valores() As String) As ADODB.Command
        Dim cmd As New ADODB.Command
        ' The command takes the connection from the shared field, so dbs_i must be ready before
        ' any command built here is used.
        cmd.ActiveConnection = dbs_i
        cmd.CommandText = sql_txt
        For Each valor As String In valores
            ' Parameters are positional: the name is empty, and only the order of valores decides
            ' which ? each value fills.
            cmd.Parameters.Append(cmd.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, 255, valor))
        Next
        Return cmd
    End Function

End Class
