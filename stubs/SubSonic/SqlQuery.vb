' Stand-in for the SubSonic 2 ORM (not served by NuGet): the query builder. It writes MariaDB SQL with every value
' bound as a parameter and runs it through the database stand-in (DbBridge).
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Public Class SqlQuery
    Private ReadOnly _columns As New List(Of String)
    Private ReadOnly _aggregates As New List(Of Aggregate)
    Private _from As TableSchema.Table
    Private ReadOnly _joins As New List(Of String())
    Private ReadOnly _tables As New List(Of TableSchema.Table)
    Private ReadOnly _constraints As New List(Of Constraint)
    Private ReadOnly _orders As New List(Of String)
    Private ReadOnly _isDelete As Boolean

    Protected Sub New(columns As String(), aggregates As Aggregate(), isDelete As Boolean)
        If columns IsNot Nothing Then _columns.AddRange(columns)
        If aggregates IsNot Nothing Then _aggregates.AddRange(aggregates)
        _isDelete = isDelete
    End Sub

    Public Function From(table As TableSchema.Table) As SqlQuery
        _from = table
        _tables.Insert(0, table)
        Return Me
    End Function

    Public Function InnerJoin(joinColumn As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
        Return AddJoin("INNER JOIN", joinColumn, onColumn)
    End Function

    Public Function LeftOuterJoin(joinColumn As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
        Return AddJoin("LEFT OUTER JOIN", joinColumn, onColumn)
    End Function

    Private Function AddJoin(kind As String, joinColumn As TableSchema.TableColumn, onColumn As TableSchema.TableColumn) As SqlQuery
        _tables.Add(joinColumn.Table)
        _joins.Add({kind, joinColumn.Table.QuotedName, joinColumn.QualifiedName, onColumn.QualifiedName})
        Return Me
    End Function

    Public Function Where(columnName As String) As Constraint
        Return [And](columnName)
    End Function

    Public Function Where(column As TableSchema.TableColumn) As Constraint
        Dim c As New Constraint(Me, column.QualifiedName)
        _constraints.Add(c)
        Return c
    End Function

    Public Function [And](columnName As String) As Constraint
        Dim c As New Constraint(Me, columnName)
        _constraints.Add(c)
        Return c
    End Function

    ''' <summary>Opens a parenthesis, closed by CloseExpression, with this condition first.</summary>
    Public Function AndExpression(columnName As String) As Constraint
        Dim c = [And](columnName)
        c.Opens = True
        Return c
    End Function

    Public Function [Or](columnName As String) As Constraint
        Dim c = [And](columnName)
        c.Conjunction = " OR "
        Return c
    End Function

    Public Function CloseExpression() As SqlQuery
        _constraints.Last().Closes = True
        Return Me
    End Function

    Public Function OrderAsc(ParamArray columns As String()) As SqlQuery
        For Each c In columns
            _orders.Add(ResolveColumn(c) & " ASC")
        Next
        Return Me
    End Function

    Public Function OrderDesc(ParamArray columns As String()) As SqlQuery
        For Each c In columns
            _orders.Add(ResolveColumn(c) & " DESC")
        Next
        Return Me
    End Function

    ''' <summary>A column of one of the query's tables (the FROM table first, then the joined ones from last to first),
    ''' table-qualified; other text as it is.</summary>
    Friend Function ResolveColumn(text As String) As String
        Dim name = text.Trim()
        For Each t In _tables.Take(1).Concat(_tables.Skip(1).Reverse())
            If t.HasColumn(name) Then Return t.QuotedName & ".`" & t.Columns(name).ColumnName & "`"
        Next
        Return text
    End Function

    ''' <summary>A select string: a column, "DISTINCT column", "column [AS] alias", or any other text as it is.</summary>
    Private Function ResolveSelect(text As String) As String
        Dim m = Regex.Match(text, "^\s*(DISTINCT\s+)?(\w+)(\s+(AS\s+)?\w+)?\s*$", RegexOptions.IgnoreCase)
        If Not m.Success Then Return text
        Return m.Groups(1).Value & ResolveColumn(m.Groups(2).Value) & m.Groups(3).Value
    End Function

    Private Function SelectList() As String
        If _aggregates.Count > 0 Then Return String.Join(", ", _aggregates.Select(Function(a) a.ToSql(Me)))
        If _columns.Count = 0 Then Return String.Join(", ", _tables.Select(Function(t) t.QuotedName & ".*"))
        Return String.Join(", ", _columns.Select(Function(c) ResolveSelect(c)))
    End Function

    Private Function FromAndJoins() As String
        Dim sb As New StringBuilder(" FROM " & _from.QuotedName)
        For Each j In _joins
            sb.Append(" " & j(0) & " " & j(1) & " ON " & j(2) & " = " & j(3))
        Next
        Return sb.ToString()
    End Function

    Private Function WhereClause(parameters As Dictionary(Of String, Object)) As String
        If _constraints.Count = 0 Then Return ""
        Dim sb As New StringBuilder(" WHERE ")
        For i = 0 To _constraints.Count - 1
            Dim c = _constraints(i)
            If i > 0 Then sb.Append(c.Conjunction)
            sb.Append(If(c.Opens, "(", "") & c.ToSql(parameters) & If(c.Closes, ")", ""))
        Next
        Return sb.ToString()
    End Function

    Friend Function BuildCommand(parameters As Dictionary(Of String, Object)) As String
        If _isDelete Then Return "DELETE" & FromAndJoins() & WhereClause(parameters)
        Dim sql = "SELECT " & SelectList() & FromAndJoins() & WhereClause(parameters)
        Dim groups = _aggregates.Where(Function(a) a.IsGroupBy).Select(Function(a) a.ColumnSql(Me)).ToList()
        If groups.Count > 0 Then sql &= " GROUP BY " & String.Join(", ", groups)
        If _orders.Count > 0 Then sql &= " ORDER BY " & String.Join(", ", _orders)
        Return sql
    End Function

    ''' <summary>The SELECT with its FROM and JOINs (and WHERE, values written in), ready for more text.</summary>
    Public Function BuildSqlStatement() As String
        Dim sql = "SELECT " & SelectList() & FromAndJoins()
        If _constraints.Count > 0 Then
            Dim parameters As New Dictionary(Of String, Object)
            ' SubSonic's BuildSqlStatement leaves the parameter names in the text. This stub swaps
            ' each @pN for its value, written as a SQL literal, and the \b stops @p1 from matching
            ' inside @p10.
            sql = Regex.Replace(sql & WhereClause(parameters), "@p\d+\b", Function(m) Literal(parameters(m.Value)))
        End If
        Return sql & " " & Environment.NewLine
    End Function

    Private Shared Function Literal(value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return "NULL"
        If TypeOf value Is String Then Return "'" & CStr(value).Replace("'", "''") & "'"
        If TypeOf value Is Date Then Return "'" & CDate(value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
        If TypeOf value Is Boolean Then Return If(CBool(value), "1", "0")
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Function Run() As DataSet
        Dim parameters As New Dictionary(Of String, Object)
        Dim sql = BuildCommand(parameters)
        Return DbBridge.GetDataSet(_from.ConnectionString, sql, parameters)
    End Function

    Public Function ExecuteDataSet() As DataSet
        Return Run()
    End Function

    Public Function ExecuteReader() As IDataReader
        Dim parameters As New Dictionary(Of String, Object)
        Dim sql = BuildCommand(parameters)
        Return DbBridge.ExecuteReader(_from.ConnectionString, sql, parameters)
    End Function

    Public Function ExecuteAsCollection(Of TList As {IAbstractList, New})() As TList
        Dim list As New TList()
        list.LoadFrom(Run().Tables(0))
        Return list
    End Function

    ''' <summary>The first row as a record, or Nothing when there is none.</summary>
    Public Function ExecuteSingle(Of T As New)() As T
        Dim table = Run().Tables(0)
        If table.Rows.Count = 0 Then Return Nothing
        Dim item As New T()
        DirectCast(CObj(item), IActiveRecord).LoadFrom(table.Rows(0))
        Return item
    End Function

    Public Function Execute() As Integer
        Dim parameters As New Dictionary(Of String, Object)
        Dim sql = BuildCommand(parameters)
        Return DbBridge.Execute(_from.ConnectionString, sql, parameters)
    End Function

End Class

Public Class [Select]
    Inherits SqlQuery

    Public Sub New()
        MyBase.New(Nothing, Nothing, False)
    End Sub

    Public Sub New(ParamArray columns As String())
        MyBase.New(columns, Nothing, False)
    End Sub

    Public Sub New(ParamArray aggregates As Aggregate())
        MyBase.New(Nothing, aggregates, False)
    End Sub
End Class

Public Class Delete
    Inherits SqlQuery

    Public Sub New()
        MyBase.New(Nothing, Nothing, True)
    End Sub
End Class

''' <summary>One condition of a query's WHERE.</summary>
Public Class Constraint
    Private ReadOnly _query As SqlQuery
    Private ReadOnly _column As String
    Private _operator As String
    Private _values As Object()
    Friend Conjunction As String = " AND "
    Friend Opens, Closes As Boolean

    Friend Sub New(query As SqlQuery, column As String)
        _query = query
        _column = column
    End Sub

    Private Function Compare(op As String, ParamArray values As Object()) As SqlQuery
        _operator = op
        _values = values
        Return _query
    End Function

    Public Function IsEqualTo(value As Object) As SqlQuery
        Return Compare("=", value)
    End Function

    Public Function IsNotEqualTo(value As Object) As SqlQuery
        Return Compare("<>", value)
    End Function

    Public Function IsNull() As SqlQuery
        Return Compare("=", DBNull.Value)
    End Function

    Public Function IsGreaterThan(value As Object) As SqlQuery
        Return Compare(">", value)
    End Function

    Public Function IsGreaterThanOrEqualTo(value As Object) As SqlQuery
        Return Compare(">=", value)
    End Function

    Public Function [In](values As IEnumerable) As SqlQuery
        Return Compare("IN", Flatten({values}))
    End Function

    Public Function [In](ParamArray values As Object()) As SqlQuery
        Return Compare("IN", Flatten(values))
    End Function

    Public Function NotIn(ParamArray values As Object()) As SqlQuery
        Return Compare("NOT IN", Flatten(values))
    End Function

    ''' <summary>The values of a list given as the only argument, else the arguments.</summary>
    Friend Shared Function Flatten(values As Object()) As Object()
        If values.Length = 1 AndAlso TypeOf values(0) Is IEnumerable AndAlso Not TypeOf values(0) Is String Then
            Return DirectCast(values(0), IEnumerable).Cast(Of Object)().ToArray()
        End If
        Return values
    End Function

    Friend Function ToSql(parameters As Dictionary(Of String, Object)) As String
        Return Condition(_query.ResolveColumn(_column), _operator, _values, parameters)
    End Function

    ''' <summary>"column op value" with the values bound; an empty IN matches no row, an empty NOT IN every row.</summary>
    Friend Shared Function Condition(column As String, op As String, values As Object(), parameters As Dictionary(Of String, Object)) As String
        If op = "IN" OrElse op = "NOT IN" Then
            If values.Length = 0 Then Return If(op = "IN", "1 = 0", "1 = 1")
            Return column & " " & op & " (" & String.Join(", ", values.Select(Function(v) Bind(v, parameters))) & ")"
        End If
        If values(0) Is Nothing OrElse values(0) Is DBNull.Value Then Return column & If(op = "=", " IS NULL", " IS NOT NULL")
        Return column & " " & op & " " & Bind(values(0), parameters)
    End Function

    Friend Shared Function Bind(value As Object, parameters As Dictionary(Of String, Object)) As String
        Dim name = "@p" & parameters.Count
        If TypeOf value Is [Enum] Then value = Convert.ToInt32(value)
        parameters.Add(name, value)
        Return name
    End Function
End Class

Public Class Aggregate
    Private ReadOnly _column As String
    Private ReadOnly _alias As String
    Private ReadOnly _function As AggregateFunction

    Public Sub New(column As TableSchema.TableColumn, [alias] As String, aggregateFunction As AggregateFunction)
        Me.New(column.QualifiedName, [alias], aggregateFunction)
    End Sub

    Public Sub New(column As TableSchema.TableColumn, aggregateFunction As AggregateFunction)
        Me.New(column.QualifiedName, column.ColumnName, aggregateFunction)
    End Sub

    Public Sub New(columnName As String, [alias] As String, aggregateFunction As AggregateFunction)
        _column = columnName
        _alias = [alias]
        _function = aggregateFunction
    End Sub

    Friend ReadOnly Property IsGroupBy As Boolean
        Get
            Return _function = AggregateFunction.GroupBy
        End Get
    End Property

    Friend Function ColumnSql(query As SqlQuery) As String
        Return query.ResolveColumn(_column)
    End Function

    Friend Function ToSql(query As SqlQuery) As String
        Dim expression = ColumnSql(query)
        If Not IsGroupBy Then expression = _function.ToString().ToUpperInvariant() & "(" & expression & ")"
        Return expression & " AS `" & _alias & "`"
    End Function
End Class
