''' <summary>
''' The bitácora (bit_Tellatra.historia, where Frmmon.bitc_dat_e logs each attended alarm and frm_rep_bit reports
''' from): browse its entries and add, change or delete a novelty by hand. A new entry takes the monitor's date,
''' time, station and operator.
''' </summary>
Public Class frm_Bitacora
    Dim lengua As New lenguaje
    Dim cnn_bit As New ADODB.Connection
    Dim rst_bit As New ADODB.Recordset
    Dim nuevo As Boolean = False
    ReadOnly columnas() As String = {"cuenta_mst", "nombre", "particion", "num_part", "tipo", "descripcion", "comentario"}

    Private Sub frm_Bitacora_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        lengua.lgj_frm_bitacora()
        Try
            cnn_bit = New ADODB.Connection
            If carga_db(cnn_bit, "bit_Tellatra") Then
                cnn_bit.Execute("CREATE TABLE if not exists historia (fecha  VARCHAR(255) NULL,hora  TIME  NULL,nombre  VARCHAR(255)  NULL,particion  VARCHAR(255)  NULL,tipo  VARCHAR(255)  NULL,codigo  VARCHAR(255)  NULL,descripcion  VARCHAR(1000)  NULL,comentario  VARCHAR(1000)  NULL,num_part  VARCHAR(255)  NULL,cuenta_mst  VARCHAR(255)  NULL,prioridad  VARCHAR(255)  NULL,estacion  VARCHAR(15)  NULL,opr  VARCHAR(255)  NULL, id serial)")
                rst_bit = New ADODB.Recordset
                rst_bit.Open("select * from historia order by id", cnn_bit, ADODB.CursorTypeEnum.adOpenDynamic, ADODB.LockTypeEnum.adLockOptimistic)
                If Not rst_bit.EOF Then rst_bit.MoveLast()
            End If
            muestra()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ' Shows the current entry (or empty boxes) and leaves the boxes read-only until New or Modify.
    Private Sub muestra()
        nuevo = False
        For i As Integer = 0 To 6
            Dim caja As TextBox = Me.Controls("TextBox" & (i + 1))
            caja.Text = If(rst_bit.State = ADODB.ObjectStateEnum.adStateClosed OrElse rst_bit.EOF OrElse rst_bit.BOF, "", rst_bit.Fields(columnas(i)).Value.ToString)
            caja.ReadOnly = True
        Next
    End Sub

    Private Sub edita(limpia As Boolean)
        For i As Integer = 1 To 7
            If limpia Then Me.Controls("TextBox" & i).Text = ""
            CType(Me.Controls("TextBox" & i), TextBox).ReadOnly = False
        Next
        TextBox1.Focus()
    End Sub

    ' New
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        edita(True)
        nuevo = True
    End Sub

    ' Save: a new entry, or the changes to the one shown.
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            If TextBox1.ReadOnly Then Exit Sub
            If TextBox7.Text = "" Then
                MsgBox(If(idioma = "English", "Enter the News", "Ingrese la Novedad"), MsgBoxStyle.Exclamation)
                Exit Sub
            End If
            If nuevo Then
                rst_bit.AddNew()
                rst_bit.Fields("fecha").Value = Format(Now, "yyyy-MM-dd")
                rst_bit.Fields("hora").Value = Format(Now, "HH:mm:ss")
                rst_bit.Fields("estacion").Value = "0"
                rst_bit.Fields("opr").Value = Frmmon.Label3.Text
            ElseIf rst_bit.EOF Or rst_bit.BOF Then
                Exit Sub
            End If
            For i As Integer = 0 To 6
                rst_bit.Fields(columnas(i)).Value = Me.Controls("TextBox" & (i + 1)).Text
            Next
            rst_bit.Update()
            If nuevo Then
                rst_bit.Requery()
                rst_bit.MoveLast()
            End If
            muestra()
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ' Modify
    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        If rst_bit.State = ADODB.ObjectStateEnum.adStateClosed OrElse rst_bit.EOF OrElse rst_bit.BOF Then Exit Sub
        edita(False)
        nuevo = False
    End Sub

    ' Delete the entry shown.
    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Try
            If rst_bit.State = ADODB.ObjectStateEnum.adStateClosed OrElse rst_bit.EOF OrElse rst_bit.BOF Then Exit Sub
            If MsgBox(If(idioma = "English", "Want to Delete the Record?", "Desea Eliminar el Registro?"), vbYesNo, If(idioma = "English", "Remove", "Eliminar")) = vbYes Then
                rst_bit.Delete(ADODB.AffectEnum.adAffectCurrent)
                rst_bit.Requery()
                If Not rst_bit.EOF Then rst_bit.MoveLast()
                muestra()
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
            Err.Clear()
        End Try
    End Sub

    ' Cancel
    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        muestra()
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        If rst_bit.State > 0 AndAlso Not (rst_bit.EOF And rst_bit.BOF) Then rst_bit.MoveFirst()
        muestra()
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        If rst_bit.State > 0 AndAlso Not rst_bit.BOF Then
            rst_bit.MovePrevious()
            If rst_bit.BOF Then rst_bit.MoveFirst()
        End If
        muestra()
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        If rst_bit.State > 0 AndAlso Not rst_bit.EOF Then
            rst_bit.MoveNext()
            If rst_bit.EOF Then rst_bit.MoveLast()
        End If
        muestra()
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        If rst_bit.State > 0 AndAlso Not (rst_bit.EOF And rst_bit.BOF) Then rst_bit.MoveLast()
        muestra()
    End Sub

    Private Sub SalirToolStripMenuItem_Click(sender As Object, e As EventArgs) Handles SalirToolStripMenuItem.Click
        Me.Close()
    End Sub

    Private Sub frm_Bitacora_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If rst_bit.State > 0 Then rst_bit.Close()
        If cnn_bit.State > 0 Then cnn_bit.Close()
    End Sub
End Class
