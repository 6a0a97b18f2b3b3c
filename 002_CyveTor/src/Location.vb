''' <summary>
''' Holds a coordinate pair; Map sets longitude and latitude from the dictionary entries whose keys
''' equal those property names.
''' </summary>
Public Class Location
    Public Property longitude As Double
    Public Property latitude As Double
    Sub Map(ByVal obj As Object)
        Dim d As Dictionary(Of String, Object) = obj
        For Each p In Me.GetType.GetProperties
            For Each x In d
                If p.Name = x.Key Then
                    p.SetValue(Me, x.Value)
                    Exit For
                End If
            Next
        Next
    End Sub
End Class
