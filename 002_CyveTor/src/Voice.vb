''' <summary>
''' Holds voice-message data; Map copies each dictionary entry into the same-named public property,
''' leaving properties with no entry unchanged.
''' </summary>
Public Class Voice
    Public Property file_id As String
    Public Property duration As Integer
    Public Property mime_type As String
    Public Property file_size As Integer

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
