' Checks a received string for a frame where a "*" sits exactly ten characters after the first "*"
' and is followed by "0000".
Imports System.IO.Ports
Partial Module receiber_serial

    Private Function heart_b(ByVal code1) As Boolean
        Dim position As Integer = 0
        Dim temp As String = ""
        temp = code1
        If InStr(temp, "*") <> 0 Then
            position = InStr(temp, "*")
            ' For example, with "*123456789*0000" the first "*" is at 1, so max is 11, and the "*"
            ' at 11 followed by "0000" returns True.
            Dim max As Integer = position + 10
            Do
                If (Mid(temp, position + 1, 4) = "0000") And (position = max) Then
                    Return True
                Else
                    position = position + 1
                    ' The search starts one past the previous "*", so position keeps rising and
                    ' the loop ends once no later "*" is found.
                    If (InStr(position, temp, "*") <> 0) Then
                        position = InStr(position, temp, "*")
                    Else
                        Exit Do
                    End If
                End If
            Loop
            Return False
        End If
        Return False
    End Function
End Module
