Imports System.Threading
Imports System.ServiceProcess
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient

Public Class tcp_DSC

    ' Variable a nivel de clase para mantener la referencia al cliente y al stream
    Private cliente_dsc As TcpClient
    Private flujo_dsc As NetworkStream
    Private cts_dsc As CancellationTokenSource
    Private contador_local_dsc As Integer = 0
    Private thread_listbox1_dsc As Thread
    Private thread_procesar_evento_dsc As Thread
    ' Almacenamos los datos de conexión para poder reconectar en el Finally
    Private num_receptor As Integer = 0
    Private dsc_host_ip As String
    Private dsc_host_puerto As Integer


    Private Sub registra_fich_dsc(ByVal data_Dsc As Object)
        receiber_log(data_Dsc, "Receiber_IP" & num_receptor)
    End Sub

    Private Function valida_code_Dsc(trama_Dsc As String) As String

        Try
            Dim homologada_Dsc As String = ""

            For j As Integer = 1 To trama_Dsc.Length
                If Char.IsLetterOrDigit(CChar(Mid(trama_Dsc, j, 1))) Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = Chr(34) Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "#" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "-" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "[" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "]" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "|" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "_" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = ":" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "." Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = Chr(10) Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = Chr(14) Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = Chr(13) Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = Chr(20) Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = " " Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "@" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "/" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "," Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "(" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = ")" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                ElseIf Mid(trama_Dsc, j, 1) = "*" Then
                    homologada_Dsc = homologada_Dsc & Mid(trama_Dsc, j, 1)
                End If
            Next j

            Return homologada_Dsc

        Catch ex As Exception
            Err.Clear()
            Return trama_Dsc
        End Try


    End Function

    Private Sub procesar_evento_Dsc(datos_recibidos_Dsc)
        Try


            Dim mensaje_dsc As String = datos_recibidos_Dsc

            '------------------------------------------------------------------------------------------
            If InStr(mensaje_dsc, Chr(20)) > 0 Then

                Dim code_dsc As String = ""
                Dim inicio_code_dsc As Integer = 1
                Dim final_code_dsc As Integer = InStr(mensaje_dsc, Chr(20))
                Dim replica_dsc As String = "False"

                If replica = True Then
                    replica_dsc = "True"
                End If

                '------------------------------------
                'Barrido principal de peticiones 
                While Not InStr(final_code_dsc + 1, mensaje_dsc, Chr(20)) = 0

                    code_dsc = Mid(mensaje_dsc, inicio_code_dsc, final_code_dsc + 1 - inicio_code_dsc)
                    code_dsc = valida_code_Dsc(code_dsc)


                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & code_dsc & "','" & 1 & "','" & "IP" & num_receptor & "','" & replica_dsc & "')")

                    dbs.Execute("update puerto_ip set estado_ip" & num_receptor & " = '" & "True" & "', mensaje_ip" & num_receptor & " = '" & code_dsc & "', conectar_ip" & num_receptor & " = '" & "False" & "'")

                    'siguente trama
                    inicio_code_dsc = final_code_dsc + 1
                    final_code_dsc = InStr(final_code_dsc + 1, mensaje_dsc, Chr(20))

                End While

                '------------------------------------
                'para cierre de peticiones
                If Not InStr(final_code_dsc + 1, mensaje_dsc, Chr(20)) Then

                    code_dsc = Mid(mensaje_dsc, inicio_code_dsc, final_code_dsc + 1 - inicio_code_dsc)
                    code_dsc = valida_code_Dsc(code_dsc)

                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & code_dsc & "','" & 1 & "','" & "IP" & num_receptor & "','" & replica_dsc & "')")

                    dbs.Execute("update puerto_ip set estado_ip" & num_receptor & " = '" & "True" & "', mensaje_ip" & num_receptor & " = '" & code_dsc & "', conectar_ip" & num_receptor & " = '" & "False" & "'")

                Else
                    code_dsc = mensaje_dsc

                    code_dsc = valida_code_Dsc(code_dsc)

                    dbs.Execute("insert into receiber_serial (trama,tipo,canal,replica) values ('" & code_dsc & "','" & 1 & "','" & "IP" & num_receptor & "','" & replica_dsc & "')")

                    dbs.Execute("update puerto_ip set estado_ip" & num_receptor & " = '" & "True" & "', mensaje_ip" & num_receptor & " = '" & code_dsc & "', conectar_ip" & num_receptor & " = '" & "False" & "'")


                End If

            End If

            '------------------------------------------------------------------------------------------


        Catch ex As Exception
            Err.Clear()

            eventlog_receiber.WriteEntry("Error procesar_evento_Dsc Puerto IP 1 : " & ex.Message)
        End Try

    End Sub

    Public Sub Desconectar_DSC()
        ' Método para forzar el cierre manual desde fuera
        Try
            If cts_dsc IsNot Nothing Then cts_dsc.Cancel()
            If flujo_dsc IsNot Nothing Then flujo_dsc.Close()
            If cliente_dsc IsNot Nothing Then cliente_dsc.Close()

            thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)
            thread_listbox1_dsc.Start("Rcb-Dsc - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - cliente_dsc DSC desconectado por completo.")
        Catch ex As Exception
            Err.Clear()

            eventlog_receiber.WriteEntry("Error EnviarDatos_DSC Puerto IP 1 : " & ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Inicia la conexión y, si tiene éxito, llama al bucle de escucha.
    ''' Se ejecuta en segundo plano para no congelar el sistema principal.
    ''' </summary>
    Public Async Function ConectarYEscuchar_dsc(ip_dsc As String, puerto_dsc As Integer, numero As Integer) As Task

        Try
            ' 1. Guardar datos para una posible reconexión rápida desde el Finally
            dsc_host_ip = ip_dsc
            dsc_host_puerto = puerto_dsc
            num_receptor = numero

            ' 2. Intentamos conectar el Tcp_Client con el host indicado (Async)
            cliente_dsc = New TcpClient()

            ' 3. Conectar de forma asíncrona. 
            ' Esto evita que la aplicación principal (Form1) se congele mientras espera respuesta.
            Await cliente_dsc.ConnectAsync(ip_dsc, puerto_dsc)

            ' 4. Obtenemos el flujo si la conexión tuvo éxito
            flujo_dsc = cliente_dsc.GetStream()
            thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)
            thread_listbox1_dsc.Start("Rcb-Dsc - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - DSC Client Connected!")

            ' 5. Iniciamos el bucle de escucha delegándolo a un hilo en segundo plano
            ' Consume menos recursos que el Thread clásico y es más seguro al usar async/await
            cts_dsc = New CancellationTokenSource()
            Task.Run(Function() BucleDeEscucha_Dsc(cts_dsc.Token))


        Catch ex As Exception
            Err.Clear()
            If cliente_dsc IsNot Nothing Then cliente_dsc.Close()
            eventlog_receiber.WriteEntry("Error al conectar Puerto IP " & num_receptor & " : " & ex.Message)
        End Try


    End Function

    ''' <summary>
    ''' Bucle infinito que espera por los mensajes entrantes del servidor.
    ''' </summary>
    Private Async Function BucleDeEscucha_Dsc(token_Dsc As CancellationToken) As Task

        ' un tamaño de 1025 para absorber las cadenas enormes y evitar saturación severa del búfer.
        Dim buffer_dsc(1024) As Byte
        Dim respuesta_Dsc As String

        Try
            ' Mantenemos el bucle mientras el canal se mantenga abierto y conectado
            While cliente_dsc IsNot Nothing AndAlso cliente_dsc.Connected AndAlso Not token_Dsc.IsCancellationRequested

                ' Método asincrónico: Espera a que lleguen datos SIN BLOQUEAR la UI
                Dim bytesLeidos_Dsc As Integer = Await flujo_dsc.ReadAsync(buffer_dsc, 0, buffer_dsc.Length, token_Dsc)

                ' Si bytesLeidos = 0, significa que el servidor cerró correctamente la conexión
                If bytesLeidos_Dsc = 0 Then
                    thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)
                    thread_listbox1_dsc.Start("Rcb-DSC - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - El servidor DSC ha cerrado la conexión.")
                    Exit While
                End If

                ' Convertimos el mensaje recibido (Bytes) a string
                respuesta_Dsc = Encoding.UTF8.GetString(buffer_dsc, 0, bytesLeidos_Dsc)

                If respuesta_Dsc.Length > 0 Then

                    thread_procesar_evento_dsc = New Thread(AddressOf procesar_evento_Dsc)
                    thread_procesar_evento_dsc.Start(respuesta_Dsc)

                    thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)

                    thread_listbox1_dsc.Start("receiber_IP" & num_receptor & " - " & Format(Now, "yyyy-MM-dd") & " - " & Format(Now, "HH:mm:ss") & " - " & valida_code_Dsc(respuesta_Dsc))

                End If

                Dim mensajeAEnviar = Encoding.UTF8.GetBytes(Chr(6))
                ' No retornamos del hilo, sino que esperamos a que el arduino responda
                Await flujo_dsc.WriteAsync(mensajeAEnviar, 0, mensajeAEnviar.Length, token_Dsc)


                If num_receptor = 1 Then
                    contador_ip1 = 0
                ElseIf num_receptor = 2 Then
                    contador_ip2 = 0
                End If

            End While

        Catch ex_obj As ObjectDisposedException
            Err.Clear()
            thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)
            thread_listbox1_dsc.Start("Rcb-DSC - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - Escucha DSC finalizada.." & ex_obj.Message)
            eventlog_receiber.WriteEntry("Error Escucha DSC finalizada.. Puerto IP 1 : " & ex_obj.Message)


        Catch ex As Exception
            Err.Clear()
            thread_listbox1_dsc = New Thread(AddressOf registra_fich_dsc)
            thread_listbox1_dsc.Start("Rcb-DSC - " & Format(Now.ToUniversalTime.ToLocalTime, "yyyy-MM-dd") & " - " & Format(Now.ToUniversalTime.ToLocalTime, "HH:mm:ss") & " - Error en la escucha: " & ex.Message)
            eventlog_receiber.WriteEntry("Error en la escucha: Puerto IP 1 : " & ex.Message)

        Finally
            ' El Finally asegura que pase lo que pase, se libere la conexión para la reconexión 
            Dim cierre_manual_Dsc As Boolean = token_Dsc.IsCancellationRequested
            Desconectar_DSC()
            If Not cierre_manual_Dsc Then
                ' Pausa de 5 segundos antes de reconectar de forma asíncrona en thread aparte
                Thread.Sleep(5000)
                ' Se invoca a   ConectarYEscuchar_dsc
                ConectarYEscuchar_dsc(dsc_host_ip, dsc_host_puerto, num_receptor)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Envía una respuesta al arduino a través del mismo canal de cliente 
    ''' </summary>
    Public Async Function EnviarDatos_DSC(mensaje As String) As Task
        Try
            ' Es vital verificar siempre que la conexión esté activa antes de enviar datos
            If flujo_dsc IsNot Nothing AndAlso cliente_dsc.Connected Then

                ' Convertimos el mensaje a Bytes y enviamos
                Dim mensajeAEnviar = Encoding.UTF8.GetBytes(mensaje)
                ' No retornamos del hilo, sino que esperamos a que el arduino responda
                Await flujo_dsc.WriteAsync(mensajeAEnviar, 0, mensajeAEnviar.Length)


            End If
        Catch ex As Exception
            Err.Clear()
            eventlog_receiber.WriteEntry("Error EnviarDatos_DSC Puerto IP 1 : " & ex.Message)

        End Try
    End Function

End Class
