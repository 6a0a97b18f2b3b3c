' Stand-in for JustRemotePhone's RemotePhoneService client (a phone paired over the network), which can't be
' had here. A plain phone: its host program counts as running (a new Application's State is Running_Closed),
' connecting and disconnecting change State, and each number called is recorded as a line "Call <number>",
' each SMS as "SMS <numbers, comma-separated> <text, CR/LF written as \r \n>", in JustRemotePhone.log in the temporary folder.
Namespace JustRemotePhone.RemotePhoneService

    Public Enum ApplicationState
        Disconnected
        Running_Closed
    End Enum

    Public Class Application
        Public ReadOnly Property Name As String
        Public Property State As ApplicationState = ApplicationState.Running_Closed
        Public ReadOnly Property Phone As Phone

        Public Sub New(ByVal name As String)
            Me.Name = name
            Phone = New Phone
        End Sub

        Public Sub BeginConnect(ByVal start As Boolean)
            State = ApplicationState.Running_Closed
        End Sub

        Public Sub BeginDisconnect()
            State = ApplicationState.Disconnected
        End Sub
    End Class

    Public Class Phone
        Public Sub [Call](ByVal number As String)
            File.AppendAllText(Path.Combine(Path.GetTempPath(), "JustRemotePhone.log"), "Call " & number & Environment.NewLine)
        End Sub

        Public Sub SendSMS(ByVal numbers As String(), ByVal text As String, ByVal id As Guid)
            File.AppendAllText(Path.Combine(Path.GetTempPath(), "JustRemotePhone.log"), "SMS " & String.Join(",", numbers) & " " & text.Replace(Microsoft.VisualBasic.vbCr, "\r").Replace(Microsoft.VisualBasic.vbLf, "\n") & Environment.NewLine)
        End Sub
    End Class

End Namespace
