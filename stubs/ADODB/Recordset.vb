' Stand-in for the ADODB COM library, over ODBC: Recordset, Fields, Field.
' A recordset is a client-side copy of its rows (a DataTable of Object columns); every cursor and
' lock type behaves as a static keyset. AddNew/Update/Delete write back to the table named in the
' source "select ... from <table>", keyed by its primary (or unique) key, else by all original values.
Imports System.Collections.Generic
Imports System.Data
Imports System.Linq
Imports System.Text
Imports System.Text.RegularExpressions

Namespace ADODB

    Public Class Recordset
        Private tbl As DataTable
        Private view As New List(Of DataRow)
        Private pos As Integer
        Private skipNext As Boolean
        Private more As List(Of DataTable)
        Private conn As Connection
        Private srcSql As String
        Private srcValues As IList(Of Object)
        Private srcCmd As Command
        Private filterCrit As Criteria
        Private _filter As Object = ""
        Private _sort As String = ""
        Private keyCols As List(Of String), autoCol As String, keysRead As Boolean
        Friend Defs As New List(Of String)

        Public Property ActiveConnection As Object
        Public Property CursorLocation As CursorLocationEnum = CursorLocationEnum.adUseServer
        Public Property CursorType As CursorTypeEnum = CursorTypeEnum.adOpenForwardOnly
        Public Property LockType As LockTypeEnum = LockTypeEnum.adLockReadOnly
        Public ReadOnly Property Fields As Fields

        Public Sub New()
            Fields = New Fields(Me)
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return Fields(Index)
            End Get
        End Property

        Public ReadOnly Property State As Integer
            Get
                Return If(tbl Is Nothing, ObjectStateEnum.adStateClosed, ObjectStateEnum.adStateOpen)
            End Get
        End Property

        Public Sub Open(Optional Source As Object = Nothing, Optional ActiveConnection As Object = Nothing, Optional CursorType As CursorTypeEnum = CursorTypeEnum.adOpenUnspecified, Optional LockType As LockTypeEnum = LockTypeEnum.adLockUnspecified, Optional Options As Integer = -1)
            If tbl IsNot Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            If CursorType <> CursorTypeEnum.adOpenUnspecified Then Me.CursorType = CursorType
            If LockType <> LockTypeEnum.adLockUnspecified Then Me.LockType = LockType
            If TypeOf ActiveConnection Is String Then
                Dim c As New Connection
                c.Open(CStr(ActiveConnection))
                ActiveConnection = c
            End If
            If TypeOf ActiveConnection Is Connection Then Me.ActiveConnection = ActiveConnection
            Dim sql As String, values As IList(Of Object) = Nothing
            Dim cn As Connection = TryCast(Me.ActiveConnection, Connection)
            If TypeOf Source Is Command Then
                Dim cmd = CType(Source, Command)
                cn = cmd.ActiveConnection
                sql = cmd.CommandText
                values = cmd.Values(Nothing)
                srcCmd = cmd
            Else
                sql = If(TypeOf Source Is String, CStr(Source), "")
            End If
            If cn Is Nothing OrElse sql = "" Then
                If Defs.Count = 0 Then Throw New InvalidOperationException("Operation is not allowed on an object referencing a closed or invalid connection.")
                Dim t As New DataTable
                For Each d In Defs
                    t.Columns.Add(d, GetType(Object))
                Next
                Attach(Nothing, Nothing, Nothing, New List(Of DataTable) From {t})
                Return
            End If
            Dim affected As Integer
            Attach(cn, sql, values, cn.Run(sql, values, affected))
        End Sub

        ' Takes the results of a query: the first becomes the rows, the rest wait for NextRecordset.
        ' No result (a statement that returns no rows) leaves the recordset closed, as ADO does.
        Friend Sub Attach(c As Connection, sql As String, values As IList(Of Object), tables As List(Of DataTable))
            conn = c : srcSql = sql : srcValues = values
            If values Is Nothing Then srcCmd = Nothing
            If c IsNot Nothing Then ActiveConnection = c
            keysRead = False
            If tables.Count = 0 Then tbl = Nothing : view.Clear() : Return
            Load(tables(0))
            more = tables.Skip(1).ToList()
        End Sub

        Private Sub Load(t As DataTable)
            tbl = t
            _filter = "" : filterCrit = Nothing : _sort = ""
            Rebuild()
        End Sub

        Private Sub Rebuild()
            Dim rows = tbl.Rows.Cast(Of DataRow)().Where(Function(r) r.RowState <> DataRowState.Deleted AndAlso (filterCrit Is Nothing OrElse filterCrit.Eval(r)))
            If _sort <> "" Then
                Dim keys = _sort.Split(","c).Select(Function(s) s.Trim().Split({" "c}, StringSplitOptions.RemoveEmptyEntries)).Where(Function(p) p.Length > 0).ToList()
                rows = rows.OrderBy(Function(r) r, Comparer(Of DataRow).Create(
                    Function(a, b)
                        For Each k In keys
                            Dim c = Criteria.CompareValues(a(Col(k(0))), b(Col(k(0))))
                            If c <> 0 Then Return If(k.Length > 1 AndAlso k(1).ToUpper() = "DESC", -c, c)
                        Next
                        Return 0
                    End Function))
            End If
            view = rows.ToList()
            pos = 0 : skipNext = False
        End Sub

        Friend Function Col(name As Object) As Integer
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If TypeOf name Is String Then
                Dim s = CStr(name).Trim("["c, "]"c, "`"c)
                If tbl.Columns.Contains(s) Then Return tbl.Columns(s).Ordinal
            ElseIf IsNumeric(name) AndAlso CInt(name) >= 0 AndAlso CInt(name) < tbl.Columns.Count Then
                Return CInt(name)
            End If
            Throw New IndexOutOfRangeException("Item cannot be found in the collection corresponding to the requested name or ordinal.")
        End Function

        Friend ReadOnly Property ColumnCount As Integer
            Get
                Return If(tbl Is Nothing, Defs.Count, tbl.Columns.Count)
            End Get
        End Property

        Friend Function ColumnName(i As Integer) As String
            Return If(tbl Is Nothing, Defs(i), tbl.Columns(i).ColumnName)
        End Function

        Friend ReadOnly Property Current As DataRow
            Get
                If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                If pos < 0 OrElse pos >= view.Count OrElse view(pos).RowState = DataRowState.Deleted OrElse view(pos).RowState = DataRowState.Detached Then
                    Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
                End If
                Return view(pos)
            End Get
        End Property

        Public ReadOnly Property EOF As Boolean
            Get
                If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return pos >= view.Count
            End Get
        End Property

        Public ReadOnly Property BOF As Boolean
            Get
                If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
                Return pos < 0 OrElse view.Count = 0
            End Get
        End Property

        Public ReadOnly Property EditMode As EditModeEnum
            Get
                If tbl Is Nothing OrElse pos < 0 OrElse pos >= view.Count Then Return EditModeEnum.adEditNone
                Select Case view(pos).RowState
                    Case DataRowState.Added : Return EditModeEnum.adEditAdd
                    Case DataRowState.Modified : Return EditModeEnum.adEditInProgress
                End Select
                Return EditModeEnum.adEditNone
            End Get
        End Property

        ' A pending change is written before the cursor leaves the row, as ADO does.
        Private Sub Leave()
            If EditMode <> EditModeEnum.adEditNone Then SaveRow(view(pos))
        End Sub

        Public Sub MoveNext()
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If skipNext Then skipNext = False : Return
            If pos >= view.Count Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Leave() : pos += 1
        End Sub

        Public Sub MovePrevious()
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If pos < 0 Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Leave() : pos -= 1 : skipNext = False
        End Sub

        Public Sub MoveFirst()
            MoveTo(0)
        End Sub

        Public Sub MoveLast()
            MoveTo(view.Count - 1)
        End Sub

        Private Sub MoveTo(i As Integer)
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If view.Count = 0 Then Throw New InvalidOperationException("Either BOF or EOF is True, or the current record has been deleted. Requested operation requires a current record.")
            Leave() : pos = i : skipNext = False
        End Sub

        Public Sub AddNew(Optional FieldList As Object = Nothing, Optional Values As Object = Nothing)
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If pos >= 0 AndAlso pos < view.Count Then Leave()
            Dim r = tbl.NewRow()
            tbl.Rows.Add(r)
            view.Add(r) : pos = view.Count - 1 : skipNext = False
            If FieldList IsNot Nothing Then SetValues(FieldList, Values)
        End Sub

        Private Sub SetValues(FieldList As Object, Values As Object)
            If TypeOf FieldList Is Array AndAlso Not TypeOf FieldList Is String Then
                Dim f = CType(FieldList, Array), v = CType(Values, Array)
                For i = 0 To f.Length - 1
                    Fields(f.GetValue(i)).Value = v.GetValue(i)
                Next
            Else
                Fields(FieldList).Value = Values
            End If
        End Sub

        Public Sub Update(Optional Fields As Object = Nothing, Optional Values As Object = Nothing)
            If Fields IsNot Nothing Then SetValues(Fields, Values)
            SaveRow(Current)
        End Sub

        Public Sub CancelUpdate()
            If tbl Is Nothing OrElse pos < 0 OrElse pos >= view.Count Then Return
            Dim r = view(pos)
            If r.RowState = DataRowState.Added Then
                r.RejectChanges()
                view.RemoveAt(pos)
                If pos >= view.Count Then pos = view.Count - 1
                If pos < 0 Then pos = 0
            ElseIf r.RowState = DataRowState.Modified Then
                r.RejectChanges()
            End If
        End Sub

        Public Sub Delete(Optional AffectRecords As AffectEnum = AffectEnum.adAffectCurrent)
            Dim r = Current
            If r.RowState <> DataRowState.Added AndAlso conn IsNot Nothing Then
                Dim ps As New List(Of Object)
                Dim sql = "DELETE FROM " & TableName() & Where(r, ps)
                Dim n As Integer
                conn.Run(sql, ps, n)
            End If
            r.Delete()
            If r.RowState <> DataRowState.Detached Then r.AcceptChanges()
            view.RemoveAt(pos)
            skipNext = True
        End Sub

        ' Writes an added or changed row back to its table.
        Private Sub SaveRow(r As DataRow)
            If r.RowState <> DataRowState.Added AndAlso r.RowState <> DataRowState.Modified Then Return
            If conn Is Nothing Then r.AcceptChanges() : Return
            Dim table = TableName(), ps As New List(Of Object), sql As New StringBuilder
            ReadKeys()
            If r.RowState = DataRowState.Added Then
                Dim cols = tbl.Columns.Cast(Of DataColumn)().Where(Function(c) Not IsDBNull(r(c))).ToList()
                If cols.Count = 0 Then
                    sql.Append("INSERT INTO " & table & If(conn.IsSqlite, " DEFAULT VALUES", " () VALUES ()"))
                Else
                    sql.Append("INSERT INTO " & table & " (" & String.Join(", ", cols.Select(Function(c) Quote(c.ColumnName))) & ") VALUES (" & String.Join(", ", cols.Select(Function(c) "?")) & ")")
                    ps.AddRange(cols.Select(Function(c) AsColumn(c, r(c))))
                End If
                Dim n As Integer
                conn.Run(sql.ToString(), ps, n)
                If autoCol IsNot Nothing AndAlso IsDBNull(r(autoCol)) Then
                    Dim id = conn.Run(If(conn.IsSqlite, "SELECT last_insert_rowid()", "SELECT LAST_INSERT_ID()"), Nothing, n)
                    If id.Count > 0 AndAlso id(0).Rows.Count > 0 Then r(autoCol) = id(0).Rows(0)(0)
                End If
            Else
                Dim cols = tbl.Columns.Cast(Of DataColumn)().Where(Function(c) Not Object.Equals(r(c, DataRowVersion.Original), r(c, DataRowVersion.Current))).ToList()
                If cols.Count > 0 Then
                    sql.Append("UPDATE " & table & " SET " & String.Join(", ", cols.Select(Function(c) Quote(c.ColumnName) & " = ?")))
                    ps.AddRange(cols.Select(Function(c) AsColumn(c, r(c))))
                    sql.Append(Where(r, ps))
                    Dim n As Integer
                    conn.Run(sql.ToString(), ps, n)
                End If
            End If
            r.AcceptChanges()
        End Sub

        ' A value for a text column is sent as text, as ADO converts it (True -> "True").
        Private Shared Function AsColumn(c As DataColumn, v As Object) As Object
            If c.ExtendedProperties("type") Is GetType(String) AndAlso Not (TypeOf v Is String OrElse TypeOf v Is Byte() OrElse IsDBNull(v)) Then Return CStr(v)
            Return v
        End Function

        ' WHERE on the key columns' original values; without a usable key, on every original value
        ' that can be compared exactly (MySQL then touches one row at most).
        Private Function Where(r As DataRow, ps As List(Of Object)) As String
            ReadKeys()
            Dim ver = If(r.HasVersion(DataRowVersion.Original), DataRowVersion.Original, DataRowVersion.Current)
            Dim useKeys = keyCols.Count > 0 AndAlso keyCols.All(Function(k) tbl.Columns.Contains(k))
            Dim cols = If(useKeys, keyCols.Select(Function(k) tbl.Columns(k)), tbl.Columns.Cast(Of DataColumn)().Where(
                Function(c)
                    Dim v = r(c, ver)
                    Return Not (TypeOf v Is Byte() OrElse TypeOf v Is Double OrElse TypeOf v Is Single)
                End Function)).ToList()
            Dim parts As New List(Of String)
            For Each c In cols
                Dim v = r(c, ver)
                If IsDBNull(v) Then
                    parts.Add(Quote(c.ColumnName) & " IS NULL")
                Else
                    parts.Add(Quote(c.ColumnName) & " = ?") : ps.Add(v)
                End If
            Next
            If parts.Count = 0 Then Throw New InvalidOperationException("Row cannot be located for updating.")
            Return " WHERE " & String.Join(" AND ", parts) & If(useKeys OrElse conn.IsSqlite, "", " LIMIT 1")
        End Function

        ' The table of "select ... from <table>" in the source, quoted (db.table kept).
        Private Function TableName() As String
            Dim m = Regex.Match(If(srcSql, ""), "^\s*select\b.*?\bfrom\s+((?:`[^`]+`|[\w$]+)(?:\s*\.\s*(?:`[^`]+`|[\w$]+))?)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If Not m.Success Then Throw New InvalidOperationException("Insufficient base table information for updating or refreshing.")
            Return String.Join(".", m.Groups(1).Value.Split("."c).Select(Function(p) Quote(p.Trim().Trim("`"c))))
        End Function

        Private Shared Function Quote(name As String) As String
            Return "`" & name.Replace("`", "``") & "`"
        End Function

        ' Primary key (or a unique not-null column) and the auto-increment column of the source table.
        Private Sub ReadKeys()
            If keysRead Then Return
            keyCols = New List(Of String) : autoCol = Nothing
            Dim n As Integer, table = TableName()
            If conn.IsSqlite Then
                Dim info = conn.Run("PRAGMA table_info(" & table & ")", Nothing, n)
                If info.Count > 0 Then
                    For Each row As DataRow In info(0).Rows
                        If Val(row("pk").ToString()) > 0 Then keyCols.Add(row("name").ToString())
                    Next
                    If keyCols.Count = 1 AndAlso info(0).Select("name = '" & keyCols(0).Replace("'", "''") & "'")(0)("type").ToString().ToUpper() = "INTEGER" Then autoCol = keyCols(0)
                End If
            Else
                Dim info = conn.Run("SHOW COLUMNS FROM " & table, Nothing, n)(0)
                For Each row As DataRow In info.Rows
                    If row("Key").ToString() = "PRI" Then keyCols.Add(row("Field").ToString())
                    If row("Extra").ToString().ToLower().Contains("auto_increment") Then autoCol = row("Field").ToString()
                Next
                If keyCols.Count = 0 Then
                    For Each row As DataRow In info.Rows
                        If row("Key").ToString() = "UNI" AndAlso row("Null").ToString() = "NO" Then keyCols.Add(row("Field").ToString()) : Exit For
                    Next
                End If
            End If
            If autoCol IsNot Nothing AndAlso Not tbl.Columns.Contains(autoCol) Then autoCol = Nothing
            keysRead = True
        End Sub

        Public Sub Requery(Optional Options As Integer = -1)
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If conn Is Nothing Then
                Rebuild()
                Return
            End If
            Dim f = _filter, s = _sort, n As Integer
            If srcCmd IsNot Nothing Then srcValues = srcCmd.Values(Nothing)
            Dim tables = conn.Run(srcSql, srcValues, n)
            If tables.Count = 0 Then Return
            Load(tables(0))
            more = tables.Skip(1).ToList()
            If s <> "" Then _sort = s
            Filter = f
        End Sub

        Public Sub Close()
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            tbl = Nothing : view.Clear() : more = Nothing
        End Sub

        Public Function NextRecordset(Optional ByRef RecordsAffected As Object = Nothing) As Recordset
            If more Is Nothing OrElse more.Count = 0 Then Return Nothing
            Dim rs As New Recordset
            rs.Attach(conn, srcSql, srcValues, more)
            more = Nothing
            Return rs
        End Function

        ' ADO criteria: "col = 'x'", "col like 'a*'", joined by AND/OR; "" or 0 (adFilterNone) clears.
        Public Property Filter As Object
            Get
                Return _filter
            End Get
            Set(value As Object)
                If tbl IsNot Nothing AndAlso pos >= 0 AndAlso pos < view.Count Then Leave()
                Dim s = If(value Is Nothing OrElse (Not TypeOf value Is String AndAlso IsNumeric(value)), "", CStr(value))
                _filter = If(s = "" AndAlso value IsNot Nothing AndAlso Not TypeOf value Is String, value, s)
                filterCrit = If(s.Trim() = "", Nothing, New Criteria(s))
                If tbl IsNot Nothing Then Rebuild()
            End Set
        End Property

        ' "col [ASC|DESC], ..."
        Public Property Sort As String
            Get
                Return _sort
            End Get
            Set(value As String)
                If tbl IsNot Nothing AndAlso pos >= 0 AndAlso pos < view.Count Then Leave()
                _sort = If(value, "").Trim()
                If tbl IsNot Nothing Then Rebuild()
            End Set
        End Property

        ' Moves to the first row matching the criteria from the current one (after SkipRecords), else to EOF/BOF.
        Public Sub Find(Criteria As String, Optional SkipRecords As Integer = 0, Optional SearchDirection As SearchDirectionEnum = SearchDirectionEnum.adSearchForward, Optional Start As Object = Nothing)
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If pos >= 0 AndAlso pos < view.Count Then Leave()
            Dim c As New Criteria(Criteria), stp = If(SearchDirection = SearchDirectionEnum.adSearchBackward, -1, 1)
            Dim i = If(skipNext AndAlso stp = 1, pos, pos + stp * SkipRecords)
            skipNext = False
            While i >= 0 AndAlso i < view.Count
                If c.Eval(view(i)) Then pos = i : Return
                i += stp
            End While
            pos = If(stp = 1, view.Count, -1)
        End Sub

        ' adClipString: the rows from the current one, columns and rows delimited; moves to EOF.
        Public Function GetString(Optional StringFormat As StringFormatEnum = StringFormatEnum.adClipString, Optional NumRows As Integer = -1, Optional ColumnDelimeter As String = vbTab, Optional RowDelimeter As String = vbCr, Optional NullExpr As String = "") As String
            If tbl Is Nothing Then Throw New InvalidOperationException("Operation is not allowed when the object is closed.")
            If String.IsNullOrEmpty(ColumnDelimeter) Then ColumnDelimeter = vbTab
            If String.IsNullOrEmpty(RowDelimeter) Then RowDelimeter = vbCr
            Dim sb As New StringBuilder, k = 0
            If pos < 0 Then pos = 0
            While pos < view.Count AndAlso (NumRows < 0 OrElse k < NumRows)
                Dim r = view(pos)
                sb.Append(String.Join(ColumnDelimeter, r.ItemArray.Select(Function(v) If(IsDBNull(v), NullExpr, Convert.ToString(v))))).Append(RowDelimeter)
                pos += 1 : k += 1
            End While
            Return sb.ToString()
        End Function
    End Class

    Public Class RecordsetClass
        Inherits Recordset
    End Class

    Public Class Fields
        Implements IEnumerable
        Private ReadOnly rs As Recordset

        Friend Sub New(owner As Recordset)
            rs = owner
        End Sub

        Default Public ReadOnly Property Item(Index As Object) As Field
            Get
                Return New Field(rs, rs.Col(Index))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return rs.ColumnCount
            End Get
        End Property

        ' Defines a column of a recordset made in memory (before Open with no connection).
        Public Sub Append(Name As String, Type As DataTypeEnum, Optional DefinedSize As Integer = 0, Optional Attrib As FieldAttributeEnum = FieldAttributeEnum.adFldUnspecified, Optional FieldValue As Object = Nothing)
            If rs.State = ObjectStateEnum.adStateOpen Then Throw New InvalidOperationException("Operation is not allowed when the object is open.")
            rs.Defs.Add(Name)
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Enumerable.Range(0, Count).Select(Function(i) Item(i)).GetEnumerator()
        End Function
    End Class

    Public Class Field
        Private ReadOnly rs As Recordset
        Private ReadOnly ix As Integer

        Friend Sub New(owner As Recordset, index As Integer)
            rs = owner : ix = index
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return rs.ColumnName(ix)
            End Get
        End Property

        ' DBNull for NULL; setting it edits the current row (written back by Update or on leaving the row).
        Public Property Value As Object
            Get
                Return rs.Current(ix)
            End Get
            Set(v As Object)
                rs.Current(ix) = If(v, DBNull.Value)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return Convert.ToString(Value)
        End Function
    End Class

    ' ADO filter/find criteria, evaluated over a row: comparisons (= <> < > <= >= LIKE, IS [NOT] NULL)
    ' joined by AND/OR, with parentheses. Strings compare case-insensitively; LIKE takes * or % wildcards.
    Friend Class Criteria
        Private ReadOnly tokens As New List(Of String)
        Private p As Integer
        Private ReadOnly root As Func(Of DataRow, Boolean)

        Public Sub New(text As String)
            For Each m As Match In Regex.Matches(text, "'(?:[^']|'')*'|#[^#]*#|<=|>=|<>|[=<>()]|\[[^\]]*\]|[^\s=<>()']+")
                tokens.Add(m.Value)
            Next
            root = ParseOr()
            If p < tokens.Count Then Throw New ArgumentException("Bad filter or find criteria: " & text)
        End Sub

        Public Function Eval(r As DataRow) As Boolean
            Return root(r)
        End Function

        Private Function Peek() As String
            Return If(p < tokens.Count, tokens(p), "")
        End Function

        Private Function ParseOr() As Func(Of DataRow, Boolean)
            Dim a = ParseAnd()
            While Peek().ToUpper() = "OR"
                p += 1
                Dim l = a, r = ParseAnd()
                a = Function(row) l(row) OrElse r(row)
            End While
            Return a
        End Function

        Private Function ParseAnd() As Func(Of DataRow, Boolean)
            Dim a = ParseCond()
            While Peek().ToUpper() = "AND"
                p += 1
                Dim l = a, r = ParseCond()
                a = Function(row) l(row) AndAlso r(row)
            End While
            Return a
        End Function

        Private Function ParseCond() As Func(Of DataRow, Boolean)
            If Peek() = "(" Then
                p += 1
                Dim e = ParseOr()
                p += 1
                Return e
            End If
            Dim colName = Peek().Trim("["c, "]"c) : p += 1
            Dim op = Peek().ToUpper() : p += 1
            If op = "IS" Then
                Dim negate = Peek().ToUpper() = "NOT"
                If negate Then p += 1
                p += 1
                Return Function(row) IsDBNull(row(colName)) <> negate
            End If
            Dim lit = Peek() : p += 1
            Dim value As Object
            If lit.StartsWith("'") Then
                value = lit.Substring(1, lit.Length - 2).Replace("''", "'")
            ElseIf lit.StartsWith("#") Then
                value = CDate(lit.Trim("#"c))
            ElseIf lit.ToUpper() = "NULL" Then
                value = Nothing
            Else
                value = lit
            End If
            If op = "LIKE" Then
                Dim rx As New Regex("^" & Regex.Escape(CStr(value)).Replace("\*", ".*").Replace("%", ".*") & "$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                Return Function(row) Not IsDBNull(row(colName)) AndAlso rx.IsMatch(Convert.ToString(row(colName)))
            End If
            Return Function(row)
                       Dim v = row(colName)
                       If value Is Nothing OrElse IsDBNull(v) Then
                           Dim same = (value Is Nothing) = IsDBNull(v)
                           Return If(op = "=", same, If(op = "<>", Not same, False))
                       End If
                       Dim c = CompareValues(v, value)
                       Select Case op
                           Case "=" : Return c = 0
                           Case "<>" : Return c <> 0
                           Case "<" : Return c < 0
                           Case ">" : Return c > 0
                           Case "<=" : Return c <= 0
                           Case ">=" : Return c >= 0
                       End Select
                       Throw New ArgumentException("Bad operator in criteria: " & op)
                   End Function
        End Function

        ' Numbers and dates by value (a text side converted), anything else as text ignoring case; NULL first.
        Public Shared Function CompareValues(a As Object, b As Object) As Integer
            If IsDBNull(a) OrElse IsDBNull(b) Then Return If(IsDBNull(a), 0, 1) - If(IsDBNull(b), 0, 1)
            Dim da As Double, db As Double
            If (IsNum(a) OrElse IsNum(b)) AndAlso Double.TryParse(Convert.ToString(a), da) AndAlso Double.TryParse(Convert.ToString(b), db) Then Return da.CompareTo(db)
            If (TypeOf a Is Date OrElse TypeOf b Is Date) AndAlso IsDate(a) AndAlso IsDate(b) Then Return CDate(a).CompareTo(CDate(b))
            Return String.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.OrdinalIgnoreCase)
        End Function

        Private Shared Function IsNum(v As Object) As Boolean
            Return TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Short OrElse TypeOf v Is Byte OrElse TypeOf v Is Decimal OrElse
                   TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is ULong OrElse TypeOf v Is UInteger OrElse TypeOf v Is SByte OrElse TypeOf v Is UShort
        End Function
    End Class

End Namespace
