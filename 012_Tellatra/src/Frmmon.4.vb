' Part of the Frmmon form that moves alarm events between pending and archived storage, and keeps
' the form's title, reminders and clock up to date. Incoming events are queued into the temporales
' table through temp_dat in busca_falto1, or archived at once through re_hist_dat when the
' account's station is listed in deshabilita_est. iguales later archives matching pending rows
' with hist_dat and removes them from both temporales and ListView1, while bitc_dat_e writes log
' rows into a separate bit_Tellatra database. The routines share the dbs connection, the
' form-level recordsets rst7, rst12, rst18, rst_est and rst55, and the fecha_mon and hora_mon
' strings that fecha_hora and the Activated handler keep current. Text shown to the user switches
' between English and Spanish on idioma.
Imports System.Threading
Imports System.Globalization
Imports Tellatra.Delegates_Lbl_dlgt

Partial Public Class Frmmon
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds a text command whose ? placeholders are filled by position, so values must be passed
    ''' in the order their placeholders appear in sql. Every value is turned into a string with CStr
    ''' and bound as an adVarChar input sized to its length, with a floor of 1 so an empty string
    ''' still gets size 1. Numbers therefore reach the database as text, as with CStr(prioridad) in
    ''' bitc_dat_e.
    ''' </summary>
    Private Function crea_comando(ByVal conexion As ADODB.Connection, ByVal sql As String, ByVal ParamArray valores() As Object) As ADODB.Command
        Dim comando As New ADODB.Command
        comando.ActiveConnection = conexion
        comando.CommandText = sql
        comando.CommandType = ADODB.CommandTypeEnum.adCmdText
        For Each valor As Object In valores
            comando.Parameters.Append(comando.CreateParameter("", ADODB.DataTypeEnum.adVarChar, ADODB.ParameterDirectionEnum.adParamInput, Math.Max(1, Len(CStr(valor))), CStr(valor)))
        Next
        Return comando
    End Function

    Private Function Valor_usr(ByVal Scode As String) As Integer
        Dim J, I As Integer
        Dim Result, Cuenta As String
        Result = "0"
        Try
            If InStr(Scode, "(") > 0 Then
                I = InStr(Scode, "(")
                Do While InStr(I + 1, Scode, "(") > 0
                    I = InStr(I + 1, Scode, "(")
                    I = I + 1
                Loop
                Cuenta = Mid(Scode, I, Len(Scode) - I)
                J = 0
                Result = ""
                For J = 1 To Len(Cuenta)
                    If IsNumeric(Mid(Cuenta, J, 1)) Then
                        Result = Result & Mid(Cuenta, J, 1)
                    End If
                Next J
                Dim valor_n As Integer
                ' An empty digit string, or one too long for Integer such as eleven digits, fails
                ' TryParse and yields 0 instead of throwing.
                If Not Integer.TryParse(Result, valor_n) Then Result = "0"
                Valor_usr = Result
            Else
                Valor_usr = Result
            End If
        Catch ex As Exception
            Err.Clear()
            Valor_usr = Result
        Finally
            ' Finally runs on every path, so the function always returns Result converted to
            ' Integer. That is 0 when there was no "(" or an exception occurred.
            Valor_usr = Result
        End Try
    End Function

    ''' <summary>
    ''' Dispatches the focused event. It removes that ListView1 row and deletes the current record
    ''' of evento_lv1, then walks the temporales rows with the same account, partition number, code
    ''' and type. Rows whose description number matches that of descripcion are written to history
    ''' with an automatic-dispatch comment and deleted from temporales and ListView1. Every matching
    ''' row below priority 9 is handled this way, but a priority 9 row is handled only when its
    ''' indice equals the indice argument.
    ''' </summary>
    Private Sub iguales(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal num_part As String, ByVal prioridad As Integer, ByVal codigo As String, ByVal tipo As String, ByVal descripcion As String, ByVal indice As Double, ByVal evento_lv1 As ADODB.Recordset)
        '*************************************************************
        'PROYECTO:   TellaTra
        'PROGRAMA:   iguales
        '*************************************************************
        ListView1.Items.Remove(ListView1.FocusedItem)
        ' evento_lv1 must already sit on the record of the focused event before the call, because
        ' Delete acts on its current record.
        evento_lv1.Delete()
        Dim rst_iguales As New ADODB.Recordset
        Dim estado As String = ""
        If idioma = "English" Then
            estado = "Automatic System Dispatch by Event Response"
        Else
            estado = "Despacho Automático del Sistema por Atención de Eventos"
        End If
        Try
            ' Computed once so each candidate row only needs its own Valor_usr. Two descriptions
            ' with no parenthesised number both give 0 and so count as equal.
            Dim valor_d As Integer = Valor_usr(descripcion)
            ' Rows are deleted through dbs.Execute while this dynamic cursor walks them, not
            ' through the recordset itself.
            rst_iguales.Open(crea_comando(dbs, "select * from temporales where cuenta_mst = ? and num_part = ? and codigo = ? and tipo = ?", cuenta, num_part, codigo, tipo), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            Do While Not rst_iguales.EOF
                If valor_d = Valor_usr(rst_iguales.Fields("descripcion").Value.ToString) Then
                    Dim indice_d As Integer = Val(rst_iguales.Fields("indice").Value.ToString)
                    ' prioridad is converted with CDbl. A non-numeric value throws, the Catch
                    ' reports it, and the remaining rows are not visited.
                    If CDbl(rst_iguales.Fields("prioridad").Value.ToString) < 9 Then
                        Dim datos1() As String
                        ' ReDim datos1(14) gives 15 slots, 0 to 14, in the layout hist_dat takes:
                        ' account, partition number, code, type, priority, description, account
                        ' name, partition, time, date, comment, receiver, line, an empty slot, and
                        ' slot 14 left Nothing.
                        ReDim datos1(14)
                        datos1(0) = rst_iguales.Fields("cuenta_mst").Value.ToString
                        datos1(1) = rst_iguales.Fields("num_part").Value.ToString
                        datos1(2) = rst_iguales.Fields("codigo").Value.ToString
                        datos1(3) = rst_iguales.Fields("tipo").Value.ToString
                        datos1(4) = rst_iguales.Fields("prioridad").Value.ToString
                        datos1(5) = rst_iguales.Fields("descripcion").Value.ToString
                        datos1(6) = rst_iguales.Fields("nom_cuenta").Value.ToString
                        datos1(7) = rst_iguales.Fields("particion").Value.ToString
                        ' hora and fecha go through DateTime.Parse and back into the String array
                        ' in current-culture form. A value that cannot be parsed throws into the
                        ' Catch.
                        datos1(8) = DateTime.Parse(rst_iguales.Fields("hora").Value.ToString)
                        datos1(9) = DateTime.Parse(rst_iguales.Fields("fecha").Value.ToString)
                        datos1(10) = hora_mon & " - " & operador_trn & " - " & estado
                        datos1(11) = rst_iguales.Fields("receptor").Value.ToString
                        datos1(12) = rst_iguales.Fields("linea").Value.ToString
                        datos1(13) = ""
                        hist_dat(datos1)
                        ' indice_d came from Val, so the statement always holds a number; a
                        ' non-numeric indice gives 0.
                        dbs.Execute("delete from temporales where indice = " & indice_d)
                        If ListView1.Items.Count > 0 Then
                            ' Subitem 9 holds the temporales indice; the item text is the priority.
                            Dim myList As ListViewItem = fila_con(ListView1, 9, CStr(indice_d))
                            ' The Nothing check lets the temporales delete stand even when no list
                            ' row carries this indice.
                            If myList IsNot Nothing Then
                                ListView1.Items.Remove(myList)
                                myList = Nothing
                            End If
                        End If
                    Else


                        If CDbl(rst_iguales.Fields("prioridad").Value.ToString) = 9 Then

                            ' Other priority 9 rows with the same description number stay in
                            ' temporales. In this branch hora and fecha are copied as raw text
                            ' rather than parsed.
                            If indice = rst_iguales.Fields("indice").Value Then
                                Dim datos1() As String
                                ReDim datos1(14)
                                datos1(0) = rst_iguales.Fields("cuenta_mst").Value.ToString
                                datos1(1) = rst_iguales.Fields("num_part").Value.ToString
                                datos1(2) = rst_iguales.Fields("codigo").Value.ToString
                                datos1(3) = rst_iguales.Fields("tipo").Value.ToString
                                datos1(4) = rst_iguales.Fields("prioridad").Value.ToString
                                datos1(5) = rst_iguales.Fields("descripcion").Value.ToString
                                datos1(6) = rst_iguales.Fields("nom_cuenta").Value.ToString
                                datos1(7) = rst_iguales.Fields("particion").Value.ToString
                                datos1(8) = rst_iguales.Fields("hora").Value.ToString
                                datos1(9) = rst_iguales.Fields("fecha").Value.ToString
                                datos1(10) = hora_mon & " - " & operador_trn & " - " & estado
                                datos1(11) = rst_iguales.Fields("receptor").Value.ToString
                                datos1(12) = rst_iguales.Fields("linea").Value.ToString
                                datos1(13) = ""
                                hist_dat(datos1)
                                dbs.Execute("delete from temporales where indice = " & indice_d)
                                If ListView1.Items.Count > 0 Then
                                    ' Subitem 9 holds the temporales indice; the item text is the priority.
                                    Dim myList As ListViewItem = fila_con(ListView1, 9, CStr(indice_d))
                                    If myList IsNot Nothing Then
                                        ListView1.Items.Remove(myList)
                                        myList = Nothing
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                rst_iguales.MoveNext()
            Loop
            rst_iguales.Close()
            rst_iguales = Nothing
        Catch ex As Exception
            ' State stays 0 when Open itself failed, so Close is only called on an opened
            ' recordset.
            If rst_iguales.State > 0 Then
                rst_iguales.Close()
                rst_iguales = Nothing
            End If
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Err.Clear()
        End Try
    End Sub

    Private Sub registro()
        '*************************************************************
        'PROYECTO:   TellaTra
        'PROGRAMA:   registro
        'DESCRIPCION: Asignar titulo al form de acuerdo al estado
        '             del registro.
        '             rst18, ADODB.Recordset que almacena informacion de
        '             empresa y serie
        '*************************************************************
        Try
            ' Requery reloads the registration data; only the first row is read.
            rst18.Requery()
            If Not rst18.EOF Then
                rst18.MoveFirst()
                ' A null serie means demo mode. If estado is False, the demo has run out and only
                ' a message is shown, leaving the title unchanged. Otherwise the title shows the
                ' tiempo field as remaining days, and Val gives 0 for non-numeric text.
                If IsDBNull(rst18.Fields("serie").Value) = True Then
                    If rst18.Fields("estado").Value = False Then
                        If idioma = "English" Then
                            MsgBox("Time of Use Demo Mode to Expired...!!!" & vbCrLf & "Contact info@monitoreo.example" & "For Delivery Code Registration", MsgBoxStyle.Exclamation)
                        Else
                            MsgBox("El Tiempo de Uso en modo Demo a expirado...!!!" & vbCrLf & "Comuníquese con info@monitoreo.example" & "Para la entrega del código de Registro", MsgBoxStyle.Exclamation)
                        End If
                    Else
                        If idioma = "English" Then
                            Me.Text = caption_mdi & "  - Remaining " & Val(rst18.Fields("tiempo").Value.ToString) & " Days in Demo Mode"
                        Else
                            Me.Text = caption_mdi & "  - Le quedan " & Val(rst18.Fields("tiempo").Value.ToString) & " días en modo DEMO"
                        End If
                    End If
                Else
                    ' With a serie present, a true estado puts the company name in the title and
                    ' keeps it in nm_empresa. A false estado replaces the title with the
                    ' locked-copy text.
                    If CBool(rst18.Fields("estado").Value.ToString) = True Then
                        Me.Text = caption_mdi & " - " & rst18.Fields("empresa").Value.ToString
                        nm_empresa = rst18.Fields("empresa").Value.ToString
                    Else
                        If rst18.Fields("estado").Value = False Then
                            If idioma = "English" Then
                                Me.Text = caption_mdi & "THIS IS AN ILLEGAL COPY OF TELLATRA - Contact: info@monitoreo.example - Register Locked"
                            Else
                                Me.Text = caption_mdi & "ESTA ES UNA COPIA ILEGAL DE TELLATRA - COMUNIQUESE A: soporte@monitoreo.example - Registro Bloqueado"
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any error, such as a missing field or a closed rst18, is dropped and the title stays
            ' as it was.
            Err.Clear()
        End Try
    End Sub

    Private Sub cierra_sonidos()
        ' Stops sound started through My.Computer.Audio.
        My.Computer.Audio.Stop()
    End Sub

    Private Sub recordatorios(ByVal cuenta As String, ByVal nom_cuenta As String)
        '*************************************************************
        'PROYECTO:   TellaTra
        'PROGRAMA:   recordatorios
        'DESCRIPCION: Verifica si la cuenta posee o no recordatorios
        '             si posee muestra los recordatorios al llegar la
        '             fecha programada.
        '*************************************************************
        Try
            ' The recordatorio table is read only when Existe reports it in the tellatra database;
            ' otherwise frm_rec is set to 0.
            If (Existe("recordatorio", "tellatra")) Then
                Dim rst_recordatorio As New ADODB.Recordset
                ' All reminders are loaded, then narrowed on the client by Filter on the account
                ' number.
                rst_recordatorio.Open("select * from recordatorio", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
                rst_recordatorio.Filter = "cuenta_mst = '" & cuenta & "'"
                If Not rst_recordatorio.EOF Then
                    Frm_Recordatorios1.TextBox1.Text = ""
                    Do Until rst_recordatorio.EOF
                        ' Only the start date is compared, so a reminder shows from fecha_ini
                        ' onwards whatever fecha_fin holds. Both dates are converted with CDate
                        ' under the current culture.
                        If CDate(rst_recordatorio.Fields("fecha_ini").Value.ToString) <= CDate(fecha_mon) Then
                            Dim mensaje_rec As String
                            mensaje_rec = "Fecha Inicio : " & rst_recordatorio.Fields("fecha_ini").Value.ToString & _
                            "      -   Fecha Fin : " & rst_recordatorio.Fields("fecha_fin").Value.ToString & vbCrLf & _
                            " Mensaje : " & rst_recordatorio.Fields("mensaje").Value.ToString & vbCrLf & vbCrLf

                            Frm_Recordatorios1.Text = "Recordatorio " & nom_cuenta
                            ' The box is emptied once before the loop, so after the loop it
                            ' holds every reminder that was due.
                            Frm_Recordatorios1.TextBox1.Text = Frm_Recordatorios1.TextBox1.Text & mensaje_rec
                        End If
                        rst_recordatorio.MoveNext()
                    Loop
                    ' frm_rec tells other code whether the reminder form has something to show. It
                    ' is 1 when at least one reminder was due; otherwise it is 0 and the form is
                    ' closed.
                    If Frm_Recordatorios1.TextBox1.Text <> "" Then
                        frm_rec = 1
                    Else
                        frm_rec = 0
                        Frm_Recordatorios1.Close()
                    End If
                Else
                    frm_rec = 0
                End If
                rst_recordatorio.Filter = ""
                rst_recordatorio.Close()
                rst_recordatorio = Nothing
            Else
                frm_rec = 0
            End If

        Catch ex As Exception
            ' Errors are dropped, and frm_rec then keeps whatever value it had before the call.
            Err.Clear()
        End Try
    End Sub

    Public Sub in_opr()
        '*************************************************************
        'PROYECTO:   TellaTra
        'PROGRAMA:   in_opr
        'DESCRIPCION: Almacena los datos de inicio de OPERADOR
        '*************************************************************
        Try
            rst12.Requery()
            ' Account 0000 supplies the partition and names. When it is absent, the placeholders
            ' 0000 and 001 and the maintenance labels are used instead.
            rst12.Find("cuenta_mst = '0000'")
            If rst12.EOF Then
                If idioma = "English" Then
                    ' The 15-element array uses the same slot layout as datos1 in iguales: code
                    ' INOP, priority 9, a description built from Label3 and Label4, and hora_mon
                    ' and fecha_mon as time and date. The Boolean result of hist_dat is not acted
                    ' on.
                    If hist_dat(New String() {"0000", "001", "INOP", "START OPERATOR", "9", Label3.Text & " - " & Label4.Text, "MONITORING SYSTEM", "MAINTENANCE", hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " -  Automatic Registration System", "0", "0", "", Nothing}) Then

                    End If
                Else
                    If hist_dat(New String() {"0000", "001", "INOP", "INICIO DE OPERADOR", "9", Label3.Text & " - " & Label4.Text, "SISTEMA DE MONITOREO", "MANTENIMIENTO", hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " -  Automatic Registration System", "0", "0", "", Nothing}) Then

                    End If

                End If
            Else
                If idioma = "English" Then
                    If hist_dat(New String() {rst12.Fields("cuenta_mst").Value.ToString, rst12.Fields("num_part").Value.ToString, "INOP", "START OPERATOR", "9", Label3.Text & " - " & Label4.Text, rst12.Fields("nom_cuenta").Value.ToString, rst12.Fields("particion").Value.ToString, hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " -  Automatic Registration System", "0", "0", "", Nothing}) Then

                    End If
                Else
                    hist_dat(New String() {rst12.Fields("cuenta_mst").Value.ToString, rst12.Fields("num_part").Value.ToString, "INOP", "INICIO DE OPERADOR", "9", Label3.Text & " - " & Label4.Text, rst12.Fields("nom_cuenta").Value.ToString, rst12.Fields("particion").Value.ToString, hora_mon, fecha_mon, hora_mon & " - " & operador_trn & " -   Registro Automático del Sistema", "0", "0", "", Nothing})

                End If
            End If

        Catch ex As Exception
            ' Errors are shown to the operator, not raised.
            MsgBox(ex.Message, MsgBoxStyle.OkOnly)
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row to the historia table of the bit_Tellatra database on its own connection,
    ''' cnn_bit, creating the database and table when needed. Dates are stored as yyyy-MM-dd text
    ''' and times as HH:mm:ss. The account passes through val_cuenta first, and the opr column takes
    ''' Label3.Text.
    ''' </summary>
    Public Sub bitc_dat_e(ByVal cuenta As String, ByVal num_part As String, ByVal codigo As String, ByVal tipo As String, ByVal prioridad As Integer, ByVal descripcion As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal comentario As String, ByVal hora_d As DateTime, ByVal fecha_d As DateTime, ByVal estacion As String)
        Dim fecha_h As String = Format(fecha_d, "yyyy-MM-dd")
        Dim hora_h As String = Format(hora_d, "HH:mm:ss")
        ' rst55 is closed, if open, before the log write starts.
        If rst55.State > 0 Then
            rst55.Close()
        End If
        Dim cnn_bit As New ADODB.Connection
        Dim nom_base As String
        Dim rst_schema As ADODB.Recordset = Nothing
        Try
            cuenta = val_cuenta(cuenta)
            nom_base = "bit_Tellatra"
            ' Repeats until the schema check and connection step finish without an exception. On
            ' failure, base_ver is closed or dropped and rebuilt by base_datver, then the query
            ' runs again. There is no retry limit, so the caller waits for as long as the step
            ' keeps failing.
            Do
                Try
                    rst_schema = New ADODB.Recordset
                    ' The schema lookup runs on base_ver, not on dbs.
                    rst_schema.Open("select schema_name from schemata WHERE schema_name = '" & nom_base & "'", base_ver, ADODB.CursorTypeEnum.adOpenUnspecified, ADODB.LockTypeEnum.adLockUnspecified)
                    If rst_schema.EOF Then
                        ' A missing bit_Tellatra schema is created first, and cnn_bit is opened on
                        ' it only if creation succeeds.
                        If crear_basdat(base_ver, nom_base) AndAlso carga_db(cnn_bit, nom_base) Then
                        End If
                    Else
                        ' When the schema already exists, cnn_bit is opened on it directly.
                        carga_db(cnn_bit, nom_base)
                    End If
                    rst_schema.Close()
                    rst_schema = Nothing
                    Exit Do
                Catch ex As Exception
                    If rst_schema IsNot Nothing Then
                        If rst_schema.State > 0 Then
                            rst_schema.Close()
                        Else
                            rst_schema = Nothing
                        End If
                    End If
                    Err.Clear()
                    If base_ver IsNot Nothing Then
                        If base_ver.State > 0 Then
                            base_ver.Close()
                        Else
                            base_ver = Nothing
                        End If
                    End If
                    base_datver()
                End Try
            Loop
            ' if not exists makes this statement harmless on every call once the table is there,
            ' and id serial numbers the rows. If cnn_bit was never opened, this throws into the
            ' outer Catch and no row is written.
            cnn_bit.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255) NULL,hora  TIME  NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,estacion  VARCHAR(15)  NULL,opr  VARCHAR(255)  NULL, id serial)")
            ' The thirteen values follow the column list order exactly, since crea_comando binds
            ' them by position, and all of them are sent as text.
            crea_comando(cnn_bit, "INSERT INTO historia (cuenta_mst,fecha,prioridad,hora,nombre,particion,tipo,codigo,descripcion,num_part,comentario,estacion,opr) VALUES (?,?,?,?,?,?,?,?,?,?,?,?,?)", cuenta, fecha_h, CStr(prioridad), hora_h, nom_cuenta, particion, tipo, codigo, descripcion, num_part, comentario, estacion, Label3.Text).Execute()
            cnn_bit.Close()
            cnn_bit = Nothing
        Catch ex As Exception
            ' Errors are swallowed, so a failed write gives the caller no signal.
            If cnn_bit.State > 0 Then
                cnn_bit.Close()
                cnn_bit = Nothing
            End If
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the particion of the first particiones row for the account, or a localised not-found
    ''' text. With no Try here, database errors reach the caller.
    ''' </summary>
    Friend Function busca_part1(ByVal cuenta As String) As String
        Dim rst_part As New ADODB.Recordset
        rst_part.Open(crea_comando(dbs, "select * from particiones where cuenta_mst = ?", cuenta), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
        If rst_part.EOF Then
            If idioma = "English" Then
                busca_part1 = "NO FOUND"
            Else
                busca_part1 = "NO ENCONTRADO"
            End If
        Else
            busca_part1 = rst_part.Fields("particion").Value.ToString
        End If
        rst_part.Close()
        rst_part = Nothing
    End Function

    ''' <summary>
    ''' Decides what happens to an incoming event. It returns at once if ListView1 already shows a
    ''' row with the same account, name, partition, code and type. Otherwise it resolves the
    ''' account's station and queues the event through temp_dat. When that station is listed in
    ''' deshabilita_est, the event is archived straight away through re_hist_dat with an
    ''' automatic-dispatch comment instead.
    ''' </summary>
    Private Sub busca_falto1(ByVal cuenta As String, ByVal nom_cuenta As String, ByVal particion As String, ByVal tipo As String, ByVal turno As String, ByVal codigo As String, ByVal prioridad As Integer, ByVal num_part As String, ByVal receptor As String, ByVal linea As String)
        '*************************************************************
        'PROYECTO:   TellaTra
        'PROGRAMA:   busca_falto1
        'DESCRIPCION: Verifica si se ha colocado una cuenta que falto
        '             sin tramite de eventos y sirve para llamar al
        '             programa que verifica las estaciones que
        '             despachan automaticamente
        '*************************************************************
        Try
            Dim estacion_des As String

            If ListView1.Items.Count > 0 Then
                For i As Integer = 0 To (ListView1.Items.Count - 1)
                    If ListView1.Items.Count = i - 1 Then
                        Exit For
                    Else
                        ' Subitems 2, 3, 4, 6 and 7 hold account, name, partition, code and type,
                        ' and all five must match for the event to count as already shown.
                        If ListView1.Items(i).SubItems(2).Text = cuenta Then
                            If ListView1.Items(i).SubItems(3).Text = nom_cuenta Then
                                If ListView1.Items(i).SubItems(4).Text = particion Then
                                    If ListView1.Items(i).SubItems(6).Text = codigo Then
                                        If ListView1.Items(i).SubItems(7).Text = tipo Then
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                Next
            End If

            rst7.Requery()
            ' The account's station from rst7 is used only if it is non-empty and also found by
            ' numero in rst_est; otherwise the station is "0".
            rst7.Find("cuenta = '" & cuenta & "'")

            If Not rst7.EOF Then
                If IsDBNull(rst7.Fields("estacion").Value) = False And rst7.Fields("estacion").Value.ToString <> "" Then
                    rst_est.Requery()
                    rst_est.Find("numero = '" & rst7.Fields("estacion").Value.ToString & "'")
                    If rst_est.EOF Then
                        estacion_des = "0"
                    Else
                        estacion_des = rst7.Fields("estacion").Value.ToString
                    End If
                Else
                    estacion_des = "0"
                End If
            Else
                estacion_des = "0"
            End If
            rst_des_est = New ADODB.Recordset
            ' Station "0" is looked up like any other, so a deshabilita_est row numbered 0 sends
            ' accounts without a valid station straight to history.
            rst_des_est.Open(crea_comando(dbs, "select * from deshabilita_est where numero = ?", estacion_des), , ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockReadOnly)
            If rst_des_est.EOF Then

                ' temp_dat receives the resolved station, with fecha_mon and hora_mon as date and
                ' time.
                If temp_dat(cuenta, nom_cuenta, particion, tipo, prioridad, codigo, turno, num_part, estacion_des, fecha_mon, hora_mon, "", receptor, linea) Then

                End If
            Else
                If idioma = "English" Then
                    ' fecha_mon is parsed with the exact dd/MM/yyyy pattern that fecha_hora
                    ' writes, while hora_mon goes through DateTime.Parse.
                    If re_hist_dat(cuenta, num_part, codigo, tipo, prioridad, turno, nom_cuenta, particion, DateTime.Parse(hora_mon), DateTime.ParseExact(fecha_mon, "dd/MM/yyyy", CultureInfo.CurrentCulture), hora_mon & " - " & operador_trn & " - " & "Automatic Dispatch System - No Procedure Selected Event", receptor, linea, "") Then
                    End If
                Else
                    re_hist_dat(cuenta, num_part, codigo, tipo, prioridad, turno, nom_cuenta, particion, DateTime.Parse(hora_mon), DateTime.ParseExact(fecha_mon, "dd/MM/yyyy", CultureInfo.CurrentCulture), hora_mon & " - " & operador_trn & " - " & "Despacho Automático del Sistema - Sin Trámite de Evento Seleccionado", receptor, linea, "")
                End If
            End If
            rst_des_est.Close()
        Catch ex As Exception
            If rst_des_est IsNot Nothing AndAlso rst_des_est.State > 0 Then
                rst_des_est.Close()
            End If
            ' Errors are shown to the operator; the open deshabilita_est recordset is closed
            ' first.
            MsgBox(ex.Message, MsgBoxStyle.Information)
            Err.Clear()
        End Try
    End Sub

    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick

    End Sub

    ''' <summary>
    ''' Never returns: the inner loop refreshes fecha_mon and hora_mon once a second and sends them
    ''' to Label1 and Label2 through label_lbl_dlgt.Container_lbl.appendText. It therefore has to
    ''' run on a thread of its own, because on the UI thread the endless loop and Thread.Sleep would
    ''' block the form.
    ''' </summary>
    Private Sub fecha_hora()

        '*************************************************************
        'PROYECTO:   TellaTra
        'PROGRAMA:   fecha_hora
        'DESCRIPCION: Muestra la fecha y hora en la barra de
        '             herramientas
        '*************************************************************
        Do
        Try
            Do
                ' This dd/MM/yyyy format must stay in step with the ParseExact pattern in
                ' busca_falto1.
                fecha_mon = Format(DateTime.Now, "dd/MM/yyyy")
                hora_mon = Format(DateTime.Now, "HH:mm:ss")
                label_lbl_dlgt.Container_lbl.appendText(Me, Label1, fecha_mon)
                label_lbl_dlgt.Container_lbl.appendText(Me, Label2, hora_mon)
                Thread.Sleep(1000)
            Loop
        Catch ex As Exception
            Err.Clear()
            ' After an error, the clock restarts after a one-second pause.
            Thread.Sleep(1000)
        End Try
        Loop
    End Sub

    ''' <summary>
    ''' Refreshes fecha_mon and hora_mon whenever the form is activated, so code run then sees the
    ''' current time without waiting for the next fecha_hora pass. Converting to universal time and
    ''' back to local time yields the local time again.
    ''' </summary>
    Private Sub Frmmon_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        fecha_mon = Format(DateAndTime.Now.ToUniversalTime.ToLocalTime, "dd/MM/yyyy")
        hora_mon = Format(DateAndTime.Now.ToUniversalTime.ToLocalTime, "HH:mm:ss")
    End Sub

End Class
