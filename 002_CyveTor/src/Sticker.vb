''' <summary>
''' Holds sticker data; Map copies matching dictionary entries directly, except thumb, which it
''' builds as a new PhotoSize through that type's own Map.
''' </summary>
Public Class Sticker
    Public Property file_id As String
    Public Property width As Integer
    Public Property height As Integer
    Public Property thumb As PhotoSize
    Public Property file_size As Integer

    Sub Map(ByVal obj As Object)
        Dim d As Dictionary(Of String, Object) = obj
        For Each p In Me.GetType.GetProperties
            For Each x In d
                If p.Name = x.Key Then
                    ' The thumb property takes a PhotoSize, so the raw entry value is mapped
                    ' rather than assigned.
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
