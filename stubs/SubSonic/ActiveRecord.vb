' Stand-in for the SubSonic 2 ORM (not served by NuGet): one row of a table as an object (ActiveRecord) and a list of
' such rows (ActiveList), loaded and saved with parameterised SQL through the database stand-in (DbBridge).
Imports System.Globalization
Imports System.Reflection

Public Interface IActiveRecord
    Sub LoadFrom(row As DataRow)
End Interface

Public Interface IAbstractList
    Sub LoadFrom(table As DataTable)
End Interface

Public MustInherit Class ActiveRecord(Of T)
    Implements IActiveRecord

    Private ReadOnly _values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Private ReadOnly _order As New List(Of String)
    Private ReadOnly _dirty As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
    Private _isNew As Boolean = True

    ''' <summary>The Schema field of the record class.</summary>
    Friend Shared Function GetSchema() As TableSchema.Table
        Return DirectCast(GetType(T).GetField("Schema", BindingFlags.Public Or BindingFlags.Static).GetValue(Nothing), TableSchema.Table)
    End Function

    Protected Sub New()
    End Sub

    ''' <summary>Loads the row with this key; when there is none the record stays new.</summary>
    Protected Sub New(keyID As Object)
        LoadWhere(GetSchema().PrimaryKey, keyID)
    End Sub

    ''' <summary>Loads the first row where the column has this value; when there is none the record stays new.</summary>
    Protected Sub New(columnName As String, columnValue As Object)
        LoadWhere(columnName, columnValue)
    End Sub

    Private Sub LoadWhere(columnName As String, value As Object)
        Dim schema = GetSchema()
        Dim parameters As New Dictionary(Of String, Object)
        Dim condition = Constraint.Condition(schema.QuotedName & ".`" & columnName & "`", "=", {value}, parameters)
        Dim table = DbBridge.GetDataSet(schema.ConnectionString, "SELECT * FROM " & schema.QuotedName & " WHERE " & condition & " LIMIT 1", parameters).Tables(0)
        If table.Rows.Count > 0 Then LoadFrom(table.Rows(0))
    End Sub

    Public Sub LoadFrom(row As DataRow) Implements IActiveRecord.LoadFrom
        Dim schema = GetSchema()
        For Each column As DataColumn In row.Table.Columns
            If schema.HasColumn(column.ColumnName) AndAlso Not _values.ContainsKey(column.ColumnName) Then
                Store(schema.Columns(column.ColumnName).ColumnName, row(column))
            End If
        Next
        _isNew = False
        _dirty.Clear()
    End Sub

    Public ReadOnly Property IsNew As Boolean
        Get
            Return _isNew
        End Get
    End Property

    Private Sub Store(columnName As String, value As Object)
        If Not _values.ContainsKey(columnName) Then _order.Add(columnName)
        _values(columnName) = value
    End Sub

    ''' <summary>The column's value converted to the property's type; the type's default for NULL.</summary>
    Protected Function GetColumnValue(Of TValue)(columnName As String) As TValue
        Dim value As Object = Nothing
        If Not _values.TryGetValue(columnName, value) OrElse value Is Nothing OrElse value Is DBNull.Value Then Return Nothing
        If TypeOf value Is TValue Then Return DirectCast(value, TValue)
        Return DirectCast(Convert.ChangeType(value, GetType(TValue), CultureInfo.CurrentCulture), TValue)
    End Function

    Protected Sub SetColumnValue(columnName As String, value As Object)
        Store(columnName, value)
        _dirty.Add(columnName)
    End Sub

    ''' <summary>False when a nullable column holds NULL.</summary>
    Protected Function HasColumnValue(columnName As String) As Boolean
        Dim value As Object = Nothing
        Return _values.TryGetValue(columnName, value) AndAlso value IsNot Nothing AndAlso value IsNot DBNull.Value
    End Function

    Public Sub Save()
        Save(Nothing)
    End Sub

    ''' <summary>Inserts a new record (its key then holds the new identity) or updates the changed columns; the user
    ''' name and time go into the table's CreatedBy/CreatedOn/ModifiedBy/ModifiedOn columns where it has them.</summary>
    Public Sub Save(userName As String)
        Dim schema = GetSchema()
        If _isNew AndAlso schema.HasColumn("CreatedOn") Then SetColumnValue("CreatedOn", Now)
        If schema.HasColumn("ModifiedOn") Then SetColumnValue("ModifiedOn", Now)
        If userName IsNot Nothing Then
            If _isNew AndAlso schema.HasColumn("CreatedBy") AndAlso Not HasColumnValue("CreatedBy") Then SetColumnValue("CreatedBy", userName)
            If schema.HasColumn("ModifiedBy") Then SetColumnValue("ModifiedBy", userName)
        End If
        Dim parameters As New Dictionary(Of String, Object)
        If _isNew Then
            Dim columns = _order.Where(Function(c) Not (c.Equals(schema.PrimaryKey, StringComparison.OrdinalIgnoreCase) AndAlso IsEmptyKey(_values(c)))).ToList()
            Dim sql = "INSERT INTO " & schema.QuotedName & " (" & String.Join(", ", columns.Select(Function(c) "`" & c & "`")) &
                      ") VALUES (" & String.Join(", ", columns.Select(Function(c) Constraint.Bind(_values(c), parameters))) & ")"
            Dim id = DbBridge.Insert(schema.ConnectionString, sql, parameters)
            If id <> 0 Then Store(schema.PrimaryKey, CInt(id))
            _isNew = False
        ElseIf _dirty.Count > 0 Then
            Dim sets = String.Join(", ", _dirty.Select(Function(c) "`" & c & "` = " & Constraint.Bind(_values(c), parameters)))
            Dim sql = "UPDATE " & schema.QuotedName & " SET " & sets & " WHERE " & Constraint.Condition("`" & schema.PrimaryKey & "`", "=", {_values(schema.PrimaryKey)}, parameters)
            DbBridge.Execute(schema.ConnectionString, sql, parameters)
        End If
        _dirty.Clear()
    End Sub

    Private Shared Function IsEmptyKey(value As Object) As Boolean
        Return value Is Nothing OrElse value Is DBNull.Value OrElse Convert.ToInt64(value) = 0
    End Function

    ''' <summary>
    ''' This stub always removes the row, unlike SubSonic, whose Delete only marks the row as
    ''' deleted when the table has a Deleted or IsDeleted column.
    ''' </summary>
    Public Shared Function Delete(keyID As Object) As Integer
        Return Delete(GetSchema().PrimaryKey, keyID)
    End Function

    Public Shared Function Delete(columnName As String, value As Object) As Integer
        Dim schema = GetSchema()
        Dim parameters As New Dictionary(Of String, Object)
        Return DbBridge.Execute(schema.ConnectionString, "DELETE FROM " & schema.QuotedName & " WHERE " & Constraint.Condition("`" & columnName & "`", "=", {value}, parameters), parameters)
    End Function

    ''' <summary>The record's first text column other than its key.</summary>
    Public Overrides Function ToString() As String
        For Each c In _order
            If TypeOf _values(c) Is String AndAlso Not c.Equals(GetSchema().PrimaryKey, StringComparison.OrdinalIgnoreCase) Then Return CStr(_values(c))
        Next
        Return MyBase.ToString()
    End Function

