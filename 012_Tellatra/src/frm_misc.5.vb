' Purges rows within a date range from several history tables, with one method for each data set.
' Each method takes an Object array holding a database path, a start date and an end date. It
' opens its own ADODB connection through carga_db, turns both dates into yyyy-MM-dd text, and
' deletes matching rows only from tables for which Existe returns True. It then closes the
' connection and starts create_bat on a new thread, passing the same name that was given to Existe
' as its second argument; that thread is kept in the shared thread_debug field. If an exception
' escapes, the method closes the connection, shows the message, and does not start create_bat.
Imports System.Threading


Partial Public Class frm_misc
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Holds the latest create_bat thread. Every purge method replaces it with a new Thread, so
    ''' only the most recently started one stays referenced.
    ''' </summary>
    Dim thread_debug As Thread

    Private Function depura_db_msj(ByVal array_debug As Object()) 'debug se realiza con fecha datepicker como string
        ' array_debug needs at least three elements: path, start date and end date, each converted
        ' to String. These reads come before the Try, so a short array throws to the caller
        ' instead of reaching the MsgBox.
        Dim ruta_db_debug As String = array_debug(0)
        Dim fecha_inicio As String = array_debug(1)
        Dim fecha_fin As String = array_debug(2)
        ' This method owns the connection and releases it on both the success path and the failure
        ' path below.
        Dim cnn_dbb As ADODB.Connection = New ADODB.Connection

        Try
            ' When carga_db returns False, no delete runs, but the connection is still tidied and
            ' create_bat still starts.
            If carga_db(cnn_dbb, ruta_db_debug) = True Then
                ' Date.Parse reads the text using the current culture. Text it cannot read throws
                ' into the outer Catch, which skips create_bat. The reformatted bounds make
                ' between include both the first and the last day.
                Dim fecha_inicio_form As String = Format(Date.Parse(fecha_inicio), "yyyy-MM-dd")
                Dim fecha_fin_form As String = Format(Date.Parse(fecha_fin), "yyyy-MM-dd")
                ' Each table's delete has its own Try, so a failure on one table is cleared and
                ' the remaining tables and create_bat still go ahead.
                Try
                    If Existe("sms_msj_hst", "sms_msj_hst") = True Then
                        cnn_dbb.Execute("delete from sms_msj_hst where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try
                Try
                    ' All three tables are checked by Existe against the same second name,
                    ' sms_msj_hst, which is also the name passed to create_bat.
                    If Existe("correos_hst", "sms_msj_hst") = True Then
                        cnn_dbb.Execute("delete from correos_hst where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try
                Try
                    If Existe("whats_msj_hst", "sms_msj_hst") = True Then
                        cnn_dbb.Execute("delete from whats_msj_hst where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                    End If
                Catch ex As Exception
                    Err.Clear()
                End Try
            End If
            If Not cnn_dbb Is Nothing Then
                ' ADODB reports 0 for a closed connection, so any other state is closed here
                ' before the reference is dropped.
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            ' The thread starts only after the connection is closed, and the method returns
            ' without waiting for it.
            thread_debug = New Thread(AddressOf create_bat)
            thread_debug.Start("sms_msj_hst")
        Catch ex As Exception
            Err.Clear()
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            MsgBox(ex.Message)
        End Try

    End Function

    Private Function depura_db_man(ByVal array_debug As Object()) 'debug se realiza con fecha datepicker como string
        ' Uses the same three-element array layout as depura_db_msj.
        Dim ruta_db_debug As String = array_debug(0)
        Dim fecha_inicio As String = array_debug(1)
        Dim fecha_fin As String = array_debug(2)
        Dim cnn_dbb As ADODB.Connection = New ADODB.Connection

        Try
            If carga_db(cnn_dbb, ruta_db_debug) = True Then
                Dim fecha_inicio_form As String = Format(Date.Parse(fecha_inicio), "yyyy-MM-dd")
                Dim fecha_fin_form As String = Format(Date.Parse(fecha_fin), "yyyy-MM-dd")

                ' Only one table, registros, is purged here, checked under mantenimiento, which is
                ' the name create_bat then receives.
                If Existe("registros", "mantenimiento") = True Then
                    cnn_dbb.Execute("delete from registros where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                End If
            End If
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            thread_debug = New Thread(AddressOf create_bat)
            thread_debug.Start("mantenimiento")
        Catch ex As Exception
            Err.Clear()
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            MsgBox(ex.Message)
        End Try

    End Function

    Private Function depura_db_vig(ByVal array_debug As Object()) 'debug se realiza con fecha datepicker como string
        Dim ruta_db_debug As String = array_debug(0)
        Dim fecha_inicio As String = array_debug(1)
        Dim fecha_fin As String = array_debug(2)
        Dim cnn_dbb As ADODB.Connection = New ADODB.Connection

        Try
            If carga_db(cnn_dbb, ruta_db_debug) = True Then
                Dim fecha_inicio_form As String = Format(Date.Parse(fecha_inicio), "yyyy-MM-dd")
                Dim fecha_fin_form As String = Format(Date.Parse(fecha_fin), "yyyy-MM-dd")

                ' Uses the same registros table name as depura_db_man, but checked under
                ' vigilancia, the name passed to create_bat.
                If Existe("registros", "vigilancia") = True Then
                    cnn_dbb.Execute("delete from registros where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                End If
            End If
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            thread_debug = New Thread(AddressOf create_bat)
            thread_debug.Start("vigilancia")
        Catch ex As Exception
            Err.Clear()
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            MsgBox(ex.Message)
        End Try

    End Function

    Private Function depura_db_err(ByVal array_debug As Object()) 'debug se realiza con fecha datepicker como string
        Dim ruta_db_debug As String = array_debug(0)
        Dim fecha_inicio As String = array_debug(1)
        Dim fecha_fin As String = array_debug(2)
        Dim cnn_dbb As ADODB.Connection = New ADODB.Connection

        Try
            If carga_db(cnn_dbb, ruta_db_debug) = True Then
                ' errors_hst keeps fecha as dd/MM/yyyy text, so it is read back as a date with
                ' str_to_date and compared with yyyy-MM-dd bounds. >= and <= make both ends
                ' inclusive, as with between.
                Dim fecha_inicio_form As String = Format(Date.Parse(fecha_inicio), "yyyy-MM-dd")
                Dim fecha_fin_form As String = Format(Date.Parse(fecha_fin), "yyyy-MM-dd")

                If Existe("errors_hst", "errors_log") = True Then
                    ' Where str_to_date cannot read a fecha value it yields NULL, so both
                    ' comparisons fail and that row is kept.
                    cnn_dbb.Execute("delete from errors_hst where str_to_date(fecha, '%d/%m/%Y') >= '" & fecha_inicio_form & "' and str_to_date(fecha, '%d/%m/%Y') <= '" & fecha_fin_form & "'")
                End If
            End If
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            thread_debug = New Thread(AddressOf create_bat)
            thread_debug.Start("errors_log")
        Catch ex As Exception
            Err.Clear()
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            MsgBox(ex.Message)
        End Try

    End Function

    Private Sub depura_db_bit(ByVal array_debug As Object()) 'debug se realiza con fecha datepicker como string
        Dim ruta_db_debug As String = array_debug(0)
        Dim fecha_inicio As String = array_debug(1)
        Dim fecha_fin As String = array_debug(2)
        Dim cnn_dbb As ADODB.Connection = New ADODB.Connection

        Try
            If carga_db(cnn_dbb, ruta_db_debug) = True Then
                Dim fecha_inicio_form As String = Format(Date.Parse(fecha_inicio), "yyyy-MM-dd")
                Dim fecha_fin_form As String = Format(Date.Parse(fecha_fin), "yyyy-MM-dd")

                ' Purges the single historia table, checked under bit_tellatra.
                If Existe("historia", "bit_tellatra") = True Then
                    cnn_dbb.Execute("delete from historia where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                End If
            End If
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            thread_debug = New Thread(AddressOf create_bat)
            thread_debug.Start("bit_tellatra")
        Catch ex As Exception
            Err.Clear()
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub depura_db_hst(ByVal array_debug As Object()) 'debug se realiza con fecha datepicker como string
        Dim ruta_db_debug As String = array_debug(0)
        Dim fecha_inicio As String = array_debug(1)
        Dim fecha_fin As String = array_debug(2)
        Dim cnn_dbb As ADODB.Connection = New ADODB.Connection
        ' Declared outside the Try so the Catch can close it if the loop fails partway through.
        Dim rs_tabla As ADODB.Recordset = Nothing

        Try
            If carga_db(cnn_dbb, ruta_db_debug) = True Then
                Dim fecha_inicio_form As String = Format(Date.Parse(fecha_inicio), "yyyy-MM-dd")
                Dim fecha_fin_form As String = Format(Date.Parse(fecha_fin), "yyyy-MM-dd")
                rs_tabla = New ADODB.Recordset
                ' The client list is read through dbs, while the deletes below go through cnn_dbb.
                rs_tabla.Open("select * from cliente", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

                ' Not applies to the whole comparison, so the loop runs until EOF. An empty
                ' cliente table skips the loop, deletes nothing, and still starts create_bat.
                Do While Not rs_tabla.EOF = True
                    ' Advances ProgressBar1 by one step per client row through the delegate, with
                    ' Me passed as the form.
                    Delegates_progress_bkp.progress_bkp_dlgt.Container_lbl.appendText(Me, ProgressBar1, ProgressBar1.Value + 1)

                    ' Each client has its own table named from cuenta; for example, a cuenta of
                    ' 101 gives t_101historia, which is checked under hst_tellatra before the
                    ' delete.
                    If Existe("t_" & rs_tabla.Fields("cuenta").Value.ToString & "historia", "hst_tellatra") = True Then
                        cnn_dbb.Execute("delete from t_" & rs_tabla.Fields("cuenta").Value.ToString & "historia where fecha between '" & fecha_inicio_form & "' and '" & fecha_fin_form & "'")
                    End If

                    rs_tabla.MoveNext()
                Loop
                rs_tabla.Close()
                rs_tabla = Nothing
            End If
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            thread_debug = New Thread(AddressOf create_bat)
            thread_debug.Start("hst_tellatra")
        Catch ex As Exception
            Err.Clear()
            ' The recordset is closed before the connection, in the same order as on the success
            ' path.
            If Not rs_tabla Is Nothing Then
                If rs_tabla.State > 0 Then
                    rs_tabla.Close()
                End If
                rs_tabla = Nothing
            End If
            If Not cnn_dbb Is Nothing Then
                If cnn_dbb.State > 0 Then
                    cnn_dbb.Close()
                End If
                cnn_dbb = Nothing
            End If
            MsgBox(ex.Message)
        End Try

    End Sub
End Class
