Imports ADODB
Imports System.IO

Module Module3
    Public rec_name As String


    ''' <summary>
    ''' Shared connection to the receiver database. It is replaced and opened by database_rec, so
    ''' callers must run that method before they use it.
    ''' </summary>
    Public dbs_receiber As New ADODB.Connection

    Private trama As String

    Public Sub database_rec()
        ' A fresh connection object is created on every call, so calling this again drops the
        ' reference to the previous connection instead of reusing it.
        dbs_receiber = New ADODB.Connection
        Dim o3 As String = Environ("appdata") & "\tellatra\receiber.dll"
        dbs_receiber.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & o3 & ";Jet OLEDB:Database Password=<DB_PASSWORD>")
    End Sub

    'FUNCION PARA CARGAR UN RECORDSET EN UN VECTOR
    Private Function GetData(ByVal vValue As Object)
        ' Transposes a 2-D array: an input with upper bounds (rows, cols) comes back with upper
        ' bounds (cols, rows). For example, input bounds (2,1) give output bounds (1,2), with
        ' vReturn(1,2) taken from vValue(2,1).
        Dim lCols As Long
        Dim lRows As Long
        Dim iRow As Long
        Dim iCol As Long
        Dim vReturn As Object
        lCols = UBound(vValue, 2)
        lRows = UBound(vValue, 1)
        ReDim vReturn(lCols, lRows)
        For iCol = 0 To lCols
            For iRow = 0 To lRows
                vReturn(iCol, iRow) = vValue(iRow, iCol)
            Next iRow
        Next iCol
        GetData = vReturn
    End Function


    ''Reporte Excel .xls
    Public Sub reporte_excel(ByVal rst3_ado As Recordset, ByVal file_nm As String)
        ' Writes an Excel 2003 XML spreadsheet. Passing False to the writer overwrites any
        ' existing file at file_nm.
        Dim xcel_file As New StreamWriter(file_nm, False)

        Try
            xcel_file.WriteLine("<?xml version=""1.0""?>")
            xcel_file.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
            xcel_file.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
            xcel_file.WriteLine("  <ss:Styles>")
            ' Style 1 is the bold, grey, centred header style. Style 2, defined just below, is
            ' used for every data cell.
            xcel_file.WriteLine("    <ss:Style ss:ID=""1"">")
            xcel_file.WriteLine("      <ss:Font ss:Bold=""1""/>")
            xcel_file.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
            xcel_file.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
            xcel_file.WriteLine("    </ss:Style>")
            xcel_file.WriteLine("    <ss:Style ss:ID=""2"">")
            xcel_file.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
            xcel_file.WriteLine("    </ss:Style>")
            xcel_file.WriteLine("  </ss:Styles>")

            xcel_file.WriteLine("<ss:Worksheet ss:Name=""Table1"">")
            xcel_file.WriteLine("  <ss:Table>")

            Dim columnas As Integer = rst3_ado.Fields.Count
            Dim intCols, intRows As Integer
            xcel_file.WriteLine("    <ss:Row>")
            ' The header row holds one cell per recordset field, using the field's name.
            For intCols = 1 To rst3_ado.Fields.Count
                xcel_file.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado.Fields(intCols - 1).Name))
            Next intCols
            xcel_file.WriteLine("    </ss:Row>")

            intRows = rst3_ado.Fields.Count - 1
            ' MoveFirst is called only when the recordset has rows, because calling it on an empty
            ' recordset would fail. With no rows, the file gets only the header row.
            If rst3_ado.EOF = False Or rst3_ado.BOF = False Then
                rst3_ado.MoveFirst()
            End If
            Do While rst3_ado.EOF = False
                xcel_file.WriteLine("    <ss:Row>")
                For intCols = 0 To intRows
                    Dim valor_campo As String = ""
                    ' Every cell is written with type String. DBNull values become empty cells,
                    ' and the other values are converted with valida_textbox_excel before they are
                    ' written.
                    If IsDBNull(rst3_ado.Fields(intCols).Value) = False Then
                        valor_campo = Format(valida_textbox_excel(rst3_ado.Fields(intCols).Value.ToString), "")
                    Else
                        valor_campo = ""
                    End If
                    If valor_campo = Nothing Then
                        valor_campo = ""
                    End If
                    xcel_file.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", valor_campo.ToString))
                Next
                xcel_file.WriteLine("    </ss:Row>")
                rst3_ado.MoveNext()
            Loop
            xcel_file.WriteLine("  </ss:Table>")
            xcel_file.WriteLine("</ss:Worksheet>")
            xcel_file.WriteLine("</ss:Workbook>")

            xcel_file.Close()
        Catch ex As Exception
            ' The error is logged and then rethrown, so the caller still sees the failure. The
            ' Finally block closes the writer in both cases.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module3 - reporte_excel")
            Throw
        Finally
            xcel_file.Close()
            xcel_file = Nothing
        End Try
    End Sub

    Private Function Dev_val(ByVal Scode As String) As Boolean
        Dim km As Integer
        For km = 1 To Len(Scode)
            ' The result is True only for a character that is neither a digit nor a space and has
            ' exactly 9 characters after it. For example, "A123456789" has length 10, and at km=1
            ' the check gives 10-1=9 with "A" not numeric, so the result is True.
            If IsNumeric(Mid(Scode, km, 1)) = False AndAlso Mid(Scode, km, 1) <> " " AndAlso (Len(Scode) - km) = 9 Then
                Dev_val = True
                Exit Function
            End If
        Next
        Dev_val = False
    End Function

    Public Function bus_cod1(ByVal codigo As String, ByVal bus_cod As String) As Boolean
        Try
            Dim j, k As Integer
            ' A range pattern such as "AB10..AB12" splits at the first dot into start and end. The
            ' letters of both bounds and of codigo must be the same. The code then matches if its
            ' digit value falls within the range. For example, "AB11" gives "AB" & 11 = "AB11", so
            ' the result is True. "AB011" also matches, because leading zeros are lost in
            ' Valor_Dev.
            If InStr(bus_cod, "..") > 0 Then
                j = InStr(bus_cod, ".")
                Dim nro_ini_x As String = Left(bus_cod, j - 1)
                Dim nro_fin_x As String = Mid(bus_cod, j + 2, Len(bus_cod))
                Dim nro_ini_y As String = Valor_Dev(nro_ini_x)
                Dim nro_fin_y As String = Valor_Dev(nro_fin_x)
                Dim txt_ini_x As String = Valor_text(nro_ini_x)
                Dim txt_fin_x As String = Valor_text(nro_fin_x)
                Dim valor_dev_codigo As String = Valor_Dev(codigo)
                Dim valor_text_codigo As String = Valor_text(codigo)
                If (txt_ini_x = txt_fin_x) And (valor_text_codigo = txt_ini_x) Then
                    Dim n As Integer
                    For n = nro_ini_y To nro_fin_y
                        If txt_ini_x & n = valor_text_codigo & valor_dev_codigo Then
                            bus_cod1 = True
                            Exit Function
                        End If
                    Next
                End If
            ElseIf InStr(bus_cod, ",") > 0 Then
                ' In a comma list, each item is compared exactly with codigo, with no trimming. So
                ' in "A1, B2" the item " B2" does not match "B2".
                j = InStr(bus_cod, ",")
                If Left(bus_cod, j - 1) = codigo Then
                    bus_cod1 = True
                    Exit Function
                End If
                k = j + 1
                While InStr(k, bus_cod, ",") > 0
                    j = InStr(k, bus_cod, ",")
                    If Mid(bus_cod, k, j - k) = codigo Then
                        bus_cod1 = True
                        Exit Function
                    End If
                    k = j + 1
                End While
                ' This checks the text after the last comma.
                If Mid(bus_cod, k, Len(bus_cod)) = codigo Then
                    bus_cod1 = True
                    Exit Function
                End If
            ElseIf InStr(bus_cod, "()") > 0 Then
                ' With "()", the first two characters of the pattern are compared with the letters
                ' found in the first three characters of codigo. For example, "AB()" matches
                ' "AB7".
                If Mid(bus_cod, 1, 2) = Valor_text_SIA(Mid(codigo, 1, 3)) Then
                    bus_cod1 = True
                    Exit Function
                End If
            Else
                ' A pattern with no special marker must equal codigo exactly.
                If codigo = bus_cod Then
                    bus_cod1 = True
                    Exit Function
                End If
            End If
            bus_cod1 = False
        Catch ex As Exception
            Err.Clear()
            ' Any exception is logged and counts as no match.
            bus_cod1 = False
            errors_log(ex.Message, "Servidor - Module3 - Bus_cod1")
        End Try
    End Function

    Public Function Valor_Dev(ByVal Scode As String) As Double
        ' The digits are joined in order and converted, so "AB-12C3" gives 123. If there are no
        ' digits, or the digit string is too long for a Long, CLng fails, the assignment is
        ' skipped, and the function returns 0.
        On Error Resume Next
        Dim km As Integer
        Dim A As String = ""
        For km = 1 To Len(Scode)
            If IsNumeric(Mid(Scode, km, 1)) = True Then
                A = A + Mid(Scode, km, 1)
            End If
        Next
        If A = "" Then A = ""
        Valor_Dev = CLng(A)
    End Function

    Public Function Valor_text(ByVal Scode As String) As String
        Dim km As Integer
        Dim A As String = ""
        For km = 1 To Len(Scode)
            ' Only letters are kept, in order, so "AB-12C3" gives "ABC". An empty input gives "".
            If Char.IsLetter(Mid(Scode, km, 1)) = True Then
                A = A + Mid(Scode, km, 1)
            End If
        Next
        Valor_text = A
    End Function

    Public Function Valor_text_SIA(ByVal Scode As String) As String
        Dim km As Integer
        Dim A As String = ""
        For km = 1 To Len(Scode)
            ' Uses the same letter-only filter as Valor_text. bus_cod1 passes it only the first
            ' three characters of a code.
            If Char.IsLetter(Mid(Scode, km, 1)) = True Then
                A = A + Mid(Scode, km, 1)
            End If
        Next
        Valor_text_SIA = A
    End Function

    Private Function valor_space(ByVal Scode As String) As String
        Dim km As Integer, G As String, fin_a As String
        For km = 1 To Len(Scode)
            ' Every space is removed. For empty or all-space input, fin_a is never assigned, so
            ' the function returns Nothing rather than "".
            If Mid(Scode, km, 1) <> " " Then
                G = Mid(Scode, km, 1)
                fin_a = fin_a + G
            End If
        Next
        valor_space = fin_a
    End Function

End Module
