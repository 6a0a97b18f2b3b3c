''' <summary>
''' Array helpers: one treats Nothing or zero-length arrays as unusable, and the other appends an
''' item by growing the array one slot.
''' </summary>
Public Module HexideArrays

    Function isArraySafe(ByRef Arr As Array) As Boolean
        If Arr Is Nothing Then Return False
        If Arr.Length < 1 Then Return False
        Return True
    End Function

    Sub addToArray(Of T)(ByRef Arr As T(), ByRef Item As T)
        If Arr Is Nothing Then
            ReDim Arr(0)
        Else
            ' Arr.Length as the new upper bound adds one slot, so length 3 becomes 4, keeping the
            ' existing items.
            ReDim Preserve Arr(Arr.Length)
        End If
        Arr(Arr.Length - 1) = Item
    End Sub

End Module
