' This partial Windows service class starts the carga_ip worker and the protocol listeners, polls
' a registration record, and strips characters from text before it is logged. carga_ip runs on a
' background thread. registro refreshes a recordset every minute and sets valida_registro,
' stopping for good once estado reads "False". Each inicia_* method builds a listener object and
' awaits its server start on the given port, writing any failure to the event log through
' valida_textbox. Main hands one service instance to the service control manager.
Imports System.Security.Cryptography


Partial Public Class Receiber_Tellatra
    Inherits System.ServiceProcess.ServiceBase

    Private Sub inicia_carga_ip()

        Try

            ' A background thread does not keep the process alive, so it cannot block the service
            ' from stopping.
            thread_carga_ip = New System.Threading.Thread(AddressOf carga_ip) With {.IsBackground = True}
            thread_carga_ip.Start()

        Catch ex As Exception

            ' If creating or starting the thread throws, the same creation is tried once more; an
            ' exception from this second try leaves the method.
            Err.Clear()
            thread_carga_ip = New System.Threading.Thread(AddressOf carga_ip) With {.IsBackground = True}
            thread_carga_ip.Start()

        End Try


    End Sub

    Private Sub registro()

        Try

            ' The loop has no exit condition of its own; only the Exit Sub paths for a "False"
            ' estado end it.
            Do While 1 = 1

                rst_registro.Requery()

                If Not IsDBNull(rst_registro.Fields("serie").Value) Then
                    ' With serie non-empty, estado decides validity. With serie an empty string,
                    ' estado is not read and the record counts as valid.
                    If rst_registro.Fields("serie").Value.ToString() <> "" Then

                        If Not IsDBNull(rst_registro.Fields("estado").Value) Then

                            ' A Boolean field converts to the text "False". A DBNull or any other
                            ' estado falls through to valid.
                            If rst_registro.Fields("estado").Value.ToString() = "False" Then
                                valida_registro = False
                                Exit Sub
                            End If

                        End If

                    End If

                Else

                    If Not IsDBNull(rst_registro.Fields("estado").Value) Then

                        If rst_registro.Fields("estado").Value.ToString() = "False" Then
                            valida_registro = False
                            Exit Sub
                        End If

                    End If

                End If

                valida_registro = True
                ' Waits one minute between polls, so a change to the record takes up to a minute
                ' to show in valida_registro.
                System.Threading.Thread.Sleep(60000)

            Loop

        Catch ex As Exception

            errors_log(ex.Message, "Servicio Receiber - Receiber_Tellatra - registro")
            Err.Clear()
            System.Threading.Thread.Sleep(60000)
            ' After a one-minute pause the method calls itself, so polling resumes after an error.
            registro()


        End Try

    End Sub

    ''' <summary>
    ''' Mid is 1-based, so i runs from 1 to the length. For example, a\b&amp;c becomes abc. Empty
    ''' input returns an empty string.
    ''' </summary>
    Private Function valida_textbox(ByVal text As String)

        Dim i As Integer
        Dim str_text As String = ""

        For i = 1 To Len(text)

            If Mid(text, i, 1) <> """" _
                And Mid(text, i, 1) <> "&" _
                And Mid(text, i, 1) <> "/" _
                And Mid(text, i, 1) <> "\" _
                And Mid(text, i, 1) <> "{" _
                And Mid(text, i, 1) <> "}" _
                And Mid(text, i, 1) <> "[" _
                And Mid(text, i, 1) <> "]" _
                And Mid(text, i, 1) <> "|" Then
                str_text = str_text & Mid(text, i, 1)
            End If
        Next

        ' Assigning to the function name sets its return value.
        valida_textbox = str_text

    End Function

    ' Required by the Visual Studio Component Designer

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Designer components are released only on an explicit Dispose call. The base class is
            ' disposed in every case.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ' The main entry point for the process
    <MTAThread()> _
    <System.Diagnostics.DebuggerNonUserCode()> _
    Public Shared Sub Main()
        Dim ServicesToRun() As System.ServiceProcess.ServiceBase

        ' More than one NT Service may run within the same process. To add
        ' another service to this process, change the following line to
        ' create a second service object.
        ServicesToRun = New System.ServiceProcess.ServiceBase() {New Receiber_Tellatra}

        ' Run hands the services to the service control manager and returns only when they have
        ' stopped.
        System.ServiceProcess.ServiceBase.Run(ServicesToRun)
    End Sub

    'Requerido por el Diseñador de componentes
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.ServiceName = "TalsaRio"
    End Sub

    ''' <summary>
    ''' As an Async Sub, its caller continues without waiting. A failure in the awaited start is
    ''' caught here and logged, not passed to the caller. The other inicia_* methods follow the same
    ''' pattern with their own listener types.
    ''' </summary>
    Private Async Sub inicia_sia_socket(ByVal puerto As Integer)

        Try

            Dim Newfotos As New SIA_Socket
            Await Newfotos.IniciarServidorAsync_sia(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones cargar_SIA_Listen_receiver ")

        End Try

    End Sub

    Private Async Sub inicia_risco_socket(ByVal puerto As Integer)

        Try

            Dim Newfotos As New Risco_Socket
            Await Newfotos.IniciarServidorAsync_risco(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones cargar_Risco_Listen_receiver ")

        End Try

    End Sub


    Private Async Sub inicia_netio_socket(ByVal puerto As Integer)

        Try

            Dim Newfotos As New Netio_Socket
            Await Newfotos.IniciarServidorAsync_pm_Netio(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones cargar_Netio_Listen_receiver ")

        End Try

    End Sub

    Private Async Sub inicia_ajax_socket(ByVal puerto As Integer)

        Try

            Dim Newfotos As New SIA_Ajax_Socket
            Await Newfotos.IniciarServidorAsync_sia_Ajax(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones cargar_Ajax_Listen_receiver ")

        End Try

    End Sub

    Private Async Sub inicia_pm_socket(ByVal puerto As Integer)

        Try

            Dim Newfotos As New pm_Socket
            Await Newfotos.IniciarServidorAsync_pm(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones cargar_DSC_Listen_receiver ")

        End Try

    End Sub


    Private Async Sub inicia_dsc_listen(ByVal puerto As Integer)

        Try

            Dim Newfotos As New DSC_Listen_Socket
            Await Newfotos.IniciarServidorAsync_pm_DSC_Listen(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones inicia_DSC_Listen_receiver ")

        End Try

    End Sub

    Private Async Sub inicia_ademco_listen(ByVal puerto As Integer)

        Try

            Dim Newfotos As New Ademco_Listen_Socket
            Await Newfotos.IniciarServidorAsync_pm_Ademco_Listen(puerto)

        Catch ex As Exception

            Err.Clear()
            eventlog_receiber.WriteEntry("Error " & valida_textbox(ex.Message) & " - Iniciar Comunicaciones inicia_Ademco_Listen_receiver ")

        End Try

    End Sub

End Class
