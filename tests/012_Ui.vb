Imports System.Reflection
Imports System.Threading
Imports System.Windows.Forms

' Shared by the 012 test classes: 012 runs behind its licence check (Mono has no WMI, so the check never passes here);
' the tests run what frmpass_Load does after it (base_dat) and drive the screens through their own handlers, all on
' one thread with a message loop, where the program's default form instances live. Message boxes are answered OK
' (and counted); forms named in Cierra are closed when they show, file dialogs accepted. 004's tests use this UI thread too, 011's Llama.
Public Module TellatraUi
    Public ReadOnly Ui As Form = IniciaUi()
    Public Avisos As Integer
    Public ReadOnly Cierra As New List(Of String)
    Public AceptaArchivos As Boolean = True

    Private Function IniciaUi() As Form
        Dim listo As New ManualResetEvent(False)
        Dim f As Form = Nothing
        Dim t As New Thread(Sub()
                               f = New Form()
                               f.CreateControl()
                               Dim h = f.Handle
                               Dim responde As New System.Windows.Forms.Timer With {.Interval = 300}
                               AddHandler responde.Tick, AddressOf Responde_Dialogos
                               responde.Start()
                               listo.Set()
                               Application.Run()
                           End Sub) With {.IsBackground = True}
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        listo.WaitOne()
        Return f
    End Function

    Private Sub Responde_Dialogos(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If f.GetType().Name = "MessageBoxForm" Then
                Avisos += 1
                f.Close()
            ElseIf f.Visible AndAlso Cierra.Contains(f.Name) AndAlso Leido(f) Then
                ' A file or folder dialog (no name) is accepted with the path the screen put in it, unless AceptaArchivos is off.
                If f.Name = "" AndAlso AceptaArchivos Then f.AcceptButton.PerformClick() Else f.Close()
            End If
        Next
    End Sub

    ' A file dialog reads its folder on a worker thread, which fails the process if the dialog is gone before it ends:
    ' a form counts as read once it has shown for 2 s.
    Private ReadOnly Vistos As New Dictionary(Of Form, Date)

    Private Function Leido(f As Form) As Boolean
        If Not Vistos.ContainsKey(f) Then Vistos(f) = Now
        Return Now >= Vistos(f).AddSeconds(2)
    End Function

    ' The program reads its dates as dd/MM/yyyy: frmpass_Load gives its threads es-ES, the culture of the
    ' operators' machines (an Invoke runs in the caller's culture, so it is set there).
    Public Sub En(accion As Action)
        Ui.Invoke(Sub()
                      Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("es-ES")
                      accion()
                  End Sub)
    End Sub

    Public Function Lee(Of T)(valor As Func(Of T)) As T
        Return CType(Ui.Invoke(valor), T)
    End Function

    Public Function Llama(target As Object, name As String, ParamArray args As Object()) As Object
        Return target.GetType().GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).Invoke(target, args)
    End Function

    Public ReadOnly Property Monitor As Tellatra.Frmmon
        Get
            Return Tellatra.My.MyProject.Forms.Frmmon
        End Get
    End Property

    ' What frmpass_Load runs after the licence check, once per process.
    Public Sub Prepara()
        If Tellatra.Module1.dbs Is Nothing OrElse Tellatra.Module1.dbs.State = ADODB.ObjectStateEnum.adStateClosed Then En(Sub() Llama(Tellatra.My.MyProject.Forms.frmpass, "base_dat"))
    End Sub

    ' The operator logs in on frmpass; Activated (which Xvfb without a window manager does not raise) sets the clock.
    Public Sub Entra(indice As String, clave As String)
        En(Sub()
               Dim pass = Tellatra.My.MyProject.Forms.frmpass
               Llama(pass, "frmpass_Activated", pass, EventArgs.Empty)
               pass.TextBox1.Text = indice
               pass.TextBox2.Text = clave
               Llama(pass, "Button1_Click", pass, EventArgs.Empty)
           End Sub)
    End Sub

    ' Opens a modal screen through a handler of the opener (a menu item, a button); once it shows, llena fills it and
    ' presses what the operator presses, then the screen is closed if it is still open.
    Public Sub Modal(Of T As Form)(opener As Object, handler As String, llena As Action(Of T))
        Modal(Sub() Llama(opener, handler, opener, EventArgs.Empty), llena)
    End Sub

    ' The same for an opener called with other arguments. Mono may stop running WinForms timers in a later modal loop,
    ' so a thread timer also posts the work every 2 s.
    Public Sub Modal(Of T As Form)(abre As Action, llena As Action(Of T))
        Dim fallo As Exception = Nothing
        Dim hecho As Boolean = False
        Dim trabaja As Action = Sub()
                                    Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                    If hecho OrElse f Is Nothing Then Return
                                    hecho = True
                                    Try
                                        llena(f)
                                    Catch ex As Exception
                                        fallo = ex
                                    Finally
                                        If Not f.IsDisposed AndAlso f.Visible Then f.Close()
                                    End Try
                                End Sub
        Using respaldo As New Threading.Timer(Sub() Ui.BeginInvoke(trabaja), Nothing, 2000, 2000)
            En(Sub()
                   Dim reloj As New System.Windows.Forms.Timer With {.Interval = 200}
                   AddHandler reloj.Tick, Sub() trabaja()
                   reloj.Start()
                   abre()
                   reloj.Dispose()
               End Sub)
        End Using
        If fallo IsNot Nothing Then Throw New Exception(fallo.Message, fallo)
        Assert.True(hecho)
    End Sub

    ' The operator answers the dialogs the action raises, in order: a message box by the button named, a file
    ' dialog by the path, an input box by the text. The shared responder closes message boxes every 300 ms, so the
    ' action starts right after it has closed one of ours. Every answer must have been asked for.
    Public Sub Pregunta(accion As Action, ParamArray respuestas As String())
        MsgBox("T19S")
        Dim pendientes As New Queue(Of String)(respuestas)
        Dim t As New Thread(Sub()
                                Dim hasta As Date = Now.AddSeconds(30)
                                While pendientes.Count > 0 AndAlso Now < hasta
                                    Thread.Sleep(10)
                                    Ui.Invoke(Sub()
                                                  Dim f As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(x) x.Visible AndAlso x.Modal AndAlso (x.GetType() Is GetType(Form) OrElse {"MessageBoxForm", "DialogForm"}.Contains(x.GetType().Name)))
                                                  If f Is Nothing OrElse (f.GetType().Name = "DialogForm" AndAlso Not Leido(f)) Then Return
                                                  Dim respuesta As String = pendientes.Dequeue()
                                                  If f.GetType().Name = "MessageBoxForm" Then
                                                      f.Controls.OfType(Of Button).First(Function(b) b.Text = respuesta).PerformClick()
                                                  ElseIf f.GetType().Name = "DialogForm" Then
                                                      f.Controls.OfType(Of ComboBox).First(Function(c) c.GetType() Is GetType(ComboBox) AndAlso c.DropDownStyle = ComboBoxStyle.DropDown).Text = respuesta
                                                      f.AcceptButton.PerformClick()
                                                  Else
                                                      f.Controls.OfType(Of TextBox).First().Text = respuesta
                                                      f.AcceptButton.PerformClick()
                                                  End If
                                              End Sub)
                                End While
                            End Sub) With {.IsBackground = True}
        t.Start()
        accion()
        Assert.Empty(pendientes)
    End Sub
End Module
