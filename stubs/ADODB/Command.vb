' Stand-in for the ADODB COM library, over ODBC: Command, Parameters, Parameter (positional "?" values).
Imports System.Collections.Generic
Imports System.Linq

Namespace ADODB

    Public Class Command
        Public Property ActiveConnection As Connection
        Public Property CommandText As String = ""
        Public Property CommandType As CommandTypeEnum = CommandTypeEnum.adCmdText
        Public ReadOnly Property Parameters As New Parameters

        Public Sub let_ActiveConnection(value As Object)
            If TypeOf value Is String Then
                Dim c As New Connection
                c.Open(CStr(value))
                value = c
            End If
            ActiveConnection = CType(value, Connection)
        End Sub

        Public Function CreateParameter(Optional Name As String = "", Optional Type As DataTypeEnum = DataTypeEnum.adEmpty, Optional Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput, Optional Size As Integer = 0, Optional Value As Object = Nothing) As Parameter
            Return New Parameter With {.Name = Name, .Type = Type, .Direction = Direction, .Size = Size, .Value = Value}
        End Function

        ' Runs the command; a query gives an open Recordset, anything else a closed one.
        ' Parameters, when given as an array, replace the values of the Parameters collection.
        Public Function Execute(Optional ByRef RecordsAffected As Object = Nothing, Optional ByRef Parameters As Object = Nothing, Optional Options As Integer = -1) As Recordset
            If ActiveConnection Is Nothing Then Throw New InvalidOperationException("The connection cannot be used to perform this operation. It is either closed or invalid in this context.")
            Dim values = Me.Values(Parameters)
            Dim affected As Integer
            Dim tables = ActiveConnection.Run(CommandText, values, affected)
            RecordsAffected = affected
            Dim rs As New Recordset
            rs.Attach(ActiveConnection, CommandText, values, tables)
            Return rs
        End Function

        Friend Function Values(override As Object) As IList(Of Object)
            If TypeOf override Is Array AndAlso CType(override, Array).Length > 0 Then
                Return CType(override, Array).Cast(Of Object)().Select(Function(v, i) If(i < Parameters.Count, Parameters(i).Coerce(v), If(TypeOf v Is Boolean, CStr(v), v))).ToList()
            End If
            Return Parameters.Items.Select(Function(p) p.Coerce(p.Value)).ToList()
        End Function
    End Class

    Public Class CommandClass
        Inherits Command
    End Class

    Public Class Parameters
        Implements IEnumerable
        Friend ReadOnly Items As New List(Of Parameter)

        Public Sub Append([Object] As Object)
            Items.Add(CType([Object], Parameter))
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Parameter
            Get
                If TypeOf Index Is String Then Return Items.First(Function(p) String.Equals(p.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                Return Items(CInt(Index))
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Items.GetEnumerator()
        End Function
    End Class

    Public Class Parameter
        Public Property Name As String = ""
        Public Property Type As DataTypeEnum
        Public Property Direction As ParameterDirectionEnum = ParameterDirectionEnum.adParamInput
        Public Property Size As Integer
        Public Property Value As Object

        ' The value as the declared type sends it: text types as text (True -> "True"), numbers as numbers.
        Friend Function Coerce(v As Object) As Object
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            Select Case Type
                Case DataTypeEnum.adVarChar, DataTypeEnum.adVarWChar, DataTypeEnum.adLongVarChar, DataTypeEnum.adLongVarWChar
                    Return If(TypeOf v Is Byte(), v, CStr(v))
                Case DataTypeEnum.adInteger : Return CInt(v)
                Case DataTypeEnum.adDouble : Return CDbl(v)
            End Select
            Return v
        End Function
    End Class

End Namespace
