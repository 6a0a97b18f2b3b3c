''' <summary>
''' Copies values from a name-keyed dictionary into matching public properties by reflection; keys
''' with no matching property are ignored.
''' </summary>
Public Class Contact
    Public Property phone_number As String
    Public Property first_name As String
    Public Property last_name As String
    Public Property user_id As Integer
    Sub Map(ByVal obj As Object)
        ' The argument must really be a Dictionary(Of String, Object), or this conversion throws.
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
