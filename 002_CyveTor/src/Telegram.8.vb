' Builds the text of an alarm event notification, choosing among five sentence layouts on
' successive calls so consecutive messages read differently. A class-level counter,
' contador_msg_diff, carries the rotation from one call to the next: each call advances it, and
' the fifth call sets it back to zero. The idioma setting chooses English or Spanish field labels,
' and the class-level empresa value appears in every layout. Whether a camera URL is given changes
' only the separators between fields and how the partition number is cased.
Imports System.ServiceProcess
Imports System.Net.Http
Imports Newtonsoft.Json
Partial Public Class Telegram
    Inherits System.ServiceProcess.ServiceBase

    ''' <summary>
    ''' Returns an empty string when numero_whats is empty, when the counter lands outside 1 to 5,
    ''' or when any step throws. Otherwise it returns one layout filled with the given fields, with
    ''' the type, account name, partition and description lower-cased.
    ''' </summary>
    Private Function mensaje_diferente(numero_whats As String, url_cam_whats As String, tipo_whats As String, fecha_r_whats As String, hora_r_whats As String, cuenta_whats As String, nom_cuenta_whats As String, num_part_whats As String, particion_whats As String, descripcion_whats As String, url_s_whats As String) As String
        Try
            Dim evento_apar, linea1, linea2, linea3, linea4, linea5 As String
            Dim part_apar, tipo_apar, descripcion_apar, num_part_apar As String

            ' Any idioma value other than exactly "English", including an empty one, gets the
            ' Spanish labels. The labels carry their own padding spaces, so the concatenations
            ' below add few separators of their own.
            If idioma = "English" Then
                evento_apar = "Event "
                linea1 = " Account "
                linea2 = " Date "
                linea3 = " Time "
                linea4 = " Account Name "
                linea5 = " Partition "
                num_part_apar = "Partition No "
                part_apar = " Event TyPe  "
                descripcion_apar = " Description "
            Else
                evento_apar = "evento "
                linea1 = " cuenta "
                linea2 = " Fecha "
                linea3 = " Hora "
                linea4 = " Nombre de cuenta "
                linea5 = " Partición "
                num_part_apar = " No de Partición "
                part_apar = " tipo de evento  "
                descripcion_apar = "Descripción  "
            End If


            Dim mensaje_whats As String = ""

            'acumular los 5 mensajes con las diferentes cuentas para cada contacto
            contador_msg_diff += 1
            ' The counter is advanced before any check, so a call with an empty number, or one
            ' that later throws, still uses up a slot in the rotation. Example: if the counter
            ' holds 2, this call raises it to 3 and selects the third layout, which opens with the
            ' description.
            If contador_msg_diff = 1 Then
                If numero_whats <> "" Then
                    ' With a camera URL present, fields are joined by spaces and the partition
                    ' number is lower-cased. Without it, they are joined by semicolons and the
                    ' partition number is kept as given. Both branches put url_s_whats after the
                    ' description.
                    If url_cam_whats <> "" Then
                        Dim url_envio_cam_whats As String = "http//" & server_url & url_cam_whats
                        ' First layout: company, event type, date and time, account, partition,
                        ' the event type a second time, then the description.
                        mensaje_whats = empresa & " Clase: " & evento_apar & tipo_whats.ToLower & " " & linea2 & fecha_r_whats & linea3 & hora_r_whats & " " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & " " & num_part_apar & num_part_whats.ToLower & linea5 & particion_whats.ToLower & " " & part_apar & tipo_whats.ToLower & " " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats

                    Else
                        mensaje_whats = empresa & " Clase: " & evento_apar & tipo_whats.ToLower & "; " & linea2 & fecha_r_whats & linea3 & hora_r_whats & "; " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & "; " & num_part_apar & num_part_whats & linea5 & particion_whats.ToLower & "; " & part_apar & tipo_whats.ToLower & "; " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats
                    End If

                End If
            ElseIf contador_msg_diff = 2 Then
                If numero_whats <> "" Then
                    If url_cam_whats <> "" Then
                        Dim url_envio_cam_whats As String = "http//" & server_url & url_cam_whats
                        ' Second layout moves the description and url_s_whats ahead of the account
                        ' and partition, which close the message.
                        mensaje_whats = " - Empresa : " & empresa & "Reporte " & evento_apar & tipo_whats.ToLower & " " & linea2 & fecha_r_whats & linea3 & hora_r_whats & " " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats & " - " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & " " & num_part_apar & num_part_whats.ToLower & linea5 & particion_whats.ToLower

                    Else
                        mensaje_whats = " - Empresa : " & empresa & " Reporte ; " & evento_apar & tipo_whats.ToLower & " " & linea2 & fecha_r_whats & linea3 & hora_r_whats & "; " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats & " - " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & "; " & num_part_apar & num_part_whats & linea5 & particion_whats.ToLower

                    End If
                End If

            ElseIf contador_msg_diff = 3 Then
                If numero_whats <> "" Then
                    If url_cam_whats <> "" Then
                        Dim url_envio_cam_whats As String = "http//" & server_url & url_cam_whats
                        ' Third layout opens with the description and url_s_whats, followed by the
                        ' company and the event details.
                        mensaje_whats = descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats & " Coorp: " & empresa & " Notificacion " & evento_apar & tipo_whats.ToLower & " " & linea2 & fecha_r_whats & linea3 & hora_r_whats & " " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & " " & num_part_apar & num_part_whats.ToLower & linea5 & particion_whats.ToLower

                    Else
                        mensaje_whats = descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats & " Coorp: " & empresa & " Notificacion ; " & evento_apar & tipo_whats.ToLower & "; " & linea2 & fecha_r_whats & linea3 & hora_r_whats & "; " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & "; " & num_part_apar & num_part_whats & linea5 & particion_whats.ToLower

                    End If
                End If
            ElseIf contador_msg_diff = 4 Then
                If numero_whats <> "" Then
                    If url_cam_whats <> "" Then
                        Dim url_envio_cam_whats As String = "http//" & server_url & url_cam_whats
                        ' Fourth layout opens with the date and time and ends with the description
                        ' and url_s_whats.
                        mensaje_whats = linea2 & fecha_r_whats & linea3 & hora_r_whats & " Desde: " & empresa & " Informe " & evento_apar & tipo_whats.ToLower & " " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & " " & num_part_apar & num_part_whats.ToLower & linea5 & particion_whats.ToLower & " - " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats
                    Else
                        mensaje_whats = linea2 & fecha_r_whats & linea3 & hora_r_whats & " Desde; " & empresa & " Informe ; " & evento_apar & tipo_whats.ToLower & "; " & linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & "; " & num_part_apar & num_part_whats & linea5 & particion_whats.ToLower & "; " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats


                    End If
                End If
            ElseIf contador_msg_diff = 5 Then
                ' The reset happens before the fifth message is built. Example: a counter of 4
                ' becomes 5 and is zeroed here, so the following call raises it to 1 and restarts
                ' with the first layout.
                contador_msg_diff = 0

                If numero_whats <> "" Then
                    If url_cam_whats <> "" Then
                        Dim url_envio_cam_whats As String = "http//" & server_url & url_cam_whats
                        ' Fifth layout opens with the account and account name, and part_apar sits
                        ' directly after the company, ahead of the event label.
                        mensaje_whats = linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & "  Atencion: " & empresa & part_apar & evento_apar & tipo_whats.ToLower & " " & linea2 & fecha_r_whats & linea3 & hora_r_whats & " " & num_part_apar & num_part_whats.ToLower & linea5 & particion_whats.ToLower & " " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats
                    Else
                        mensaje_whats = linea1 & cuenta_whats & linea4 & nom_cuenta_whats.ToLower & ";  Atencion: " & empresa & part_apar & "; " & evento_apar & tipo_whats.ToLower & "; " & linea2 & fecha_r_whats & linea3 & hora_r_whats & "; " & num_part_apar & num_part_whats & linea5 & particion_whats.ToLower & "; " & descripcion_apar & descripcion_whats.ToLower & " - " & url_s_whats
                    End If

                End If
            End If
            ' A counter that starts a call at 5 or more, or below zero, matches no branch and
            ' yields the empty string. This method never resets such values.
            Return mensaje_whats
        Catch ex As Exception
            ' Any failure, such as a Nothing argument reaching ToLower, returns an empty string
            ' instead of propagating. Callers therefore see the same result as for a skipped
            ' contact.
            Return ""
        End Try
    End Function
End Class
