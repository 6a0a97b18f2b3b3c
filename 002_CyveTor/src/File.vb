''' <summary>
''' Holds file metadata; Map gives each public property the dictionary value whose key equals its
''' name.
''' </summary>
Public Class File
    Public Property file_id As String
    Public Property file_size As Integer
    Public Property file_path As String
    Sub Map(ByVal obj As Object)
        Dim d As Dictionary(Of String, Object) = obj
        For Each p In Me.GetType.GetProperties
            For Each x In d
                If p.Name = x.Key Then
                    ' A value needing a narrowing conversion, such as a Long for file_size, makes
                    ' SetValue throw.
                    p.SetValue(Me, x.Value)
                    Exit For
                End If
            Next
        Next
    End Sub
End Class
