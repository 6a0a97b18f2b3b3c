' Shows and records the product registration kept in the registro table, through ADODB recordsets
' shared with the rest of the program. On load, rst85 reads the first row and shows either the
' registered company or a not-registered notice, and Label2 shows the local disk serial passed
' through Valor_cod. The registration menu asks for a company and a serial, and writes both into
' the first row through rst18 only when the serial matches seriediscolocal exactly. rst85 stays
' open while the form is open and is closed when the form closes.
Imports ADODB
Public Class frm_reg

    Dim lengua As New lenguaje
    ''' <summary>
    ''' Each character becomes two. The first is its own code minus 3. The second is built from the
    ''' first digit of its 1-based position, because Asc(2) and Asc(3) work on "2" and "3" (50 and
    ''' 51). For "AB", 'A' (65) gives 62 '&gt;' and position "1" gives 47 '/'. Then 'B' (66) gives
    ''' 63 '?' and position "2" gives 48 '0', so the result is "&gt;/?0". Positions 10 to 19 reuse
    ''' the marker for "1". Empty input returns an empty string.
    ''' </summary>
    Public Function Valor_cod(ByVal rcode As String) As String


        Dim i As Integer
        Dim retemp As Object

        retemp = ""

        For i = 1 To Len(rcode) Step 1
            retemp = retemp & Chr(Asc(2) + (Asc(Mid(rcode, i, 1))) - 53) & Chr(Asc(3) + (Asc(i)) - 53)
        Next i

        If retemp = "" Then
            retemp = ""
        End If


        Return CStr(retemp)

    End Function

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Call Me.Close()
    End Sub

    Private Sub frm_reg_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
           rst85.Close()
    End Sub

    Private Sub frm_reg_Load(sender As Object, e As EventArgs) Handles Me.Load

        lengua.lgj_frm_registro()
        Try
            ' The cursor is dynamic with optimistic locking, and only the first row is read.
            rst85.Open("select * from registro", dbs, CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            If rst85.EOF = False Then
                rst85.MoveFirst()
                Label2.Text = Valor_cod(seriediscolocal)
                ' A null or empty serie counts as unregistered. A filled one disables the
                ' registration menu and shows the stored company.
                If IsDBNull(rst85("serie").Value) = False Then
                    If rst85("serie").Value.ToString <> "" Then
                        RegistroToolStripMenuItem.Enabled = False
                        Label4.Text = rst85("empresa").Value.ToString
                    Else
                        If idioma = "English" Then
                            Me.Label4.Text = "Not Registered...!!!"
                        Else
                            Me.Label4.Text = "No Registrado...!!!"
                        End If
                    End If
                Else
                    If idioma = "English" Then
                        Me.Label4.Text = "Not Registered...!!!"
                    Else
                        Me.Label4.Text = "No Registrado...!!!"
                    End If
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            ' A State above zero means the recordset is open, so it is closed only if Open had
            ' succeeded before the failure.
            If rst85.State > 0 Then
                rst85.Close()
            End If
            Err.Clear()
        End Try

    End Sub

    Private Sub RegistroToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles RegistroToolStripMenuItem.Click

        Try
            Dim empresa As String
            Dim serie As String
            Dim ingreso As String

            If idioma = "English" Then
                ingreso = MsgBox("Want to Enable Registration ???", MsgBoxStyle.YesNo, "Registro")
            Else
                ingreso = MsgBox("Desea Habilitar el registro???", MsgBoxStyle.YesNo, "Registro")
            End If
            
            ' MsgBox returns 6 for Yes. Any other answer leaves without changing anything.
            If ingreso = 6 Then

                If idioma = "English" Then
                    empresa = InputBox("Enter Company Name", "Name")
                Else
                    empresa = InputBox("Ingrese el Nombre de la Empresa", "Nombre")
                End If

                ' InputBox also returns an empty string on Cancel, so cancelling is handled the
                ' same way as a blank entry.
                If empresa = "" Then


                    If idioma = "English" Then
                        MsgBox("Company is Empty...!!!", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("Empresa está en Blanco...!!!", MsgBoxStyle.Exclamation)
                    End If
                    Exit Sub
                End If

                If idioma = "English" Then
                    serie = InputBox("Enter Series Provider", "Registro Serie")
                Else
                    serie = InputBox("Ingrese la Serie del Proveedor", "Registro Serie")
                End If

                If serie = "" Then

                    If idioma = "English" Then
                        MsgBox("Series is Empty...!!!", MsgBoxStyle.Exclamation)
                    Else
                        MsgBox("Serie está en Blanco...!!!", MsgBoxStyle.Exclamation)
                    End If

                    Exit Sub
                End If

                ' The entry is compared with the raw seriediscolocal, not with the Valor_cod form
                ' shown in Label2. On a match, rst18 is requeried so its first row is current
                ' before both fields are overwritten and saved with Update.
                If serie = seriediscolocal Then
                    Call rst18.Requery()
                    Call rst18.MoveFirst()
                    rst18.Fields("empresa").Value = empresa
                    rst18.Fields("serie").Value = serie
                    rst18.Update()
                    Me.Label4.Text = empresa

                Else
                    If idioma = "English" Then
                        MsgBox("The Entered Series is Incorrect...!!!", MsgBoxStyle.Exclamation, "Register")
                    Else
                        MsgBox("La Serie Ingresada es Incorrecta...!!!", MsgBoxStyle.Exclamation, "Registro")
                    End If
                End If

            Else
                Exit Sub
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try

    End Sub

End Class
