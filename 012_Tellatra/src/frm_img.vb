' Shows the stored photos of one client account as thumbnails, lets the user enlarge any of them,
' and opens that client's map location. carga_img must run first. It stores the account number and
' name for the map menu, opens the db_img connection dbs_i, and leaves rst_img open on the
' matching row. It fills PictureBox2 to PictureBox9 through imagen_prv, and PictureBox1 serves as
' the enlarged view. The thumbnail click handlers swap between the grid and the enlarged view.
' PictureBox4_Click also reads rst_img again, and FormClosed closes rst_img and dbs_i.
Imports Microsoft.Win32
Imports GMap.NET.WindowsForms
Imports GMap.NET
Imports GMap.NET.MapProviders

Public Class frm_img

    Dim lengua As New lenguaje
    ''' <summary>
    ''' Connection to the db_img database. carga_img replaces it on every call and carga_db opens
    ''' it; FormClosed closes it.
    ''' </summary>
    Dim dbs_i As New ADODB.Connection
    ''' <summary>
    ''' Holds the imagenes row for the current account. It stays open after carga_img so the
    ''' PictureBox4 click can read its columns again.
    ''' </summary>
    Dim rst_img As New ADODB.Recordset
    Dim fd As ADODB.Field
    ''' <summary>
    ''' Form-level stream used only by the PictureBox4 click. Each use must end in Close, or the
    ''' next click's Open fails on an already open stream.
    ''' </summary>
    Dim mystream As New ADODB.Stream
    ''' <summary>
    ''' Set by carga_img and read by the map menu, which queries by this account and passes it with
    ''' nom_cuenta_img to Frm_web.
    ''' </summary>
    Dim cuenta_img As String
    Dim nom_cuenta_img As String
    Private Sub SalirToolStripMenuItem1_Click(ByVal sender As Object, ByVal e As System.EventArgs)


        Me.Close()
    End Sub

    ''' <summary>
    ''' Closes the recordset before its connection. State &gt; 0 means the object is open, so a form
    ''' closed before carga_img ran, or after it closed dbs_i, skips the Close call.
    ''' </summary>
    Private Sub frm_img_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If rst_img.State > 0 Then
            rst_img.Close()

        End If
        If dbs_i.State > 0 Then
            dbs_i.Close()

        End If
        rst_img = Nothing
        dbs_i = Nothing

    End Sub

    Private Sub frm_img_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            Me.Close()
        End If
    End Sub

    Private Sub frm_img_Load(sender As Object, e As EventArgs) Handles MyBase.Load

    End Sub
    ''' <summary>
    ''' Loads the photos for account cuenta. It first checks through base_ver that a schema named
    ''' db_img exists, then opens it with carga_db, then checks for the imagenes table with Existe.
    ''' Any missing step shows a message in the language chosen by idioma and closes the form.
    ''' </summary>
    Friend Sub carga_img(cuenta As String, nom_cuenta As String)
        lengua.lgj_frm_img()
        cuenta_img = cuenta
        nom_cuenta_img = nom_cuenta
        Dim rst As New ADODB.Recordset
        Try
            ' Clears every box first so photos from a previous account never remain when the new
            ' row lacks some columns.
            PictureBox1.Image = Nothing
            PictureBox2.Image = Nothing
            PictureBox3.Image = Nothing
            PictureBox4.Image = Nothing
            PictureBox5.Image = Nothing
            PictureBox6.Image = Nothing
            PictureBox7.Image = Nothing
            PictureBox8.Image = Nothing
            PictureBox9.Image = Nothing
            rst_img = New ADODB.Recordset
            dbs_i = New ADODB.Connection
            rst.Open("select schema_name from schemata WHERE schema_name = 'db_img'", base_ver)
            If Not rst.EOF Then
                ' When carga_db returns False, the form closes without its own message.
                If Not carga_db(dbs_i, "db_img") Then
                    rst.Close()
                    Me.Close()
                    Exit Sub
                End If
            Else
                If idioma = "English" Then
                    MsgBox("There are no Client Entered Photos", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No Existen Fotos Ingresadas del Cliente", MsgBoxStyle.Exclamation)

                End If
                If dbs_i.State > 0 Then
                    dbs_i.Close()
                End If
                rst.Close()
                Me.Close()
                Exit Sub
            End If
            rst.Close()
            If Existe("imagenes", "db_img") = False Then
                If idioma = "English" Then
                    MsgBox("There are no Client Entered Photos", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No Existen Fotos Ingresadas del Cliente", MsgBoxStyle.Exclamation)

                End If
                dbs_i.Close()
                Me.Close()
            Else
                ' The wait cursor covers the query and image decoding; both the normal path and
                ' the Catch restore the default cursor.
                Me.Cursor = Cursors.WaitCursor
                Dim cmd_img As New ADODB.Command
                cmd_img.ActiveConnection = dbs_i
                cmd_img.CommandText = "select * from imagenes where cuenta_mst = ?"
                ' Math.Max(1, Len(cuenta)) keeps the declared varchar size at least 1, and
                ' If(cuenta, "") sends an empty string for Nothing. For example, the account
                ' "00123" gives size 5, and Nothing gives size 1 with value "".
                cmd_img.Parameters.Append(cmd_img.CreateParameter("cuenta_mst", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta)), If(cuenta, "")))
                ' rst_img stays open after loading because PictureBox4_Click reads ubicacion3 and
                ' nombre3 from it later, and FormClosed closes it. Only the first matching row
                ' is shown.
                rst_img.Open(cmd_img, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                ' Each non-null column ubicacionN goes to PictureBox N+1; a null column leaves its
                ' box empty. With no matching row, all boxes stay empty and no message is shown.
                If Not rst_img.EOF Then
                    If Not IsDBNull(rst_img.Fields("ubicacion1").Value) Then
                        imagen_prv("1", rst_img)
                    End If

                    If Not IsDBNull(rst_img.Fields("ubicacion2").Value) Then
                        imagen_prv("2", rst_img)
                    End If
                    If Not IsDBNull(rst_img.Fields("ubicacion3").Value) Then
                        imagen_prv("3", rst_img)
                    End If
                    If Not IsDBNull(rst_img.Fields("ubicacion4").Value) Then
                        imagen_prv("4", rst_img)
                    End If
                    If Not IsDBNull(rst_img.Fields("ubicacion5").Value) Then
                        imagen_prv("5", rst_img)
                    End If
                    If Not IsDBNull(rst_img.Fields("ubicacion6").Value) Then
                        imagen_prv("6", rst_img)
                    End If
                    If Not IsDBNull(rst_img.Fields("ubicacion7").Value) Then
                        imagen_prv("7", rst_img)
                    End If
                    If Not IsDBNull(rst_img.Fields("ubicacion8").Value) Then
                        imagen_prv("8", rst_img)
                    End If

                End If
                Me.Cursor = Cursors.Default

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
            Me.Cursor = Cursors.Default
        End Try

    End Sub

    ''' <summary>
    ''' Decodes one binary column into its thumbnail: numero "1" to "8" selects column ubicacionN
    ''' and box PictureBox N+1. For example, "3" reads ubicacion3 into PictureBox4, and any other
    ''' numero changes nothing. A column that is not a byte array, or bytes that are not an image,
    ''' raise an error that is shown in a message; the other columns still load.
    ''' </summary>
    Private Sub imagen_prv(numero As String, rst As ADODB.Recordset)
        Dim mystream1 As New ADODB.Stream
        Try

            mystream1.Type = ADODB.StreamTypeEnum.adTypeBinary
            mystream1.Open()

            If numero = "1" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion1").Value, Byte())
                ' The MemoryStream is not disposed because Image.FromStream needs its source
                ' stream to stay open as long as the Image is in use.
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox2.Image = Image.FromStream(ms)
            ElseIf numero = "2" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion2").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox3.Image = Image.FromStream(ms)
            ElseIf numero = "3" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion3").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox4.Image = Image.FromStream(ms)
            ElseIf numero = "4" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion4").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox5.Image = Image.FromStream(ms)
            ElseIf numero = "5" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion5").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox6.Image = Image.FromStream(ms)
            ElseIf numero = "6" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion6").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox7.Image = Image.FromStream(ms)
            ElseIf numero = "7" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion7").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox8.Image = Image.FromStream(ms)
            ElseIf numero = "8" Then
                Dim contenido() As Byte = DirectCast(rst.Fields("ubicacion8").Value, Byte())
                Dim ms As New IO.MemoryStream(contenido)
                PictureBox9.Image = Image.FromStream(ms)
            End If
            mystream1.Close()
            mystream1 = Nothing
        Catch ex As Exception
            If mystream1.State > 0 Then
                mystream1.Close()

            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Hides all eight thumbnails and shows this one's Image in PictureBox1; both boxes refer to
    ''' the same Image object. If this thumbnail was empty, PictureBox1 stays blank until the user
    ''' clicks it to bring the grid back.
    ''' </summary>
    Private Sub PictureBox2_Click(sender As Object, e As EventArgs) Handles PictureBox2.Click
        Try

            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False

            PictureBox1.Image = PictureBox2.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Restores the thumbnail grid and clears the enlarged view. The thumbnails keep their own
    ''' images, so they need no reload.
    ''' </summary>
    Private Sub PictureBox1_Click1(sender As Object, e As EventArgs) Handles PictureBox1.Click
        PictureBox2.Visible = True
        PictureBox3.Visible = True
        PictureBox4.Visible = True
        PictureBox5.Visible = True
        PictureBox6.Visible = True
        PictureBox7.Visible = True
        PictureBox8.Visible = True
        PictureBox9.Visible = True
        PictureBox1.Image = Nothing
        PictureBox1.Refresh()
    End Sub

    Private Sub PictureBox3_Click(sender As Object, e As EventArgs) Handles PictureBox3.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False

            PictureBox1.Image = PictureBox3.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    Private Sub PictureBox4_Click(sender As Object, e As EventArgs) Handles PictureBox4.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False

            ' Besides enlarging, this click writes the raw ubicacion3 bytes to %APPDATA%\tellatra\
            ' under the name stored in nombre3, overwriting any file of that name. If the write
            ' throws, the thumbnails are already hidden and PictureBox1 is not updated. Clicking
            ' PictureBox1 brings the grid back.
            mystream.Type = ADODB.StreamTypeEnum.adTypeBinary
            ' On failure, the Catch below closes the stream only if it is still open, so a later
            ' click can Open it again.
            mystream.Open()
            mystream.Write(rst_img.Fields("ubicacion3").Value)
            mystream.SaveToFile(Environ("appdata") & "\tellatra\" & rst_img.Fields("nombre3").Value, ADODB.SaveOptionsEnum.adSaveCreateOverWrite)
            mystream.Close()

            PictureBox1.Image = PictureBox4.Image
        Catch ex As Exception
            If mystream.State > 0 Then
                mystream.Close()
            End If
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Same swap as PictureBox2_Click, showing the photo from ubicacion4.
    ''' </summary>
    Private Sub PictureBox5_Click(sender As Object, e As EventArgs) Handles PictureBox5.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False
            PictureBox1.Image = PictureBox5.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Same swap, showing the photo from ubicacion5.
    ''' </summary>
    Private Sub PictureBox6_Click(sender As Object, e As EventArgs) Handles PictureBox6.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False
            PictureBox1.Image = PictureBox6.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Same swap, showing the photo from ubicacion6.
    ''' </summary>
    Private Sub PictureBox7_Click(sender As Object, e As EventArgs) Handles PictureBox7.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False
            PictureBox1.Image = PictureBox7.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Same swap, showing the photo from ubicacion7.
    ''' </summary>
    Private Sub PictureBox8_Click(sender As Object, e As EventArgs) Handles PictureBox8.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False

            PictureBox1.Image = PictureBox8.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Same swap, showing the photo from ubicacion8.
    ''' </summary>
    Private Sub PictureBox9_Click(sender As Object, e As EventArgs) Handles PictureBox9.Click
        Try
            PictureBox2.Visible = False
            PictureBox3.Visible = False
            PictureBox4.Visible = False
            PictureBox5.Visible = False
            PictureBox6.Visible = False
            PictureBox7.Visible = False
            PictureBox8.Visible = False
            PictureBox9.Visible = False

            PictureBox1.Image = PictureBox9.Image
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try


    End Sub
    ''' <summary>
    ''' Returns True when the path of the System special folder does not contain "SYSTEM32",
    ''' compared case-insensitively through ToUpper. For example, "C:\Windows\system32" becomes
    ''' "C:\WINDOWS\SYSTEM32", which contains it, so the result is False.
    ''' </summary>
    Public Shared Function Is64BitOperatingSystem() As Boolean

        If Not Environment.GetFolderPath(Environment.SpecialFolder.System).ToUpper.Contains("SYSTEM32") Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Under HKEY_LOCAL_MACHINE, opens the FEATURE_BROWSER_EMULATION key and creates it if absent.
    ''' It then looks for a value named after the running executable's file name and writes one only
    ''' when none exists, so an existing setting is never overwritten. Any registry error, such as
    ''' missing rights on LocalMachine, is shown in a message box.
    ''' </summary>
    Private Sub IEbrowserFix()

        Dim objRegistryKey As Microsoft.Win32.RegistryKey = Nothing
        Dim appValue As Object = Nothing
        Try

            Dim appName As String
            Dim regKey As String

            regKey = ""
            ' Uses the Wow6432Node path when Is64BitOperatingSystem returns True, and the plain
            ' SOFTWARE path otherwise.
            If Is64BitOperatingSystem() Then
                regKey = "SOFTWARE\Wow6432Node\Microsoft\Internet Explorer\MAIN\FeatureControl\FEATURE_BROWSER_EMULATION"
            Else
                regKey = "SOFTWARE\Microsoft\Internet Explorer\MAIN\FeatureControl\FEATURE_BROWSER_EMULATION"
            End If
            objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, False)

            If (objRegistryKey Is Nothing) Then
                objRegistryKey = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(regKey)
            End If

            If (Not (objRegistryKey) Is Nothing) Then

                ' Argument 0 is the program path; GetFileName keeps only its last part, for
                ' example "C:\apps\prog.exe" gives "prog.exe".
                appName = System.IO.Path.GetFileName(System.Environment.GetCommandLineArgs()(0))
                appValue = objRegistryKey.GetValue(appName)

                If appValue Is Nothing Then

                    objRegistryKey.Close()
                    objRegistryKey = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, True)
                    ' appValue is reused here to hold a writable RegistryKey, so the SetValue and
                    ' Close calls below are late-bound on an Object.
                    appValue = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(regKey, RegistryKeyPermissionCheck.ReadWriteSubTree)

                    Dim osVersion As Version = System.Environment.OSVersion.Version

                    ' The written DWord depends on the OS version: 6.1 writes 9000, 6.2 writes
                    ' 10000, and 5.1 writes 8000. Any other version writes nothing but still
                    ' closes the key.
                    If osVersion.Major = 6 And osVersion.Minor = 1 Then
                        appValue.SetValue(appName, 9000, Microsoft.Win32.RegistryValueKind.DWord)

                    ElseIf osVersion.Major = 6 And osVersion.Minor = 2 Then
                        appValue.SetValue(appName, 10000, Microsoft.Win32.RegistryValueKind.DWord)

                    ElseIf osVersion.Major = 5 And osVersion.Minor = 1 Then
                        appValue.SetValue(appName, 8000, Microsoft.Win32.RegistryValueKind.DWord)
                    End If

                    appValue.Close()

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            ' Exit Sub still runs the Finally block, so both keys are closed on the error path
            ' too.
            Exit Sub
        Finally
            If objRegistryKey IsNot Nothing Then objRegistryKey.Close()
            ' The TypeOf check is needed because appValue may still hold the plain registry value
            ' read earlier rather than a key, and that value has no Close.
            If TypeOf appValue Is Microsoft.Win32.RegistryKey Then appValue.Close()
        End Try

    End Sub

    ''' <summary>
    ''' Looks the client up by cuenta_img on the shared dbs connection, not on dbs_i. It acts only
    ''' when maps_google is non-null and non-empty, so an unknown account or an empty location does
    ''' nothing and shows no message.
    ''' </summary>
    Private Sub MapaToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles MapaToolStripMenuItem.Click
        Dim rst_gmap As New ADODB.Recordset
        Try
            Dim cmd_gmap As New ADODB.Command
            cmd_gmap.ActiveConnection = dbs
            cmd_gmap.CommandText = "select cuenta,nombre,maps_google from cliente where cuenta = ?"
            cmd_gmap.Parameters.Append(cmd_gmap.CreateParameter("cuenta", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(cuenta_img)), If(cuenta_img, "")))
            rst_gmap.Open(cmd_gmap, , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If Not rst_gmap.EOF Then
                If Not IsDBNull(rst_gmap.Fields("maps_google").Value) Then
                    If rst_gmap.Fields("maps_google").Value.ToString <> "" Then
                        ' The space-processed text from borra_space is appended to the Google Maps
                        ' query address. Frm_web receives the address, the account, the name, and
                        ' the raw maps_google text before it is shown.
                        Dim map_a As String = borra_space(rst_gmap.Fields("maps_google").Value.ToString)
                        Dim google_a As String = "https://www.google.com/maps?q=" + map_a
                        Frm_web.cargar_mapa(google_a, cuenta_img, nom_cuenta_img, rst_gmap.Fields("maps_google").Value.ToString)
                        Frm_web.Show()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        Finally
            ' Finally closes the recordset on success, on an empty result and on errors alike; the
            ' State check skips it when Open itself failed.
            If rst_gmap.State > 0 Then
                rst_gmap.Close()
            End If
        End Try
    End Sub
End Class
