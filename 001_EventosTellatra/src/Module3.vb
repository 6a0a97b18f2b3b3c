Imports ADODB
Imports System.IO
Module Module3

    ''' <summary>
    ''' Shared by the whole module. database_rec replaces it with a newly opened connection, so it
    ''' must run before anything uses this connection.
    ''' </summary>
    Public dbs_receiber As New Connection
    Public rec_name As String
    Dim trama As String

    Sub database_rec()
        Dim data_rec As String
        dbs_receiber = New Connection
        ' The path is built from the APPDATA environment variable, so which file is opened depends
        ' on the account the service runs under.
        data_rec = Environ("appdata") & "\tellatra\receiber.dll"
        ' No error handling here: a missing file or a rejected password makes Open throw to the
        ' caller.
        dbs_receiber.Open("Provider = Microsoft.Jet.OLEDB.4.0; data source=" & data_rec & ";Jet OLEDB:Database Password=YOUR_DB_PASSWORD")
    End Sub

    ''' <summary>
    ''' Transposes a two-dimensional array so that vValue(r, c) becomes vVal(c, r). For example, an
    ''' input with bounds (2, 1) gives an output with bounds (1, 2), and vVal(1, 2) holds vValue(2,
    ''' 1).
    ''' </summary>
    Private Function GetData(ByVal vValue As Object) As Object
        Dim lngCntrDOWN As Long
        Dim lngCntrOVER As Long
        Dim LastCol As Long
        Dim LastRow As Long
        Dim vRetVal As Object
        LastCol = UBound(vValue, 2)
        LastRow = UBound(vValue, 1)
        Dim vVal As Object
        ReDim vVal(LastCol, LastRow)

        For lngCntrOVER = 0 To LastCol
            For lngCntrDOWN = 0 To LastRow
                vVal(lngCntrOVER, lngCntrDOWN) = vValue(lngCntrDOWN, lngCntrOVER)
            Next
        Next
        vRetVal = vVal
        GetData = vRetVal
    End Function
    ''' <summary>
    ''' Writes the recordset as a SpreadsheetML workbook with one sheet. The file is overwritten
    ''' rather than appended to. The header row holds the field names in bold grey style 1, and
    ''' every record follows as a row of cells in style 2, all typed as String.
    ''' </summary>
    Sub reporte_excel(ByVal rst3_ado As Recordset, ByVal file_nm As String)
        Dim lCntr As Integer
        Dim lngRecCnt As Integer
        Dim myFile As New StreamWriter(file_nm, False)

        Try
            myFile.WriteLine("<?xml version=""1.0""?>")
            myFile.WriteLine("<?mso-application progid=""Excel.Sheet""?>")
            myFile.WriteLine("<ss:Workbook xmlns:ss=""urn:schemas-microsoft-com:office:spreadsheet"">")
            myFile.WriteLine("  <ss:Styles>")
            myFile.WriteLine("    <ss:Style ss:ID=""1"">")
            myFile.WriteLine("      <ss:Font ss:Bold=""1""/>")
            myFile.WriteLine("      <ss:Alignment ss:Horizontal=""Center"" ss:Vertical=""Center"" ss:WrapText=""1""/>")
            myFile.WriteLine("      <ss:Interior ss:Color=""#C0C0C0"" ss:Pattern=""Solid""/>")
            myFile.WriteLine("    </ss:Style>")
            myFile.WriteLine("    <ss:Style ss:ID=""2"">")
            myFile.WriteLine("      <ss:Alignment ss:Vertical=""Center"" ss:WrapText=""1""/>")
            myFile.WriteLine("    </ss:Style>")
            myFile.WriteLine("  </ss:Styles>")
            myFile.WriteLine("<ss:Worksheet ss:Name=""Table1"">")
            myFile.WriteLine("  <ss:Table>")

            Dim numFields As Integer = rst3_ado.Fields.Count
            myFile.WriteLine("    <ss:Row>")
            ' ADO fields are zero-based, which is why the name is read at cnt - 1.
            For cnt As Integer = 1 To rst3_ado.Fields.Count()
                myFile.WriteLine(String.Format("      <ss:Cell ss:StyleID=""1""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", rst3_ado.Fields.Item(cnt - 1).Name))
            Next

            myFile.WriteLine("    </ss:Row>")

            lngRecCnt = rst3_ado.Fields.Count - 1

            ' The condition is false only when BOF and EOF are both true, meaning the recordset is
            ' empty. In that case the file gets just the header row.
            If Not rst3_ado.EOF Or Not rst3_ado.BOF Then rst3_ado.MoveFirst()
            Do While Not rst3_ado.EOF

                myFile.WriteLine("    <ss:Row>")

                For lCntr = 0 To lngRecCnt

                    Dim tes2 As String = ""

                    If Not IsDBNull(rst3_ado.Fields.Item(lCntr).Value) Then
                        ' Each value goes through valida_textbox_excel before it is written.
                        ' Database nulls become empty cells.
                        tes2 = Format(valida_textbox_excel(rst3_ado.Fields.Item(lCntr).Value.ToString), "")
                    Else
                        tes2 = ""
                    End If
                    ' Comparing a String to Nothing is also true for "", so this turns a Nothing
                    ' result into an empty cell.
                    If tes2 = Nothing Then
                        tes2 = ""
                    End If

                    myFile.WriteLine(String.Format("      <ss:Cell ss:StyleID=""2""><ss:Data ss:Type=""String"">{0}</ss:Data></ss:Cell>", tes2.ToString))

                Next
                myFile.WriteLine("    </ss:Row>")

                rst3_ado.MoveNext()
            Loop
            myFile.WriteLine("  </ss:Table>")
            myFile.WriteLine("</ss:Worksheet>")
            myFile.WriteLine("</ss:Workbook>")

            myFile.Close()
        Catch ex As Exception
            ' Exceptions are logged and passed on, so the caller can tell a complete
            ' export from one cut short.
            Err.Clear()
            errors_log(ex.Message, "Servidor - Module3 - reporte_excel")
            Throw
        Finally
            myFile.Close()
            myFile = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when some character that is neither a digit nor a space has exactly nine
    ''' characters after it. For example, "A123456789" gives True because 10 - 1 = 9, while "12A"
    ''' gives False.
    ''' </summary>
    Private Function Dev_val(ByVal Scode As String) As Boolean
        Dim cont As Integer
        Dim tot As Integer

        tot = Len(Scode)
        For cont = 1 To tot
            If IsNumeric(Mid(Scode, cont, 1)) = False AndAlso Mid(Scode, cont, 1) <> " " Then
                If Len(Scode) - cont = 9 Then
                    Return True
                End If
            End If
        Next cont
        Return False
    End Function

    ''' <summary>
    ''' Tests codigo against a pattern. The pattern is read, in this order of precedence, as a range
    ''' "X..Y", a comma list, a two-character prefix marked by "()", or else an exact value. Errors
    ''' are logged and give False.
    ''' </summary>
    Function bus_cod1(ByVal codigo As String, ByVal bus_cod As String) As Boolean
        Try
            Dim iglobal As Integer
            Dim istart As Integer
            Dim cad1 As String
            Dim cad2 As String
            Dim canti As Integer
            Dim var1 As String
            Dim var2 As String
            Dim cad1_Sia As String
            Dim cad2_Sia As String
            Dim var_cod1 As String
            Dim var_cod2 As String
            Dim im As Integer

            If InStr(bus_cod, "..") > 0 Then
                ' istart finds the first dot. For "BA10..BA20" that makes cad1 "BA10" and cad2
                ' "BA20".
                istart = InStr(bus_cod, ".")
                cad1 = Left(bus_cod, istart - 1)
                cad2 = Mid(bus_cod, istart + 2, Len(bus_cod))
                var1 = Valor_Dev(cad1)
                var2 = Valor_Dev(cad2)
                var_cod1 = Valor_text(cad1)
                var_cod2 = Valor_text(cad2)
                ' The code is split into its digits and its letters, so where they sit in it is
                ' ignored. "BA15" and "15BA" both give "15" and "BA", and leading zeros drop
                ' because Valor_Dev parses the digits as a number.
                cad1_Sia = Valor_Dev(codigo)
                cad2_Sia = Valor_text(codigo)
                ' Both bounds must carry the same letters as the code. In the example, the loop
                ' runs 10 to 20 and matches at "BA15". If var1 is greater than var2, nothing
                ' matches.
                If var_cod1 = var_cod2 And cad2_Sia = var_cod1 Then
                    For im = var1 To var2
                        If var_cod1 & im = cad2_Sia & cad1_Sia Then
                            Return True
                        End If
                    Next
                End If

            ElseIf InStr(bus_cod, ",") > 0 Then
                iglobal = InStr(bus_cod, ",")
                ' List items are compared exactly, spaces included. The loop checks each middle
                ' item, and the text after the last comma is checked afterwards.
                If Left(bus_cod, iglobal - 1) = codigo Then
                    Return True
                Else
                    canti = iglobal + 1
                    While InStr(canti, bus_cod, ",") > 0
                        iglobal = InStr(canti, bus_cod, ",")
                        If Mid(bus_cod, canti, iglobal - canti) = codigo Then
                            Return True
                        End If
                        canti = iglobal + 1
                    End While
                    If Mid(bus_cod, canti, Len(bus_cod)) = codigo Then
                        Return True
                    End If

                End If
            ElseIf InStr(bus_cod, "()") > 0 Then
                ' The pattern's first two characters are compared with the letters among the
                ' code's first three characters. So "BA()" matches "BA1234" and also "1BA9".
                If Mid(bus_cod, 1, 2) = Valor_text_SIA(Mid(codigo, 1, 3)) Then
                    Return True
                End If
            Else
                If codigo = bus_cod Then
                    Return True
                End If
            End If

            Return False

        Catch ex As Exception
            Err.Clear()
            bus_cod1 = False
            errors_log(ex.Message, "Servidor - Module3 - Bus_cod1")
        End Try
    End Function

    ''' <summary>
    ''' Concatenates every digit of Scode and returns it as a whole number, so "BA015" gives 15.
    ''' With On Error Resume Next, a string without digits, or one too long for Long, makes the
    ''' Return fail, and the function ends with its default value of 0.
    ''' </summary>
    Function Valor_Dev(ByVal Scode As String) As Double
        On Error Resume Next
        Dim cont As Integer
        Dim valor As String

        valor = ""
        For cont = 1 To Len(Scode)
            If IsNumeric(Mid(Scode, cont, 1)) = True Then
                valor = valor & Mid(Scode, cont, 1)
            End If
        Next cont
        If valor = "" Then
            valor = ""
        End If

        Return CLng(valor)

    End Function

    ''' <summary>
    ''' Keeps only the characters Char.IsLetter accepts, in their order, so "BA-15" gives "BA".
    ''' </summary>
    Function Valor_text(ByVal Scode As String) As String

        Dim cont As Integer
        Dim valor_t As String

        valor_t = ""

        For cont = 1 To Len(Scode)
            If Char.IsLetter(CChar(Mid(Scode, cont, 1))) = True Then
                valor_t = valor_t & Mid(Scode, cont, 1)
            End If
        Next cont

        Return valor_t
    End Function

    ''' <summary>
    ''' Same letter filter as Valor_text. bus_cod1 applies it to the first three characters of a
    ''' code for prefix patterns.
    ''' </summary>
    Function Valor_text_SIA(ByVal Scode As String) As String
        Dim cont As Integer
        Dim valor_t As String = ""


        For cont = 1 To Len(Scode)
            If Char.IsLetter(CChar(Mid(Scode, cont, 1))) = True Then
                valor_t = valor_t & Mid(Scode, cont, 1)
            End If
        Next cont

        Return valor_t
    End Function
    ''' <summary>
    ''' Removes only space characters; tabs and other whitespace are kept. If no non-space character
    ''' is found, valor_f is never assigned and Nothing is returned.
    ''' </summary>
    Private Function valor_space(ByVal Scode As String) As String
        Dim cont As Integer
        Dim valor_t, valor_f As String


        For cont = 1 To Len(Scode)
            If Mid(Scode, cont, 1) <> " " Then
                valor_t = Mid(Scode, cont, 1)
                valor_f = valor_f & valor_t
            End If
        Next cont

        Return valor_f

    End Function
End Module
