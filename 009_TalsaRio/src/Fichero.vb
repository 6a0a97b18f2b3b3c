''' <summary>
''' Declares LeerDocumento, which takes a path and is typed to return a sequence of strings.
''' </summary>
Public Module Fichero
    Public Function LeerDocumento(ByVal ruta As String) As IEnumerable(Of String)


    End Function

End Module
