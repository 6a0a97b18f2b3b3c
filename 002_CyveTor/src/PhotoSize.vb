' Telegram PhotoSize object (the thumb of Sticker and Video), mapped like File: each key copied onto
' the property of the same name.
Public Class PhotoSize
    Public Property file_id As String
    Public Property width As Integer
    Public Property height As Integer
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
