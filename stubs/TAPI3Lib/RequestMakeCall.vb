' Stand-in for TAPI 3's assisted telephony (TAPI3Lib.RequestMakeCall, Windows' dialler), which can't be had
' here. Each call asked for is recorded as a line "number<TAB>app<TAB>called party<TAB>comment" in
' TAPI3.log in the temporary folder. The COM interface and its coclass are a class and its subclass here.
Namespace TAPI3Lib

    Public Class RequestMakeCall
        Public Sub MakeCall(ByVal pDestAddress As String, ByVal pAppName As String, ByVal pCalledParty As String, ByVal pComment As String)
            File.AppendAllText(Path.Combine(Path.GetTempPath(), "TAPI3.log"), String.Join(vbTab, pDestAddress, pAppName, pCalledParty, pComment) & Environment.NewLine)
        End Sub
    End Class

    Public Class RequestMakeCallClass
        Inherits RequestMakeCall
    End Class

End Namespace