End Class

Public Class ActiveList(Of T As {ActiveRecord(Of T), New}, TList As {ActiveList(Of T, TList), New})
    Inherits List(Of T)
    Implements IAbstractList

    Private _whereColumn As String
    Private _whereOperator As String
    Private _whereValues As Object()

    Public Function Where(columnName As String, value As Object) As TList
        _whereColumn = columnName
        _whereOperator = "="
        _whereValues = {value}
        Return DirectCast(CObj(Me), TList)
    End Function

    ''' <summary>
    ''' The comparison argument is ignored: this stub always builds an IN over the value, or over
    ''' the items of a list given as the value, unlike SubSonic, which applies the comparison it is
    ''' given.
    ''' </summary>
    Public Function Where(columnName As String, comparison As Comparison, value As Object) As TList
        _whereColumn = columnName
        _whereOperator = "IN"
        _whereValues = Constraint.Flatten({value})
        Return DirectCast(CObj(Me), TList)
    End Function

    Public Function Load() As TList
        Dim schema = ActiveRecord(Of T).GetSchema()
        Dim parameters As New Dictionary(Of String, Object)
        Dim sql = "SELECT * FROM " & schema.QuotedName
        If _whereColumn IsNot Nothing Then sql &= " WHERE " & Constraint.Condition(schema.QuotedName & ".`" & _whereColumn & "`", _whereOperator, _whereValues, parameters)
        LoadFrom(DbBridge.GetDataSet(schema.ConnectionString, sql, parameters).Tables(0))
        Return DirectCast(CObj(Me), TList)
    End Function

    Public Sub LoadFrom(table As DataTable) Implements IAbstractList.LoadFrom
        For Each row As DataRow In table.Rows
            Dim record As New T()
            record.LoadFrom(row)
            Add(record)
        Next
    End Sub

    Public Function GetList() As List(Of T)
        Return Me
    End Function

    Public Sub BatchSave()
        BatchSave(Nothing)
    End Sub

    Public Sub BatchSave(userName As String)
        For Each record As T In Me
            record.Save(userName)
        Next
    End Sub

End Class
