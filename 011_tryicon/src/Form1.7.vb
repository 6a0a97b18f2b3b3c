' Tray-menu click handlers that either show the latest stored message for an alarm receiver or set
' a flag asking for a receiver to be started. Each handler opens its own ADODB Recordset on the
' shared connection dbs, looks only at the first row, and closes the recordset on both the normal
' and the error path. The message handlers read table puerto_ip for the IP, Risco, SIA, Netio,
' Ajax, Ademco and Power Manage receivers, and table puerto for the eight serial receivers. They
' show the text in a NotifyIcon1 balloon, or in a MsgBox for SIA. The start handlers write 'True'
' into a conectar column of puerto_ip, and dbs must be open before any handler runs.
Imports System.ServiceProcess
Imports System.Security.Cryptography
Imports System.Runtime.Remoting.Contexts
Imports System.Data.SqlClient
Imports ADODB

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the last message stored for receiver IP 2. Every mensaje_* handler follows this
    ''' pattern: read the first row of its table, show nothing on an empty table, a null field or a
    ''' blank string, and swallow any error.
    ''' </summary>
    Private Sub mensaje_receiber_ip2_click(ByVal sender As Object, ByVal e As System.EventArgs)


        ' Declared before the Try so that the Catch can still reach it and drop the reference.
        Dim recordx As New ADODB.Recordset
        ' One Try wraps every step from Open to Close. A failure anywhere, including in
        ' ShowBalloonTip, skips the normal Close and leaves the cleanup to the Catch.
        Try


            ' This read cannot change the row. dbs must already be an open connection. If it is not,
            ' Open throws and the Catch hides it.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' Only the current, first row is used. Any further rows of puerto_ip are ignored.
            If Not recordx.EOF Then


                ' The DBNull check has to come before ToString, and the blank check after it.
                ' Together they ensure neither a null nor an empty message produces an empty
                ' balloon.
                If (IsDBNull(recordx.Fields("mensaje_ip2").Value) = False) Then
                    ' Only an exactly empty string is rejected. A value made of spaces passes, and
                    ' since nothing trims it, the balloon shows just the prefix followed by those
                    ' spaces.
                    If (recordx.Fields("mensaje_ip2").Value.ToString() <> "") Then
                        ' Any value of idioma other than "English", Nothing included, takes the
                        ' Else branch. Both branches build the same text, so the balloon reads the
                        ' same in either language.
                        If idioma = "English" Then
                            ' Example: if mensaje_ip2 holds "Line OK", the balloon text becomes
                            ' "Receiber IP 2 - Line OK". The field is read more than once in this
                            ' block, each time from the same current row.
                            NotifyIcon1.BalloonTipText = "Receiber IP 2 - " & recordx.Fields("mensaje_ip2").Value.ToString()
                            ' 2000 is the requested display time in milliseconds.
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber IP 2 - " & recordx.Fields("mensaje_ip2").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            ' Close runs only on this success path. The Catch closes conditionally instead,
            ' because by then the recordset may be open or may never have opened.
            recordx.Close()
            ' This only drops the local reference after Close. It does not affect dbs, which stays
            ' available to the other handlers.
            recordx = Nothing


        Catch ex As Exception
            ' A missing column, a closed connection or any other failure ends here without telling
            ' the user. The click simply shows nothing.
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            ' The State check just above relies on recordx never being Nothing inside the Catch.
            ' On the success path it is cleared only after every call that could throw.
            recordx = Nothing
            ' Also resets the VB Err object, so code that later inspects Err.Number does not see
            ' this failure.
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern for the Risco receiver, using column mensaje_risco of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_risco_click(ByVal sender As Object, ByVal e As System.EventArgs)


        ' Each handler creates and releases its own Recordset. Only the connection dbs and
        ' NotifyIcon1 are shared between the handlers.
        Dim recordx As New ADODB.Recordset
        Try


            ' Same read as the IP 2 handler, with only the column and the label changed. If
            ' puerto_ip has no mensaje_risco column, the Fields lookup below throws and the click
            ' shows nothing.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje_risco").Value) = False) Then
                    If (recordx.Fields("mensaje_risco").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            ' Example: a stored value of "Power fail" appears as "Receiber Power
                            ' Risco - Power fail".
                            NotifyIcon1.BalloonTipText = "Receiber Power Risco - " & recordx.Fields("mensaje_risco").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Power Risco - " & recordx.Fields("mensaje_risco").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            ' The State check matters because Open may have failed before the recordset opened.
            ' Calling Close on a closed ADODB recordset raises an error of its own, and an error
            ' thrown inside this Catch would leave the handler unhandled.
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub
    ''' <summary>
    ''' Unlike the other handlers, this one shows the SIA message in a modal MsgBox. The MsgBox
    ''' blocks the UI thread, and with it the tray menu, until OK is pressed.
    ''' </summary>
    Private Sub mensaje_receiber_sia_click(ByVal sender As Object, ByVal e As System.EventArgs)


        ' This handler differs from the balloon handlers only in how it presents the text. The
        ' read, the checks and the cleanup are the same.
        Dim recordx As New ADODB.Recordset
        Try


            ' The SIA message is also stored in puerto_ip, in column mensaje_sia.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje_sia").Value) = False) Then


                    ' Empty and DBNull values end here with no dialog at all. A read failure also
                    ' shows nothing, so the user cannot tell these cases apart.
                    If (recordx.Fields("mensaje_sia").Value.ToString() <> "") Then

                        ' The title depends on idioma: "Message Last" for English, "Ultimo
                        ' Mensaje" otherwise.
                        Dim val As String = ""


                        If idioma = "English" Then
                            val = "Message Last"
                        Else
                            val = "Ultimo Mensaje"
                        End If



                        ' The stored text is shown as is, without the "Receiber ..." prefix the
                        ' balloons add.
                        MsgBox(recordx.Fields("mensaje_sia").Value.ToString(), vbOKOnly, val)

                    End If


                End If

            End If

            ' This line is reached only after the MsgBox is dismissed, so the recordset stays open
            ' for as long as the dialog is on screen.
            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            ' If MsgBox itself fails, control also lands here with the recordset still open, and
            ' this conditional Close handles that case.
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try

    End Sub
    ''' <summary>
    ''' The serial receivers read table puerto, not puerto_ip. The eight serial handlers differ only
    ''' in the column (mensaje1 to mensaje8) and the number in the label.
    ''' </summary>
    Private Sub mensaje_receiber_serial1_click(ByVal sender As Object, ByVal e As System.EventArgs)

      
        Dim recordx As New ADODB.Recordset
        Try


            ' Same read-only, first-row read as the IP handlers.
            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' puerto is a separate table from puerto_ip. Serial receiver N reads column mensajeN
            ' of the first row, and the label carries the same N.
            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje1").Value) = False) Then
                    If (recordx.Fields("mensaje1").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            ' Example: mensaje1 = "Zone 3 alarm" gives the balloon text "Receiber
                            ' Serial 1 - Zone 3 alarm".
                            NotifyIcon1.BalloonTipText = "Receiber Serial 1 - " & recordx.Fields("mensaje1").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 1 - " & recordx.Fields("mensaje1").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            ' Each serial handler reopens puerto for a single column. Clicking several serial
            ' entries in turn therefore runs the full select once per click.
            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
     
    End Sub


    ''' <summary>
    ''' Serial 2, column mensaje2 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial2_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            ' A fresh recordset is opened on every click, so the balloon reflects what puerto
            ' holds at click time rather than a value read earlier.
            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                ' If puerto has no column mensaje2, Fields throws and the Catch hides the error.
                ' Only this handler is affected.
                If (IsDBNull(recordx.Fields("mensaje2").Value) = False) Then
                    If (recordx.Fields("mensaje2").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 2 - " & recordx.Fields("mensaje2").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 2 - " & recordx.Fields("mensaje2").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
   

    End Sub

    ''' <summary>
    ''' Serial 3, column mensaje3 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial3_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim recordx As New ADODB.Recordset
        Try


            ' The cursor is dynamic, but only the current row is read, once, and MoveNext is never
            ' called. Rows after the first never change the result.
            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje3").Value) = False) Then
                    If (recordx.Fields("mensaje3").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 3 - " & recordx.Fields("mensaje3").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 3 - " & recordx.Fields("mensaje3").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Serial 4, column mensaje4 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial4_click(ByVal sender As Object, ByVal e As System.EventArgs)


        ' The serial handlers can be edited independently, but they must stay in step: a change to
        ' the checks or cleanup of one is not picked up by the others.
        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje4").Value) = False) Then
                    ' Value.ToString turns any field type into text. A numeric or date column
                    ' would be shown in its default string form rather than rejected.
                    If (recordx.Fields("mensaje4").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 4 - " & recordx.Fields("mensaje4").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 4 - " & recordx.Fields("mensaje4").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try

    End Sub

    ''' <summary>
    ''' Serial 5, column mensaje5 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial5_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje5").Value) = False) Then
                    If (recordx.Fields("mensaje5").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 5 - " & recordx.Fields("mensaje5").Value.ToString()
                            ' ShowBalloonTip uses the text set just above together with whatever
                            ' BalloonTipTitle and icon NotifyIcon1 already has. None of these
                            ' handlers sets either of them.
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 5 - " & recordx.Fields("mensaje5").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
    

    End Sub


    ''' <summary>
    ''' Serial 6, column mensaje6 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial6_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                ' An empty puerto, a DBNull mensaje6 and an empty string all end the same way: no
                ' balloon, and the recordset closed on the normal path.
                If (IsDBNull(recordx.Fields("mensaje6").Value) = False) Then
                    If (recordx.Fields("mensaje6").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 6 - " & recordx.Fields("mensaje6").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 6 - " & recordx.Fields("mensaje6").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
    


    End Sub


    ''' <summary>
    ''' Serial 7, column mensaje7 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial7_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje7").Value) = False) Then
                    If (recordx.Fields("mensaje7").Value.ToString() <> "") Then
                        ' BalloonTipText belongs to the shared NotifyIcon1, so each click
                        ' overwrites the text that the previous handler left there.
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 7 - " & recordx.Fields("mensaje7").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 7 - " & recordx.Fields("mensaje7").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Serial 8, column mensaje8 of puerto.
    ''' </summary>
    Private Sub mensaje_receiber_serial8_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            ' The serial columns these handlers read run from mensaje1 to mensaje8, all in the
            ' first row of puerto.
            recordx.Open("select * from puerto", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje8").Value) = False) Then
                    If (recordx.Fields("mensaje8").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Serial 8 - " & recordx.Fields("mensaje8").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Serial 8 - " & recordx.Fields("mensaje8").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            ' Close must come before the reference is dropped. With these two lines reversed, no
            ' reference would be left to close the recordset with.
            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub


    ''' <summary>
    ''' Netio receiver, column mensaje_netio of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_netio_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            ' The Netio, Ajax, Ademco and Power Manage handlers read puerto_ip in the same way as
            ' the IP handlers, each from its own mensaje_ column.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje_netio").Value) = False) Then
                    If (recordx.Fields("mensaje_netio").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            ' Example: mensaje_netio = "Link up" is shown as "Receiber Netio -
                            ' Link up".
                            NotifyIcon1.BalloonTipText = "Receiber Netio - " & recordx.Fields("mensaje_netio").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Netio - " & recordx.Fields("mensaje_netio").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub


    ''' <summary>
    ''' Ajax receiver, column mensaje_ajax of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_ajax_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            ' This reads column mensaje_ajax of the first puerto_ip row. The same table also holds
            ' conectar_ajax, which start_receiber_ajax_click writes.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje_ajax").Value) = False) Then
                    If (recordx.Fields("mensaje_ajax").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Ajax - " & recordx.Fields("mensaje_ajax").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Ajax - " & recordx.Fields("mensaje_ajax").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' Ademco IP 1 receiver, column mensaje_ademco_ip1 of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_ademco_ip_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            ' The column read is mensaje_ademco_ip1, while the label says "Ademco IP 1".
            ' start_receiber_ademco_ip_click writes conectar_ademco_ip1 in the same table.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje_ademco_ip1").Value) = False) Then
                    If (recordx.Fields("mensaje_ademco_ip1").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Ademco IP 1 - " & recordx.Fields("mensaje_ademco_ip1").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Ademco IP 1 - " & recordx.Fields("mensaje_ademco_ip1").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub


    ''' <summary>
    ''' Ademco Listen receiver, column mensaje_ademco_listen of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_ademco_listen_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim recordx As New ADODB.Recordset
        Try

            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then

                ' Each nested If is a separate gate. No row, a DBNull field or an empty string
                ' each skip the balloon without touching NotifyIcon1.
                If (IsDBNull(recordx.Fields("mensaje_ademco_listen").Value) = False) Then

                    If (recordx.Fields("mensaje_ademco_listen").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber Ademco Listen - " & recordx.Fields("mensaje_ademco_listen").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Ademco Listen - " & recordx.Fields("mensaje_ademco_listen").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If

                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub
    ''' <summary>
    ''' Power Manage receiver, column mensaje_pm of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_pm_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                If (IsDBNull(recordx.Fields("mensaje_pm").Value) = False) Then
                    If (recordx.Fields("mensaje_pm").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            ' The label says "Power Manage", while the column read is mensaje_pm.
                            NotifyIcon1.BalloonTipText = "Receiber Power Manage - " & recordx.Fields("mensaje_pm").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber Power Manage - " & recordx.Fields("mensaje_pm").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try

    End Sub


    ''' <summary>
    ''' IP 3 receiver, column mensaje_ip3 of puerto_ip.
    ''' </summary>
    Private Sub mensaje_receiber_ip3_click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then


                ' Example: if mensaje_ip3 holds "", the next check stops it, and whatever text
                ' NotifyIcon1 already had stays unchanged.
                If (IsDBNull(recordx.Fields("mensaje_ip3").Value) = False) Then
                    If (recordx.Fields("mensaje_ip3").Value.ToString() <> "") Then
                        If idioma = "English" Then
                            NotifyIcon1.BalloonTipText = "Receiber IP 3 - " & recordx.Fields("mensaje_ip3").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        Else
                            NotifyIcon1.BalloonTipText = "Receiber IP 3 - " & recordx.Fields("mensaje_ip3").Value.ToString()
                            NotifyIcon1.ShowBalloonTip(2000)
                        End If
                    End If
                End If

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
   

    End Sub

    ''' <summary>
    ''' Asks the receiver service to start listening on IP 1 by setting the conectar flag. Nothing
    ''' here waits for the service or confirms that it connected.
    ''' </summary>
    Private Sub start_receiber_ip1_click(ByVal sender As Object, ByVal e As System.EventArgs)


        ' The start handlers write to the database instead of showing anything. A successful click
        ' gives the user no visible result.
        Dim recordx As New ADODB.Recordset
        Try

            ' Opened only to check that puerto_ip has at least one row. None of its fields are
            ' read.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            ' On an empty table no update is issued and the click does nothing.
            If Not recordx.EOF Then

                ' There is no WHERE clause, so every row of puerto_ip gets the flag. The value is
                ' the string 'True'. The update runs on dbs while recordx is still open read-only.
                dbs.Execute("Update puerto_ip set conectar_ip1 = 'True'")

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            ' A failed update is swallowed as well, so the user gets no indication of whether the
            ' flag was written.
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
   
    End Sub


    ''' <summary>
    ''' Same as start_receiber_ip1_click, but sets column conectar_netio.
    ''' </summary>
    Private Sub start_receiber_netio_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then

                ' Repeated clicks write the same 'True' again. None of these handlers writes the
                ' flag back, so from here it only ever moves to 'True'.
                dbs.Execute("Update puerto_ip set conectar_netio = 'True'")

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try
        
    End Sub


    ''' <summary>
    ''' Same as start_receiber_ip1_click, but sets column conectar_ajax.
    ''' </summary>
    Private Sub start_receiber_ajax_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try


            ' The guard read here is the same as in start_receiber_ip1_click: it only decides
            ' whether the update below runs.
            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then

                ' Example: if puerto_ip has two rows, this one statement gives both of them
                ' conectar_ajax = 'True', even though the EOF check needed only one row to exist.
                dbs.Execute("Update puerto_ip set conectar_ajax = 'True'")

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub

    ''' <summary>
    ''' Same as start_receiber_ip1_click, but sets column conectar_ademco_ip1.
    ''' </summary>
    Private Sub start_receiber_ademco_ip_click(ByVal sender As Object, ByVal e As System.EventArgs)


        Dim recordx As New ADODB.Recordset
        Try

            recordx.Open("select * from puerto_ip", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)

            If Not recordx.EOF Then

                ' The quoted 'True' is a string literal, so conectar_ademco_ip1 must accept text,
                ' or a value the database can convert from 'True'.
                dbs.Execute("Update puerto_ip set conectar_ademco_ip1 = 'True'")

            End If

            recordx.Close()
            recordx = Nothing


        Catch ex As Exception
            ' If Open fails, the Execute is never reached and the flag stays as it was. If Execute
            ' fails, only the close and cleanup here remain.
            If recordx.State = ADODB.ObjectStateEnum.adStateOpen Then recordx.Close()
            recordx = Nothing
            Err.Clear()
        End Try


    End Sub

End Class
