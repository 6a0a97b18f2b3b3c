''' <summary>
''' Classe de instalação do projeto
''' </summary>
Public Class ProjectInstaller

#Region "Métodos Públicos"
    ''' <summary>
    ''' Construtor
    ''' </summary>
    Sub New()
        ' Builds the installers that register the service as LocalSystem with delayed auto-start.
        Me.InitializeComponent()
    End Sub
#End Region

End Class
