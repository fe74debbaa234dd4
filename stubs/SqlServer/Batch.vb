' Runs one T-SQL batch for the SQL Server stand-in with SQL Server's meaning: the control flow
' (DECLARE, SET, SELECT @v =, IF, WHILE, BEGIN/END, cursors) runs here, and each query or change is
' handed to PostgreSQL, its results written back as TDS tokens.
Imports System.IO
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql
Imports NpgsqlTypes

Friend Class Variable
    Public Type As SqlDataTypeReference
    Public Value As Object = DBNull.Value
    ' Strings go as "unknown", so PostgreSQL converts them to the column's type as SQL Server does.
    Public DbType As NpgsqlDbType = NpgsqlDbType.Unknown
End Class

Friend Class Batch
    Private Const CmdSelect As Integer = &HC1, CmdInsert As Integer = &HC3, CmdDelete As Integer = &HC4, CmdUpdate As Integer = &HC5

    Private ReadOnly _pg As NpgsqlConnection
    Private ReadOnly _out As TokenWriter
    Private ReadOnly _doneToken As Byte
    Private ReadOnly _variables As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _cursors As New Dictionary(Of String, SelectStatement)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _cursorRows As New Dictionary(Of String, Queue(Of Object()))(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly ServerName As String
    Public ReadOnly Database As String
    Public FetchStatus As Integer = -1
    Public RowCount As Integer

    Public Sub New(ByVal pg As NpgsqlConnection, ByVal out As TokenWriter, ByVal inProcedure As Boolean, ByVal serverName As String, ByVal database As String)
        _pg = pg
        _out = out
        _doneToken = CByte(If(inProcedure, &HFF, &HFD))
        Me.ServerName = serverName
        Me.Database = database
    End Sub

    ' A parameter of an sp_executesql call.
    Public Sub AddParameter(ByVal name As String, ByVal value As Object)
        Dim v As New Variable With {.Value = value}
        If TypeOf value Is Integer Then v.DbType = NpgsqlDbType.Integer
        If TypeOf value Is Long Then v.DbType = NpgsqlDbType.Bigint
        If TypeOf value Is Decimal Then v.DbType = NpgsqlDbType.Numeric
        If TypeOf value Is Double Then v.DbType = NpgsqlDbType.Double
        If TypeOf value Is DateTime Then v.DbType = NpgsqlDbType.Timestamp
        If TypeOf value Is Boolean Then v.DbType = NpgsqlDbType.Boolean
        If TypeOf value Is Byte() Then v.DbType = NpgsqlDbType.Bytea
        _variables(name) = v
    End Sub

    Public Function GetVariable(ByVal name As String) As Variable
        Dim v As Variable = Nothing
        If Not _variables.TryGetValue(name, v) Then Throw New BatchException(137, "Must declare the scalar variable """ & name & """.")
        Return v
    End Function

    ' Runs the batch; an error ends it with an ERROR token, as a failing statement does.
    Public Sub Run(ByVal sql As String)
        ' Any error ends the whole batch here. SQL Server instead goes on with the next statement
        ' after an error that only ends its own statement, such as a constraint violation.
        Try
            Dim errors As IList(Of ParseError) = Nothing
            Dim script As TSqlFragment = New TSql150Parser(False).Parse(New StringReader(sql), errors)
            If errors.Count > 0 Then Throw New BatchException(102, "Incorrect syntax near '" & errors(0).Message & "' (line " & errors(0).Line & ").")
            For Each b As TSqlBatch In CType(script, TSqlScript).Batches
                For Each statement As TSqlStatement In b.Statements
                    Execute(statement)
                Next
            Next
        Catch ex As ReturnException
        Catch ex As BatchException
            Console.Error.WriteLine("Error " & ex.Number & ": " & ex.Message & " in: " & sql)
            _out.ErrorToken(ex.Number, ex.Message, ServerName)
            _out.Done(_doneToken, &H2 Or &H1, 0, 0)
        Catch ex As PostgresException
            Console.Error.WriteLine("Error: " & ex.MessageText & " in: " & sql)
            ' Every PostgreSQL error goes back as number 50000. SQL Server gives each fault its
            ' own number, such as 2627 for a PRIMARY KEY or UNIQUE constraint violation.
            _out.ErrorToken(50000, ex.MessageText, ServerName)
            _out.Done(_doneToken, &H2 Or &H1, 0, 0)
        Catch ex As Exception When TypeOf ex Is NotSupportedException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is KeyNotFoundException
            Console.Error.WriteLine("Error: " & ex.Message & " in: " & sql)
            _out.ErrorToken(50000, ex.Message, ServerName)
            _out.Done(_doneToken, &H2 Or &H1, 0, 0)
        End Try
    End Sub

    Private Sub Execute(ByVal statement As TSqlStatement)
        Select Case True
            Case TypeOf statement Is DeclareVariableStatement
                For Each d As DeclareVariableElement In CType(statement, DeclareVariableStatement).Declarations
                    Dim v As New Variable With {.Type = TryCast(d.DataType, SqlDataTypeReference)}
                    v.DbType = DbTypeOf(v.Type)
                    _variables(d.VariableName.Value) = v
                    If d.Value IsNot Nothing Then Assign(v, Scalar(d.Value))
                Next
            Case TypeOf statement Is SetVariableStatement
                Dim s As SetVariableStatement = CType(statement, SetVariableStatement)
                Assign(GetVariable(s.Variable.Name), Scalar(s.Expression))
            Case TypeOf statement Is SelectStatement
                RunSelect(CType(statement, SelectStatement))
            Case TypeOf statement Is IfStatement
                Dim s As IfStatement = CType(statement, IfStatement)
                If Test(s.Predicate, s.FirstTokenIndex + 1, s.ThenStatement.FirstTokenIndex - 1) Then
                    Execute(s.ThenStatement)
                ElseIf s.ElseStatement IsNot Nothing Then
                    Execute(s.ElseStatement)
                End If
            Case TypeOf statement Is WhileStatement
                Dim s As WhileStatement = CType(statement, WhileStatement)
                Try
                    While Test(s.Predicate, s.FirstTokenIndex + 1, s.Statement.FirstTokenIndex - 1)
                        Execute(s.Statement)
                    End While
                Catch ex As BreakException
                End Try
            Case TypeOf statement Is BreakStatement
                Throw New BreakException()
            Case TypeOf statement Is ReturnStatement
                Throw New ReturnException()
            Case TypeOf statement Is BeginEndBlockStatement
                For Each inner As TSqlStatement In CType(statement, BeginEndBlockStatement).StatementList.Statements
                    Execute(inner)
                Next
            Case TypeOf statement Is DeclareCursorStatement
                Dim s As DeclareCursorStatement = CType(statement, DeclareCursorStatement)
                _cursors(s.Name.Value) = s.CursorDefinition.Select
            Case TypeOf statement Is OpenCursorStatement
                Dim name As String = CType(statement, OpenCursorStatement).Cursor.Name.Value
                Dim rows As New Queue(Of Object())
                ' OPEN reads every row at once, so FETCH never sees changes made to the table
                ' afterwards, unlike the dynamic cursor SQL Server makes by default.
                For Each row As Object() In Query(_cursors(name)).Rows
                    rows.Enqueue(row)
                Next
                _cursorRows(name) = rows
            Case TypeOf statement Is FetchCursorStatement
                Dim s As FetchCursorStatement = CType(statement, FetchCursorStatement)
                Dim rows As Queue(Of Object()) = _cursorRows(s.Cursor.Name.Value)
                FetchStatus = If(rows.Count > 0, 0, -1)
                If rows.Count > 0 Then
                    Dim row As Object() = rows.Dequeue()
                    For i As Integer = 0 To s.IntoVariables.Count - 1
                        Assign(GetVariable(s.IntoVariables(i).Name), row(i))
                    Next
                End If
            Case TypeOf statement Is CloseCursorStatement
                _cursorRows.Remove(CType(statement, CloseCursorStatement).Cursor.Name.Value)
            Case TypeOf statement Is DeallocateCursorStatement
                _cursors.Remove(CType(statement, DeallocateCursorStatement).Cursor.Name.Value)
            ' PRINT, SET options and BEGIN or COMMIT TRANSACTION do nothing here. No message goes
            ' to the client and no transaction is opened, so each change stays committed on its
            ' own even if a later statement fails.
            Case TypeOf statement Is PredicateSetStatement, TypeOf statement Is PrintStatement,
                 TypeOf statement Is BeginTransactionStatement, TypeOf statement Is CommitTransactionStatement
            Case TypeOf statement Is UpdateStatement
                Change(UpdateText(CType(statement, UpdateStatement)), CmdUpdate)
            Case TypeOf statement Is InsertStatement
                Change(New Translator(statement, Me), CmdInsert)
            Case TypeOf statement Is DeleteStatement
                Change(New Translator(statement, Me), CmdDelete)
            Case Else
                Change(New Translator(statement, Me), 0)
        End Select
    End Sub

    ' SELECT @a = x, @b = y ... keeps the last row's values; any other SELECT returns its rows.
    Private Sub RunSelect(ByVal s As SelectStatement)
        Dim spec As QuerySpecification = TryCast(s.QueryExpression, QuerySpecification)
        If spec IsNot Nothing AndAlso spec.SelectElements.Count > 0 AndAlso TypeOf spec.SelectElements(0) Is SelectSetVariable Then
            Dim t As New Translator(s, Me)
            Dim sql As String = t.Render(s.FirstTokenIndex, spec.SelectElements(0).FirstTokenIndex - 1)
            For i As Integer = 0 To spec.SelectElements.Count - 1
                Dim e As SelectSetVariable = CType(spec.SelectElements(i), SelectSetVariable)
                sql &= If(i > 0, ", ", "") & t.Render(e.Expression)
            Next
            sql &= t.Render(spec.SelectElements(spec.SelectElements.Count - 1).LastTokenIndex + 1, s.LastTokenIndex)
            Dim result As ResultSet = Query(sql, t.Parameters)
            If result.Rows.Count > 0 Then
                Dim last As Object() = result.Rows(result.Rows.Count - 1)
                For i As Integer = 0 To spec.SelectElements.Count - 1
                    Assign(GetVariable(CType(spec.SelectElements(i), SelectSetVariable).Variable.Name), last(i))
                Next
            End If
            RowCount = result.Rows.Count
            Return
        End If
        Dim rows As ResultSet = Query(s)
        rows.Write(_out)
        RowCount = rows.Rows.Count
        _out.Done(_doneToken, &H1 Or &H10, CmdSelect, rows.Rows.Count)
    End Sub

    ' UPDATE alias SET ... FROM table alias [JOIN other ON c] ... becomes PostgreSQL's
    ' UPDATE table alias SET ... FROM other WHERE c AND ...
    Private Function UpdateText(ByVal s As UpdateStatement) As Translator
        Dim t As New Translator(s, Me)
        Dim spec As UpdateSpecification = s.UpdateSpecification
        If spec.FromClause Is Nothing Then Return t
        Dim targetName As String = CType(spec.Target, NamedTableReference).SchemaObject.BaseIdentifier.Value
        Dim tables As New List(Of TableReference)
        Dim conditions As New List(Of String)
        For Each ref As TableReference In spec.FromClause.TableReferences
            Flatten(ref, tables, conditions, t)
        Next
        Dim target As NamedTableReference = tables.OfType(Of NamedTableReference).First(
            Function(n) String.Equals(If(n.Alias?.Value, n.SchemaObject.BaseIdentifier.Value), targetName, StringComparison.OrdinalIgnoreCase))
        tables.Remove(target)
        If spec.WhereClause IsNot Nothing Then conditions.Add(t.Render(spec.WhereClause.SearchCondition))
        Dim sql As String = "UPDATE " & t.Render(target) & " SET " & String.Join(", ", spec.SetClauses.Select(Function(c) t.Render(c)))
        If tables.Count > 0 Then sql &= " FROM " & String.Join(", ", tables.Select(Function(r) t.Render(r)))
        If conditions.Count > 0 Then sql &= " WHERE " & String.Join(" AND ", conditions.Select(Function(c) "(" & c & ")"))
        t.Text = sql
        Return t
    End Function

    Private Shared Sub Flatten(ByVal ref As TableReference, ByVal tables As List(Of TableReference), ByVal conditions As List(Of String), ByVal t As Translator)
        Dim join As QualifiedJoin = TryCast(ref, QualifiedJoin)
        If join IsNot Nothing AndAlso join.QualifiedJoinType = QualifiedJoinType.Inner Then
            Flatten(join.FirstTableReference, tables, conditions, t)
            Flatten(join.SecondTableReference, tables, conditions, t)
            conditions.Add(t.Render(join.SearchCondition))
        Else
            tables.Add(ref)
        End If
    End Sub

    Private Sub Change(ByVal t As Translator, ByVal curCmd As Integer)
        Using cmd As New NpgsqlCommand(t.Text, _pg)
            cmd.Parameters.AddRange(t.Parameters.ToArray())
            RowCount = Math.Max(cmd.ExecuteNonQuery(), 0)
        End Using
        _out.Done(_doneToken, &H1 Or If(curCmd <> 0, &H10, 0), curCmd, RowCount)
    End Sub

    Private Function Query(ByVal s As SelectStatement) As ResultSet
        Dim t As New Translator(s, Me)
        Return Query(t.Text, t.Parameters)
    End Function

    Private Function Query(ByVal sql As String, ByVal parameters As List(Of NpgsqlParameter)) As ResultSet
        Using cmd As New NpgsqlCommand(sql, _pg)
            cmd.Parameters.AddRange(parameters.ToArray())
            Using reader As NpgsqlDataReader = cmd.ExecuteReader()
                Return ResultSet.Read(reader)
            End Using
        End Using
    End Function

    Private Function Scalar(ByVal e As ScalarExpression) As Object
        Dim t As New Translator(e, Me)
        Return Query("SELECT " & t.Render(e), t.Parameters).Rows(0)(0)
    End Function

    ' The condition's text runs from after IF or WHILE to its statement (an EXISTS predicate's own
    ' range leaves out the EXISTS keyword).
    Private Function Test(ByVal p As BooleanExpression, ByVal first As Integer, ByVal last As Integer) As Boolean
        Dim t As New Translator(p, Me)
        Return CInt(Query("SELECT CASE WHEN " & t.Render(first, last) & " THEN 1 ELSE 0 END", t.Parameters).Rows(0)(0)) = 1
    End Function

    ' A value takes the variable's declared type, as an assignment does in SQL Server.
    Private Shared Sub Assign(ByVal v As Variable, ByVal value As Object)
        If value Is Nothing OrElse TypeOf value Is DBNull OrElse v.Type Is Nothing Then
            v.Value = If(value, DBNull.Value)
            Return
        End If
        Dim args As IList(Of Literal) = v.Type.Parameters
        Select Case v.Type.SqlDataTypeOption
            ' Converting to int rounds here, so Convert.ToInt32 gives 4 for 3.7 and 2 for 2.5,
            ' where SQL Server truncates 3.7 to 3. The smaller ranges of smallint and tinyint are
            ' not checked either, which SQL Server rejects with an overflow error.
            Case SqlDataTypeOption.Int, SqlDataTypeOption.SmallInt, SqlDataTypeOption.TinyInt : v.Value = Convert.ToInt32(value)
            Case SqlDataTypeOption.BigInt : v.Value = Convert.ToInt64(value)
            Case SqlDataTypeOption.Decimal, SqlDataTypeOption.Numeric
                v.Value = Math.Round(Convert.ToDecimal(value), If(args.Count > 1, CInt(args(1).Value), 0), MidpointRounding.AwayFromZero)
            Case SqlDataTypeOption.Money, SqlDataTypeOption.SmallMoney : v.Value = Math.Round(Convert.ToDecimal(value), 4, MidpointRounding.AwayFromZero)
            ' Real is kept as a double here, without SQL Server's single-precision rounding.
            Case SqlDataTypeOption.Float, SqlDataTypeOption.Real : v.Value = Convert.ToDouble(value)
            Case SqlDataTypeOption.DateTime, SqlDataTypeOption.SmallDateTime, SqlDataTypeOption.Date, SqlDataTypeOption.DateTime2
                ' The full value is kept here: a date variable keeps its time of day, and datetime
                ' or smalldatetime values are not rounded to SQL Server's 1/300-second or
                ' one-minute steps.
                v.Value = Convert.ToDateTime(value, Globalization.CultureInfo.InvariantCulture)
            Case SqlDataTypeOption.Bit : v.Value = Convert.ToBoolean(value)
            Case SqlDataTypeOption.Char, SqlDataTypeOption.NChar, SqlDataTypeOption.VarChar, SqlDataTypeOption.NVarChar
                Dim text As String = Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)
                ' A char or nchar value is not padded with spaces to its length as in SQL Server.
                ' A type declared without a length is not cut at all, although a varchar declared
                ' that way holds one character in SQL Server.
                If args.Count > 0 AndAlso Not args(0).Value.Equals("max", StringComparison.OrdinalIgnoreCase) Then text = Left(text, CInt(args(0).Value))
                v.Value = text
            Case Else : v.Value = value
        End Select
    End Sub

    Private Shared Function DbTypeOf(ByVal type As SqlDataTypeReference) As NpgsqlDbType
        If type Is Nothing Then Return NpgsqlDbType.Unknown
        Select Case type.SqlDataTypeOption
            Case SqlDataTypeOption.Int, SqlDataTypeOption.SmallInt, SqlDataTypeOption.TinyInt : Return NpgsqlDbType.Integer
            Case SqlDataTypeOption.BigInt : Return NpgsqlDbType.Bigint
            Case SqlDataTypeOption.Decimal, SqlDataTypeOption.Numeric, SqlDataTypeOption.Money, SqlDataTypeOption.SmallMoney : Return NpgsqlDbType.Numeric
            Case SqlDataTypeOption.Float, SqlDataTypeOption.Real : Return NpgsqlDbType.Double
            Case SqlDataTypeOption.DateTime, SqlDataTypeOption.SmallDateTime, SqlDataTypeOption.Date, SqlDataTypeOption.DateTime2 : Return NpgsqlDbType.Timestamp
            Case SqlDataTypeOption.Bit : Return NpgsqlDbType.Boolean
            Case Else : Return NpgsqlDbType.Text
        End Select
    End Function
End Class

' The rows of one query, and the kinds of column they go back to the client as.
Friend Class ResultSet
    Public ReadOnly Names As New List(Of String)
    Public ReadOnly Kinds As New List(Of ColumnKind)
    Public ReadOnly Scales As New List(Of Integer)
    Public ReadOnly Rows As New List(Of Object())

    Public Shared Function Read(ByVal reader As NpgsqlDataReader) As ResultSet
        Dim result As New ResultSet
        For i As Integer = 0 To reader.FieldCount - 1
            result.Names.Add(reader.GetName(i))
            result.Kinds.Add(KindOf(reader.GetFieldType(i)))
            result.Scales.Add(0)
        Next
        While reader.Read()
            Dim row(reader.FieldCount - 1) As Object
            reader.GetValues(row)
            For i As Integer = 0 To row.Length - 1
                ' The scale comes from the values read, the largest seen up to 10, not from the
                ' column's declared scale as SQL Server reports it. A column of only whole numbers
                ' or only nulls reports scale 0.
                If TypeOf row(i) Is Decimal Then result.Scales(i) = Math.Min(10, Math.Max(result.Scales(i), (Decimal.GetBits(CDec(row(i)))(3) >> 16) And &HFF))
            Next
            result.Rows.Add(row)
        End While
        Return result
    End Function

    Private Shared Function KindOf(ByVal type As Type) As ColumnKind
        Select Case True
            Case type Is GetType(Short) : Return ColumnKind.Int2
            Case type Is GetType(Integer) : Return ColumnKind.Int4
            Case type Is GetType(Long) : Return ColumnKind.Int8
            Case type Is GetType(Double), type Is GetType(Single) : Return ColumnKind.Float8
            Case type Is GetType(Decimal) : Return ColumnKind.Numeric
            Case type Is GetType(DateTime) : Return ColumnKind.Timestamp
            Case type Is GetType(Boolean) : Return ColumnKind.Bit
            Case type Is GetType(Byte()) : Return ColumnKind.Binary
            Case Else : Return ColumnKind.Text
        End Select
    End Function

    Public Sub Write(ByVal out As TokenWriter)
        out.ColumnMetadata(Names, Kinds, Scales)
        For Each row As Object() In Rows
            out.Row(row, Kinds, Scales)
        Next
    End Sub
End Class

Friend Class BatchException
    Inherits Exception
    Public ReadOnly Number As Integer
    Public Sub New(ByVal number As Integer, ByVal message As String)
        MyBase.New(message)
        Me.Number = number
    End Sub
End Class

Friend Class BreakException
    Inherits Exception
End Class

Friend Class ReturnException
    Inherits Exception
End Class
