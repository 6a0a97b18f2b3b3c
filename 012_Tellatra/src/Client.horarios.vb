' Prepares the schedule screen for one account partition from the values currently shown on
' frm_client. On load it resets the time pickers to midnight and clears three check boxes, then
' queries the horario table by account and partition number. If no row matches, it inserts a new
' row built from frm_client's fields and leaves the controls cleared; otherwise it hands the open
' recordset rst83 to leer_horario. The connection dbs and the recordset rst83 are shared state
' declared outside this class part, and any error closes rst83 if it is open and shows the
' message.
Imports ADODB

Partial Public Class frm_horarios
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each picker receives midnight parsed from "00:00:00" and formatted as a long time in the
    ''' current culture, so the Text setter gets a string in the format it parses back. The three
    ''' check boxes are unchecked. The load handler calls this before the query and again after
    ''' inserting a new row.
    ''' </summary>
    Private Sub LIMPIA_CONTROLES()
        DateTimePicker1.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker2.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker3.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker4.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker5.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker6.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker7.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker8.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker9.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker10.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker11.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker12.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker13.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker14.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker15.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker16.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker17.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker18.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker19.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker20.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker21.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker22.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker23.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker24.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker25.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker26.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker27.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker28.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)

        DateTimePicker29.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker30.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker31.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker32.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)

        DateTimePicker33.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker34.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker35.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker36.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker37.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker38.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker39.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker40.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker41.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker42.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker43.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker44.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)

        DateTimePicker45.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker46.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker47.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker48.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)


        DateTimePicker50.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker51.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker52.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker53.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker54.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker55.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
        DateTimePicker56.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)



        CheckBox1.Checked = False
        CheckBox2.Checked = False
        CheckBox3.Checked = False


    End Sub

    ''' <summary>
    ''' Builds an unnamed input parameter of type adVarWChar for a positional ? marker, so append
    ''' order must match marker order in the SQL. The size is the string length but never below 1:
    ''' "abc" gives size 3, and an empty string gives size 1 instead of 0.
    ''' </summary>
    Private Function CreaParametro(ByVal cmd As ADODB.Command, ByVal valor As String) As ADODB.Parameter
        Return cmd.CreateParameter("", DataTypeEnum.adVarWChar, ParameterDirectionEnum.adParamInput, Math.Max(1, Len(valor)), valor)
    End Function

    Private Sub frm_horarios_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' This call sits outside the Try, so an exception it raises is not handled by the Catch
        ' below.
        Call lengua.lgj_frm_horario()
        Try
            LIMPIA_CONTROLES()
            ' Label1 shows the same ComboBox3 value that serves as num_part in the query, and
            ' Label2 shows the TextBox4 value that the insert stores as particion.
            Me.Label1.Text = frm_client.ComboBox3.Text
            Me.Label2.Text = frm_client.TextBox4.Text
            Dim consulta As New ADODB.Command
            consulta.ActiveConnection = dbs
            consulta.CommandText = "select * from horario where cuenta_mst = ? and num_part = ?"
            ' First marker is cuenta_mst, taken from frm_client.Label1; second is num_part, taken
            ' from ComboBox3.
            consulta.Parameters.Append(CreaParametro(consulta, frm_client.Label1.Text))
            consulta.Parameters.Append(CreaParametro(consulta, frm_client.ComboBox3.Text))
            ' A dynamic cursor with optimistic locking gives an updatable recordset. In this
            ' method rst83 is closed only by the Catch block.
            rst83.Open(consulta, , CursorTypeEnum.adOpenDynamic, LockTypeEnum.adLockOptimistic)
            ' EOF right after opening means no row matched this account and partition number.
            If rst83.EOF Then
                Dim inserta As New ADODB.Command
                inserta.ActiveConnection = dbs
                ' Markers are filled in order: Label1 as cuenta_mst, TextBox4 as particion,
                ' ComboBox3 as num_part, TextBox1 as nom_cuenta. Other columns of the new row get
                ' whatever the table supplies.
                inserta.CommandText = "insert into horario (cuenta_mst,particion,num_part,nom_cuenta) VALUES (?,?,?,?)"
                inserta.Parameters.Append(CreaParametro(inserta, frm_client.Label1.Text))
                inserta.Parameters.Append(CreaParametro(inserta, frm_client.TextBox4.Text))
                inserta.Parameters.Append(CreaParametro(inserta, frm_client.ComboBox3.Text))
                inserta.Parameters.Append(CreaParametro(inserta, frm_client.TextBox1.Text))
                inserta.Execute()
                ' Leaves the form in its cleared state for the newly inserted row.
                LIMPIA_CONTROLES()
            Else
                ' A matching row exists, so the open recordset, positioned on its first record, is
                ' passed to leer_horario.
                Call leer_horario(rst83)
            End If
        Catch ex As Exception
            ' A State above 0 means the recordset is not closed (adStateClosed is 0). Closing it
            ' here lets a later load open rst83 again, because ADO raises an error when opening a
            ' recordset that is already open.
            If rst83.State > 0 Then
                rst83.Close()
            End If
            MsgBox(ex.Message)
            ' Resets the Visual Basic Err object as well, so no stale error number stays behind
            ' after the exception has been shown.
            Err.Clear()
        End Try
    End Sub

End Class
