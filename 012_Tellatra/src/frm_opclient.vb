' Copies one account and partition's user, zone and schedule records from the database into
' DataTables that the caller supplies. Each routine builds a query filtered on cuenta_mst and
' num_part and opens an ADODB recordset over the form's dbs connection. It then copies columns
' into new DataRows of the passed table and closes the recordset. Users and zones yield one row
' per matching record, while the schedule yields at most one row. The caller's tables must already
' have every column name these routines write, because indexing a DataRow by an absent column name
' throws.
Imports ADODB
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Data.SqlClient


Partial Public Class frm_opclient

#Region "Reportes"
    ''' <summary>
    ''' Appends one row to rst_user_rep for each usuarios record of the account and partition. For
    ''' example, three matching users add three rows, and each row is stamped with the cuenta_mst
    ''' and num_part passed in rather than values read back from the record.
    ''' </summary>
    Private Sub agrega_usuario(ByVal cuenta_mst As String, ByVal num_part As String,
                            ByVal rst_user_rep As DataTable)
        Dim rstUser As New ADODB.Recordset

        ' Account and partition go into the query as SQL string literals. Doubling each single
        ' quote keeps a value containing an apostrophe inside its literal.
        rstUser.Open("select * from usuarios where " &
                     "cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'",
                     dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

        ' EOF is True at once on an empty result, so the body never runs and the table is left
        ' unchanged.
        Do While rstUser.EOF = False
            Dim row As DataRow = rst_user_rep.NewRow()
            row("cuenta_mst") = cuenta_mst
            row("num_part") = num_part
            ' usr and nombre are read without a DBNull check, unlike the optional columns below.
            ' The text columns nombre, direccion, titulo1 and titulo2 pass through
            ' valida_text_rep, while the phone numbers and cargo are copied as read.
            row("usr") = rstUser.Fields("usr").Value.ToString
            row("nom_usr") = valida_text_rep(rstUser.Fields("nombre").Value.ToString)


            ' Each optional column is written only when its source value is not DBNull. A missing
            ' address or phone therefore leaves that column at whatever the DataTable gives a new
            ' row by default.
            If (Not (IsDBNull(rstUser.Fields("direccion").Value))) Then
                row("direccion_usr") = valida_text_rep(rstUser.Fields("direccion").Value.ToString)
            End If

            If (Not (IsDBNull(rstUser.Fields("telefono1").Value))) Then
                row("telefono1_usr") = rstUser.Fields("telefono1").Value.ToString
            End If

            If (Not (IsDBNull(rstUser.Fields("titulo1").Value))) Then
                row("titulo1_usr") = valida_text_rep(rstUser.Fields("titulo1").Value.ToString)
            End If

            If (Not (IsDBNull(rstUser.Fields("telefono2").Value))) Then
                row("telefono2_usr") = rstUser.Fields("telefono2").Value.ToString
            End If

            If (Not (IsDBNull(rstUser.Fields("titulo2").Value))) Then
                row("titulo2_usr") = valida_text_rep(rstUser.Fields("titulo2").Value.ToString)
            End If

            If (Not (IsDBNull(rstUser.Fields("cargo").Value))) Then
                row("cargo") = rstUser.Fields("cargo").Value.ToString
            End If

            ' The row joins the table only after all its columns are set. MoveNext then advances,
            ' and without it the loop would repeat the same record forever.
            rst_user_rep.Rows.Add(row)
            rstUser.MoveNext()
        Loop
        rstUser.Close()
        rstUser = Nothing
    End Sub

    ''' <summary>
    ''' Appends one row per zonas record of the account and partition, holding the zone code and its
    ''' description passed through valida_text_rep. Two matching zones give two rows, in the order
    ''' the recordset returns them.
    ''' </summary>
    Private Sub agrega_zone_rep(ByVal cuenta_mst As String, ByVal num_part As String,
                       ByVal rst_zone_rep As DataTable)
        Try

            Dim rstZone As New ADODB.Recordset


            rstZone.Open("select * from zonas where " &
                         "cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'",
                         dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)

            Do While rstZone.EOF = False
                Dim row As DataRow = rst_zone_rep.NewRow()
                row("cuenta_mst") = cuenta_mst
                row("num_part") = num_part
                ' Neither zona nor descripcion is checked for DBNull before being converted to
                ' text.
                row("zona") = rstZone.Fields("zona").Value.ToString
                row("descripcion") = valida_text_rep(rstZone.Fields("descripcion").Value.ToString)
                rst_zone_rep.Rows.Add(row)
                rstZone.MoveNext()
            Loop
            rstZone.Close()
            rstZone = Nothing

        Catch ex As Exception
            ' Any failure is passed on to the caller. Zones added before the error stay in the table.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds at most one schedule row for the account and partition. Only the first horario record
    ''' is read, so any further matching records are ignored, and an empty result adds no row.
    ''' </summary>
    Private Sub agrega_horario(ByVal cuenta_mst As String, ByVal num_part As String,
                   ByVal rst_horario_rep As DataTable)
        Try
            Dim rstHor As New ADODB.Recordset

            rstHor.Open("select * from horario where " &
                         "cuenta_mst = '" & Replace(cuenta_mst, "'", "''") & "' and num_part = '" & Replace(num_part, "'", "''") & "'",
                         dbs, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
            If rstHor.EOF = False Then

                Dim row As DataRow = rst_horario_rep.NewRow()
                row("cuenta_mst") = cuenta_mst
                row("num_part") = num_part


                ' Source columns use abbreviated day prefixes (lun, mar, mie, jue, vie, sab, dom),
                ' while the target columns use full day names, so lun_ap1 lands in lunes_ap1.
                ' Renaming a column on either side means updating its pair here.
                If (Not (IsDBNull(rstHor.Fields("lun_ap1").Value))) Then
                    row("lunes_ap1") = rstHor.Fields("lun_ap1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mar_ap1").Value))) Then
                    row("martes_ap1") = rstHor.Fields("mar_ap1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mie_ap1").Value))) Then
                    row("miercoles_ap1") = rstHor.Fields("mie_ap1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("jue_ap1").Value))) Then
                    row("jueves_ap1") = rstHor.Fields("jue_ap1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("vie_ap1").Value))) Then
                    row("viernes_ap1") = rstHor.Fields("vie_ap1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("sab_ap1").Value))) Then
                    row("sabado_ap1") = rstHor.Fields("sab_ap1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("dom_ap1").Value))) Then
                    row("domingo_ap1") = rstHor.Fields("dom_ap1").Value.ToString
                End If
                ' activo1 sits between the ap1 and ci1 groups and keeps the same name on both
                ' sides. Every value, whatever its database type, is stored as its text form.
                If (Not (IsDBNull(rstHor.Fields("activo1").Value))) Then
                    row("activo1") = rstHor.Fields("activo1").Value.ToString
                End If
                If (Not (IsDBNull(rstHor.Fields("lun_ci1").Value))) Then
                    row("lunes_ci1") = rstHor.Fields("lun_ci1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mar_ci1").Value))) Then
                    row("martes_ci1") = rstHor.Fields("mar_ci1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mie_ci1").Value))) Then
                    row("miercoles_ci1") = rstHor.Fields("mie_ci1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("jue_ci1").Value))) Then
                    row("jueves_ci1") = rstHor.Fields("jue_ci1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("vie_ci1").Value))) Then
                    row("viernes_ci1") = rstHor.Fields("vie_ci1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("sab_ci1").Value))) Then
                    row("sabado_ci1") = rstHor.Fields("sab_ci1").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("dom_ci1").Value))) Then
                    row("domingo_ci1") = rstHor.Fields("dom_ci1").Value.ToString
                End If

                ' The second set repeats the first with suffix 2: seven ap2 columns, activo2, then
                ' seven ci2 columns. That makes 30 copied schedule columns in all, besides the two
                ' key columns.
                If (Not (IsDBNull(rstHor.Fields("lun_ap2").Value))) Then
                    row("lunes_ap2") = rstHor.Fields("lun_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mar_ap2").Value))) Then
                    row("martes_ap2") = rstHor.Fields("mar_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mie_ap2").Value))) Then
                    row("miercoles_ap2") = rstHor.Fields("mie_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("jue_ap2").Value))) Then
                    row("jueves_ap2") = rstHor.Fields("jue_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("vie_ap2").Value))) Then
                    row("viernes_ap2") = rstHor.Fields("vie_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("sab_ap2").Value))) Then
                    row("sabado_ap2") = rstHor.Fields("sab_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("dom_ap2").Value))) Then
                    row("domingo_ap2") = rstHor.Fields("dom_ap2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("activo2").Value))) Then
                    row("activo2") = rstHor.Fields("activo2").Value.ToString
                End If
                If (Not (IsDBNull(rstHor.Fields("lun_ci2").Value))) Then
                    row("lunes_ci2") = rstHor.Fields("lun_ci2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mar_ci2").Value))) Then
                    row("martes_ci2") = rstHor.Fields("mar_ci2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("mie_ci2").Value))) Then
                    row("miercoles_ci2") = rstHor.Fields("mie_ci2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("jue_ci2").Value))) Then
                    row("jueves_ci2") = rstHor.Fields("jue_ci2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("vie_ci2").Value))) Then
                    row("viernes_ci2") = rstHor.Fields("vie_ci2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("sab_ci2").Value))) Then
                    row("sabado_ci2") = rstHor.Fields("sab_ci2").Value.ToString
                End If

                If (Not (IsDBNull(rstHor.Fields("dom_ci2").Value))) Then
                    row("domingo_ci2") = rstHor.Fields("dom_ci2").Value.ToString
                End If

                ' For example, if only lun_ap1 and activo1 are non-null, the added row carries
                ' those two values plus cuenta_mst and num_part. Every other schedule column stays
                ' at its default.
                rst_horario_rep.Rows.Add(row)
            End If
            rstHor.Close()
            rstHor = Nothing
        Catch ex As Exception
            ' Any failure is passed on to the caller. The row is only added after every field is copied,
            ' so an error leaves no partial schedule row in the table.
            Throw
        End Try
    End Sub
#End Region


End Class
