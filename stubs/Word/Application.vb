' Stands in for Microsoft Word's automation object (CreateObject("Word.Application")), which the spell check
' of the text boxes drives through WordBasic: a new document takes the text, ToolsSpelling finds nothing to
' change (no dictionary here), and the selection hands the text back with the closing paragraph mark Word
' keeps at the end of every document.
Imports System.Runtime.InteropServices

<ProgId("Word.Application")>
Public Class Application
    Public Property Visible As Boolean = True
    Public ReadOnly Property WordBasic As New WordBasic
    Public ReadOnly Property Documents As New Documents(Me)

    Public Sub Quit()
        WordBasic.FileClose()
    End Sub
End Class

Public Class WordBasic
    Private texto As String = Nothing
    Private seleccion As Boolean
    Private ReadOnly variables As New Dictionary(Of String, String)

    Public Sub FileNew()
        texto = ""
        seleccion = False
        variables.Clear()
    End Sub

    Friend Sub FileClose()
        texto = Nothing
        variables.Clear()
    End Sub

    Public Sub Insert(text As String)
        If texto Is Nothing Then Throw New COMException("This command is not available because no document is open.", &H800A1098)
        texto &= text
    End Sub

    Public Sub ToolsSpelling()
        If texto Is Nothing Then Throw New COMException("This command is not available because no document is open.", &H800A1098)
    End Sub

    Public Sub EditSelectAll()
        seleccion = texto IsNot Nothing
    End Sub

    Public ReadOnly Property Selection As String
        Get
            Return If(seleccion, texto & vbCr, "")
        End Get
    End Property

    Public Sub SetDocumentVar(name As String, value As String)
        variables(name) = value
    End Sub

    Public Function GetDocumentVar(name As String) As String
        Dim valor As String = Nothing
        Return If(variables.TryGetValue(name, valor), valor, "")
    End Function
End Class

Public Class Documents
    Private ReadOnly aplicacion As Application

    Friend Sub New(application As Application)
        aplicacion = application
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing)
        aplicacion.WordBasic.FileClose()
    End Sub
End Class
