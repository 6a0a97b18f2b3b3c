' Telegram Message object (referred to by Update.message), mapped like File: each key copied onto
' the property of the same name.
Public Class Message
    Public Property message_id As Integer
    Public Property text As String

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
