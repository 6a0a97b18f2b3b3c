' Stand-in for System.Windows.Forms.WebBrowser (the camera and map windows, Frm_web1 / Frm_web): in the global
' namespace, so the screens' unqualified WebBrowser finds it. A plain control: Navigate keeps the address (Url) and
' shows it as its text; no page is fetched or rendered.
Public Class WebBrowser
    Inherits Label

    Private _url As Uri

    Public ReadOnly Property Url As Uri
        Get
            Return _url
        End Get
    End Property

    Public Sub Navigate(urlString As String)
        Uri.TryCreate(urlString, UriKind.Absolute, _url)
        Text = urlString
    End Sub
End Class
