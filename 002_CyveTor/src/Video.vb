''' <summary>
''' Holds video data; Map copies each dictionary entry into the same-named public property, mapping
''' thumb into a new PhotoSize first.
''' </summary>
Public Class Video
    Public Property file_id As String
    Public Property width As Integer
    Public Property height As Integer
    Public Property duration As Integer
    Public Property thumb As PhotoSize
    Public Property mime_type As String
    Public Property file_size As Integer

    Sub Map(ByVal obj As Object)
        Dim d As Dictionary(Of String, Object) = obj
        ' The outer loop runs over properties and the inner one over entries: for example,
        ' {duration: 12, size: 3} sets duration to 12 and ignores size.
        For Each p In Me.GetType.GetProperties
            For Each x In d
                If p.Name = x.Key Then
                    If p.Name = "thumb" Then
                        Dim thumb As New PhotoSize
                        thumb.Map(x.Value)
                        p.SetValue(Me, thumb)
                    Else
                        p.SetValue(Me, x.Value)
                        Exit For
                    End If
                End If
            Next
        Next
    End Sub
End Class
