' Stand-in for the maker's core library (InovarMais.Core), which can't be had: the extension methods the library calls.
Imports System.Globalization
Imports System.Reflection
Imports System.Runtime.CompilerServices

Namespace Extensions

    Public Module StringExtensions
        <Extension>
        Public Function FormatWith(text As String, ParamArray args As Object()) As String
            Return String.Format(text, args)
        End Function

        ''' <summary>The text with its quotes doubled, for a SQL string literal.</summary>
        <Extension>
        Public Function EscapeToSql(text As String) As String
            Return text.Replace("'", "''")
        End Function
    End Module

    Public Module DateExtensions
        <Extension>
        Public Function To_ddmmyyyy_ZeroPadded(value As Date) As String
            Return value.ToString("dd-MM-yyyy", CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The date as the database reads it inside quotes (yyyy-MM-dd).</summary>
        <Extension>
        Public Function ToSqlDate(value As Date) As String
            Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
        End Function
    End Module

End Namespace

Namespace Extensions.Data

    Public Module DataRows
        ''' <summary>The column's value as T; the default when the column is missing, NULL or not convertible.</summary>
        <Extension>
        Public Function [Try](Of T)(row As DataRow, column As String, defaultValue As T) As T
            Dim value = [Try](row, column)
            If value Is Nothing Then Return defaultValue
            If TypeOf value Is T Then Return DirectCast(value, T)
            Try
                Return DirectCast(Convert.ChangeType(value, GetType(T), CultureInfo.CurrentCulture), T)
            Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
                Return defaultValue
            End Try
        End Function

        ''' <summary>The column's value, or Nothing when the column is missing or NULL.</summary>
        <Extension>
        Public Function [Try](row As DataRow, column As String) As Object
            If Not row.Table.Columns.Contains(column) OrElse row.IsNull(column) Then Return Nothing
            Return row(column)
        End Function
    End Module

    Public Module DataTables
        ''' <summary>The column's distinct non-NULL values as integers, in the order they first appear.</summary>
        <Extension>
        Public Function Distinct(table As DataTable, column As String) As List(Of Integer)
            Return Distinct(Of Integer)(table, column)
        End Function

        <Extension>
        Public Function Distinct(Of T)(table As DataTable, column As String) As List(Of T)
            Return table.Rows.Cast(Of DataRow)().Where(Function(r) Not r.IsNull(column)) _
                .Select(Function(r) DirectCast(Convert.ChangeType(r(column), GetType(T), CultureInfo.CurrentCulture), T)).Distinct().ToList()
        End Function

        ''' <summary>Puts the default of each column's type (0, "", False, …) where the table holds NULL.</summary>
        <Extension>
        Public Sub UnNullify(table As DataTable)
            For Each column As DataColumn In table.Columns
                Dim empty As Object = If(column.DataType Is GetType(String), "", If(column.DataType.IsValueType, Activator.CreateInstance(column.DataType), Nothing))
                If empty Is Nothing Then Continue For
                column.ReadOnly = False
                For Each row As DataRow In table.Rows
                    If row.IsNull(column) Then row(column) = empty
                Next
            Next
        End Sub

        <Extension>
        Public Function Sort(table As DataTable, column As String, Optional ascending As Boolean = True) As DataView
            Return New DataView(table) With {.Sort = column & If(ascending, " ASC", " DESC")}
        End Function

        ''' <summary>Adds a column holding the value on every row.</summary>
        <Extension>
        Public Sub AddColumn(table As DataTable, name As String, value As Object)
            table.Columns.Add(name, If(value Is Nothing, GetType(String), value.GetType()))
            For Each row As DataRow In table.Rows
                row(name) = If(value, DBNull.Value)
            Next
        End Sub

        <Extension>
        Public Function FirstCell(Of T)(table As DataTable, defaultValue As T) As T
            If table.Rows.Count = 0 OrElse table.Columns.Count = 0 Then Return defaultValue
            Return table.Rows(0).Try(table.Columns(0).ColumnName, defaultValue)
        End Function
    End Module

    Public Module Values
        <Extension>
        Public Function IsIn(Of T)(value As T, values As T()) As Boolean
            Return values.Contains(value)
        End Function
    End Module

End Namespace

Namespace Extensions.Collections

    Public Module Lists
        ''' <summary>The distinct non-NULL values, as integers, of the named property (any case) of the items.</summary>
        <Extension>
        Public Function Distinct(Of T)(items As IEnumerable(Of T), column As String) As List(Of Integer)
            Return Distinct(Of T, Integer)(items, column)
        End Function

        <Extension>
        Public Function Distinct(Of T, TResult)(items As IEnumerable(Of T), column As String) As List(Of TResult)
            Return items.Select(Function(i) MemberValue(i, column)).Where(Function(v) v IsNot Nothing AndAlso v IsNot DBNull.Value) _
                .Select(Function(v) DirectCast(Convert.ChangeType(v, GetType(TResult), CultureInfo.CurrentCulture), TResult)).Distinct().ToList()
        End Function

        Private Function MemberValue(item As Object, name As String) As Object
            Dim flags = BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase
            Dim p = item.GetType().GetProperty(name, flags)
            If p IsNot Nothing Then Return p.GetValue(item, Nothing)
            Return item.GetType().GetField(name, flags).GetValue(item)
        End Function

        <Extension>
        Public Function ToCsv(Of T)(items As IEnumerable(Of T)) As String
            Return String.Join(",", items)
        End Function

        <Extension>
        Public Function ToList(Of T)(source As IEnumerable) As List(Of T)
            Return source.Cast(Of T)().ToList()
        End Function

        Public Function IsIn(Of T)(value As T, ParamArray values As T()) As Boolean
            Return values.Contains(value)
        End Function

        ''' <summary>The key's value, or Nothing when the key is absent.</summary>
        <Extension>
        Public Function [Try](Of K, V)(dictionary As IDictionary(Of K, V), key As K) As V
            Return [Try](dictionary, key, Nothing)
        End Function

        <Extension>
        Public Function [Try](Of K, V)(dictionary As IDictionary(Of K, V), key As K, defaultValue As V) As V
            Dim value As V
            If dictionary.TryGetValue(key, value) Then Return value
            Return defaultValue
        End Function
    End Module

End Namespace
