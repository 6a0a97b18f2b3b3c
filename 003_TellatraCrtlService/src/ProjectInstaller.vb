Public Class ProjectInstaller

    ''' <summary>
    ''' Installs the service as LocalSystem with delayed automatic start.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'El Diseñador de componentes requiere esta llamada.
        InitializeComponent()

    End Sub

End Class
