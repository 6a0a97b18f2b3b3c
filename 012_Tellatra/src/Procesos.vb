' Ties a licence check to the volume serial of the drive the program runs from. NumeroSerieDisco
' reads that serial through WMI, serie_aleatoria shifts it into an installation record, and
' verifica_reg stores that record once under the winnt registry key. ClaveActivacion derives the
' expected key from the stored record, and VerificaRegistro compares the saved Estado value
' against it, prompting for a key or ending the process.
Imports System.Management
Module Procesos

    Public seriediscolocal As String

    Public Function NumeroSerieDisco(ByVal vol As String) As String

        Dim NomUnidad As String
        Dim consulta As String
        Dim Oquery As ManagementObjectSearcher
        Dim ReccogeInfo As ManagementObjectCollection
        Dim objItem As ManagementObject


        ' Queries every logical disk through WMI; DeviceID is the drive letter with its colon,
        ' such as C:, which is the form callers pass in vol.
        consulta = "Select * from Win32_LogicalDisk"
        Oquery = New ManagementObjectSearcher(consulta)
        ReccogeInfo = Oquery.Get()

        For Each objItem In ReccogeInfo
            NomUnidad = objItem("DeviceID")
            Dim Serie As String
            Serie = objItem("VolumeSerialNumber")
            ' If no disk matches vol, the loop ends and the function returns Nothing.
            If vol = NomUnidad Then
                Return Serie
            End If
        Next


    End Function

    Private Function verifica_reg() As String
        Dim registro As String
        ' The default xxxx means no record is stored yet, so one is written, but the value
        ' returned is the one read before that write.
        registro = GetSetting("winnt", "qazxsw", "qwerty", "xxxx")
        If registro = "xxxx" Then
            SaveSetting("winnt", "qazxsw", "qwerty", serie_aleatoria())
        End If

        Return registro
    End Function

    Function serie_aleatoria() As String
        Dim identificador As String
        Dim r As Integer
        Dim cDigito As String
        Dim cRegistro As String

        ' The first two characters of the working directory give the drive, for example C: from
        ' C:\App.
        identificador = NumeroSerieDisco(Mid(System.IO.Directory.GetCurrentDirectory(), 1, 2))
        For r = 1 To (Len(identificador))
            cDigito = Mid(identificador, r, 1)
            ' Each character code is raised by 3, so serial text 1A2B becomes 4D5E.
            cDigito = Asc(cDigito) + 3
            cDigito = Chr(cDigito)
            cRegistro = cRegistro & cDigito
        Next
        serie_aleatoria = cRegistro
    End Function

    Public Function VerificaRegistro() As Boolean
        Dim numero, pregunta As String
        pregunta = GetSetting(Application.ProductName, "Configuraciones", "Estado", "xxxx")
        If pregunta = ClaveActivacion() Then
            Return True
        ElseIf pregunta = "xxxx" Then
            SaveSetting(Application.ProductName, "Configuraciones", "Estado", verifica_reg())
            If MsgBox("No tiene activada la clave de uso." & vbCr & "Por favor contactese con su proveedor" & vbCr & "Registro de Instalación : " & verifica_reg() & vbCr & vbCr & "Tiene la Clave de Activación?", vbExclamation + vbYesNo, "TellaTra") = vbYes Then
                numero = InputBox("Digite clave de activación", "TellaTra")
                If numero = ClaveActivacion() Then
                    SaveSetting(Application.ProductName, "Configuraciones", "Estado", numero)
                Else
                    ' A wrong key ends the whole process through End.
                    MsgBox("Sistema no Activado, verifique su clave de activación", vbCritical, "TellaTra")
                    End
                End If
            Else
                End
            End If

        ElseIf pregunta = verifica_reg() Then
            If MsgBox("No tiene activada la clave de uso." & vbCr & "Por favor contactese con su proveedor" & vbCr & "Registro de Instalación : " & serie_aleatoria() & vbCr & vbCr & "Tiene la Clave de Activación?", vbExclamation + vbYesNo, "TellaTra") = vbYes Then
                numero = InputBox("Digite clave de activación", "TellaTra")
                If numero = ClaveActivacion() Then
                    SaveSetting(Application.ProductName, "Configuraciones", "Estado", numero)
                Else
                    MsgBox("Sistema no Activado, verifique su clave de activación", vbCritical, "TellaTra")
                    End
                End If
            Else
                End
            End If

        Else
            ' Any other stored Estado value is treated as tampering and the process ends.
            MsgBox("Aplicacion manipulada." & vbCr & "NO DEBE USAR SOFTWARE PIRATA    " & vbCr & vbCr & "Contactarse con :  soporte@proveedor.example", vbCritical, "TellaTra")
            End
        End If

    End Function

    Public Function ClaveActivacion() As String
        Dim numero As String
        Dim r As Integer
        Dim Serie As String
        Dim conversion_1 As String
        numero = GetSetting("winnt", "qazxsw", "qwerty", "xxxx")
        If numero = "xxxx" Then
            ' Without a stored record the expected key is the empty string.
            Return ""
        Else
            For r = 1 To (Len(numero))
                ' Asc(3) is the code of the character 3, which is 51, so each character drops by
                ' 2; with the +3 from serie_aleatoria the record 4D5E gives the key 2B3C.
                conversion_1 = Chr(Asc(3) + Asc(Mid(numero, r, 1)) - 53)
                Serie &= conversion_1
            Next
            Return Serie
        End If



    End Function
End Module
