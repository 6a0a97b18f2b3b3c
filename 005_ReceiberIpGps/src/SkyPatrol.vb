''' <summary>
''' Decodes the binary position report of a SkyPatrol tracker (TT8750+), as the SKY listener hands it on without the
''' two bytes of TCP length: API number (2 bytes, 5), command type (1 byte, 2), message type in the high nibble of the
''' next byte (1), header size (4) and the 32-bit report mask, then the fields whose mask bits are set, in bit order,
''' big-endian. Only a position report with a modem ID gives Registro_Vehiculo an Id_Vehiculo.
''' </summary>
Public Class SkyPatrol

    Public Structure coordenada
        ''' <summary>
        ''' Decimal degrees as text, negative to the south and west, e.g. -66.903600.
        ''' </summary>
        Public a As String
    End Structure

    Public Structure registro
        Public Id_Vehiculo As String
        ''' <summary>
        ''' GPS date and time of the report.
        ''' </summary>
        Public Fecha As Date
        Public Latitud As coordenada
        Public Longitud As coordenada
    End Structure

    Public Registro_Vehiculo As registro

    Private ReadOnly datos() As Byte
    Private posicion As Integer
    Private mascara As String

    Public Sub New(ByVal Data() As Byte)
        datos = Data
    End Sub

    ''' <summary>
    ''' Fills Registro_Vehiculo. Any other message, or a frame cut short, leaves Id_Vehiculo as Nothing.
    ''' </summary>
    Public Sub Decodificar()
        Registro_Vehiculo = New registro
        Try
            posicion = 0
            Dim numero_api As Long = Lee(2)
            Dim tipo_comando As Long = Lee(1)
            Dim tipo_mensaje As Long = Lee(1) \ 16
            If Lee(1) <> 4 Then Exit Sub
            mascara = New ClassBit().Decimal_a_Binario(Lee(4), 32)
            If numero_api <> 5 OrElse tipo_comando <> 2 OrElse tipo_mensaje <> 1 OrElse Not Bit(0) Then Exit Sub

            Dim vehiculo As New registro
            If Bit(1) Then Lee(4)
            If Bit(23) Then
                vehiculo.Id_Vehiculo = Texto(8)
            ElseIf Bit(2) Then
                vehiculo.Id_Vehiculo = Texto(22)
            Else
                Exit Sub
            End If
            ' I/O, the two analogue inputs, function category
            If Bit(3) Then Lee(2)
            If Bit(4) Then Lee(2)
            If Bit(5) Then Lee(2)
            If Bit(7) Then Lee(1)
            Dim dia As Integer = 1, mes As Integer = 1, anio As Integer = 0
            If Bit(8) Then
                dia = Lee(1)
                mes = Lee(1)
                anio = Lee(1)
            End If
            ' GPS status
            If Bit(9) Then Lee(1)
            If Bit(10) Then vehiculo.Latitud.a = Grados(Lee(4))
            If Bit(11) Then vehiculo.Longitud.a = Grados(Lee(4))
            ' speed and heading
            If Bit(12) Then Lee(2)
            If Bit(13) Then Lee(2)
            vehiculo.Fecha = New Date(2000 + anio, mes, dia)
            If Bit(14) Then vehiculo.Fecha = vehiculo.Fecha.AddHours(Lee(1)).AddMinutes(Lee(1)).AddSeconds(Lee(1))

            Registro_Vehiculo = vehiculo
        Catch ex As Exception
            Err.Clear()
        End Try
    End Sub

    ''' <summary>
    ''' Bit n of the report mask (bit 0 is the lowest).
    ''' </summary>
    Private Function Bit(ByVal n As Integer) As Boolean
        Return Mid(mascara, 32 - n, 1) = "1"
    End Function

    ''' <summary>
    ''' The next bytes as an unsigned big-endian number; past the end of the frame it throws.
    ''' </summary>
    Private Function Lee(ByVal bytes As Integer) As Long
        Dim valor As Long = 0
        For i As Integer = 1 To bytes
            valor = valor * 256 + datos(posicion)
            posicion += 1
        Next
        Return valor
    End Function

    Private Function Texto(ByVal bytes As Integer) As String
        If posicion + bytes > datos.Length Then Throw New IndexOutOfRangeException()
        Texto = System.Text.Encoding.ASCII.GetString(datos, posicion, bytes).Trim(" "c, Chr(0))
        posicion += bytes
    End Function

    ''' <summary>
    ''' The device sends degrees * 1000000 + minutes * 10000; above 7FFFFFFF it is the complement of a southern or
    ''' western value.
    ''' </summary>
    Private Function Grados(ByVal valor As Long) As String
        Dim signo As Integer = 1
        If valor > &H7FFFFFFFL Then
            signo = -1
            valor = &HFFFFFFFFL - valor
        End If
        Dim decimales As Double = signo * (valor \ 1000000 + (valor Mod 1000000) / 10000 / 60)
        Return decimales.ToString("0.000000", Globalization.CultureInfo.InvariantCulture)
    End Function

End Class
