' Turns one T-SQL statement or expression into PostgreSQL text for the SQL Server stand-in: it walks
' the statement's parse tree and rewrites its tokens where PostgreSQL spells things otherwise.
Imports Microsoft.SqlServer.TransactSql.ScriptDom
Imports Npgsql
Imports NpgsqlTypes

Friend Class Translator
    Inherits TSqlFragmentVisitor

    Private ReadOnly _tokens As IList(Of TSqlParserToken)
    Private ReadOnly _replace As New Dictionary(Of Integer, String)
    Private ReadOnly _after As New Dictionary(Of Integer, String)
    Private ReadOnly _hidden As New HashSet(Of Integer)
    Private ReadOnly _limits As New Dictionary(Of Integer, TSqlFragment)
    Private ReadOnly _batch As Batch
    Public ReadOnly Parameters As New List(Of NpgsqlParameter)
    Private ReadOnly _fragment As TSqlFragment
    Private _text As String

    ' The statement's PostgreSQL text, unless a caller composed another from its parts.
    Public Property Text As String
        Get
            Return If(_text, Render(_fragment))
        End Get
        Set(ByVal value As String)
            _text = value
        End Set
    End Property

    Public Sub New(ByVal fragment As TSqlFragment, ByVal batch As Batch)
        _tokens = fragment.ScriptTokenStream
        _batch = batch
        _fragment = fragment
        fragment.Accept(Me)
    End Sub

    ' The PostgreSQL text of a fragment's tokens, with the rewrites made inside it.
    Public Function Render(ByVal fragment As TSqlFragment) As String
        Return Render(fragment.FirstTokenIndex, fragment.LastTokenIndex)
    End Function

    Public Function Render(ByVal first As Integer, ByVal last As Integer, Optional ByVal showHidden As Boolean = False) As String
        Dim sb As New Text.StringBuilder
        For i As Integer = first To last
            Dim text As String = Nothing
            If Not _replace.TryGetValue(i, text) Then text = _tokens(i).Text
            ' Words that T-SQL reads apart without a space ("5AND") get one for PostgreSQL.
            If sb.Length > 0 AndAlso text.Length > 0 AndAlso IsWordChar(sb(sb.Length - 1)) AndAlso IsWordChar(text(0)) Then sb.Append(" "c)
            If showHidden OrElse Not _hidden.Contains(i) Then sb.Append(text)
            If _after.TryGetValue(i, text) Then sb.Append(text)
            Dim limit As TSqlFragment = Nothing
            If _limits.TryGetValue(i, limit) Then sb.Append(" LIMIT ").Append(Render(limit.FirstTokenIndex, limit.LastTokenIndex, True))
        Next
        Return sb.ToString()
    End Function

    Private Shared Function IsWordChar(ByVal c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c
    End Function

    Private Sub Replace(ByVal first As Integer, ByVal last As Integer, ByVal text As String)
        For i As Integer = first To last
            _replace(i) = ""
        Next
        If last >= first Then _replace(first) = text
    End Sub

    Private Sub Append(ByVal index As Integer, ByVal text As String)
        Dim existing As String = Nothing
        _after.TryGetValue(index, existing)
        _after(index) = existing & text
    End Sub

    Private Function Bind(ByVal value As Object, ByVal type As NpgsqlDbType) As String
        Dim name As String = "p" & Parameters.Count
        Parameters.Add(New NpgsqlParameter(name, type) With {.Value = If(value, DBNull.Value)})
        Return "@" & name
    End Function

    Public Overrides Sub Visit(ByVal node As VariableReference)
        Dim v As Variable = _batch.GetVariable(node.Name)
        Replace(node.FirstTokenIndex, node.LastTokenIndex, Bind(v.Value, v.DbType))
    End Sub

    Public Overrides Sub Visit(ByVal node As GlobalVariableExpression)
        Select Case node.Name.ToLowerInvariant()
            Case "@@servername" : Replace(node.FirstTokenIndex, node.LastTokenIndex, Bind(_batch.ServerName, NpgsqlDbType.Text))
            Case "@@fetch_status" : Replace(node.FirstTokenIndex, node.LastTokenIndex, Bind(_batch.FetchStatus, NpgsqlDbType.Integer))
            Case "@@rowcount" : Replace(node.FirstTokenIndex, node.LastTokenIndex, Bind(_batch.RowCount, NpgsqlDbType.Integer))
            ' Only these three global variables become parameters. Any other one throws here,
            ' where SQL Server would return its value.
            Case Else : Throw New NotSupportedException(node.Name & " is not supported by the stand-in.")
        End Select
    End Sub

    ' [name] and "name" become PostgreSQL's quoted lower-case names.
    Public Overrides Sub Visit(ByVal node As Identifier)
        If node.QuoteType <> QuoteType.NotQuoted AndAlso node.FirstTokenIndex >= 0 Then
            Replace(node.FirstTokenIndex, node.LastTokenIndex, """" & node.Value.ToLowerInvariant() & """")
        End If
    End Sub

    ' db..table: the login's own database is the default one; another (codes) is a schema.
    Public Overrides Sub Visit(ByVal node As SchemaObjectName)
        If node.DatabaseIdentifier IsNot Nothing Then
            Dim prefix As String = ""
            If Not String.Equals(node.DatabaseIdentifier.Value, _batch.Database, StringComparison.OrdinalIgnoreCase) Then
                prefix = node.DatabaseIdentifier.Value.ToLowerInvariant() & "."
            End If
            Replace(node.FirstTokenIndex, node.BaseIdentifier.FirstTokenIndex - 1, prefix)
        End If
    End Sub

    ' TOP n becomes LIMIT n at the end of its query.
    Public Overrides Sub Visit(ByVal node As QuerySpecification)
        If node.TopRowFilter IsNot Nothing Then
            For i As Integer = node.TopRowFilter.FirstTokenIndex To node.TopRowFilter.LastTokenIndex
                _hidden.Add(i)
            Next
            ' Only the row count is kept. TOP ... PERCENT and WITH TIES become a plain LIMIT of
            ' that number, whereas SQL Server takes a percentage or adds the tied rows.
            _limits(node.LastTokenIndex) = node.TopRowFilter.Expression
        End If
    End Sub

    Public Overrides Sub Visit(ByVal node As ConvertCall)
        Dim format As String = Nothing
        If node.Style IsNot Nothing Then
            Select Case _tokens(node.Style.FirstTokenIndex).Text
                Case "108" : format = "HH24:MI:SS"
                Case "101" : format = "MM/DD/YYYY"
                Case "103" : format = "DD/MM/YYYY"
                Case "110" : format = "MM-DD-YYYY"
                Case "112" : format = "YYYYMMDD"
                Case "120" : format = "YYYY-MM-DD HH24:MI:SS"
            End Select
        End If
        ' A style outside the six listed is dropped and the call becomes a plain CAST, whereas SQL
        ' Server formats by that style. A listed style always gives text from to_char, even when
        ' the target type is a date, whereas SQL Server returns the target type.
        Replace(node.FirstTokenIndex, node.Parameter.FirstTokenIndex - 1, If(format Is Nothing, "CAST(", "to_char("))
        Replace(node.Parameter.LastTokenIndex + 1, node.LastTokenIndex, If(format Is Nothing, " AS " & PgType(node.DataType) & ")", ", '" & format & "')"))
    End Sub

    Public Overrides Sub Visit(ByVal node As CastCall)
        Replace(node.FirstTokenIndex, node.Parameter.FirstTokenIndex - 1, "CAST(")
        Replace(node.Parameter.LastTokenIndex + 1, node.LastTokenIndex, " AS " & PgType(node.DataType) & ")")
    End Sub

    ' count() is an int in SQL Server; datediff's date part is a word, not a column.
    Public Overrides Sub Visit(ByVal node As FunctionCall)
        Select Case node.FunctionName.Value.ToLowerInvariant()
            Case "count"
                Replace(node.FirstTokenIndex, node.FirstTokenIndex, "CAST(" & _tokens(node.FirstTokenIndex).Text)
                Append(node.LastTokenIndex, " AS integer)")
            Case "datediff", "dateadd", "datepart", "datename"
                Dim part As ScalarExpression = node.Parameters(0)
                Replace(part.FirstTokenIndex, part.LastTokenIndex, "'" & _tokens(part.FirstTokenIndex).Text.ToLowerInvariant() & "'")
        End Select
    End Sub

    ' SQL Server's collation is case-insensitive: LIKE ignores case.
    Public Overrides Sub Visit(ByVal node As LikePredicate)
        For i As Integer = node.FirstExpression.LastTokenIndex + 1 To node.SecondExpression.FirstTokenIndex - 1
            If _tokens(i).TokenType = TSqlTokenType.Like Then Replace(i, i, "ILIKE")
        Next
    End Sub

    ' SQL Server sorts NULLs as the lowest values: first ascending, last descending.
    Public Overrides Sub Visit(ByVal node As ExpressionWithSortOrder)
        Append(node.LastTokenIndex, If(node.SortOrder = SortOrder.Descending, " NULLS LAST", " NULLS FIRST"))
    End Sub

    ' PostgreSQL takes only the column's own name after SET.
    Public Overrides Sub Visit(ByVal node As AssignmentSetClause)
        If node.Column IsNot Nothing AndAlso node.Column.MultiPartIdentifier.Identifiers.Count > 1 Then
            Dim ids As IList(Of Identifier) = node.Column.MultiPartIdentifier.Identifiers
            Replace(node.Column.FirstTokenIndex, ids(ids.Count - 1).FirstTokenIndex - 1, "")
        End If
    End Sub

    Public Shared Function PgType(ByVal type As DataTypeReference) As String
        Dim sqlType As SqlDataTypeReference = TryCast(type, SqlDataTypeReference)
        If sqlType Is Nothing Then Return type.Name.BaseIdentifier.Value
        Dim args As String = If(sqlType.Parameters.Count > 0 AndAlso Not sqlType.Parameters(0).Value.Equals("max", StringComparison.OrdinalIgnoreCase), "(" & String.Join(",", sqlType.Parameters.Select(Function(p) p.Value)) & ")", "")
        Select Case sqlType.SqlDataTypeOption
            Case SqlDataTypeOption.Int : Return "integer"
            Case SqlDataTypeOption.SmallInt, SqlDataTypeOption.TinyInt : Return "smallint"
            Case SqlDataTypeOption.BigInt : Return "bigint"
            Case SqlDataTypeOption.Decimal, SqlDataTypeOption.Numeric : Return "numeric" & args
            Case SqlDataTypeOption.Money, SqlDataTypeOption.SmallMoney : Return "numeric(19,4)"
            Case SqlDataTypeOption.Float, SqlDataTypeOption.Real : Return "double precision"
            Case SqlDataTypeOption.DateTime, SqlDataTypeOption.SmallDateTime, SqlDataTypeOption.DateTime2 : Return "timestamp"
            Case SqlDataTypeOption.Date : Return "date"
            Case SqlDataTypeOption.Bit : Return "boolean"
            Case SqlDataTypeOption.Char, SqlDataTypeOption.NChar, SqlDataTypeOption.VarChar, SqlDataTypeOption.NVarChar : Return "varchar" & args
            Case SqlDataTypeOption.Text, SqlDataTypeOption.NText : Return "text"
            Case SqlDataTypeOption.VarBinary, SqlDataTypeOption.Binary, SqlDataTypeOption.Image : Return "bytea"
            Case Else : Return sqlType.SqlDataTypeOption.ToString().ToLowerInvariant()
        End Select
    End Function
End Class
