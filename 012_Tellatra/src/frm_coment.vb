Imports System.IO.Directory

Public Class frm_coment

    Dim lengua As New lenguaje

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' Appends a new line to the event's notes stamped with the local time, e.g. "14:05:09 -
        ' text". Trim removes only spaces, not line breaks.
        frm_events.TextBox1.Text = Trim(frm_events.TextBox1.Text & vbNewLine & Format(Now().ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - " & TextBox1.Text)
        TextBox1.Focus()
        Me.Close()
    End Sub

    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        TextBox1.Focus()
        Me.Close()
    End Sub

    Private Sub frm_coment_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' With KeyPreview on, F12 reaches the form even while TextBox1 has focus, and follows the
        ' same path as the accept button.
        If e.KeyCode = Keys.F12 Then Button1_Click(sender, e)
    End Sub

    'SUB PROVISIONAL DONDE NO VALE EL 'ANSI
    Private Sub TextBox1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextBox1.KeyDown
        Dim tecla As New Object
        Dim ANSI As String
        Dim objWord As Object
        Try
            If e.KeyCode = Keys.F7 Then
                Dim texto As String
                'Cuando TextBox1tiene el Foco

                objWord = CreateObject("Word.Application")
                objWord.WordBasic.FileNew()
                objWord.WordBasic.Insert(TextBox1.Text)

                objWord.WordBasic.ToolsSpelling()

                'Seleccionamos Todo el Contenido del Cuadro de Texto con Word
                objWord.WordBasic.EditSelectAll()

                'Pasamos el Texto Seleccionado a la Variable de Documento
                objWord.WordBasic.SetDocumentVar("MyVar", objWord.WordBasic.Selection)

                'Ocultamos Primero El Documento Word Antes de Cerrarlo y Destruir el Objeto.
                objWord.Visible = False

                'Guardamos El Contenido Sin Formato de la Variable de Documento a Variable String
                texto = objWord.WordBasic.GetDocumentVar("MyVar")
                'Pasamos la Variable String a nuestro cuadro de texto
                TextBox1.Text = Microsoft.VisualBasic.Left(texto, Len(texto) - 1)


                'Salimos sin Guardar el Documento Word y Cerramos la Aplicación de Word
                objWord.Documents.Close(0)
                objWord.Quit()

                'Destruimos el Objeto de Var Word cargado en la Memoria
                objWord = Nothing
                TextBox1.Focus()

            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    Private Sub TextBox1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles TextBox1.KeyPress
        If Char.IsLetterOrDigit(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsControl(e.KeyChar) Then
            ' Control characters such as Backspace must pass, or the text could not be edited.
            e.Handled = False
        ElseIf Char.IsSeparator(e.KeyChar) Then
            e.Handled = False
        ElseIf Char.IsPunctuation(e.KeyChar) Then
            If e.Handled = Not (e.KeyChar = "'") Then
                e.Handled = True
            ElseIf e.Handled = Not (e.KeyChar = """") Then
                e.Handled = True
            Else
                e.Handled = False
            End If
        Else
            ' Symbols such as + or $, which are neither letters nor punctuation, are dropped.
            e.Handled = True
        End If
    End Sub

    Private Sub frm_coment_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call lengua.lgj_frm_coment()
        actualiza_lv1()
        TextBox1.Text = ""
        TextBox1.Focus()
    End Sub

    Private Sub actualiza_lv1()
        Dim RS As New ADODB.Recordset
        ListView1.Items.Clear()
        RS.Open("select * from comentarios where estacion = '0'", dbs)
        Do Until RS.EOF
            ' And does not short-circuit, so both tests always run; a DBNull value's ToString
            ' gives an empty string, so null rows are skipped without error.
            If Not IsDBNull(RS.Fields.Item("comentario1").Value) And Not (RS.Fields.Item("comentario1").Value).ToString = "" Then
                ' The ListView sorts ascending, so the recordset order is not kept.
                ListView1.Items.Add((RS.Fields.Item("comentario1").Value).ToString)
            End If
            RS.MoveNext()
        Loop
        RS.Close()
        RS = Nothing
    End Sub

    Private Sub TextBox1_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextBox1.TextChanged
        TextBox1.Text = valida_textbox(TextBox1.Text)
    End Sub

    Private Sub ListView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView1.DoubleClick
        If ListView1.Items.Count > 0 Then
            ' MaxLength limits only typed input, so a stock comment copied here is not cut to 255
            ' characters.
            TextBox1.Text = ListView1.FocusedItem.Text
            TextBox1.Focus()
        End If
    End Sub
End Class
