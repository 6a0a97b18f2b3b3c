' Imports client accounts and their dependent records from one or more XML export files into the
' database reached through the shared ADODB connection dbs. The Button28 handler loads each
' selected file and writes its cliente items first. A new account is inserted. An existing
' account, once the user confirms, is updated and its rows in the dependent tables are deleted.
' The handler then walks a fixed list of dependent table sections and turns every Item into one
' INSERT built by string concatenation. A failure while writing accounts ends the whole import,
' while a failure inside a dependent section only ends that section.
Imports System.Windows.Forms
Imports System.Data.SqlClient
Imports ADODB
Imports CrystalDecisions
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Xml
Imports System.IO.Path
Imports System.EventArgs
Imports System.IO
Imports System.Management
Imports Microsoft.Win32

Partial Public Class frm_misc
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs the whole import on the UI thread, one statement at a time on dbs, with no enclosing
    ''' transaction. Each file is loaded completely into an XmlDocument before any statement runs.
    ''' Every value is read by child element name, so the element names under each Item must match
    ''' the column names used in the SQL text. A missing element makes the indexer return Nothing,
    ''' and the InnerText call on it throws.
    ''' </summary>
    Private Sub Button28_Click(sender As Object, e As EventArgs) Handles Button28.Click
        Try


            ' Only the exact string "English" selects English captions; any other value of idioma,
            ' including an empty one, gets the Spanish captions.
            If idioma = "English" Then
                ' The filter string has the form "description|pattern", so the dialog lists only
                ' files ending in .xml.
                OpenFileDialog1.Filter = "Imagen File xml|*.xml"
                OpenFileDialog1.Title = "Open"
            Else
                OpenFileDialog1.Filter = "Archivo de Imagen xml|*.xml"
                OpenFileDialog1.Title = "Abrir"
            End If
            ' Several export files can be imported in one run; they are processed in the order the
            ' dialog returns them in FileNames.
            OpenFileDialog1.Multiselect = True
            ' The DialogResult is ignored; the FileName check below decides whether anything was
            ' chosen. After a cancel, FileName keeps its previous value unless Reset has cleared
            ' it, which both exit paths do.
            OpenFileDialog1.ShowDialog()
            ' With Multiselect on, FileName holds the first selected path, so it is empty only
            ' when nothing has been chosen since the last Reset.
            If OpenFileDialog1.FileName <> "" Then

                ' k runs from 0 to Count - 1, so a single selected file gives one pass with k = 0.
                For k As Integer = 0 To OpenFileDialog1.FileNames.Count - 1
                    Dim xmlnode As XmlNodeList
                    ' A new document for each file keeps nodes from one file from leaking into the
                    ' sections of the next.
                    Dim xmldoc As New XmlDocument()
                    ' Load throws on a missing or malformed file. That error is not caught inside
                    ' the loop, so the outer handler stops the remaining files as well.
                    xmldoc.Load(OpenFileDialog1.FileNames(k))

                    ' The path is absolute from the document root. A file whose root element is
                    ' not tellatra matches nothing here or in any later section, because every
                    ' path starts with /tellatra.
                    xmlnode = xmldoc.SelectNodes("/tellatra/cliente/Items/Item")
                    ' With no cliente items the account step is skipped, but the dependent
                    ' sections below still run for this file.
                    If xmlnode.Count > 0 Then
                        For Each xn As XmlNode In xmlnode
                            ' A fresh recordset for each item. It is closed and released on both
                            ' branches before any write is made for the account.
                            Dim reg_cliente As New RecordsetClass
                            ' True only when the account already exists and the user agreed to
                            ' replace it; False leads to the INSERT branch.
                            Dim reg As Boolean = False
                            ' Doubling single quotes keeps each value a single SQL string literal.
                            ' For example, O'Neil is sent as 'O''Neil'. The same Replace is
                            ' applied to every value taken from the XML in this method.
                            reg_cliente.Open("select cuenta from cliente where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                            ' A read-only dynamic cursor is enough here; the code only checks EOF,
                            ' which is True at once when no row matches the account.
                            If Not reg_cliente.EOF Then
                                ' Asked once for each existing account in the file, and always in
                                ' English regardless of idioma.
                                If MsgBox("Account Already Exists, Replacement??", MsgBoxStyle.YesNo) = MsgBoxResult.No Then
                                    ' The recordset is closed here because the jump below bypasses
                                    ' the Close and release that follow the If block.
                                    reg_cliente.Close()
                                    reg_cliente = Nothing
                                    ' Jumps to the label just before Next k. The rest of this file
                                    ' is skipped: any later cliente items and every dependent
                                    ' section. Import then continues with the next selected file,
                                    ' and rows already written for earlier items stay.
                                    GoTo siguiente_archivo
                                Else
                                    reg = True
                                End If
                            End If
                            ' Reached for new accounts and for confirmed replacements alike.
                            reg_cliente.Close()
                            reg_cliente = Nothing
                            ' If any statement in this block fails, the error is passed on to the
                            ' outer handler, which ends the import.
                            Try
                                ' Replacement path: overwrite the account row, then clear its
                                ' dependent rows so the sections below recreate them from the file
                                ' instead of adding to the old ones.
                                If reg = True Then
                                    ' cuenta is used only in the WHERE clause, so the key is
                                    ' unchanged. The other ten columns take the file text as it
                                    ' is, and an empty element stores an empty string.
                                    dbs.Execute("update cliente set nombre = '" & xn("nombre").InnerText.Replace("'", "''") & "',direccion = '" & xn("direccion").InnerText.Replace("'", "''") & "',ciudad = '" & xn("ciudad").InnerText.Replace("'", "''") & "',nota ='" & xn("nota").InnerText.Replace("'", "''") & "',estacion ='" & xn("estacion").InnerText.Replace("'", "''") & "',ruc = '" & xn("ruc").InnerText.Replace("'", "''") & "',cid = '" & xn("cid").InnerText.Replace("'", "''") & "',num_id = '" & xn("num_id").InnerText.Replace("'", "''") & "', ini_monitoreo = '" & xn("ini_monitoreo").InnerText.Replace("'", "''") & "',maps_google = '" & xn("maps_google").InnerText.Replace("'", "''") & "' where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    ' Each dependent table is cleared by its own account column,
                                    ' named cuenta in some tables and cuenta_mst in others,
                                    ' matching the column each section's INSERT fills.
                                    dbs.Execute("delete from accesso_php where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from camaraip where cuenta_mst = '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from correos_conf where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from correos_tipo where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'")

                                    ' Rows in correos_tag_gprs_tipo carry no account column and
                                    ' are linked only through id_mail. The ids of the account's
                                    ' correos_tag_gprs_conf rows must therefore be read before
                                    ' those conf rows are deleted; otherwise the link is lost.
                                    Dim reg_correos_tag_gprs_conf As New RecordsetClass
                                    reg_correos_tag_gprs_conf.Open("select cuenta,id from correos_tag_gprs_conf where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    Do Until reg_correos_tag_gprs_conf.EOF
                                        Try
                                            ' The id is turned into text and quoted, matching how
                                            ' the section below inserts id_mail values as string
                                            ' literals.
                                            dbs.Execute("delete from correos_tag_gprs_tipo where id_mail = '" & reg_correos_tag_gprs_conf.Fields("id").Value.ToString & "'")
                                        Catch ex As Exception
                                            ' A failed delete for one id is discarded, so the loop
                                            ' goes on with the remaining ids instead of ending the
                                            ' whole import.
                                            Err.Clear()
                                        End Try
                                        ' Without MoveNext the cursor never reaches EOF and the
                                        ' loop does not end.
                                        reg_correos_tag_gprs_conf.MoveNext()
                                    Loop
                                    ' The recordset is closed before the rows it read are deleted
                                    ' on the next statement.
                                    reg_correos_tag_gprs_conf.Close()
                                    reg_correos_tag_gprs_conf = Nothing
                                    ' Deleted only now, after their ids have been used to remove
                                    ' the linked tipo rows.
                                    dbs.Execute("delete from correos_tag_gprs_conf where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from emergentes where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from  horario where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from  Panel where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from   particiones where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from  polling where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from recordatorio where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from seguimiento where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from sms_msj_conf where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")

                                    ' Same read-ids-then-delete order as the mail settings, this
                                    ' time linking sms_msj_tag_gprs_tipo through id_sms.
                                    Dim reg_sms_msj_tag_gprs_conf As New RecordsetClass
                                    reg_sms_msj_tag_gprs_conf.Open("select cuenta,id from sms_msj_tag_gprs_conf where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    Do Until reg_sms_msj_tag_gprs_conf.EOF
                                        Try
                                            ' Each failing delete is cleared on its own, so one
                                            ' bad id does not stop the remaining ones.
                                            dbs.Execute("delete from sms_msj_tag_gprs_tipo where id_sms = '" & reg_sms_msj_tag_gprs_conf.Fields("id").Value.ToString & "'")
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        reg_sms_msj_tag_gprs_conf.MoveNext()
                                    Loop
                                    reg_sms_msj_tag_gprs_conf.Close()
                                    reg_sms_msj_tag_gprs_conf = Nothing
                                    ' The conf rows go only after the loop above has consumed
                                    ' their ids.
                                    dbs.Execute("delete from sms_msj_tag_gprs_conf where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from sms_msj_tipo where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from tag_gprs where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from usuarios where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from web_conf where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from web_tipo where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from whats_msj_conf where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")

                                    ' Same pattern for the WhatsApp settings. The linked tipo
                                    ' table also uses a column named id_sms, as its INSERT section
                                    ' below does.
                                    Dim reg_whats_msj_tag_gprs_conf As New RecordsetClass
                                    reg_whats_msj_tag_gprs_conf.Open("select cuenta,id from whats_msj_tag_gprs_conf where cuenta = '" & xn("cuenta").InnerText.Replace("'", "''") & "'", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockReadOnly)
                                    Do Until reg_whats_msj_tag_gprs_conf.EOF
                                        Try
                                            ' Errors for a single id are cleared, and the loop
                                            ' continues with the next one.
                                            dbs.Execute("delete from whats_msj_tag_gprs_tipo where id_sms = '" & reg_whats_msj_tag_gprs_conf.Fields("id").Value.ToString & "'")
                                        Catch ex As Exception
                                            Err.Clear()
                                        End Try
                                        reg_whats_msj_tag_gprs_conf.MoveNext()
                                    Loop
                                    reg_whats_msj_tag_gprs_conf.Close()
                                    reg_whats_msj_tag_gprs_conf = Nothing
                                    ' Deleted last in this group, after the ids were read and the
                                    ' linked rows removed.
                                    dbs.Execute("delete from  whats_msj_tag_gprs_conf where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    dbs.Execute("delete from whats_msj_tipo where cuenta =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")
                                    ' zonas is the final table cleared. From here the account
                                    ' holds only its updated cliente row until the sections below
                                    ' insert the file's rows.
                                    dbs.Execute("delete from zonas where cuenta_mst =  '" & xn("cuenta").InnerText.Replace("'", "''") & "'")

                                Else
                                    ' New account: the same eleven columns as the UPDATE, with
                                    ' cuenta included this time.
                                    dbs.Execute("insert into cliente(cuenta, nombre, direccion, ciudad, nota, estacion, ruc, cid, num_id, ini_monitoreo, maps_google)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("nombre").InnerText.Replace("'", "''") & "','" & xn("direccion").InnerText.Replace("'", "''") & "','" & xn("ciudad").InnerText.Replace("'", "''") & "','" & xn("nota").InnerText.Replace("'", "''") & "','" & xn("estacion").InnerText.Replace("'", "''") & "','" & xn("ruc").InnerText.Replace("'", "''") & "','" & xn("cid").InnerText.Replace("'", "''") & "','" & xn("num_id").InnerText.Replace("'", "''") & "','" & xn("ini_monitoreo").InnerText.Replace("'", "''") & "','" & xn("maps_google").InnerText.Replace("'", "''") & "')")
                                End If
                            Catch ex As Exception
                                ' Rethrows the original exception unchanged, so the outer handler
                                ' receives it with its stack and ends the import.
                                Throw
                            End Try
                        Next
                    End If

                    'accesso_php
                    Try
                        ' Every dependent section follows this pattern: select the section's Items
                        ' and turn each non-empty one into a single INSERT. Every value is sent as
                        ' a quoted string literal whatever the column type. Items are inserted for
                        ' whatever account they name, not only for accounts written above, and
                        ' nothing checks whether the same row already exists.
                        xmlnode = xmldoc.SelectNodes("/tellatra/accesso_php/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                ' InnerText joins the text of all descendants. An Item such as
                                ' <Item><cuenta></cuenta></Item> has empty InnerText and is
                                ' skipped rather than inserted as a row of empty strings.
                                If xn.InnerText <> "" Then
                                    ' A missing child element, for example no telefono2, makes
                                    ' xn("telefono2") return Nothing, so the InnerText call throws
                                    ' and the handler below ends this section.
                                    dbs.Execute("insert into accesso_php (cuenta,apellidos,nombres,empresa,cargo,correo,usuario,clave,telefono1,telefono2,mensaje,nivel)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("apellidos").InnerText.Replace("'", "''") & "','" & xn("nombres").InnerText.Replace("'", "''") & "','" & xn("empresa").InnerText.Replace("'", "''") & "','" & xn("cargo").InnerText.Replace("'", "''") & "','" & xn("correo").InnerText.Replace("'", "''") & "','" & xn("usuario").InnerText.Replace("'", "''") & "','" & xn("clave").InnerText.Replace("'", "''") & "','" & xn("telefono1").InnerText.Replace("'", "''") & "','" & xn("telefono2").InnerText.Replace("'", "''") & "','" & xn("mensaje").InnerText.Replace("'", "''") & "','" & xn("nivel").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' The For Each sits inside the Try, so the first failing Item ends this
                        ' section. Items already inserted stay, and the next section still runs.
                        Err.Clear()
                    End Try

                    'camaraip
                    Try
                        ' Camera rows are tied to the account through cuenta_mst, the same column
                        ' the replacement path deleted by.
                        xmlnode = xmldoc.SelectNodes("/tellatra/camaraip/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' All eleven values, credentials included, are stored exactly
                                    ' as the text found in the file.
                                    dbs.Execute("insert into camaraip (cuenta_mst,nom_cuenta,direccion_IP,chrome,id_cli,area,zona,usuario,password,grabador,vlc_player)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("direccion_IP").InnerText.Replace("'", "''") & "','" & xn("chrome").InnerText.Replace("'", "''") & "','" & xn("id_cli").InnerText.Replace("'", "''") & "','" & xn("area").InnerText.Replace("'", "''") & "','" & xn("zona").InnerText.Replace("'", "''") & "','" & xn("usuario").InnerText.Replace("'", "''") & "','" & xn("password").InnerText.Replace("'", "''") & "','" & xn("grabador").InnerText.Replace("'", "''") & "','" & xn("vlc_player").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'correos_conf
                    Try
                        ' Mail settings keep the id given in the file, because id is part of the
                        ' column list.
                        xmlnode = xmldoc.SelectNodes("/tellatra/correos_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' The id from the file is quoted like every other value.
                                    dbs.Execute("insert into correos_conf (cuenta,referencia,mail,id)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("referencia").InnerText.Replace("'", "''") & "','" & xn("mail").InnerText.Replace("'", "''") & "','" & xn("id").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'correos_tipo
                    Try
                        ' correos_tipo carries the account in cuenta, the column the replacement
                        ' path cleared it by.
                        xmlnode = xmldoc.SelectNodes("/tellatra/correos_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    dbs.Execute("insert into correos_tipo (cuenta,tipo,id_mail)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "','" & xn("id_mail").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'correos_tag_gprs_conf
                    Try
                        ' This section runs before correos_tag_gprs_tipo, so the conf rows the
                        ' tipo rows refer to are already present when those are inserted.
                        xmlnode = xmldoc.SelectNodes("/tellatra/correos_tag_gprs_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' The conf id is written from the file. The delete loop above
                                    ' finds tipo rows by matching correos_tag_gprs_conf.id against
                                    ' id_mail, so importing the id keeps that match valid for a
                                    ' later replacement.
                                    dbs.Execute("insert into correos_tag_gprs_conf (cuenta,tag,referencia,id,mail)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("tag").InnerText.Replace("'", "''") & "','" & xn("referencia").InnerText.Replace("'", "''") & "','" & xn("id").InnerText.Replace("'", "''") & "','" & xn("mail").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'correos_tag_gprs_tipo
                    Try
                        ' These rows have no account column; they belong to an account only
                        ' through id_mail matching a conf id.
                        xmlnode = xmldoc.SelectNodes("/tellatra/correos_tag_gprs_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' tag, tipo and id_mail are the only values written.
                                    dbs.Execute("insert into correos_tag_gprs_tipo (tag,tipo,id_mail)values('" & xn("tag").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "','" & xn("id_mail").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'emergentes
                    Try
                        ' Emergency contact rows reference the account through cuenta_mst, the
                        ' last value in the list.
                        xmlnode = xmldoc.SelectNodes("/tellatra/emergentes/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' prioridad is sent as quoted text like every other value.
                                    dbs.Execute("insert into emergentes (numero,nombre,relacion,prioridad,observacion,cuenta_mst)values('" & xn("numero").InnerText.Replace("'", "''") & "','" & xn("nombre").InnerText.Replace("'", "''") & "','" & xn("relacion").InnerText.Replace("'", "''") & "','" & xn("prioridad").InnerText.Replace("'", "''") & "','" & xn("observacion").InnerText.Replace("'", "''") & "','" & xn("cuenta_mst").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'horario
                    Try
                        ' The horario INSERT names many columns, and every one must exist as an
                        ' element in each Item. One missing element throws and ends the horario
                        ' section for this file.
                        xmlnode = xmldoc.SelectNodes("/tellatra/horario/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' Values are copied as text in the order of the column list,
                                    ' so that list and the element names must stay aligned if a
                                    ' column is added.
                                    dbs.Execute("insert into horario (cuenta_mst,apertura,cierre,activo1,activo2,num_part,particion,nom_cuenta,id_cli,id_part,lun_ap1,lun_ap2,lun_ci1,lun_ci2,mar_ap1,mar_ap2,mar_ci1,mar_ci2,mie_ap1,mie_ap2,mie_ci1,mie_ci2,jue_ap1,jue_ap2,jue_ci1,jue_ci2,vie_ap1,vie_ap2,vie_ci1,vie_ci2,sab_ap1,sab_ap2,sab_ci1,sab_ci2,dom_ap1,dom_ap2,dom_ci1,dom_ci2,ret_ape_lun,ret_ape_mar,ret_ape_mie,ret_ape_jue,ret_ape_vie,ret_ape_sab,ret_ape_dom,ret_ing_lun,ret_sal_lun,ret_ing_mar,ret_sal_mar,ret_ing_mie,ret_sal_mie,ret_ing_jue,ret_sal_jue,ret_ing_vie,ret_sal_vie,ret_ing_sab,ret_sal_sab,ret_ing_dom,ret_sal_dom,ret_cie_lun,ret_cie_mar,ret_cie_mie,ret_cie_jue,ret_cie_vie,ret_cie_sab,ret_cie_dom,ret_cie_activo)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("apertura").InnerText.Replace("'", "''") & "','" & xn("cierre").InnerText.Replace("'", "''") & "','" & xn("activo1").InnerText.Replace("'", "''") & "','" & xn("activo2").InnerText.Replace("'", "''") & "','" & xn("num_part").InnerText.Replace("'", "''") & "','" & xn("particion").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("id_cli").InnerText.Replace("'", "''") & "','" & xn("id_part").InnerText.Replace("'", "''") & "','" & xn("lun_ap1").InnerText.Replace("'", "''") & "','" & xn("lun_ap2").InnerText.Replace("'", "''") & "','" & xn("lun_ci1").InnerText.Replace("'", "''") & "','" & xn("lun_ci2").InnerText.Replace("'", "''") & "','" & xn("mar_ap1").InnerText.Replace("'", "''") & "','" & xn("mar_ap2").InnerText.Replace("'", "''") & "','" & xn("mar_ci1").InnerText.Replace("'", "''") & "','" & xn("mar_ci2").InnerText.Replace("'", "''") & "','" & xn("mie_ap1").InnerText.Replace("'", "''") & "','" & xn("mie_ap2").InnerText.Replace("'", "''") & "','" & xn("mie_ci1").InnerText.Replace("'", "''") & "','" & xn("mie_ci2").InnerText.Replace("'", "''") & "','" & xn("jue_ap1").InnerText.Replace("'", "''") & "','" & xn("jue_ap2").InnerText.Replace("'", "''") & "','" & xn("jue_ci1").InnerText.Replace("'", "''") & "','" & xn("jue_ci2").InnerText.Replace("'", "''") & "','" & xn("vie_ap1").InnerText.Replace("'", "''") & "','" & xn("vie_ap2").InnerText.Replace("'", "''") & "','" & xn("vie_ci1").InnerText.Replace("'", "''") & "','" & xn("vie_ci2").InnerText.Replace("'", "''") & "','" & xn("sab_ap1").InnerText.Replace("'", "''") & "','" & xn("sab_ap2").InnerText.Replace("'", "''") & "','" & xn("sab_ci1").InnerText.Replace("'", "''") & "','" & xn("sab_ci2").InnerText.Replace("'", "''") & "','" & xn("dom_ap1").InnerText.Replace("'", "''") & "','" & xn("dom_ap2").InnerText.Replace("'", "''") & "','" & xn("dom_ci1").InnerText.Replace("'", "''") & "','" & xn("dom_ci2").InnerText.Replace("'", "''") & "','" & xn("ret_ape_lun").InnerText.Replace("'", "''") & "','" & xn("ret_ape_mar").InnerText.Replace("'", "''") & "','" & xn("ret_ape_mie").InnerText.Replace("'", "''") & "','" & xn("ret_ape_jue").InnerText.Replace("'", "''") & "','" & xn("ret_ape_vie").InnerText.Replace("'", "''") & "','" & xn("ret_ape_sab").InnerText.Replace("'", "''") & "','" & xn("ret_ape_dom").InnerText.Replace("'", "''") & "','" & xn("ret_ing_lun").InnerText.Replace("'", "''") & "','" & xn("ret_sal_lun").InnerText.Replace("'", "''") & "','" & xn("ret_ing_mar").InnerText.Replace("'", "''") & "','" & xn("ret_sal_mar").InnerText.Replace("'", "''") & "','" & xn("ret_ing_mie").InnerText.Replace("'", "''") & "','" & xn("ret_sal_mie").InnerText.Replace("'", "''") & "','" & xn("ret_ing_jue").InnerText.Replace("'", "''") & "','" & xn("ret_sal_jue").InnerText.Replace("'", "''") & "','" & xn("ret_ing_vie").InnerText.Replace("'", "''") & "','" & xn("ret_sal_vie").InnerText.Replace("'", "''") & "','" & xn("ret_ing_sab").InnerText.Replace("'", "''") & "','" & xn("ret_sal_sab").InnerText.Replace("'", "''") & "','" & xn("ret_ing_dom").InnerText.Replace("'", "''") & "','" & xn("ret_sal_dom").InnerText.Replace("'", "''") & "','" & xn("ret_cie_lun").InnerText.Replace("'", "''") & "','" & xn("ret_cie_mar").InnerText.Replace("'", "''") & "','" & xn("ret_cie_mie").InnerText.Replace("'", "''") & "','" & xn("ret_cie_jue").InnerText.Replace("'", "''") & "','" & xn("ret_cie_vie").InnerText.Replace("'", "''") & "','" & xn("ret_cie_sab").InnerText.Replace("'", "''") & "','" & xn("ret_cie_dom").InnerText.Replace("'", "''") & "','" & xn("ret_cie_activo").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'panel
                    Try
                        ' Panel rows are inserted exactly as read from the file, under the account
                        ' named in cuenta_mst.
                        xmlnode = xmldoc.SelectNodes("/tellatra/panel/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' fecha_inst is passed as raw text, so its format is whatever
                                    ' the file contains.
                                    dbs.Execute("insert into panel (cuenta_mst,marca,modelo,nom_cuenta,version,ubicacion,direccion_ip,numero,bkp_numero,fecha_inst,observaciones,tecnico,coaccion_cod,master_cod,install_cod,dls_cod)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("marca").InnerText.Replace("'", "''") & "','" & xn("modelo").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("version").InnerText.Replace("'", "''") & "','" & xn("ubicacion").InnerText.Replace("'", "''") & "','" & xn("direccion_ip").InnerText.Replace("'", "''") & "','" & xn("numero").InnerText.Replace("'", "''") & "','" & xn("bkp_numero").InnerText.Replace("'", "''") & "','" & xn("fecha_inst").InnerText.Replace("'", "''") & "','" & xn("observaciones").InnerText.Replace("'", "''") & "','" & xn("tecnico").InnerText.Replace("'", "''") & "','" & xn("coaccion_cod").InnerText.Replace("'", "''") & "','" & xn("master_cod").InnerText.Replace("'", "''") & "','" & xn("install_cod").InnerText.Replace("'", "''") & "','" & xn("dls_cod").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'particiones
                    Try
                        ' particiones is the only section that reformats a value before the
                        ' INSERT.
                        xmlnode = xmldoc.SelectNodes("/tellatra/particiones/Items/Item")
                        If xmlnode.Count > 0 Then
                            ' Declared once outside the loop and overwritten for each Item.
                            Dim horas As Date
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' The implicit String to Date conversion throws on text it
                                    ' cannot parse, including an empty string. That ends the
                                    ' particiones section for this file.
                                    horas = xn("intervalo").InnerText
                                    ' Format with "HH:mm:ss" writes only the time of day in
                                    ' 24-hour form and drops any date part. For example, "2:05:09
                                    ' PM" is stored as '14:05:09'.
                                    dbs.Execute("insert into particiones (cuenta_mst,num_part,nom_cuenta,particion,sia,tabla,test,llamada,inactividad,fecha_inact,fecha_inact_act,id_cli,intervalo,telefono1,telefono2,telefono3,sincronico,ctr_apertura)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("num_part").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("particion").InnerText.Replace("'", "''") & "','" & xn("sia").InnerText.Replace("'", "''") & "','" & xn("tabla").InnerText.Replace("'", "''") & "','" & xn("test").InnerText.Replace("'", "''") & "','" & xn("llamada").InnerText.Replace("'", "''") & "','" & xn("inactividad").InnerText.Replace("'", "''") & "','" & xn("fecha_inact").InnerText.Replace("'", "''") & "','" & xn("fecha_inact_act").InnerText.Replace("'", "''") & "','" & xn("id_cli").InnerText.Replace("'", "''") & "','" & Format(horas, "HH:mm:ss") & "','" & xn("telefono1").InnerText.Replace("'", "''") & "','" & xn("telefono2").InnerText.Replace("'", "''") & "','" & xn("telefono3").InnerText.Replace("'", "''") & "','" & xn("sincronico").InnerText.Replace("'", "''") & "','" & xn("ctr_apertura").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'polling
                    Try
                        ' polling stores its intervalo as raw text, unlike particiones, which
                        ' normalises its intervalo first.
                        xmlnode = xmldoc.SelectNodes("/tellatra/polling/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' The account column here is cuenta, matching the replacement
                                    ' path's delete of polling rows.
                                    dbs.Execute("insert into polling (cuenta,ip1,ip2,ip3,ip4,estado,intervalo,activo,falla)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("ip1").InnerText.Replace("'", "''") & "','" & xn("ip2").InnerText.Replace("'", "''") & "','" & xn("ip3").InnerText.Replace("'", "''") & "','" & xn("ip4").InnerText.Replace("'", "''") & "','" & xn("estado").InnerText.Replace("'", "''") & "','" & xn("intervalo").InnerText.Replace("'", "''") & "','" & xn("activo").InnerText.Replace("'", "''") & "','" & xn("falla").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'recordatorio
                    Try
                        ' fecha_ini and fecha_fin are passed through as raw text without
                        ' conversion.
                        xmlnode = xmldoc.SelectNodes("/tellatra/recordatorio/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' indice comes from the file as well, so existing values are
                                    ' kept rather than regenerated.
                                    dbs.Execute("insert into recordatorio (cuenta_mst,nom_cuenta,fecha_ini,indice,id_cli,fecha_fin,mensaje)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("fecha_ini").InnerText.Replace("'", "''") & "','" & xn("indice").InnerText.Replace("'", "''") & "','" & xn("id_cli").InnerText.Replace("'", "''") & "','" & xn("fecha_fin").InnerText.Replace("'", "''") & "','" & xn("mensaje").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'seguimiento
                    Try
                        ' Follow-up entries are inserted with the fecha and hora text found in the
                        ' file.
                        xmlnode = xmldoc.SelectNodes("/tellatra/seguimiento/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' Nothing is done to avoid duplicates, so importing the same
                                    ' file twice for a new account adds every entry twice.
                                    dbs.Execute("insert into seguimiento (cuenta_mst,fecha,hora,detalle,operador)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("fecha").InnerText.Replace("'", "''") & "','" & xn("hora").InnerText.Replace("'", "''") & "','" & xn("detalle").InnerText.Replace("'", "''") & "','" & xn("operador").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'sms_msj_conf
                    Try
                        ' SMS settings for the account, keyed by cuenta.
                        xmlnode = xmldoc.SelectNodes("/tellatra/sms_msj_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' No id column appears in this column list.
                                    dbs.Execute("insert into sms_msj_conf (cuenta,referencia,puerto,num_sms)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("referencia").InnerText.Replace("'", "''") & "','" & xn("puerto").InnerText.Replace("'", "''") & "','" & xn("num_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'sms_msj_tag_gprs_conf
                    Try
                        ' Must run before the matching tipo section so that the conf rows exist
                        ' first.
                        xmlnode = xmldoc.SelectNodes("/tellatra/sms_msj_tag_gprs_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' The column list here has no id, unlike the mail counterpart,
                                    ' which writes one.
                                    dbs.Execute("insert into sms_msj_tag_gprs_conf (cuenta,tag,referencia,puerto,num_sms)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("tag").InnerText.Replace("'", "''") & "','" & xn("referencia").InnerText.Replace("'", "''") & "','" & xn("puerto").InnerText.Replace("'", "''") & "','" & xn("num_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'sms_msj_tipo
                    Try
                        ' Links SMS message types to the account through cuenta and id_sms.
                        xmlnode = xmldoc.SelectNodes("/tellatra/sms_msj_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' Each Item gives exactly three values.
                                    dbs.Execute("insert into sms_msj_tipo (cuenta,tipo,id_sms)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "','" & xn("id_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'sms_msj_tag_gprs_tipo
                    Try
                        ' Rows linked only through id_sms; there is no account column.
                        xmlnode = xmldoc.SelectNodes("/tellatra/sms_msj_tag_gprs_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' tag, tipo and id_sms are taken as text from the file.
                                    dbs.Execute("insert into sms_msj_tag_gprs_tipo (tag,tipo,id_sms)values('" & xn("tag").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "','" & xn("id_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'tag_gprs
                    Try
                        ' tag_gprs rows reference the account through cuenta_mst.
                        xmlnode = xmldoc.SelectNodes("/tellatra/tag_gprs/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' sms and puerto are stored as quoted text.
                                    dbs.Execute("insert into tag_gprs (cuenta_mst,nombre,correo,sms,puerto,tag)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("nombre").InnerText.Replace("'", "''") & "','" & xn("correo").InnerText.Replace("'", "''") & "','" & xn("sms").InnerText.Replace("'", "''") & "','" & xn("puerto").InnerText.Replace("'", "''") & "','" & xn("tag").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'usuarios
                    Try
                        ' Users of the account, tied by cuenta_mst.
                        xmlnode = xmldoc.SelectNodes("/tellatra/usuarios/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' clave is stored exactly as the text in the file.
                                    dbs.Execute("insert into usuarios (cuenta_mst,usr,nombre,num_part,nom_cuenta,particion,direccion,id_cli,id_part,telefono1,telefono2,clave,titulo1,titulo2,cargo)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("usr").InnerText.Replace("'", "''") & "','" & xn("nombre").InnerText.Replace("'", "''") & "','" & xn("num_part").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("particion").InnerText.Replace("'", "''") & "','" & xn("direccion").InnerText.Replace("'", "''") & "','" & xn("id_cli").InnerText.Replace("'", "''") & "','" & xn("id_part").InnerText.Replace("'", "''") & "','" & xn("telefono1").InnerText.Replace("'", "''") & "','" & xn("telefono2").InnerText.Replace("'", "''") & "','" & xn("clave").InnerText.Replace("'", "''") & "','" & xn("titulo1").InnerText.Replace("'", "''") & "','" & xn("titulo2").InnerText.Replace("'", "''") & "','" & xn("cargo").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'web_conf
                    Try
                        ' Web access configuration, keyed by cuenta_mst and id_usr.
                        xmlnode = xmldoc.SelectNodes("/tellatra/web_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' Three values per Item.
                                    dbs.Execute("insert into web_conf (cuenta_mst,id_usr,nom_cuenta)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("id_usr").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'web_tipo
                    Try
                        ' Web types per user, keyed by cuenta_mst and id_usr.
                        xmlnode = xmldoc.SelectNodes("/tellatra/web_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' A missing tipo element ends this section.
                                    dbs.Execute("insert into web_tipo (cuenta_mst,id_usr,tipo)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("id_usr").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'whats_msj_conf
                    Try
                        ' WhatsApp and Telegram settings are keyed by cuenta.
                        xmlnode = xmldoc.SelectNodes("/tellatra/whats_msj_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' The send_telegram and send_whatsapp flags are stored as
                                    ' quoted text.
                                    dbs.Execute("insert into whats_msj_conf (cuenta,referencia,send_telegram,send_whatsapp,num_sms)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("referencia").InnerText.Replace("'", "''") & "','" & xn("send_telegram").InnerText.Replace("'", "''") & "','" & xn("send_whatsapp").InnerText.Replace("'", "''") & "','" & xn("num_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'whats_msj_tag_gprs_conf
                    Try
                        ' Runs before whats_msj_tag_gprs_tipo, so the conf rows exist before the
                        ' tipo rows that refer to them.
                        xmlnode = xmldoc.SelectNodes("/tellatra/whats_msj_tag_gprs_conf/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' As in the SMS counterpart, the column list has no id.
                                    dbs.Execute("insert into whats_msj_tag_gprs_conf (cuenta,tag,referencia,puerto,num_sms,send_telegram,send_whatsapp)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("tag").InnerText.Replace("'", "''") & "','" & xn("referencia").InnerText.Replace("'", "''") & "','" & xn("puerto").InnerText.Replace("'", "''") & "','" & xn("num_sms").InnerText.Replace("'", "''") & "','" & xn("send_telegram").InnerText.Replace("'", "''") & "','" & xn("send_whatsapp").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'whats_msj_tipo
                    Try
                        ' Message types for the account, linked through cuenta and id_sms.
                        xmlnode = xmldoc.SelectNodes("/tellatra/whats_msj_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' Three values per Item, quoted as text.
                                    dbs.Execute("insert into whats_msj_tipo (cuenta,tipo,id_sms)values('" & xn("cuenta").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "','" & xn("id_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'whats_msj_tag_gprs_tipo
                    Try
                        ' Rows linked only by id_sms, the column the replacement path's delete
                        ' loop matches against the conf ids.
                        xmlnode = xmldoc.SelectNodes("/tellatra/whats_msj_tag_gprs_tipo/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' tag, tipo and id_sms are written exactly as read.
                                    dbs.Execute("insert into whats_msj_tag_gprs_tipo (tag,tipo,id_sms)values('" & xn("tag").InnerText.Replace("'", "''") & "','" & xn("tipo").InnerText.Replace("'", "''") & "','" & xn("id_sms").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        Err.Clear()
                    End Try

                    'zonas
                    Try
                        ' zonas is the last section processed for each file.
                        xmlnode = xmldoc.SelectNodes("/tellatra/zonas/Items/Item")
                        If xmlnode.Count > 0 Then
                            For Each xn As XmlNode In xmlnode
                                If xn.InnerText <> "" Then
                                    ' inactiva is stored as text like every other value.
                                    dbs.Execute("insert into zonas (cuenta_mst,zona,descripcion,num_part,id_cli,id_part,nom_cuenta,particion,inactiva)values('" & xn("cuenta_mst").InnerText.Replace("'", "''") & "','" & xn("zona").InnerText.Replace("'", "''") & "','" & xn("descripcion").InnerText.Replace("'", "''") & "','" & xn("num_part").InnerText.Replace("'", "''") & "','" & xn("id_cli").InnerText.Replace("'", "''") & "','" & xn("id_part").InnerText.Replace("'", "''") & "','" & xn("nom_cuenta").InnerText.Replace("'", "''") & "','" & xn("particion").InnerText.Replace("'", "''") & "','" & xn("inactiva").InnerText.Replace("'", "''") & "')")
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        ' A failure here ends only the zonas section; the loop then moves on to
                        ' the next file.
                        Err.Clear()
                    End Try
' Target of the jump taken when a replacement is declined. Because it sits just before Next k,
' control goes straight on to the next selected file.
siguiente_archivo:
                Next

                ' Reset clears FileName and FileNames and restores Filter, Title and Multiselect
                ' to their defaults. The opening lines of this handler set those three again on
                ' the next click.
                OpenFileDialog1.Reset()
                ' Shown once after all files, including when files were skipped by declining a
                ' replacement or sections were ended by their handlers. It is always in English.
                MsgBox("Imported..!!!", MsgBoxStyle.OkOnly)
            Else
                ' Reached when FileName is empty, meaning nothing has been chosen since the last
                ' Reset.
                If idioma = "English" Then
                    MsgBox("No File Selected", MsgBoxStyle.Exclamation)
                Else
                    MsgBox("No se Seleccionó ningún Archivo", MsgBoxStyle.Exclamation)
                End If
            End If

        Catch ex As Exception
            ' Reports errors that escape the inner handlers: an unreadable file, a cliente item
            ' without cuenta, or a failed cliente statement. Files and rows processed before the
            ' error stay written. The selection is cleared as after a completed import, so a
            ' later cancel is not taken as the same files again.
            OpenFileDialog1.Reset()
            ' Only the exception message is shown, with the critical icon and a fixed "Error"
            ' caption.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            ' Clears the VB Err object so a stale error number does not remain after the handler
            ' returns.
            Err.Clear()
        End Try
    End Sub

End Class
