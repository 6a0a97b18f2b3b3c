' Fills report recordsets that the caller supplies with the schedule, user and zone data of one
' account partition, reading the horario, usuarios and zonas tables through the shared connection
' dbs. Each method queries its own table by cuenta_mst and num_part, then appends rows to the
' report recordset it was given. Every appended row is stamped with the account and partition key
' plus the nom_cuenta and particion labels passed in. The caller owns the report recordsets and
' their fields; these methods only call AddNew and set field values, so all three can be run for
' the same partition, each with its own recordset.
Imports System.Data.SqlClient
Imports CrystalDecisions
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class frm_opclient
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Turns the first horario row found for the partition into four report rows, one for each
    ''' group of weekday columns, in the order _ap1, _ci1, _ap2, _ci2. Each group is spread across
    ''' the same lunes to domingo report fields. The source recordset is read once with no MoveNext,
    ''' so any further matching rows are ignored.
    ''' </summary>
    Private Sub agrega_horario_xls(cuenta_mst As String, num_part As String, rst_horario_rep As ADODB.Recordset, nom_cuenta As String, particion As String)
        Try
            Dim rst_horario As ADODB.Recordset = New ADODB.Recordset

            ' Doubling single quotes keeps each value inside its SQL string literal.
            rst_horario.Open("select * from horario where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            ' An empty result skips all four rows, so a partition with no horario row adds nothing
            ' to the report.
            If Not rst_horario.EOF Then
                With rst_horario_rep
                    .AddNew()
                    .Fields("cuenta_mst").Value = cuenta_mst
                    .Fields("nom_cuenta").Value = valida_text_rep(nom_cuenta)
                    .Fields("num_part").Value = num_part
                    .Fields("particion").Value = particion
                    ' A null source column leaves the matching report field unset instead of
                    ' writing text. For example, if lun_ap1 is null and mar_ap1 holds a value, the
                    ' row gets martes but no lunes.
                    If Not IsDBNull(rst_horario.Fields("lun_ap1").Value) Then .Fields("lunes").Value = rst_horario.Fields("lun_ap1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mar_ap1").Value) Then .Fields("martes").Value = rst_horario.Fields("mar_ap1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mie_ap1").Value) Then .Fields("miercoles").Value = rst_horario.Fields("mie_ap1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("jue_ap1").Value) Then .Fields("jueves").Value = rst_horario.Fields("jue_ap1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("vie_ap1").Value) Then .Fields("viernes").Value = rst_horario.Fields("vie_ap1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("sab_ap1").Value) Then .Fields("sabado").Value = rst_horario.Fields("sab_ap1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("dom_ap1").Value) Then .Fields("domingo").Value = rst_horario.Fields("dom_ap1").Value.ToString
                    ' Only the two _ap rows carry activo, taken from activo1 here and from activo2
                    ' in the third row; the _ci rows leave activo unset.
                    If Not IsDBNull(rst_horario.Fields("activo1").Value) Then .Fields("activo").Value = rst_horario.Fields("activo1").Value.ToString
                End With

                ' Second row: same key and labels, with weekday values from the _ci1 columns.
                With rst_horario_rep
                    .AddNew()
                    .Fields("cuenta_mst").Value = cuenta_mst
                    .Fields("nom_cuenta").Value = valida_text_rep(nom_cuenta)
                    .Fields("num_part").Value = num_part
                    .Fields("particion").Value = particion
                    If Not IsDBNull(rst_horario.Fields("lun_ci1").Value) Then .Fields("lunes").Value = rst_horario.Fields("lun_ci1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mar_ci1").Value) Then .Fields("martes").Value = rst_horario.Fields("mar_ci1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mie_ci1").Value) Then .Fields("miercoles").Value = rst_horario.Fields("mie_ci1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("jue_ci1").Value) Then .Fields("jueves").Value = rst_horario.Fields("jue_ci1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("vie_ci1").Value) Then .Fields("viernes").Value = rst_horario.Fields("vie_ci1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("sab_ci1").Value) Then .Fields("sabado").Value = rst_horario.Fields("sab_ci1").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("dom_ci1").Value) Then .Fields("domingo").Value = rst_horario.Fields("dom_ci1").Value.ToString
                End With
                ' Third row: the _ap2 columns, with activo taken from activo2.
                With rst_horario_rep
                    .AddNew()
                    .Fields("cuenta_mst").Value = cuenta_mst
                    .Fields("nom_cuenta").Value = valida_text_rep(nom_cuenta)
                    .Fields("num_part").Value = num_part
                    .Fields("particion").Value = particion
                    If Not IsDBNull(rst_horario.Fields("lun_ap2").Value) Then .Fields("lunes").Value = rst_horario.Fields("lun_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mar_ap2").Value) Then .Fields("martes").Value = rst_horario.Fields("mar_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mie_ap2").Value) Then .Fields("miercoles").Value = rst_horario.Fields("mie_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("jue_ap2").Value) Then .Fields("jueves").Value = rst_horario.Fields("jue_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("vie_ap2").Value) Then .Fields("viernes").Value = rst_horario.Fields("vie_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("sab_ap2").Value) Then .Fields("sabado").Value = rst_horario.Fields("sab_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("dom_ap2").Value) Then .Fields("domingo").Value = rst_horario.Fields("dom_ap2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("activo2").Value) Then .Fields("activo").Value = rst_horario.Fields("activo2").Value.ToString
                End With
                ' Fourth and last row: the _ci2 columns, again without activo.
                With rst_horario_rep
                    .AddNew()
                    .Fields("cuenta_mst").Value = cuenta_mst
                    .Fields("nom_cuenta").Value = valida_text_rep(nom_cuenta)
                    .Fields("num_part").Value = num_part
                    .Fields("particion").Value = particion
                    If Not IsDBNull(rst_horario.Fields("lun_ci2").Value) Then .Fields("lunes").Value = rst_horario.Fields("lun_ci2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mar_ci2").Value) Then .Fields("martes").Value = rst_horario.Fields("mar_ci2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("mie_ci2").Value) Then .Fields("miercoles").Value = rst_horario.Fields("mie_ci2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("jue_ci2").Value) Then .Fields("jueves").Value = rst_horario.Fields("jue_ci2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("vie_ci2").Value) Then .Fields("viernes").Value = rst_horario.Fields("vie_ci2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("sab_ci2").Value) Then .Fields("sabado").Value = rst_horario.Fields("sab_ci2").Value.ToString
                    If Not IsDBNull(rst_horario.Fields("dom_ci2").Value) Then .Fields("domingo").Value = rst_horario.Fields("dom_ci2").Value.ToString
                End With
            End If
            ' Reached only when no error was raised, so the source recordset is closed only on the
            ' success path.
            rst_horario.Close()
            rst_horario = Nothing
        Catch ex As Exception
            ' Any error ends the export for this partition and goes up to the caller. Rows added
            ' before the error stay in the report recordset.
            Err.Clear()
            ' Throw with no operand rethrows the caught exception and keeps its stack trace;
            ' Err.Clear only resets the VB Err object first.
            Throw
        End Try

    End Sub
    ''' <summary>
    ''' Adds one report row for each usuarios row of the partition, in the order the query returns
    ''' them; no match adds nothing. Unlike the other two methods it has no Try block, so an error
    ''' from Open or from a field access passes straight to the caller.
    ''' </summary>
    Private Sub agrega_usuario_xls(cuenta_mst As String, num_part As String, rst_user_rep As ADODB.Recordset, nom_cuenta As String, particion As String)
        Dim rst_user As ADODB.Recordset = New ADODB.Recordset

        rst_user.Open("select * from usuarios where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
        Do While Not rst_user.EOF
            With rst_user_rep
                .AddNew()
                .Fields("cuenta_mst").Value = cuenta_mst
                .Fields("nom_cuenta").Value = valida_text_rep(nom_cuenta)
                .Fields("num_part").Value = num_part
                .Fields("particion").Value = particion
                ' usr and nombre are copied without the IsDBNull check used for the other columns.
                ' Calling ToString on a DBNull value gives an empty string, so these report fields
                ' get empty text instead of staying unset.
                .Fields("usr").Value = rst_user.Fields("usr").Value.ToString
                .Fields("nom_usr").Value = valida_text_rep(rst_user.Fields("nombre").Value.ToString)
                ' Text columns go through valida_text_rep like nom_cuenta, while the telephone
                ' columns and cargo are copied as plain strings.
                If Not IsDBNull(rst_user.Fields("direccion").Value) Then .Fields("direccion_usr").Value = valida_text_rep(rst_user.Fields("direccion").Value.ToString)
                If Not IsDBNull(rst_user.Fields("telefono1").Value) Then .Fields("telefono1_usr").Value = rst_user.Fields("telefono1").Value.ToString
                If Not IsDBNull(rst_user.Fields("titulo1").Value) Then .Fields("titulo1_usr").Value = valida_text_rep(rst_user.Fields("titulo1").Value.ToString)
                If Not IsDBNull(rst_user.Fields("telefono2").Value) Then .Fields("telefono2_usr").Value = rst_user.Fields("telefono2").Value.ToString
                If Not IsDBNull(rst_user.Fields("titulo2").Value) Then .Fields("titulo2_usr").Value = valida_text_rep(rst_user.Fields("titulo2").Value.ToString)
                If Not IsDBNull(rst_user.Fields("cargo").Value) Then .Fields("cargo").Value = rst_user.Fields("cargo").Value.ToString
            End With
            ' Without MoveNext, EOF would never become true and the loop would keep adding rows
            ' for the same user.
            rst_user.MoveNext()
        Loop
        rst_user.Close()
        rst_user = Nothing

    End Sub

    ''' <summary>
    ''' Adds one report row for each zone of the partition. Errors go up to the caller the same way
    ''' as in agrega_horario_xls.
    ''' </summary>
    Private Sub agrega_zone_rep_xls(cuenta_mst As String, num_part As String, rst_zone_rep As ADODB.Recordset, nom_cuenta As String, particion As String)
        Try
            Dim rst_zone As ADODB.Recordset = New ADODB.Recordset

            rst_zone.Open("select * from zonas where cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'", dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            ' One report row per zonas row; a partition with no zones adds none.
            Do While Not rst_zone.EOF
                rst_zone_rep.AddNew()
                With rst_zone_rep
                    .Fields("cuenta_mst").Value = cuenta_mst
                    .Fields("nom_cuenta").Value = valida_text_rep(nom_cuenta)
                    .Fields("num_part").Value = num_part
                    .Fields("particion").Value = particion
                    ' zona and descripcion are read without a null check, so a null value arrives
                    ' as an empty string, and for the description that empty string passes through
                    ' valida_text_rep.
                    .Fields("zona").Value = rst_zone.Fields("zona").Value.ToString
                    .Fields("descripcion_zn").Value = valida_text_rep(rst_zone.Fields("descripcion").Value.ToString)
                End With
                rst_zone.MoveNext()
            Loop
            ' As in agrega_horario_xls, the source recordset is closed only when the loop finishes
            ' without an error.
            rst_zone.Close()
            rst_zone = Nothing
        Catch ex As Exception
            ' Same rethrow pattern as in agrega_horario_xls: the Err object is reset and the
            ' original exception goes up to the caller unchanged.
            Err.Clear()
            Throw
        End Try

    End Sub

End Class
