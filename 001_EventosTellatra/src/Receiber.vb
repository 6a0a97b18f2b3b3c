' Parses incoming receiver frames into account, partition, event and zone values, and hands each
' decoded event to reparte_cid along with the caller's channel. bus_cod_surgard_pm reads two
' layouts. One is delimited by "|", "[", "/" and "]" and can carry several events. The other is
' positional and is read backwards from the end of the frame. buscod_netio reads a fixed-position
' layout. In both parsers, a frame whose account passes Verif_cta_sg_empresas is not decoded here;
' the raw frame goes to envia_codigo_sg on a new thread, tagged with a number and a label, and
' val_int normalizes partition and zone text before every dispatch.
Option Strict Off
Option Explicit On
Imports System.Threading
Partial Public Module Receiber
    ''' <summary>
    ''' Each forwarding path overwrites this with a new thread, so it only refers to the most recent
    ''' one, and nothing here waits on or joins it.
    ''' </summary>
    Dim thread_envia_sg As Thread

    ''' <summary>
    ''' Returns False on every path, so callers get no success signal from the result. Any exception
    ''' outside the inner Try blocks is logged by the outer handler, including the one raised when
    ''' fewer than four characters precede "|" and Mid gets a start below 1.
    ''' </summary>
    Private Function bus_cod_surgard_pm(trama As String, canal As String) As Boolean
        Try
            Dim pos_bu, pos_va, pos_ba, pos_fn, tamano As Integer
            Dim cod_event, evento, zona, ndx, cod_event_rest, cta_cod As String
            pos_bu = 0
            pos_va = 0
            pos_ba = 0
            pos_fn = 0
            cta_cod = ""
            zona = ""
            ndx = ""
            cod_event_rest = ""
            evento = ""
            cod_event = ""
            ' A non-empty frame containing "@" leaves at once with the default False; an empty
            ' frame jumps to salir and dispatches nothing.
            If Len(trama) > 0 And InStr(trama, "@") > 0 Then
                Exit Function
            End If
            If trama = "" Then GoTo salir
            If InStr(trama, "|") Then
                pos_va = InStr(trama, "[")
                ' cod_completo runs through "[" inclusive, and its length picks the split with the
                ' first character skipped. "1234[" (length 5) gives event code "23" and rest "4";
                ' "123[" (length 4) gives "2" and "3". Any other length, including a frame with no
                ' "[", leaves both empty.
                Dim cod_completo As String = Mid(trama, 1, pos_va)
                If Len(cod_completo) = 4 Then
                    cod_event = Mid(cod_completo, 2, 1)
                    cod_event_rest = Mid(cod_completo, 3, 1)
                ElseIf Len(cod_completo) = 5 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 1)
                ElseIf Len(cod_completo) = 6 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 2)
                ElseIf Len(cod_completo) = 7 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 3)
                ElseIf Len(cod_completo) = 8 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 4)
                End If
                pos_ba = InStr(trama, "|")
                ' The account is the four characters just before the first "|", then passed
                ' through valida_cta.
                cta_cod = Mid(trama, pos_ba - 4, 4)
                cta_cod = valida_cta(cta_cod)
                If Verif_cta_sg_empresas(cta_cod) = True Then
                    ' Slots 0 to 3 carry account, raw frame, 15 and "PM" to envia_codigo_sg; slot
                    ' 4 stays empty. The function then returns without dispatching anything
                    ' itself.
                    Dim arreglo(4)
                    arreglo(0) = cta_cod
                    arreglo(1) = trama
                    arreglo(2) = 15
                    arreglo(3) = "PM"
                    thread_envia_sg = New Thread(AddressOf envia_codigo_sg)
                    thread_envia_sg.Start(arreglo)
                    bus_cod_surgard_pm = False
                    Exit Function
                End If
                If InStr(trama, "/") <> 0 Then


                    tamano = InStr(trama, "/") - 1
                    ' The text from "|" up to just before the first "/" gives the starting
                    ' partition through sacar_part.
                    ndx = sacar_part(Mid(trama, pos_ba, (tamano + 1) - pos_ba))
                    pos_bu = InStr(trama, "/")
                    pos_bu = pos_bu + 1
                    ' Walks each "/"-terminated segment after the first slash; pos_bu always
                    ' points just past the last slash consumed.
                    While InStr(pos_bu, trama, "/") <> 0
                        pos_va = InStr(pos_bu, trama, "/")
                        tamano = pos_va - pos_bu
                        evento = Mid(trama, pos_bu, tamano)
                        If InStr(evento, "ri") <> 0 Then
                            ndx = sacar_part(evento)
                            pos_bu = pos_va + 1
                        Else

                            ' Loop segments, like the final segment, take the zone from the third
                            ' character onward. A segment containing "ri"
                            ' sets the partition for the segments after it.
                            zona = Mid(evento, 3, Len(evento) - 2)
                            If Len(zona) = 0 Then zona = "0"
                            ' ndx is re-normalized before every dispatch, so after the first event
                            ' it holds val_int's numeric text. A segment "E130" gives zona
                            ' Mid("E130", 3, 2) = "30", which becomes 30.
                            ndx = val_int(ndx)
                            zona = val_int(zona)
                            Try
                                reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, cod_event_rest, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
                            Catch ex As Exception
                                Err.Clear()
                                eventlog_control.WriteEntry("buscod_surgar " & evento)
                            End Try
                            pos_bu = pos_va + 1
                        End If

                    End While


                    ' The segment after the last "/" ends at "]" and is dispatched like the loop
                    ' segments. Both outcomes jump to salir, so the single-event code below runs
                    ' only for frames without "/".
                    pos_va = InStr(pos_bu, trama, "]")
                    tamano = pos_va - pos_bu
                    evento = Mid(trama, pos_bu, tamano)

                    zona = Mid(evento, 3, Len(evento) - 2)
                    If Len(zona) = 0 Then zona = "0"
                    ndx = val_int(ndx)
                    zona = val_int(zona)
                    Try
                        reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, cod_event_rest, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
                        GoTo salir
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("buscod_surgar " & evento)
                        GoTo salir
                    End Try
                End If
                ' Reached only when the frame has "|" but no "/", meaning one event between "|"
                ' and "]".
                pos_bu = InStr(trama, "|")
                cta_cod = Mid(trama, pos_bu - 4, 4)
                cta_cod = valida_cta(cta_cod)
                If Verif_cta_sg_empresas(cta_cod) = True Then
                    Dim arreglo(4)
                    arreglo(0) = cta_cod
                    arreglo(1) = trama
                    arreglo(2) = 15
                    arreglo(3) = "PM"
                    thread_envia_sg = New Thread(AddressOf envia_codigo_sg)
                    thread_envia_sg.Start(arreglo)
                    bus_cod_surgard_pm = False
                    Exit Function
                End If
                ndx = CStr(0)
                ' Skips "|" and the character after it, so the event text starts two positions
                ' past the bar.
                pos_bu = pos_bu + 2
                If InStr(pos_bu, trama, "]") <> 0 Then
                    pos_va = InStr(pos_bu, trama, "]")
                    tamano = pos_va - pos_bu
                    evento = Mid(trama, pos_bu, tamano)
                    If InStr(evento, "ri") <> 0 Then
                        pos_bu = (InStr(evento, "ri") + 2)
                        pos_va = Len(evento)
                        tamano = pos_va - pos_bu

                        ' The four characters starting at "ri" go to sacar_part. A partition
                        ' longer than one character moves the event start from three to four
                        ' places past "ri". For "ri1E130" with a one-character partition, tamano
                        ' is 7 - 3 = 4 and the event becomes Mid(evento, 4, 4) = "E130".
                        ndx = sacar_part(Mid(evento, InStr(evento, "ri"), 4))
                        If ndx.Length > 1 Then
                            evento = Mid(evento, InStr(evento, "ri") + 4, tamano)
                        Else
                            evento = Mid(evento, InStr(evento, "ri") + 3, tamano)
                        End If

                    End If
                    zona = Mid(evento, 3, Len(evento) - 2)
                    If Len(zona) = 0 Then zona = "0"
                    ndx = val_int(ndx)
                    zona = val_int(zona)
                    Try

                        reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, cod_event_rest, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("buscod_surgar " & evento)

                    End Try
                End If

            Else
                ' Without "|", the code prefix runs through the first space, which is counted in
                ' cod_completo and split by length as in the "|" branch.
                pos_ba = InStr(trama, " ")
                Dim cod_completo As String = Mid(trama, 1, pos_ba)
                If Len(cod_completo) = 4 Then
                    cod_event = Mid(cod_completo, 2, 1)
                    cod_event_rest = Mid(cod_completo, 3, 1)
                ElseIf Len(cod_completo) = 5 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 1)
                ElseIf Len(cod_completo) = 6 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 2)
                ElseIf Len(cod_completo) = 7 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 3)
                ElseIf Len(cod_completo) = 8 Then
                    cod_event = Mid(cod_completo, 2, 2)
                    cod_event_rest = Mid(cod_completo, 4, 4)
                End If
                ' The character three from the end chooses the layout; a space there selects the
                ' short form in the Else branch below.
                pos_fn = Len(trama) - 3
                If Mid(trama, pos_fn, 1) <> " " Then
                    Dim buscar_car As Boolean
                    ' Looks for a character that is neither digit nor space and sits exactly ten
                    ' from the end (Len - x1 = 9); the first such one sets buscar_car. If none
                    ' appears by position 101, the frame is dropped through salir.
                    For x1 As Integer = 1 To Len(trama)
                        If IsNumeric(Mid(trama, x1, 1)) = False Then

                            If Mid(trama, x1, 1) <> " " Then
                                If Len(trama) - x1 = 9 Then
                                    buscar_car = True
                                    Exit For
                                End If
                            End If
                        End If
                        If x1 > 100 Then
                            GoTo salir
                        End If

                    Next
                    If buscar_car = False Then
                        ' With no marker, the account is the four characters at Len-14 and the
                        ' event is the ten that follow, stopping one short of the last character;
                        ' partition and zone both become 0. For a 30-character frame, the account
                        ' is characters 16-19 and the event is 20-29.
                        pos_fn = Len(trama) - 14
                        cta_cod = Mid(trama, pos_fn, 4)
                        cta_cod = valida_cta(cta_cod)
                        If Verif_cta_sg_empresas(cta_cod) = True Then
                            Dim arreglo(4)
                            arreglo(0) = cta_cod
                            arreglo(1) = trama
                            arreglo(2) = 15
                            arreglo(3) = "PM"
                            thread_envia_sg = New Thread(AddressOf envia_codigo_sg)
                            thread_envia_sg.Start(arreglo)
                            bus_cod_surgard_pm = False
                            Exit Function
                        End If
                        pos_fn = pos_fn + 4
                        evento = Mid(trama, pos_fn, 10)
                        ndx = CStr(0)
                        If Len(zona) = 0 Then zona = "0"
                        If cta_cod = "" Or ndx = "" Or evento = "" Then GoTo salir
                        ndx = val_int(ndx)
                        zona = val_int(zona)
                        Try
                            reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, cod_event_rest, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
                            ' Jumping to finw skips the marker-based parse that follows.
                            GoTo finw
                        Catch ex As Exception
                            Err.Clear()
                            eventlog_control.WriteEntry("buscod_surgar " & evento)
                            GoTo finw
                        End Try
                    End If
                    ' With a marker, the marker itself is the first event character. The fields
                    ' run account 4, event 4, partition 2 and zone 3, again ending before the last
                    ' character. For 30 characters, that is account 17-20, event 21-24, partition
                    ' 25-26 and zone 27-29.
                    pos_fn = Len(trama) - 13
                    cta_cod = Mid(trama, pos_fn, 4)
                    cta_cod = valida_cta(cta_cod)
                    If Verif_cta_sg_empresas(cta_cod) = True Then
                        Dim arreglo(4)
                        arreglo(0) = cta_cod
                        arreglo(1) = trama
                        arreglo(2) = 15
                        arreglo(3) = "PM"
                        thread_envia_sg = New Thread(AddressOf envia_codigo_sg)
                        thread_envia_sg.Start(arreglo)
                        bus_cod_surgard_pm = False
                        Exit Function
                    End If
                    pos_fn = pos_fn + 4
                    evento = Mid(trama, pos_fn, 4)
                    pos_fn = pos_fn + 4
                    ndx = Mid(trama, pos_fn, 2)
                    pos_fn = pos_fn + 2
                    zona = Mid(trama, pos_fn, 3)
                    If Len(zona) = 0 Then zona = "0"
                    ndx = val_int(ndx)
                    zona = val_int(zona)
                    Try
                        reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, cod_event_rest, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("buscod_surgar " & evento)
                    End Try
finw:
                    buscar_car = False

                Else

                    ' In the short form, the account is the four characters at Len-10, the event
                    ' is the two characters before the last, the zone is the second of those two,
                    ' and the partition is 0. For 20 characters, that is account 10-13 and event
                    ' 18-19.
                    pos_fn = Len(trama) - 10
                    cta_cod = Mid(trama, pos_fn, 4)
                    cta_cod = valida_cta(cta_cod)
                    If Verif_cta_sg_empresas(cta_cod) = True Then
                        Dim arreglo(4)
                        arreglo(0) = cta_cod
                        arreglo(1) = trama
                        arreglo(2) = 15
                        arreglo(3) = "PM"
                        thread_envia_sg = New Thread(AddressOf envia_codigo_sg)
                        thread_envia_sg.Start(arreglo)
                        bus_cod_surgard_pm = False
                        Exit Function
                    End If
                    pos_fn = Len(trama) - 2
                    ndx = "0"
                    evento = Mid(trama, pos_fn, 2)
                    zona = Mid(evento, 2, 1)
                    If Len(zona) = 0 Then zona = "0"
                    ndx = val_int(ndx)
                    zona = val_int(zona)
                    Try
                        reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, cod_event_rest, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
                    Catch ex As Exception
                        Err.Clear()
                        eventlog_control.WriteEntry("buscod_surgar " & evento)

                    End Try
                End If
            End If
salir:
            cta_cod = ""
            ndx = ""
            evento = ""
            zona = ""
            cod_event = ""
            cod_event_rest = ""
        Catch ex As Exception
            eventlog_control.WriteEntry("Error Evento Reciber  - Bus Cod Surgard " & ex.Message)
            Err.Clear()
        End Try

    End Function
    ''' <summary>
    ''' Decodes a fixed-position frame: account from characters 1-4 (used as is, without
    ''' valida_cta), event from 7-10, partition from 11-12 and zone from 13-15. The event code is
    ''' always "35", and "1" goes in the slot that bus_cod_surgard_pm fills with cod_event_rest.
    ''' Returns False on every path.
    ''' </summary>
    Private Function buscod_netio(trama As String, canal As String) As Boolean
        Dim cod_event, ndx, cta_cod, zona As String
        Dim evento, part As String
        cod_event = "35"
        part = "1"
        cta_cod = ""
        ndx = ""
        evento = ""
        zona = ""
        Try
            If Len(trama) > 0 And InStr(trama, "@") > 0 Then
                Exit Function
            End If
            cta_cod = Mid(trama, 1, 4)
            ' A matching account is forwarded raw with 16 and "NETIO" instead of being decoded.
            If Verif_cta_sg_empresas(cta_cod) = True Then
                Dim arreglo(4)
                arreglo(0) = cta_cod
                arreglo(1) = trama
                arreglo(2) = 16
                arreglo(3) = "NETIO"
                thread_envia_sg = New Thread(AddressOf envia_codigo_sg)
                thread_envia_sg.Start(arreglo)
                buscod_netio = False
                Exit Function

            End If
            evento = Mid(trama, 7, 4)
            ' A leading "1" becomes "E" and a leading "3" becomes "R", so "1130" gives "E130" and
            ' "3401" gives "R401"; any other leading character is left as is.
            If Mid(evento, 1, 1) = "1" Then evento = "E" & Mid(evento, 2, 3)
            If Mid(evento, 1, 1) = "3" Then evento = "R" & Mid(evento, 2, 3)
            ndx = Mid(trama, 11, 2)
            zona = Mid(trama, 13, 3)
            If Len(zona) = 0 Then zona = "0"
            ndx = val_int(ndx)
            zona = val_int(zona)
            ' The inner handler logs reparte_cid failures; the outer one logs anything else under
            ' the same message prefix.
            Try

                reparte_cid(cta_cod, ndx, evento, zona, "", "", "", canal, cod_event, part, "", "", "", "", CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), CStr(0), Nothing)
            Catch ex As Exception
                Err.Clear()
                eventlog_control.WriteEntry("Error Evento Reciber Netio - " & ex.Message)
            End Try
        Catch ex As Exception
            Err.Clear()
            eventlog_control.WriteEntry("Error Evento Reciber Netio - " & ex.Message)
        End Try
    End Function
    ''' <summary>
    ''' Keeps each character that IsNumeric accepts on its own and returns the value of the result;
    ''' no such characters, or more than four of them, gives 0. For example, "ri12" gives 12, "E130"
    ''' gives 130 and "12345" gives 0. Callers store the Double back into String variables, which
    ''' Option Strict Off allows.
    ''' </summary>
    Private Function val_int(txt As String) As Double
        Dim cadena As String
        Dim c As Integer

        For c = 1 To Len(txt)

            If IsNumeric(Mid$(txt, c, 1)) Then cadena = cadena & Mid$(txt, c, 1)

        Next c
        ' cadena starts as Nothing, and VB treats Nothing as equal to "" in this test, so an input
        ' with no accepted characters still becomes "0".
        If cadena = "" Then cadena = "0"
        If Len(cadena) > 4 Then cadena = "0"

        val_int = Val(cadena)


    End Function

End Module
