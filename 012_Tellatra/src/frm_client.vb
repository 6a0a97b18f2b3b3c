' Edits the stored data behind one account and its partitions, identified by the account in Label1
' and the partition number in ComboBox3. Each write goes through ejecutar_sql, which runs a
' parameterized ADODB command on the shared connection dbs. The recordsets rst82 and rst19 are
' re-queried before they are filtered or searched, so they reflect rows written by those commands.
' The update methods copy the names typed in TextBox1 and TextBox4 into several tables, either for
' one partition or for the whole account.
Imports ADODB
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports System.Drawing.Drawing2D

Partial Public Class frm_client
    Inherits System.Windows.Forms.Form

    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox3 As System.Windows.Forms.CheckBox
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents ToolStripMenuItem1 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents DateTimePicker2 As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents SeguimientoToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton2 As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox2 As System.Windows.Forms.CheckBox
    Friend WithEvents DateTimePicker1 As System.Windows.Forms.DateTimePicker
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Label30 As System.Windows.Forms.Label
    Friend WithEvents ComboBox5 As System.Windows.Forms.ComboBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents CheckBox4 As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Button14 As System.Windows.Forms.Button

    ''' <summary>
    ''' Holds the account passed to carga_cta.
    ''' </summary>
    Private cuenta_tmp As String

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox4 As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents ComboBox3 As System.Windows.Forms.ComboBox
    Friend WithEvents Label14 As System.Windows.Forms.Label

    Friend Sub carga_cta(ByVal cuenta As String)

        cuenta_tmp = cuenta

    End Sub

    ''' <summary>
    ''' Runs sql on dbs with one input parameter per value, in the order given, so the values must
    ''' line up with the ? placeholders from left to right.
    ''' </summary>
    Private Sub ejecutar_sql(ByVal sql As String, ByVal ParamArray valores() As String)

        Dim cmd As New ADODB.Command
        cmd.ActiveConnection = dbs
        cmd.CommandText = sql

        For Each valor As String In valores
            ' Parameters are unnamed, so they bind by position. Each is a wide-string parameter
            ' sized to its value: "ABC" gets size 3, and a zero-length value still gets size 1.
            cmd.Parameters.Append(cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor))
        Next

        ' Nothing catches errors here, so a failing statement throws to the caller. auto_test,
        ' update_dat and update_dat1 catch it; inactividad does not.
        cmd.Execute()

    End Sub

    ''' <summary>
    ''' Keeps the autotest row for this account and partition in step with CheckBox1. An existing
    ''' row is deleted when the box is unchecked and updated when it is checked. A missing row is
    ''' inserted only when the box is checked; otherwise nothing is written.
    ''' </summary>
    Private Sub auto_test()

        Try

            ' Requery picks up rows written through ejecutar_sql before the filter is applied.
            rst82.Requery()

            ' Apostrophes are doubled inside the quoted literals, so an account text of O'B
            ' becomes 'O''B' in the filter.
            rst82.Filter = "cuenta_mst   = " & "'" & Replace(Label1.Text, "'", "''") & "'" & " and num_part = " & "'" & Replace(ComboBox3.Text, "'", "''") & "'"

            If rst82.EOF = False Then

                If CheckBox1.Checked = False Then

                    ' Deletes the current row of the filtered set, which is the first match.
                    rst82.Delete()

                Else

                    ' hor_ini and fecha come from the current local time. intervalo keeps only the
                    ' time-of-day of DateTimePicker1. sincronico is stored as the text "True" or
                    ' "False".
                    ejecutar_sql("Update autotest " &
                        "SET hor_ini = ?, intervalo = ?,nom_cuenta = ?, particion = ?,sincronico = ?,fecha = ? where cuenta_mst = ? and num_part = ?",
                        Format(CDate(Now.ToUniversalTime().ToLocalTime()), "HH:mm:ss"),
                        Format(DateTime.Parse(DateTimePicker1.Value.ToString()), "HH:mm:ss"),
                        TextBox1.Text,
                        TextBox4.Text,
                        CStr(CheckBox2.Checked),
                        Format(CDate(Now.ToUniversalTime().ToLocalTime()), "dd/MM/yyyy"),
                        Label1.Text,
                        ComboBox3.Text)

                End If

            Else

                If CheckBox1.Checked = True Then

                    ' Uses the same column order as the list: num_part is ComboBox3 and cuenta_mst
                    ' is Label1. fecha takes fecha_mon, whereas the update path formats today's
                    ' date.
                    ejecutar_sql("insert into autotest (hor_ini,intervalo,nom_cuenta,particion,num_part,cuenta_mst,sincronico,fecha) VALUES (?,?,?,?,?,?,?,?)",
                        Format(CDate(Now.ToUniversalTime().ToLocalTime()), "HH:mm:ss"),
                        Format(DateTime.Parse(DateTimePicker1.Value), "HH:mm:ss"),
                        TextBox1.Text,
                        TextBox4.Text,
                        ComboBox3.Text,
                        Label1.Text, CStr(CheckBox2.Checked), fecha_mon)

                End If


            End If

            ' The filter is cleared on both the normal and the error path, so later readers of
            ' rst82 see every row.
            rst82.Filter = ""


        Catch ex As Exception

            rst82.Filter = ""

            ' The error is shown to the user and then swallowed, so callers continue as if the
            ' call succeeded.
            MsgBox(ex.Message)
            Err.Clear()

        End Try

    End Sub

    Private Sub inactividad()

        ' Val reads leading digits: "15" or "15 min" gives 15 and stamps today's date as
        ' dd/MM/yyyy. Empty or non-numeric text gives 0, and nothing is written.
        If Val(ComboBox5.Text) > 0 Then

            ejecutar_sql("update particiones set fecha_inact = ? where cuenta_mst = ? and num_part = ?", Format(CDate(Now.ToUniversalTime().ToLocalTime()), "dd/MM/yyyy"), Label1.Text, ComboBox3.Text)

        End If

    End Sub

    ''' <summary>
    ''' Writes the partition name and account name to seven tables for this partition only. If one
    ''' statement throws, the remaining tables are skipped. Tables already updated keep their
    ''' changes, because no transaction is opened here.
    ''' </summary>
    Private Sub update_dat()

        Try

            ejecutar_sql("update usuarios set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

            ejecutar_sql("update zonas set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

            ejecutar_sql("update autotest set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

            ejecutar_sql("update horario set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

            ejecutar_sql("update apertura set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

            ejecutar_sql("update cierre set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

            ejecutar_sql("update deshabilitada set particion = ?, nom_cuenta = ? where cuenta_mst = ? and num_part = ?", TextBox4.Text, TextBox1.Text, Label1.Text, ComboBox3.Text)

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Account-wide version of update_dat: it matches on cuenta_mst alone and sets only nom_cuenta.
    ''' It also reaches particiones and camaraIP, which update_dat does not touch.
    ''' </summary>
    Private Sub update_dat1()

        Try

            ejecutar_sql("update particiones SET nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update usuarios set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update camaraIP set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update zonas set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update autotest set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update horario set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update apertura set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update cierre set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

            ejecutar_sql("update deshabilitada set nom_cuenta = ? where cuenta_mst = ?", TextBox1.Text, Label1.Text)

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Sets Label14 to the name stored for the table chosen in ComboBox4. If that name is null or
    ''' empty, it falls back to a fixed text in the current language. If no row matches, Label14
    ''' keeps its previous text.
    ''' </summary>
    Private Sub tabla_call()

        Try

            ' ADO Find searches from the current record. Requery moves back to the first row, so
            ' the search covers the whole set.
            rst19.Requery()

            rst19.Find("tabla" & " = " & "'" & Replace(ComboBox4.Text, "'", "''") & "'")

            If rst19.EOF = False Then

                ' The found row's tabla must also equal the combo text as a .NET string
                ' comparison; otherwise the label is left unchanged.
                If ComboBox4.Text = rst19.Fields.Item("tabla").Value.ToString Then

                    If IsDBNull(rst19.Fields.Item("nombre").Value) = False Then

                        If rst19.Fields.Item("nombre").Value.ToString <> "" Then
                            Label14.Text = rst19.Fields.Item("nombre").Value.ToString
                        Else
                            ' Only the exact value "English" gives the English text; any other
                            ' idioma gives Spanish.
                            If idioma = "English" Then
                                Label14.Text = "Table Nameless"
                            Else
                                Label14.Text = "Tabla Sin Nombre"
                            End If
                        End If

                    Else
                        If idioma = "English" Then
                            Label14.Text = "Table Nameless"
                        Else
                            Label14.Text = "Tabla Sin Nombre"
                        End If
                    End If


                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub
End Class
