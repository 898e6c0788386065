Imports System.Configuration
Imports System.Globalization
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Base of the tests that use the databases: each test starts on empty tables, in the product's culture (pt-PT).
''' </summary>
Public MustInherit Class DbTest
    Private Shared _cleanBatches As Dictionary(Of String, String)

    Protected Sub New()
        Dim culture As New CultureInfo("pt-PT")
        CultureInfo.DefaultThreadCurrentCulture = culture
        Thread.CurrentThread.CurrentCulture = culture
        If _cleanBatches Is Nothing Then
            _cleanBatches = New Dictionary(Of String, String)
            For Each name In {"Recorrente", "Ident", "Imagens", "Estatistica", "Utilizadores"}
                Dim tables = Rows(name, "SELECT TABLE_NAME FROM information_schema.TABLES WHERE TABLE_SCHEMA = DATABASE()")
                _cleanBatches(name) = String.Concat(tables.Rows.Cast(Of DataRow).Select(Function(r) "DELETE FROM `" & CStr(r(0)) & "`; "))
            Next
        End If
        For Each batch In _cleanBatches
            If batch.Value <> "" Then DbBridge.Execute(Connection(batch.Key), batch.Value)
        Next
    End Sub

    ''' <summary>Connection string of a database: Recorrente, Ident, Imagens, Estatistica or Utilizadores.</summary>
    Public Shared Function Connection(name As String) As String
        If name = "Utilizadores" Then Return ConfigurationManager.AppSettings("ConexaoUtilizadores")
        Return ConfigurationManager.ConnectionStrings(name).ConnectionString
    End Function

    ''' <summary>Inserts a row ("Column", value, "Column", value, ...) and returns its new key.</summary>
    Public Shared Function Insert(database As String, table As String, ParamArray columnsAndValues As Object()) As Integer
        Dim parameters As New Dictionary(Of String, Object)
        Dim columns As New List(Of String)
        For i = 0 To columnsAndValues.Length - 1 Step 2
            columns.Add(CStr(columnsAndValues(i)))
            parameters.Add("@v" & (i \ 2), columnsAndValues(i + 1))
        Next
        Return CInt(DbBridge.Insert(Connection(database), "INSERT INTO " & table & " (" & String.Join(", ", columns) & ") VALUES (" & String.Join(", ", parameters.Keys) & ")", parameters))
    End Function

    Public Shared Function Rows(database As String, sql As String) As DataTable
        Return DbBridge.GetDataSet(Connection(database), sql).Tables(0)
    End Function

    ''' <summary>An absence of the enrolment line on the day, of one type, in the given periods.</summary>
    Public Shared Sub Falta(linha As Integer, dia As Date, tipo As Integer, ParamArray tempos As Integer())
        Dim f = Insert("Recorrente", "M_LinhaMatriculaFalta", "FK_LinhaMatricula", linha, "DataFalta", dia)
        For Each t In tempos
            Insert("Recorrente", "M_TempoTipoFalta", "FK_LinhaMatriculaFalta", f, "FK_TipoFalta", tipo, "Tempo", t)
        Next
    End Sub

    ''' <summary>A column's values as text, "" for NULL.</summary>
    Public Shared Function Coluna(dt As DataTable, nome As String) As String()
        Return dt.Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r(nome)), "", CStr(r(nome)))).ToArray()
    End Function

    Public Shared Function Scalar(database As String, sql As String) As Object
        Return Rows(database, sql).Rows(0)(0)
    End Function
End Class
