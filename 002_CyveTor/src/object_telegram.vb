' Maps Telegram Bot API JSON onto plain objects. JavaScriptSerializer turns the text into
' dictionaries, and reflection copies each entry whose key equals a public property name.
' TelegramObject parses a raw response string. User and Update map an already-deserialized
' dictionary, and Update hands its message entry to a Message it creates.
Imports System.Reflection
Imports System.Web.Script.Serialization

Public Class TelegramObject


    Public Property ok As Object
    Public Property result As Object
    Public Property error_code As Int32
    Public Property description As String

    ''' <summary>
    ''' Keys match property names case-sensitively. Unmatched keys are ignored and absent properties
    ''' keep their defaults. result stays as the serializer's raw array or dictionary for later
    ''' mapping.
    ''' </summary>
    Public Sub New(ByVal sJSON As String)
        Dim serializer As JavaScriptSerializer = New JavaScriptSerializer()
        Dim dict As Dictionary(Of String, Object) = CType(serializer.DeserializeObject(sJSON), Dictionary(Of String, Object))
        For Each propertyInfo As PropertyInfo In Me.GetType().GetProperties()
            Try
                For Each value As KeyValuePair(Of String, Object) In dict
                    If propertyInfo.Name = value.Key Then
                        ' SetValue does no conversion, so a JSON value whose runtime type differs
                        ' from the property type throws. The empty Finally lets that exception
                        ' reach the caller.
                        propertyInfo.SetValue(Me, value.Value)
                        ' Leaves the key scan once the property is set, moving on to the next
                        ' property.
                        Exit Try
                    End If
                Next
            Finally

            End Try
        Next

    End Sub
End Class

Public Class User

    Public Property id As Int64
    Public Property first_name As String
    Public Property last_name As String
    Public Property username As String

    ''' <summary>
    ''' obj must be a Dictionary(Of String, Object) as produced by the serializer, or the CType
    ''' throws.
    ''' </summary>
    Public Sub Map(ByVal obj As Object)
        Dim dict As Dictionary(Of String, Object) = CType(obj, Dictionary(Of String, Object))
        For Each propertyInfo As PropertyInfo In Me.GetType().GetProperties()
            Try
                For Each value As KeyValuePair(Of String, Object) In dict
                    If propertyInfo.Name = value.Key Then
                        propertyInfo.SetValue(Me, value.Value)
                        Exit Try
                    End If
                Next
            Finally

            End Try
        Next
    End Sub

End Class

Public Class Update
    Public Sub Map(ByVal obj As Object)
        Dim dict As Dictionary(Of String, Object) = CType(obj, Dictionary(Of String, Object))
        For Each propertyInfo As PropertyInfo In Me.GetType().GetProperties()
            Try
                For Each value As KeyValuePair(Of String, Object) In dict
                    If propertyInfo.Name = value.Key Then
                        ' The raw message value is a dictionary while the property is typed
                        ' Message, so it is mapped into a new Message instead of assigned
                        ' directly.
                        If propertyInfo.Name = "message" Then
                            Dim m As Message = New Message()
                            m.Map(value.Value)
                            propertyInfo.SetValue(Me, m)
                        Else
                            propertyInfo.SetValue(Me, value.Value)
                        End If
                        Exit Try

                    End If

                Next
            Finally

            End Try
        Next
    End Sub

    Public Property update_id As Int32
    Public Property message As Message

End Class
