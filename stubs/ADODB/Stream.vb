' Stand-in for the ADODB COM library, over ODBC: Stream (binary only: Open, Write, SaveToFile, Close).
Imports System.IO

Namespace ADODB

    Public Class Stream
        Private buf As MemoryStream
        Public Property Type As StreamTypeEnum = StreamTypeEnum.adTypeText

        Public ReadOnly Property State As Integer
            Get
                Return If(buf Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Sub Open(Optional Source As Object = Nothing, Optional Mode As Integer = 0, Optional Options As Integer = -1, Optional UserName As String = "", Optional Password As String = "")
            If buf IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            buf = New MemoryStream
        End Sub

        Public Sub Write(Buffer As Object)
            If buf Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            Dim b = CType(Buffer, Byte())
            buf.Write(b, 0, b.Length)
        End Sub

        ' Backslashes in the path are taken as folder separators.
        Public Sub SaveToFile(FileName As String, Optional Options As SaveOptionsEnum = SaveOptionsEnum.adSaveCreateNotExist)
            If buf Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If Path.DirectorySeparatorChar = "/"c Then FileName = FileName.Replace("\"c, "/"c)
            If Options <> SaveOptionsEnum.adSaveCreateOverWrite AndAlso File.Exists(FileName) Then Throw New IOException("Write to file failed.")
            File.WriteAllBytes(FileName, buf.ToArray())
        End Sub

        Public Sub Close()
            If buf Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            buf = Nothing
        End Sub
    End Class

End Namespace
