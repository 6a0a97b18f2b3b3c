Public Module HexideArrays


    ''' <summary> Tests whether the array is valid(not null) and if has any data(>0) </summary>
    Public Function isArraySafe(ByRef Arr As Array) As Boolean
        If Arr Is Nothing Then
            Return False
        ElseIf Arr.Length < 1 Then
            Return False
        Else
            Return True
        End If
    End Function


    ''' <summary> Adds an Item to Array by Reference </summary>
    Public Sub addToArray(Of T)(ByRef Arr() As T, ByRef Item As T)
        'Resize Array
        If (Arr Is Nothing) Then
            ' A Nothing array becomes a single slot.
            ReDim Arr(0)
        Else
            ' The upper bound equals the old length, so the array grows by exactly one slot, and
            ' each call copies the whole array.
            ReDim Preserve Arr(Arr.Length)
        End If

        'add item
        Arr(Arr.Length - 1) = Item
    End Sub

End Module
