' Prepares the program's settings store and main database connection. base_dat opens a
' password-protected Jet database in the common application data folder and makes sure the
' serv_com table and its columns exist. It checks that server, user, password and port are filled
' in, and opens Frm_server when one is not. It then copies the server name and the language,
' phone-only and replica settings into variables used elsewhere. Only when verifica_dbs succeeds
' does it open the tellatra database through carga_db and check its tables and cells.
Imports System
Imports System.Math
Imports System.Data.OleDb
Imports System.Management


Partial Public Class frmpass
    Inherits System.Windows.Forms.Form

    Private Sub base_dat()
        Dim campa As New ADODB.Recordset
        Try

            Dim campo As String
            ' The Jet provider below opens this server.dll file as an Access database. It is not
            ' loaded as a library.
            campo = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\tellatra\server.dll"

            serv_cn = New ADODB.Connection
            serv_cn.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & campo & ";Jet OLEDB:Database Password=<DATABASE_PASSWORD>")

            ' The table is created only when Existe_acc reports it missing, so later startups
            ' reuse the settings already stored.
            If Existe_acc(serv_cn, "serv_com") = False Then
                serv_cn.Execute("create table serv_com(campo_srv  VARCHAR(255)  NULL,campo_usr  VARCHAR(255)  NULL,campo_port  VARCHAR(255)  NULL,lenguaje  VARCHAR(255)  NULL,justphone  VARCHAR(10)  NULL,campo_psw  VARCHAR(255)  NULL)")

            End If
            ' Each ALTER has its own Try because Jet raises an error when the column already
            ' exists. Swallowing that error lets the remaining columns still be added.
            Try
                serv_cn.Execute("ALTER TABLE serv_com add lenguaje VARCHAR(100) NULL")


            Catch ex As Exception
                Err.Clear()
            End Try
            Try
                serv_cn.Execute("ALTER TABLE serv_com add justphone VARCHAR(10) NULL")


            Catch ex As Exception
                Err.Clear()
            End Try

            ' replica is not part of the CREATE statement above, so this ALTER is the only place
            ' that adds it.
            Try
                serv_cn.Execute("ALTER TABLE serv_com add replica VARCHAR(10) NULL")


            Catch ex As Exception
                Err.Clear()
            End Try


            server_rst.Open("select * from serv_com", serv_cn, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' The checks stop at the first empty or null field, so each call shows at most one
            ' message and one Frm_server dialog.
            If server_rst.EOF Then
                MsgBox("No ha Habilitado el Servidor SQL")

                Frm_server.ShowDialog()

            ElseIf IsDBNull(server_rst.Fields("campo_srv").Value) OrElse server_rst.Fields("campo_srv").Value = "" Then
                MsgBox("No ha Habilitado el Servidor SQL")

                Frm_server.ShowDialog()

            ElseIf IsDBNull(server_rst.Fields("campo_usr").Value) OrElse server_rst.Fields("campo_usr").Value = "" Then
                MsgBox("No ha Habilitado el Servidor SQL, campo Usuario y Contraseña")

                Frm_server.ShowDialog()

            ElseIf IsDBNull(server_rst.Fields("campo_psw").Value) OrElse server_rst.Fields("campo_psw").Value = "" Then
                MsgBox("No ha Habilitado el Servidor SQL, campo Usuario y Contraseña")

                Frm_server.ShowDialog()

            ElseIf IsDBNull(server_rst.Fields("campo_port").Value) OrElse server_rst.Fields("campo_port").Value = "" Then
                MsgBox("No ha Habilitado el Servidor SQL, campo Usuario y Contraseña")

                Frm_server.ShowDialog()

            End If

            ' This reads the recordset as it was opened above. When the table had no row,
            ' everything below is skipped, including the database connection.
            If server_rst.EOF = False Then
                Try
                    host_est = server_rst.Fields("campo_srv").Value.ToString



                    ' idioma is replaced only by a non-empty stored value. Otherwise it keeps
                    ' whatever value it already had.
                    If Not IsDBNull(server_rst.Fields("lenguaje").Value) Then
                        If server_rst.Fields("lenguaje").Value.ToString <> "" Then

                            idioma = server_rst.Fields("lenguaje").Value.ToString
                        End If

                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try

                Try

                    If Not IsDBNull(server_rst.Fields("justphone").Value) Then
                        If server_rst.Fields("justphone").Value.ToString <> "" Then
                            ' Only the exact text "True" sets telefono. Values such as "true" or
                            ' "False" leave it unchanged, since this code never sets it to False.
                            If server_rst.Fields("justphone").Value.ToString = "True" Then

                                telefono = True
                            End If
                        End If

                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try

                Try

                    If Not IsDBNull(server_rst.Fields("replica").Value) Then
                        If server_rst.Fields("replica").Value.ToString <> "" Then
                            If server_rst.Fields("replica").Value.ToString = "True" Then

                                replica = True
                            End If
                        End If

                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try

                ' verifica_tables and verifica_celdas run only after carga_db reports success on
                ' the new dbs connection.
                If verifica_dbs() Then
                    dbs = New ADODB.Connection

                    If carga_db(dbs, "tellatra") Then
                        verifica_tables()


                        verifica_celdas()

                    End If

                End If

            End If


        Catch ex As Exception

            ' A failure such as a missing file or a rejected password is shown in a message box.
            ' The method then returns without rethrowing.
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub
End Class
