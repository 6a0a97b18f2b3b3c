' Loads one recordset row of weekly times and flags into the schedule form through leer_horario.
' The method reads 56 time fields into 56 DateTimePicker controls and three flag fields into
' CheckBox1 to CheckBox3. Every time field takes the same path. NULL or an empty string becomes
' midnight. Any other value is converted to a date, reduced to its long-time text, and assigned to
' the picker's Text, which parses that text again. Fields are read in a fixed order and each
' control changes as soon as its field is read. The caller must position the recordset on a row
' first, and any error is rethrown to it.
Partial Public Class frm_horarios
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies the current row of rst83 into the form. rst83 has to be positioned on a row and
    ''' contain every column named below. Fields are read top to bottom, and each control is updated
    ''' as soon as its field is read, so the order matters when a later field fails. Pickers 1 to 7
    ''' take lun_ap1 to dom_ap1, 8 to 14 take the _ci1 fields, 15 to 28 repeat that for the _ap2 and
    ''' _ci2 fields, and 29 to 42 take the ret_ing/ret_sal pairs.
    ''' </summary>
    Private Sub leer_horario(rst83 As ADODB.Recordset)
        ' The Try covers every step, so the lookup of a column by name, the date conversions and
        ' the assignments to the controls all report failure through the single Catch at the end.
        Try

            ' NULL and an empty string both show as midnight. Only an exact empty string counts as
            ' empty. A value of spaces, or any text that is not a date or time, goes on to the
            ' parse and ends the load.
            If IsDBNull(rst83.Fields("lun_ap1").Value) Then
                ' DateTime.Parse here and CDate in the blocks below both read the text with the
                ' current culture, so "00:00:00" gives midnight either way.
                Me.DateTimePicker1.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
            Else
                ' This branch is reached only for a non-null value. ToString turns both a Date
                ' column and a text column into text, so a Date value goes to culture text first
                ' and is then parsed back.
                If rst83.Fields("lun_ap1").Value.ToString = "" Then
                    Me.DateTimePicker1.Text = FormatDateTime(DateTime.Parse("00:00:00"), DateFormat.LongTime)
                Else
                    ' Only the time of day is kept. FormatDateTime with LongTime drops any date
                    ' part, so a stored 2000-01-01 08:30 becomes 8:30:00 in the current culture's
                    ' long time pattern. Assigning Text then makes the picker parse that string
                    ' back.
                    Me.DateTimePicker1.Text = FormatDateTime(DateTime.Parse(rst83.Fields("lun_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' From here on CDate does the conversion instead of DateTime.Parse. Whatever date part
            ' it fills in is dropped by FormatDateTime, so the time shown matches what the first
            ' block would give.
            If IsDBNull(rst83.Fields("mar_ap1").Value) Then
                ' Midnight is a real time in the picker, not a blank, so a day that is empty in
                ' the row looks the same on screen as one stored as 00:00:00.
                Me.DateTimePicker2.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mar_ap1").Value.ToString = "" Then
                    Me.DateTimePicker2.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    ' Text that CDate cannot read throws InvalidCastException, while the
                    ' DateTime.Parse call in the lun_ap1 block throws FormatException. Both reach
                    ' the same Catch, so the exception type a caller sees depends on which field
                    ' failed.
                    Me.DateTimePicker2.Text = FormatDateTime(CDate(rst83.Fields("mar_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' If mie_ap1 is not a column of the recordset, the lookup on this line throws before
            ' DateTimePicker3 changes. Pickers 1 and 2 then show the new row, and 3 onward keep
            ' the old one.
            If IsDBNull(rst83.Fields("mie_ap1").Value) Then
                Me.DateTimePicker3.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                ' The same column is looked up by name here and again in the Else branch, so each
                ' day costs up to three lookups. All three must name the same field, or a block
                ' could test one column and show another.
                If rst83.Fields("mie_ap1").Value.ToString = "" Then
                    Me.DateTimePicker3.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    ' Seconds survive but any fraction does not, because the long-time text
                    ' carries whole seconds only. A stored 13:20:05.750 shows as 13:20:05 in a
                    ' 24-hour culture.
                    Me.DateTimePicker3.Text = FormatDateTime(CDate(rst83.Fields("mie_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' jue is the fourth day, so it fills picker 4, and its _ci1 partner fills 4 + 7 = 11.
            If IsDBNull(rst83.Fields("jue_ap1").Value) Then
                Me.DateTimePicker4.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("jue_ap1").Value.ToString = "" Then
                    Me.DateTimePicker4.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    ' After this assignment the picker's Value holds the time on whatever date the
                    ' picker's own parse supplies, not the stored date. Code that reads Value
                    ' later should use only its time of day.
                    Me.DateTimePicker4.Text = FormatDateTime(CDate(rst83.Fields("jue_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' The picker checks the parsed value against its allowed date range. A value outside
            ' that range makes this assignment throw, and the Catch passes the error on like any
            ' other failure.
            If IsDBNull(rst83.Fields("vie_ap1").Value) Then
                Me.DateTimePicker5.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("vie_ap1").Value.ToString = "" Then
                    Me.DateTimePicker5.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker5.Text = FormatDateTime(CDate(rst83.Fields("vie_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("sab_ap1").Value) Then
                Me.DateTimePicker6.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("sab_ap1").Value.ToString = "" Then
                    Me.DateTimePicker6.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker6.Text = FormatDateTime(CDate(rst83.Fields("sab_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' dom_ap1 fills DateTimePicker7, the last of the first seven. The next block starts
            ' again at lun, with picker 8.
            If IsDBNull(rst83.Fields("dom_ap1").Value) Then
                Me.DateTimePicker7.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("dom_ap1").Value.ToString = "" Then
                    Me.DateTimePicker7.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker7.Text = FormatDateTime(CDate(rst83.Fields("dom_ap1").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' The _ci1 fields use the same lun-to-dom order as the _ap1 fields, so picker n + 7
            ' holds the _ci1 field for the same day as picker n. For example, mar_ap1 is in 2 and
            ' mar_ci1 is in 9.
            If IsDBNull(rst83.Fields("lun_ci1").Value) Then
                ' lun_ci1 takes picker 8 because the first seven pickers hold the seven _ap1 days.
                Me.DateTimePicker8.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("lun_ci1").Value.ToString = "" Then
                    ' An empty string and NULL both give the same midnight, so the picker cannot
                    ' show which of the two the row held.
                    Me.DateTimePicker8.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker8.Text = FormatDateTime(CDate(rst83.Fields("lun_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' If mar_ci1 cannot be read, pickers 1 to 8 already show this row. Pickers 9 to 56 and
            ' all three check boxes keep the previous record.
            If IsDBNull(rst83.Fields("mar_ci1").Value) Then
                Me.DateTimePicker9.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mar_ci1").Value.ToString = "" Then
                    Me.DateTimePicker9.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker9.Text = FormatDateTime(CDate(rst83.Fields("mar_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("mie_ci1").Value) Then
                Me.DateTimePicker10.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mie_ci1").Value.ToString = "" Then
                    Me.DateTimePicker10.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker10.Text = FormatDateTime(CDate(rst83.Fields("mie_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' jue_ci1 goes to 4 + 7 = 11, one week-slot after jue_ap1 in picker 4.
            If IsDBNull(rst83.Fields("jue_ci1").Value) Then
                Me.DateTimePicker11.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("jue_ci1").Value.ToString = "" Then
                    Me.DateTimePicker11.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker11.Text = FormatDateTime(CDate(rst83.Fields("jue_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("vie_ci1").Value) Then
                Me.DateTimePicker12.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("vie_ci1").Value.ToString = "" Then
                    Me.DateTimePicker12.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker12.Text = FormatDateTime(CDate(rst83.Fields("vie_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("sab_ci1").Value) Then
                Me.DateTimePicker13.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("sab_ci1").Value.ToString = "" Then
                    Me.DateTimePicker13.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker13.Text = FormatDateTime(CDate(rst83.Fields("sab_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' dom_ci1 fills 7 + 7 = 14, which closes the first 14-picker set.
            If IsDBNull(rst83.Fields("dom_ci1").Value) Then
                Me.DateTimePicker14.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("dom_ci1").Value.ToString = "" Then
                    Me.DateTimePicker14.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker14.Text = FormatDateTime(CDate(rst83.Fields("dom_ci1").Value.ToString()), DateFormat.LongTime)
                End If
            End If


            ' The second set copies the layout of the first, shifted by 14 pickers. lun_ap2 is in
            ' 15 and lun_ci2 in 22, against 1 and 8 for the first set.
            If IsDBNull(rst83.Fields("lun_ap2").Value) Then
                Me.DateTimePicker15.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("lun_ap2").Value.ToString = "" Then
                    Me.DateTimePicker15.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker15.Text = FormatDateTime(CDate(rst83.Fields("lun_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' mar_ap2 goes to 2 + 14 = 16, while its first-set partner mar_ap1 sits in
            ' DateTimePicker2.
            If IsDBNull(rst83.Fields("mar_ap2").Value) Then
                Me.DateTimePicker16.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mar_ap2").Value.ToString = "" Then
                    Me.DateTimePicker16.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker16.Text = FormatDateTime(CDate(rst83.Fields("mar_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("mie_ap2").Value) Then
                Me.DateTimePicker17.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mie_ap2").Value.ToString = "" Then
                    Me.DateTimePicker17.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker17.Text = FormatDateTime(CDate(rst83.Fields("mie_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("jue_ap2").Value) Then
                Me.DateTimePicker18.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("jue_ap2").Value.ToString = "" Then
                    Me.DateTimePicker18.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker18.Text = FormatDateTime(CDate(rst83.Fields("jue_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' vie is the fifth day, so vie_ap2 fills 5 + 14 = 19.
            If IsDBNull(rst83.Fields("vie_ap2").Value) Then
                Me.DateTimePicker19.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("vie_ap2").Value.ToString = "" Then
                    Me.DateTimePicker19.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker19.Text = FormatDateTime(CDate(rst83.Fields("vie_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("sab_ap2").Value) Then
                Me.DateTimePicker20.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("sab_ap2").Value.ToString = "" Then
                    Me.DateTimePicker20.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker20.Text = FormatDateTime(CDate(rst83.Fields("sab_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' dom_ap2 fills 7 + 14 = 21, the last of the _ap2 pickers.
            If IsDBNull(rst83.Fields("dom_ap2").Value) Then
                Me.DateTimePicker21.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("dom_ap2").Value.ToString = "" Then
                    Me.DateTimePicker21.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker21.Text = FormatDateTime(CDate(rst83.Fields("dom_ap2").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' _ci2 fields fill 22 to 28 in lun-to-dom order, seven after the matching _ap2 picker.
            If IsDBNull(rst83.Fields("lun_ci2").Value) Then
                Me.DateTimePicker22.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("lun_ci2").Value.ToString = "" Then
                    Me.DateTimePicker22.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker22.Text = FormatDateTime(CDate(rst83.Fields("lun_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("mar_ci2").Value) Then
                Me.DateTimePicker23.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mar_ci2").Value.ToString = "" Then
                    Me.DateTimePicker23.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker23.Text = FormatDateTime(CDate(rst83.Fields("mar_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("mie_ci2").Value) Then
                Me.DateTimePicker24.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("mie_ci2").Value.ToString = "" Then
                    Me.DateTimePicker24.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker24.Text = FormatDateTime(CDate(rst83.Fields("mie_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' jue_ci2 fills 25, which is its _ap2 partner jue_ap2 in 18 plus 7.
            If IsDBNull(rst83.Fields("jue_ci2").Value) Then
                Me.DateTimePicker25.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("jue_ci2").Value.ToString = "" Then
                    Me.DateTimePicker25.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker25.Text = FormatDateTime(CDate(rst83.Fields("jue_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("vie_ci2").Value) Then
                Me.DateTimePicker26.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("vie_ci2").Value.ToString = "" Then
                    Me.DateTimePicker26.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    ' A value with only a date part, such as 2000-01-01, converts to midnight of
                    ' that day. It then shows 00:00:00, the same as NULL.
                    Me.DateTimePicker26.Text = FormatDateTime(CDate(rst83.Fields("vie_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("sab_ci2").Value) Then
                Me.DateTimePicker27.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("sab_ci2").Value.ToString = "" Then
                    Me.DateTimePicker27.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker27.Text = FormatDateTime(CDate(rst83.Fields("sab_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' dom_ci2 ends the four regular sets at picker 28, since four sets of seven days give
            ' 28.
            If IsDBNull(rst83.Fields("dom_ci2").Value) Then
                Me.DateTimePicker28.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("dom_ci2").Value.ToString = "" Then
                    Me.DateTimePicker28.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    ' A failure in any field after this block leaves all 28 pickers of the four
                    ' regular sets showing the new row.
                    Me.DateTimePicker28.Text = FormatDateTime(CDate(rst83.Fields("dom_ci2").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            '*INGRESO RETIRO*


            If IsDBNull(rst83.Fields("ret_ing_lun").Value) Then
                ' ret_ing and ret_sal alternate day by day, so each day takes two consecutive
                ' pickers with ret_ing on the odd number. For example, lun uses 29 and 30, mar
                ' uses 31 and 32, and dom uses 41 and 42.
                Me.DateTimePicker29.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                ' The two pickers of a day are filled on their own. A NULL ret_ing_lun with a set
                ' ret_sal_lun shows midnight in 29 and the stored time in 30, and nothing here
                ' compares the two times.
                If rst83.Fields("ret_ing_lun").Value.ToString = "" Then
                    Me.DateTimePicker29.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker29.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_lun").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_sal_lun shares day 1 with ret_ing_lun. For day d, ret_ing goes to 27 + 2d and
            ' ret_sal to 28 + 2d, so here 28 + 2 × 1 = 30.
            If IsDBNull(rst83.Fields("ret_sal_lun").Value) Then
                Me.DateTimePicker30.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_lun").Value.ToString = "" Then
                    Me.DateTimePicker30.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker30.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_lun").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' ret_ing_mar is day 2, so it goes to 27 + 2 × 2 = 31.
            If IsDBNull(rst83.Fields("ret_ing_mar").Value) Then
                Me.DateTimePicker31.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ing_mar").Value.ToString = "" Then
                    Me.DateTimePicker31.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker31.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_mar").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("ret_sal_mar").Value) Then
                Me.DateTimePicker32.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_mar").Value.ToString = "" Then
                    Me.DateTimePicker32.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker32.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_mar").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("ret_ing_mie").Value) Then
                Me.DateTimePicker33.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ing_mie").Value.ToString = "" Then
                    Me.DateTimePicker33.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker33.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_mie").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            ' ret_sal_mie is day 3, so it goes to 28 + 2 × 3 = 34.
            If IsDBNull(rst83.Fields("ret_sal_mie").Value) Then
                Me.DateTimePicker34.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_mie").Value.ToString = "" Then
                    Me.DateTimePicker34.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker34.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_mie").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("ret_ing_jue").Value) Then
                Me.DateTimePicker35.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ing_jue").Value.ToString = "" Then
                    Me.DateTimePicker35.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker35.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_jue").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("ret_sal_jue").Value) Then
                Me.DateTimePicker36.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_jue").Value.ToString = "" Then
                    Me.DateTimePicker36.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker36.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_jue").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_ing_vie is day 5, so it goes to 27 + 2 × 5 = 37.
            If IsDBNull(rst83.Fields("ret_ing_vie").Value) Then
                Me.DateTimePicker37.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ing_vie").Value.ToString = "" Then
                    Me.DateTimePicker37.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker37.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_vie").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("ret_sal_vie").Value) Then
                Me.DateTimePicker38.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_vie").Value.ToString = "" Then
                    Me.DateTimePicker38.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker38.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_vie").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("ret_ing_sab").Value) Then
                Me.DateTimePicker39.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ing_sab").Value.ToString = "" Then
                    Me.DateTimePicker39.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker39.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_sab").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("ret_sal_sab").Value) Then
                Me.DateTimePicker40.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_sab").Value.ToString = "" Then
                    Me.DateTimePicker40.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker40.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_sab").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_ing_dom is day 7, so it goes to 27 + 2 × 7 = 41. Together with ret_sal_dom in
            ' 42, this closes the paired range.
            If IsDBNull(rst83.Fields("ret_ing_dom").Value) Then
                Me.DateTimePicker41.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ing_dom").Value.ToString = "" Then
                    Me.DateTimePicker41.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker41.Text = FormatDateTime(CDate(rst83.Fields("ret_ing_dom").Value.ToString()), DateFormat.LongTime)
                End If
            End If
            If IsDBNull(rst83.Fields("ret_sal_dom").Value) Then
                Me.DateTimePicker42.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_sal_dom").Value.ToString = "" Then
                    Me.DateTimePicker42.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker42.Text = FormatDateTime(CDate(rst83.Fields("ret_sal_dom").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            '*COLACION RETIRO*



            If IsDBNull(rst83.Fields("ret_cie_lun").Value) Then
                ' These pickers do not follow the day order. ret_cie_lun goes to DateTimePicker48
                ' and ret_cie_mar to 49. After that, ret_cie_mie to ret_cie_dom count down from 47
                ' to 43. Keep this mapping when adding or moving a day.
                Me.DateTimePicker48.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_lun").Value.ToString = "" Then
                    Me.DateTimePicker48.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker48.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_lun").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_cie_mar takes 49, the highest picker in this group, right after ret_cie_lun in
            ' 48.
            If IsDBNull(rst83.Fields("ret_cie_mar").Value) Then
                Me.DateTimePicker49.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_mar").Value.ToString = "" Then
                    Me.DateTimePicker49.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker49.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_mar").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' From mie on, day d (3 to 7) goes to 50 − d. That gives mie 47, jue 46, vie 45, sab
            ' 44 and dom 43.
            If IsDBNull(rst83.Fields("ret_cie_mie").Value) Then
                Me.DateTimePicker47.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_mie").Value.ToString = "" Then
                    Me.DateTimePicker47.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker47.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_mie").Value.ToString()), DateFormat.LongTime)
                End If
            End If


            ' ret_cie_jue is day 4, so it goes to 50 − 4 = 46.
            If IsDBNull(rst83.Fields("ret_cie_jue").Value) Then
                Me.DateTimePicker46.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_jue").Value.ToString = "" Then
                    Me.DateTimePicker46.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker46.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_jue").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_cie_vie is day 5, so it goes to 50 − 5 = 45.
            If IsDBNull(rst83.Fields("ret_cie_vie").Value) Then
                Me.DateTimePicker45.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_vie").Value.ToString = "" Then
                    Me.DateTimePicker45.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker45.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_vie").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("ret_cie_sab").Value) Then
                Me.DateTimePicker44.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_sab").Value.ToString = "" Then
                    Me.DateTimePicker44.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker44.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_sab").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_cie_dom is day 7, so it goes to 50 − 7 = 43, the lowest picker in this group.
            If IsDBNull(rst83.Fields("ret_cie_dom").Value) Then
                Me.DateTimePicker43.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_cie_dom").Value.ToString = "" Then
                    Me.DateTimePicker43.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker43.Text = FormatDateTime(CDate(rst83.Fields("ret_cie_dom").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            '*APOYOS RETIRO******

            If IsDBNull(rst83.Fields("ret_ape_lun").Value) Then
                ' These pickers are also out of sequence. ret_ape_lun goes to 55 and ret_ape_mar
                ' to 56. After that, ret_ape_mie to ret_ape_dom count down from 54 to 50.
                Me.DateTimePicker55.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                ' Every ret_ape picker is seven above the ret_cie picker for the same day. So lun
                ' goes from 48 to 55, mar from 49 to 56, and dom from 43 to 50.
                If rst83.Fields("ret_ape_lun").Value.ToString = "" Then
                    Me.DateTimePicker55.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker55.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_lun").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_ape_mar takes 56, the highest picker number this method sets.
            If IsDBNull(rst83.Fields("ret_ape_mar").Value) Then
                Me.DateTimePicker56.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ape_mar").Value.ToString = "" Then
                    Me.DateTimePicker56.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker56.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_mar").Value.ToString()), DateFormat.LongTime)
                End If
            End If


            ' For mie to dom the number is 57 − d, so mie_ape takes 54, the same as ret_cie_mie in
            ' 47 plus 7.
            If IsDBNull(rst83.Fields("ret_ape_mie").Value) Then
                Me.DateTimePicker54.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ape_mie").Value.ToString = "" Then
                    Me.DateTimePicker54.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker54.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_mie").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            If IsDBNull(rst83.Fields("ret_ape_jue").Value) Then
                Me.DateTimePicker53.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ape_jue").Value.ToString = "" Then
                    Me.DateTimePicker53.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker53.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_jue").Value.ToString()), DateFormat.LongTime)
                End If
            End If

            ' ret_ape_vie goes to 57 − 5 = 52, which is also ret_cie_vie's 45 plus 7.
            If IsDBNull(rst83.Fields("ret_ape_vie").Value) Then
                Me.DateTimePicker52.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ape_vie").Value.ToString = "" Then
                    Me.DateTimePicker52.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker52.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_vie").Value.ToString()), DateFormat.LongTime)
                End If
            End If


            If IsDBNull(rst83.Fields("ret_ape_sab").Value) Then
                Me.DateTimePicker51.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ape_sab").Value.ToString = "" Then
                    Me.DateTimePicker51.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker51.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_sab").Value.ToString()), DateFormat.LongTime)
                End If
            End If


            ' ret_ape_dom fills 50, which is 43 + 7. After this block a failure can come only from
            ' the three flag fields.
            If IsDBNull(rst83.Fields("ret_ape_dom").Value) Then
                Me.DateTimePicker50.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
            Else
                If rst83.Fields("ret_ape_dom").Value.ToString = "" Then
                    Me.DateTimePicker50.Text = FormatDateTime(CDate("00:00:00"), DateFormat.LongTime)
                Else
                    Me.DateTimePicker50.Text = FormatDateTime(CDate(rst83.Fields("ret_ape_dom").Value.ToString()), DateFormat.LongTime)
                End If
            End If


            'activo1
            If Not IsDBNull(rst83.Fields("activo1").Value) AndAlso rst83.Fields("activo1").Value.ToString <> "" Then
                ' A non-null value is converted to Boolean by late binding. Boolean values convert
                ' as they are, and for numbers zero gives unchecked and any other number checked.
                ' A value that cannot convert, such as "abc", throws and ends the load here,
                ' leaving CheckBox2 and CheckBox3 unchanged. A NULL or empty field (an XML import
                ' writes NULL back as empty) leaves the box unchecked.
                Me.CheckBox1.Checked = rst83.Fields("activo1").Value
            ElseIf rst83.Fields("activo1").Value.ToString <> "" Then
                Me.CheckBox1.Checked = rst83.Fields("activo1").Value.ToString()
            Else
                ' False is written explicitly rather than skipped, so a box checked for the
                ' previous record does not stay checked when this row's flag is NULL or empty.
                Me.CheckBox1.Checked = False
            End If
            'activo2
            If Not IsDBNull(rst83.Fields("activo2").Value) AndAlso rst83.Fields("activo2").Value.ToString <> "" Then
                ' Same conversion as activo1. A failure here leaves CheckBox2 and CheckBox3 as
                ' they were.
                Me.CheckBox2.Checked = rst83.Fields("activo2").Value
            ElseIf rst83.Fields("activo2").Value.ToString <> "" Then
                Me.CheckBox2.Checked = rst83.Fields("activo2").Value.ToString()
            Else
                ' activo2 follows the same rule as activo1. NULL or empty writes False, so
                ' CheckBox2 never keeps the state of an earlier row through this branch.
                Me.CheckBox2.Checked = False
            End If
            '*ACTIVO RETIRO COLACION*
            If Not IsDBNull(rst83.Fields("ret_cie_activo").Value) AndAlso rst83.Fields("ret_cie_activo").Value.ToString <> "" Then
                ' ret_cie_activo is the last field read, so a failure here leaves only this box
                ' unchanged.
                Me.CheckBox3.Checked = rst83.Fields("ret_cie_activo").Value
            ElseIf rst83.Fields("ret_cie_activo").Value.ToString <> "" Then
                Me.CheckBox3.Checked = rst83.Fields("ret_cie_activo").Value.ToString()
            Else
                ' ret_cie_activo takes the same path. NULL or empty writes False to CheckBox3, and
                ' nothing in this method reads the box back after setting it.
                Me.CheckBox3.Checked = False
            End If

        Catch ex As Exception
            ' Every failure ends up here and is passed on to the caller: a missing column, a
            ' recordset with no current row, or a value that CDate or the Boolean conversion
            ' cannot read. Loading stops at that field. Controls set before it show the new
            ' record, the rest keep what they showed before.
            Throw
        End Try
    End Sub


End Class
