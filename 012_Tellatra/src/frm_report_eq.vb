''' <summary>
''' Lets the user pick a client account and, optionally, one of its systems, then lists the matching
''' devices either as an Excel export or in a report window. On load, ComboBox1 is filled with
''' clients shown as "nombre - cuenta". Choosing a client makes carga_cb1 fill ComboBox2 with that
''' account's systems shown as "equipo(id)". Button1 reads the account back as the last four
''' characters of ComboBox1 and the system id from the parentheses in ComboBox2, and picks one of
''' three device queries. The open recordset is handed to reporte_excel or report, which read it to
''' the end, and Button1 closes it afterwards.
''' </summary>
Public Class frm_report_eq
    ''' <summary>
    ''' Used only on load, to apply the form's language texts through lgj_frm_report_equ.
    ''' </summary>
    Dim lengua As New lenguaje
    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub
    Private Sub ComboBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ComboBox1.SelectedIndexChanged
        Try
            If ComboBox1.Text <> "" Then
                ' The account code is the last four characters of the entry, e.g. "Acme - 0123"
                ' gives "0123", so the code assumes four-character account codes.
                carga_cb1(Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
            Else
                ' Selecting the blank entry empties the system list, so Button1 then falls into
                ' its branch for all devices.
                ComboBox2.Items.Clear()
            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds ComboBox2 from the sistemas table for the account in ComboBox1, reading the combo
    ''' box directly rather than the cuenta argument.
    ''' </summary>
    Private Sub carga_cb1(cuenta As String)
        Try

            If ComboBox1.Text <> "" Then
                ComboBox2.Items.Clear()
                ' A blank first entry lets the user choose "no system", which Button1 treats as
                ' every system of the account.
                ComboBox2.Items.Add("")
                Dim rstADO As New ADODB.Recordset
                ' Single quotes in the account are doubled before being concatenated into the SQL
                ' text; this query runs on dbs_reg_equipos, not on dbs.
                rstADO.Open("select cuenta_mst,equipo,id from sistemas where cuenta_mst = '" + Replace(Microsoft.VisualBasic.Right(ComboBox1.Text, 4), "'", "''") + "'", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                While Not rstADO.EOF
                    ' The "equipo(id)" format matters because Button1 takes the id back out of the
                    ' last pair of parentheses, e.g. "Router(12)".
                    ComboBox2.Items.Add(rstADO.Fields("equipo").Value.ToString + "(" + rstADO.Fields("id").Value.ToString + ")")
                    rstADO.MoveNext()
                End While
                ' The recordset is closed only if it is still open (State greater than zero)
                ' before the reference is released.
                If Not rstADO Is Nothing Then
                    If rstADO.State > 0 Then
                        rstADO.Close()
                    End If
                    rstADO = Nothing
                End If
            End If

        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an integer from only the digit characters of the text, read left to right, e.g.
    ''' "(12)" gives 0*10+1=1, then 1*10+2=12. Any other character is skipped, leading zeros
    ''' disappear, text without digits gives 0, and too many digits overflow Integer.
    ''' </summary>
    Private Function num_text(ByVal [text] As String) As Integer
        Dim iAsc As Integer = 0
        Dim iCont As Integer = 0

        For iCont = 1 To [text].Length
            If IsNumeric(Mid([text], iCont, 1)) = True Then
                iAsc = iAsc * 10 + CDbl(Mid([text], iCont, 1))
            End If
        Next

        Return iAsc
    End Function
    Private Sub frm_report_eq_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Language texts are applied before the lists are loaded.
            lengua.lgj_frm_report_equ()
            ComboBox1.Items.Clear()
            ' The blank first entry stands for "no client", which makes Button1 report devices of
            ' all accounts.
            ComboBox1.Items.Add("")
            ComboBox2.Items.Clear()
            Dim rstADO As New ADODB.Recordset
            ' Client names come from the dbs connection, while systems and devices come from
            ' dbs_reg_equipos.
            rstADO.Open("select cuenta,nombre from cliente", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            While Not rstADO.EOF
                ComboBox1.Items.Add(rstADO.Fields("nombre").Value.ToString + " - " + rstADO.Fields("cuenta").Value.ToString)
                rstADO.MoveNext()
            End While

            rstADO.Close()
            rstADO = Nothing
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses one of three queries: client and system chosen, client only, or neither. Each branch
    ''' then exports to Excel if CheckBox1 is ticked and shows the report otherwise. If a query
    ''' returns no rows, nothing is shown and no message appears.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            If ComboBox1.Text <> "" Then
                If ComboBox2.Text <> "" Then
                    ' Worked example for "Router(12)": par is 6, LastIndexOf(")") is 9, so len_cad
                    ' is 3, and Right(text, 4) gives "(12)", which num_text turns into 12.
                    Dim par As Integer = ComboBox2.Text.LastIndexOf("(")
                    Dim len_cad As Integer = ComboBox2.Text.LastIndexOf(")") - par
                    Dim len_cad2 As Integer = num_text(Microsoft.VisualBasic.Right(ComboBox2.Text, len_cad + 1))
                    Dim rstADO As New ADODB.Recordset
                    ' The system id is compared as a quoted string, and rows are ordered by system
                    ' and then device name.
                    rstADO.Open("select * from dispositivos INNER JOIN sistemas on dispositivos.id_sistema = sistemas.id  and sistemas.cuenta_mst ='" + Replace(Microsoft.VisualBasic.Right(ComboBox1.Text, 4), "'", "''") + "' and sistemas.id = '" + CStr(len_cad2) + "' order by id_sistema,nombre asc", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                    If Not rstADO.EOF Then
                        If CheckBox1.Checked Then
                            ' Dialog texts depend on the global idioma setting; any value other
                            ' than "English" gives the Spanish texts.
                            If idioma = "English" Then
                                SaveFileDialog1.Filter = "Exel File xls|*.xls"
                                SaveFileDialog1.Title = "Save as"
                            Else
                                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                                SaveFileDialog1.Title = "Guardar Como"
                            End If
                            ' Cancelling the dialog blanks the file name, so the next check shows
                            ' the "no file" message instead of exporting.
                            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                            If SaveFileDialog1.FileName <> "" Then
                                ' reporte_excel receives the same open recordset, and it is closed
                                ' below once the export returns.
                                reporte_excel(rstADO, SaveFileDialog1.FileName)
                            Else
                                If idioma = "English" Then
                                    MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                Else
                                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                End If
                            End If
                        Else
                            ' report reads the recordset to its end, so the recordset can only be
                            ' closed after this call and not reused.
                            report(rstADO, Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
                        End If
                        If Not rstADO Is Nothing Then
                            If rstADO.State > 0 Then
                                rstADO.Close()
                            End If
                            rstADO = Nothing
                        End If
                    End If
                Else
                    Dim rstADO As New ADODB.Recordset
                    ' With no system chosen, devices of every system of the account are listed.
                    rstADO.Open("select * from dispositivos INNER JOIN sistemas on dispositivos.id_sistema = sistemas.id  and sistemas.cuenta_mst ='" + Replace(Microsoft.VisualBasic.Right(ComboBox1.Text, 4), "'", "''") + "' order by id_sistema,nombre asc", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

                    If Not rstADO.EOF Then
                        If CheckBox1.Checked Then
                            If idioma = "English" Then
                                SaveFileDialog1.Filter = "Exel File xls|*.xls"
                                SaveFileDialog1.Title = "Save as"
                            Else
                                SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                                SaveFileDialog1.Title = "Guardar Como"
                            End If
                            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                            If SaveFileDialog1.FileName <> "" Then
                                reporte_excel(rstADO, SaveFileDialog1.FileName)
                            Else
                                If idioma = "English" Then
                                    MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                                Else
                                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                                End If
                            End If
                        Else
                            report(rstADO, Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
                        End If
                        If Not rstADO Is Nothing Then
                            If rstADO.State > 0 Then
                                rstADO.Close()
                            End If
                            rstADO = Nothing
                        End If
                    End If

                End If

            Else
                Dim rstADO As New ADODB.Recordset
                ' With no client chosen, devices of all systems of all accounts are listed.
                rstADO.Open("select * from dispositivos INNER JOIN sistemas on dispositivos.id_sistema = sistemas.id order by id_sistema,nombre asc", dbs_reg_equipos, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rstADO.EOF Then
                    If CheckBox1.Checked Then
                        If idioma = "English" Then
                            SaveFileDialog1.Filter = "Exel File xls|*.xls"
                            SaveFileDialog1.Title = "Save as"
                        Else
                            SaveFileDialog1.Filter = "Archivo de Exel xls|*.xls"
                            SaveFileDialog1.Title = "Guardar Como"
                        End If
                        If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then SaveFileDialog1.FileName = ""
                        If SaveFileDialog1.FileName <> "" Then
                            reporte_excel(rstADO, SaveFileDialog1.FileName)
                        Else
                            If idioma = "English" Then
                                MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                            Else
                                MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                            End If

                        End If
                    Else
                        ' ComboBox1 is empty here, so the account passed to report is an empty
                        ' string.
                        report(rstADO, Microsoft.VisualBasic.Right(ComboBox1.Text, 4))
                    End If
                    If Not rstADO Is Nothing Then
                        If rstADO.State > 0 Then
                            rstADO.Close()
                        End If
                        rstADO = Nothing
                    End If
                End If
            End If
        Catch ex As Exception
            Err.Clear()
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each device row of the recordset into the rpt_equip table of a new reportviewer
    ''' object, after carga_logo has set it up, and shows it through Frm_reportes. Fields are read
    ''' by name, so the recordset must contain every column listed, as the select * join in Button1
    ''' provides. Each value is stored as text through ToString. Any error is cleared without a
    ''' message, unlike the other handlers on this form.
    ''' </summary>
    Private Sub report(rst_ado As ADODB.Recordset, cuenta6 As String)
        Try
            Dim reportviewer As New reportviewer()
            carga_logo(reportviewer)
            Dim tabla As DataTable = reportviewer.Tables("rpt_equip")
            While Not rst_ado.EOF
                Dim fila As DataRow
                fila = tabla.NewRow()
                fila("cuenta_mst") = rst_ado.Fields("cuenta_mst").Value.ToString
                fila("nom_cuenta") = rst_ado.Fields("nom_cuenta").Value.ToString
                fila("equipo") = rst_ado.Fields("equipo").Value.ToString
                fila("nombre") = rst_ado.Fields("nombre").Value.ToString
                fila("marca") = rst_ado.Fields("marca").Value.ToString
                fila("serie") = rst_ado.Fields("serie").Value.ToString
                fila("modelo") = rst_ado.Fields("modelo").Value.ToString
                fila("version") = rst_ado.Fields("version").Value.ToString
                fila("direccion_ip") = rst_ado.Fields("direccion_ip").Value.ToString
                fila("direccion_mac") = rst_ado.Fields("direccion_mac").Value.ToString
                fila("fecha_install") = rst_ado.Fields("fecha_install").Value.ToString
                fila("usuario") = rst_ado.Fields("usuario").Value.ToString
                fila("password") = rst_ado.Fields("password").Value.ToString
                fila("cod_activo") = rst_ado.Fields("cod_activo").Value.ToString
                fila("mask") = rst_ado.Fields("mask").Value.ToString
                fila("gateway") = rst_ado.Fields("gateway").Value.ToString
                fila("dns") = rst_ado.Fields("dns").Value.ToString
                fila("detalles") = rst_ado.Fields("detalles").Value.ToString
                fila("ubicacion") = rst_ado.Fields("ubicacion").Value.ToString
                fila("estado") = rst_ado.Fields("estado").Value.ToString
                tabla.Rows.Add(fila)
                rst_ado.MoveNext()
            End While
            ' The report form is opened, as a modal dialog, only when at least one row was copied.
            If tabla IsNot Nothing Then
                If tabla.Rows.Count > 0 Then
                    ' The filled reportviewer is passed to the default Frm_reportes instance
                    ' before it is shown.
                    My.Forms.Frm_reportes.cargar_reporte_equip(reportviewer)
                    My.Forms.Frm_reportes.TopLevel = True
                    My.Forms.Frm_reportes.ShowDialog()
                End If
            End If
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub
End Class
