''' <summary>
''' Exports ADO recordsets to Excel XML spreadsheet (SpreadsheetML) files and tests item codes
''' against selection patterns. reporte_excel writes one recordset as a single styled sheet.
''' reporte_excel_dat writes four recordsets as four sheets, and each sheet is guarded so that a
''' failing one is closed off and the rest still export. Both write a header row of field names and
''' then one row per record, with every value typed as String. bus_cod1 accepts an exact code, a
''' comma list or a range such as AB10..AB15, and for ranges relies on Valor_Dev and Valor_text to
''' split a code into its digits and its other characters.
''' </summary>
Module Module3
    Dim trama As String
    Public rec_name As String
    ''' <summary>
    ''' Returns a transposed copy of a two-dimensional array, so element (y, x) of the input becomes
    ''' (x, y) of the result. Both arrays are taken as zero-based: for input bounds (0 To 2, 0 To 1)
    ''' the result has bounds (0 To 1, 0 To 2).
    ''' </summary>
    Private Function GetData(ByVal vValue As Object) As Object
        Dim mlRows As Long
        Dim mlCols As Long
        Dim x As Long
        Dim y As Long
        Dim mvValue As Object
        Dim mvReturn As Object

        'get upper bounds
        mlRows = UBound(vValue, 2)
        mlCols = UBound(vValue, 1)

        'create variant array to hold data
        ReDim mvValue(0 To mlRows, 0 To mlCols)

        'cycle through and save data in vValue
        For x = 0 To mlRows
            For y = 0 To mlCols
                'vValue start at zero also
                mvValue(x, y) = vValue(y, x)
            Next
        Next

        'return value
        mvReturn = mvValue
        GetData = mvReturn
    End Function

    ''' <summary>
    ''' Writes every record of rst3_ado to file_nm as one worksheet named Table1. It has a bold,
    ''' centred, grey header row of field names (style 1) followed by one wrapped-text row per
    ''' record (style 2). All cells are written as String data, so numbers and dates reach Excel as
    ''' text.
    ''' </summary>
    Public Sub reporte_excel(ByVal rst3_ado As ADODB.Recordset, ByVal file_nm As String)
        Dim objWriter As System.IO.StreamWriter
        ' Opens the file for overwrite. This is outside the Try, so a bad path or a locked file
        ' throws to the caller instead of showing the message box.
        objWriter = New System.IO.StreamWriter(file_nm, False)
        Try
            objWriter.WriteLine("<?xml version=""1.0""?>")
            objWriter.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
            objWriter.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
            objWriter.WriteLine("  <ss:Styles>")
            objWriter.WriteLine("    <ss:Style ss:ID=""1"">")
            objWriter.WriteLine("      <ss:Font ss:Bold=""1""/>")
            objWriter.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
            objWriter.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
            objWriter.WriteLine("    </ss:Style>")
            objWriter.WriteLine("    <ss:Style ss:ID=""2"">")
            objWriter.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
            objWriter.WriteLine("    </ss:Style>")
            objWriter.WriteLine("  </ss:Styles>")
            objWriter.WriteLine("<ss:Worksheet ss:Name=""Table1"">")
            objWriter.WriteLine("  <ss:Table>")

            Dim a As Integer
            Dim i As Integer
            a = rst3_ado.Fields.Count
            objWriter.WriteLine("    <ss:Row>")
            ' Field indexes are zero-based, hence i - 1. Field names go into the cells as they
            ' are, while data values below pass through valida_textbox_excel.
            For i = 1 To rst3_ado.Fields.Count
                objWriter.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado.Fields(i - 1).Name))
            Next
            objWriter.WriteLine("    </ss:Row>")
            Dim total_i As Integer
            Dim j As Integer
            ' With no fields this is -1, so For j = 0 To -1 runs no iterations and each record
            ' yields an empty row.
            total_i = rst3_ado.Fields.Count - 1
            ' EOF and BOF are both True only for an empty recordset, where ADO's MoveFirst raises
            ' an error. Otherwise this rewinds, so a recordset the caller has already read still
            ' exports from its first record.
            If rst3_ado.EOF = False Or rst3_ado.BOF = False Then
                rst3_ado.MoveFirst()
            End If

            ' Writes one XML row per record. When the loop ends the recordset is left at EOF, so a
            ' caller reading it again must rewind it.
            While Not rst3_ado.EOF
                objWriter.WriteLine("    <ss:Row>")
                For j = 0 To total_i
                    Dim campo_rst As String
                    campo_rst = ""

                    If Not IsDBNull(rst3_ado.Fields(j).Value) Then
                        campo_rst = Format(valida_textbox_excel(rst3_ado.Fields(j).Value.ToString), "")
                    Else
                        campo_rst = ""
                    End If

                    ' A VB string compares equal to Nothing when it is Nothing or empty, so this
                    ' leaves campo_rst as an empty string in both cases and keeps ToString below
                    ' from being called on Nothing.
                    If campo_rst = Nothing Then campo_rst = ""

                    objWriter.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", campo_rst.ToString))

                Next

                objWriter.WriteLine("    </ss:Row>")
                rst3_ado.MoveNext()
            End While

            objWriter.WriteLine("  </ss:Table>")
            objWriter.WriteLine("</ss:Worksheet>")
            objWriter.WriteLine("</ss:Workbook>")
            objWriter.Close()
        Catch ex As Exception
            ' Any failure after the file is opened is reported in a message box and not rethrown.
            ' The Close in Finally flushes what was written, so the file keeps the partial XML up
            ' to the failing point.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Err.Clear()
        Finally
            objWriter.Close()
            objWriter = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Writes four recordsets to file_nm as four worksheets, in the order client, users, schedule
    ''' and zone. Each has an unstyled header row of field names and one row per record, with all
    ''' cells typed as String. No Styles block is written, so unlike reporte_excel the cells carry
    ''' no StyleID.
    ''' </summary>
    Public Sub reporte_excel_dat(ByVal rst3_ado_cli As ADODB.Recordset, ByVal rst3_ado_usr As ADODB.Recordset, ByVal rst3_ado_hor As ADODB.Recordset, ByVal rst3_ado_zon As ADODB.Recordset, ByVal file_nm As String)
        Dim objWriter As System.IO.StreamWriter
        objWriter = New System.IO.StreamWriter(file_nm, False)
        Try
            objWriter.WriteLine("<?xml version=""1.0""?>")
            objWriter.WriteLine("<?mso-application progid=""Excel.Sheet""?>")

            ' Workbook and Worksheet are written without a prefix, while Table, Row and Cell use
            ' ss:. Both the default namespace and ss are bound to the same spreadsheet namespace,
            ' so the tags belong together.
            objWriter.WriteLine("<Workbook xmlns = ""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:x = ""urn:schemas-microsoft-com:office:excel"" xmlns:ss = ""urn:schemas-microsoft-com:office:spreadsheet"" xmlns:html = ""http://www.w3.org/TR/REC-html40"" >")

            Dim a As Integer
            Dim i As Integer
            Dim total_i As Integer
            ' True while a row tag is open. The catch blocks read it to close that row before
            ' closing the sheet, and each reset keeps one sheet's state from reaching the next.
            Dim fila_abierta As Boolean = False
            Dim j As Integer

            '--------Cliente
            Try

                ' Each sheet has its own Try. An error there is dropped without a message, the
                ' sheet's open tags are closed and the export moves on to the next sheet.
                objWriter.WriteLine("<Worksheet ss:Name=""Client Data"">")
                objWriter.WriteLine("  <ss:Table>")

                a = rst3_ado_cli.Fields.Count
                objWriter.WriteLine("    <ss:Row>")
                ' Set as soon as the row is opened, so a failure while reading a field name still
                ' gets its row closed.
                fila_abierta = True
                For i = 1 To rst3_ado_cli.Fields.Count
                    objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado_cli.Fields(i - 1).Name))
                Next
                objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False
                total_i = rst3_ado_cli.Fields.Count - 1
                ' Same empty-recordset guard before MoveFirst as in reporte_excel.
                If rst3_ado_cli.EOF = False Or rst3_ado_cli.BOF = False Then
                    rst3_ado_cli.MoveFirst()
                End If

                While Not rst3_ado_cli.EOF
                    objWriter.WriteLine("    <ss:Row>")
                    fila_abierta = True
                    For j = 0 To total_i
                        Dim campo_rst As String
                        campo_rst = ""

                        ' A failure while reading a value or inside valida_textbox_excel skips the
                        ' WriteLine for that cell, so the catch closes a row that holds only the
                        ' cells written so far.
                        If Not IsDBNull(rst3_ado_cli.Fields(j).Value) Then
                            campo_rst = Format(valida_textbox_excel(rst3_ado_cli.Fields(j).Value.ToString), "")
                        Else
                            campo_rst = ""
                        End If

                        If campo_rst = Nothing Then campo_rst = ""

                        objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", campo_rst.ToString))

                    Next

                    objWriter.WriteLine("    </ss:Row>")
                    fila_abierta = False
                    rst3_ado_cli.MoveNext()
                End While

                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            Catch ex As Exception
                Err.Clear()
                ' Example: if rst3_ado_cli is Nothing, the error comes from Fields.Count after the
                ' Worksheet and Table tags are written and before any row opens. The catch then
                ' writes only the two closing tags, and the sheet appears empty.
                If fila_abierta Then objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False
                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            End Try

            '-----------------------------Usuario
            Try

                ' Same layout and error handling as the client sheet, with total_i and
                ' fila_abierta taken afresh for rst3_ado_usr.
                objWriter.WriteLine("<Worksheet ss:Name=""Users Data"">")
                objWriter.WriteLine("  <ss:Table>")

                a = rst3_ado_usr.Fields.Count
                objWriter.WriteLine("    <ss:Row>")
                fila_abierta = True
                For i = 1 To rst3_ado_usr.Fields.Count
                    objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado_usr.Fields(i - 1).Name))
                Next
                objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False

                total_i = rst3_ado_usr.Fields.Count - 1
                If rst3_ado_usr.EOF = False Or rst3_ado_usr.BOF = False Then
                    rst3_ado_usr.MoveFirst()
                End If

                While Not rst3_ado_usr.EOF
                    objWriter.WriteLine("    <ss:Row>")
                    fila_abierta = True
                    For j = 0 To total_i
                        Dim campo_rst As String
                        campo_rst = ""

                        If Not IsDBNull(rst3_ado_usr.Fields(j).Value) Then
                            campo_rst = Format(valida_textbox_excel(rst3_ado_usr.Fields(j).Value.ToString), "")
                        Else
                            campo_rst = ""
                        End If

                        If campo_rst = Nothing Then campo_rst = ""

                        objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", campo_rst.ToString))

                    Next

                    objWriter.WriteLine("    </ss:Row>")
                    fila_abierta = False
                    rst3_ado_usr.MoveNext()
                End While

                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            Catch ex As Exception
                Err.Clear()
                If fila_abierta Then objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False
                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            End Try
            '-------------------------------------Horario
            Try

                ' Third sheet, fed from rst3_ado_hor. The sheet name is written exactly as given
                ' here.
                objWriter.WriteLine("<Worksheet ss:Name=""Schedulle Data"">")
                objWriter.WriteLine("  <ss:Table>")

                a = rst3_ado_hor.Fields.Count
                objWriter.WriteLine("    <ss:Row>")
                fila_abierta = True
                For i = 1 To rst3_ado_hor.Fields.Count
                    objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado_hor.Fields(i - 1).Name))
                Next
                objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False


                total_i = rst3_ado_hor.Fields.Count - 1
                If rst3_ado_hor.EOF = False Or rst3_ado_hor.BOF = False Then
                    rst3_ado_hor.MoveFirst()
                End If

                While Not rst3_ado_hor.EOF
                    objWriter.WriteLine("    <ss:Row>")
                    fila_abierta = True
                    For j = 0 To total_i
                        Dim campo_rst As String
                        campo_rst = ""

                        If Not IsDBNull(rst3_ado_hor.Fields(j).Value) Then
                            campo_rst = Format(valida_textbox_excel(rst3_ado_hor.Fields(j).Value.ToString), "")
                        Else
                            campo_rst = ""
                        End If

                        If campo_rst = Nothing Then campo_rst = ""

                        objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", campo_rst.ToString))

                    Next

                    objWriter.WriteLine("    </ss:Row>")
                    fila_abierta = False
                    rst3_ado_hor.MoveNext()
                End While

                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            Catch ex As Exception
                Err.Clear()
                If fila_abierta Then objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False
                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            End Try
            '-------------------------------------Zona
            Try

                ' Last sheet, from rst3_ado_zon. After a successful export each of the four
                ' recordsets is left at EOF.
                objWriter.WriteLine("<Worksheet ss:Name=""Zone Data"">")
                objWriter.WriteLine("  <ss:Table>")

                a = rst3_ado_zon.Fields.Count
                objWriter.WriteLine("    <ss:Row>")
                fila_abierta = True
                For i = 1 To rst3_ado_zon.Fields.Count
                    objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado_zon.Fields(i - 1).Name))
                Next
                objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False


                total_i = rst3_ado_zon.Fields.Count - 1
                If rst3_ado_zon.EOF = False Or rst3_ado_zon.BOF = False Then
                    rst3_ado_zon.MoveFirst()
                End If

                While Not rst3_ado_zon.EOF
                    objWriter.WriteLine("    <ss:Row>")
                    fila_abierta = True
                    For j = 0 To total_i
                        Dim campo_rst As String
                        campo_rst = ""

                        If Not IsDBNull(rst3_ado_zon.Fields(j).Value) Then
                            campo_rst = Format(valida_textbox_excel(rst3_ado_zon.Fields(j).Value.ToString), "")
                        Else
                            campo_rst = ""
                        End If

                        If campo_rst = Nothing Then campo_rst = ""

                        objWriter.WriteLine(String.Format("      <ss:Cell><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", campo_rst.ToString))

                    Next

                    objWriter.WriteLine("    </ss:Row>")
                    fila_abierta = False
                    rst3_ado_zon.MoveNext()
                End While

                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            Catch ex As Exception
                Err.Clear()
                If fila_abierta Then objWriter.WriteLine("    </ss:Row>")
                fila_abierta = False
                objWriter.WriteLine("  </ss:Table>")
                objWriter.WriteLine("</Worksheet>")

            End Try


            ' Reached after all four sheets whether or not any of them failed. The outer catch
            ' only sees errors outside the per-sheet Try blocks, such as writing the opening lines
            ' or this closing tag.
            objWriter.WriteLine("</Workbook>")
            objWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error")
            Err.Clear()
        Finally
            objWriter.Close()
            objWriter = Nothing
        End Try

    End Sub


    ''' <summary>
    ''' Returns True when a character that IsNumeric rejects and that is not a space stands exactly
    ''' nine characters from the end, so that nine characters follow it. Example: "A123456789" has
    ''' length 10, and at i = 1 we get 10 - 1 = 9, so the result is True. "123456789" has no such
    ''' character and returns False.
    ''' </summary>
    Private Function Dev_val(ByVal Scode As String) As Boolean

        For i As Integer = 1 To Len(Scode)
            If IsNumeric(Mid(Scode, i, 1)) = False Then
                If Mid$(Scode, i, 1) <> " " Then
                    If Len(Scode) - i = 9 Then
                        Return True
                    End If
                End If
            End If
        Next

        Return False

    End Function

    ''' <summary>
    ''' Tests codigo against the pattern bus_cod, which can be a range (two dots), a comma-separated
    ''' list or a single code. The range form is checked first, so a pattern holding both ".." and
    ''' "," is read as a range.
    ''' </summary>
    Public Function bus_cod1(ByVal codigo As String, ByVal bus_cod As String) As Boolean
        Dim i As Integer


        If InStr(bus_cod, "..") > 0 Then
            ' Takes the position of the first dot, so the minimum is everything before it and the
            ' maximum starts two characters later. Example: "AB10..AB15" gives i = 5, cod_min
            ' "AB10" and cod_max "AB15".
            i = InStr(bus_cod, ".")
            Dim cod_min As String
            cod_min = Left$(bus_cod, i - 1)
            Dim cod_max As String
            cod_max = Mid$(bus_cod, i + 2, Len(bus_cod))

            Dim desde, hasta As String
            ' Valor_Dev keeps only the digits and Valor_text only the other characters, wherever
            ' they sit, so "A1B2" splits into 12 and "AB".
            desde = Valor_Dev(cod_min)
            hasta = Valor_Dev(cod_max)
            Dim t1, t2 As String
            t1 = Valor_text(cod_min)
            t2 = Valor_text(cod_max)

            'VALIDA QUE EL TEXTO SEA EL MISMO

            Dim num, x As String
            num = Valor_Dev(codigo)
            x = Valor_text(codigo)

            ' The range matches only when both ends and codigo share the same non-digit text.
            ' Continuing the example, codigo "AB12" gives x "AB" and num "12", and at i = 12 both
            ' sides read "AB12", so it returns True. Leading zeros vanish in Valor_Dev, so "AB012"
            ' also matches.
            If t1 = t2 And x = t1 Then
                ' desde and hasta are converted to the Integer loop counter. If desde exceeds
                ' hasta the loop does not run and the result is False.
                For i = desde To hasta
                    If t1 & i = x & num Then
                        Return True
                    End If
                Next

            End If

            ' Exit Function leaves the Boolean result at its default, False.
            Exit Function
        ElseIf InStr(bus_cod, ",") > 0 Then
            ' In list form the first item is everything before the first comma. The loop then
            ' takes each piece between commas, and the text after the last comma is tested last.
            ' Example: "A1,B2,C3" checks "A1", then "B2" (k = 4, comma at 6), then "C3" from k =
            ' 7. Spaces are kept, so in "A1, B2" the second item is " B2".
            i = InStr(bus_cod, ",")
            If Left(bus_cod, i - 1) = codigo Then
                Return True
            End If
            Dim k As Integer
            k = i + 1
            Do While InStr(k, bus_cod, ",") > 0
                i = InStr(k, bus_cod, ",")
                If Mid$(bus_cod, k, i - k) = codigo Then
                    Return True
                End If
                k = i + 1
            Loop
            If Mid$(bus_cod, k, Len(bus_cod)) = codigo Then
                Return True
            End If
        Else
            ' Without dots or commas the pattern must equal codigo exactly, so an empty pattern
            ' matches only an empty code.
            If codigo = bus_cod Then
                Return True
            End If
        End If


        Return False

    End Function

    ''' <summary>
    ''' Returns the number formed by the digits of Scode in order, ignoring every other character.
    ''' With no digits, CLng("") fails under On Error Resume Next, the assignment is skipped and the
    ''' result stays 0. Digits beyond the Long range fail the same way and also give 0.
    ''' </summary>
    Public Function Valor_Dev(ByVal Scode As String) As Double
        On Error Resume Next
        Dim i As Integer
        Dim Numer As String
        Numer = ""
        For i = 1 To Len(Scode)
            If IsNumeric(Mid$(Scode, i, 1)) Then
                Numer = Numer + Mid$(Scode, i, 1)
            End If
        Next
        If Numer = "" Then
            Numer = ""
        End If
        Valor_Dev = CLng(Numer)
    End Function

    ''' <summary>
    ''' Returns the characters of Scode that IsNumeric rejects, in their original order. For an
    ''' all-digit code the result is an empty string.
    ''' </summary>
    Public Function Valor_text(ByVal Scode As String) As String
        Dim i As Integer
        Dim Numer As String = ""
        For i = 1 To Len(Scode)
            If IsNumeric(Mid$(Scode, i, 1)) = False Then

                Numer = Numer + Mid$(Scode, i, 1)

            End If
        Next

        If Numer = "" Then
            Numer = Numer
        End If

        Return Numer
    End Function


    ''' <summary>
    ''' Returns Scode with every space removed, while other whitespace such as tabs is kept. resp
    ''' starts as Nothing, so an empty or all-space input gives Nothing rather than an empty string.
    ''' </summary>
    Private Function valor_space(ByVal Scode As String) As String

        Dim i As Integer
        Dim DATO As String
        Dim resp As String

        For i = 1 To Len(Scode)

            If Mid$(Scode, i, 1) <> " " Then

                DATO = Mid$(Scode, i, 1)
                resp = resp & DATO

            End If

        Next

        Return resp

    End Function


End Module
