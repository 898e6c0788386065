Imports InovarRecorrenteDAL.SubSonicHelper.ConnString

Namespace Services
''' <summary>
''' Small helpers shared by the services: dates, SQL text, lists, images and the databases' connections.
''' </summary>
Public Class UtilService

    ''' <summary>
    ''' Reads a date written day first (dd/MM/yyyy or dd-MM-yyyy, with or without the time), as the
    ''' dates of the records are shown.
    ''' </summary>
    Public Shared Function CDateMinha(ByVal Valor As Object) As Date
        Dim Partes() As String = CStr(Valor).Trim().Split(" "c)
        Dim Dia() As String = Partes(0).Split("/"c, "-"c, "."c)
        Dim Resultado As New Date(CInt(Dia(2)), CInt(Dia(1)), CInt(Dia(0)))
        If Partes.Length > 1 Then
            Resultado = Resultado.Add(TimeSpan.Parse(Partes(1)))
        End If
        Return Resultado
    End Function

    ''' <summary>
    ''' The list as the text of a SQL IN list, with its parentheses: "(1,2,3)". An empty list gives
    ''' "(NULL)", which matches no row.
    ''' </summary>
    Public Shared Function BuildIN(ByVal Valores As IEnumerable(Of Integer), ByVal Aspas As String) As String
        If Not Valores.Any() Then
            Return "(NULL)"
        End If
        Return "(" & String.Join(",", Valores.Select(Function(v) Aspas & v & Aspas)) & ")"
    End Function

    ''' <summary>
    ''' The list cut into pieces of at most 1000 values, so that each IN list of a command stays
    ''' under the database's limit on parameters.
    ''' </summary>
    Public Shared Function GetSplitList(ByVal Lista As List(Of Integer)) As List(Of List(Of Integer))
        Dim Resultado As New List(Of List(Of Integer))
        For i As Integer = 0 To Lista.Count - 1 Step 1000
            Resultado.Add(Lista.GetRange(i, Math.Min(1000, Lista.Count - i)))
        Next
        Return Resultado
    End Function

    ''' <summary>Runs a statement that returns no rows; a failure raises its error.</summary>
    Public Shared Sub ExecuteSQL(ByVal ConnectionString As String, ByVal Sql As String)
        DbBridge.Execute(ConnectionString, Sql)
    End Sub

    ''' <summary>Runs the SQL text and returns what it reads; a failure raises its error.</summary>
    Public Shared Function GetDataSet(ByVal ConnectionString As String, ByVal Sql As String) As DataSet
        Return DbBridge.GetDataSet(ConnectionString, Sql)
    End Function

    ''' <summary>A period's time as shown, hours and minutes ("08:30" for "08:30:00").</summary>
    Public Shared Function ListarHora(ByVal Hora As String) As String
        Dim Partes() As String = Hora.Split(":"c)
        If Partes.Length < 2 Then
            Return Hora
        End If
        Return CInt(Partes(0)).ToString("00") & ":" & CInt(Partes(1)).ToString("00")
    End Function

    ''' <summary>The text to show instead of a zero value, else the value.</summary>
    Public Function IfZeroReturnVal(ByVal Valor As Double, ByVal Substituto As String) As String
        If Valor = 0 Then
            Return Substituto
        End If
        Return CStr(Valor)
    End Function

    ''' <summary>The text to show instead of an unset date (1900-01-01 or the minimum date), else the date.</summary>
    Public Function IfDefaultDataReturnVal(ByVal Data As Date, ByVal Substituto As String) As String
        If Data = New Date(1900, 1, 1) OrElse Data = Date.MinValue Then
            Return Substituto
        End If
        Return Data.ToShortDateString()
    End Function

    ''' <summary>Whole years between the birth date and the reference date.</summary>
    Public Function CalculaIdade(ByVal Nascimento As Date, ByVal Referencia As Date) As Integer
        Dim Idade As Integer = Referencia.Year - Nascimento.Year
        If Referencia < Nascimento.AddYears(Idade) Then
            Idade -= 1
        End If
        Return Idade
    End Function

    ''' <summary>A name shortened to its first and last words.</summary>
    Public Function DaNomeReduzido(ByVal Nome As String) As String
        Dim Palavras() As String = Nome.Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
        If Palavras.Length < 2 Then
            Return Nome.Trim()
        End If
        Return Palavras(0) & " " & Palavras(Palavras.Length - 1)
    End Function

    ''' <summary>The value as T, or the default when it is NULL or can't be converted.</summary>
    Public Function TryGetValue(Of T)(ByVal Valor As Object, ByVal PorDefeito As T) As T
        If Valor Is Nothing OrElse Valor Is DBNull.Value Then
            Return PorDefeito
        End If
        Try
            Return CType(Convert.ChangeType(Valor, GetType(T)), T)
        Catch ex As Exception When TypeOf ex Is InvalidCastException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is OverflowException
            Return PorDefeito
        End Try
    End Function

    ''' <summary>The image held in the bytes, or Nothing when there are none.</summary>
    Public Function ConvertByteArrayToImage(ByVal Bytes As Byte()) As System.Drawing.Image
        If Bytes Is Nothing OrElse Bytes.Length = 0 Then
            Return Nothing
        End If
        Return System.Drawing.Image.FromStream(New System.IO.MemoryStream(Bytes))
    End Function

    ''' <summary>
    ''' True on a national holiday in Portugal: the fixed ones, and Good Friday, Easter Sunday and
    ''' Corpus Christi, which follow Easter.
    ''' </summary>
    Public Function DiaFeriado(ByVal Dia As Date) As Boolean
        Dim Fixos() As String = {"01-01", "25-04", "01-05", "10-06", "15-08", "05-10", "01-11", "01-12", "08-12", "25-12"}
        If Fixos.Contains(Dia.ToString("dd-MM")) Then
            Return True
        End If
        Dim Pascoa As Date = DomingoDePascoa(Dia.Year)
        Return Dia.Date = Pascoa.AddDays(-2) OrElse Dia.Date = Pascoa OrElse Dia.Date = Pascoa.AddDays(60)
    End Function

    ''' <summary>Easter Sunday of the year (Gregorian calendar).</summary>
    Private Shared Function DomingoDePascoa(ByVal Ano As Integer) As Date
        Dim a As Integer = Ano Mod 19, b As Integer = Ano \ 100, c As Integer = Ano Mod 100
        Dim d As Integer = b \ 4, e As Integer = b Mod 4, f As Integer = (b + 8) \ 25
        Dim g As Integer = (b - f + 1) \ 3, h As Integer = (19 * a + b - d - g + 15) Mod 30
        Dim i As Integer = c \ 4, k As Integer = c Mod 4, l As Integer = (32 + 2 * e + 2 * i - h - k) Mod 7
        Dim m As Integer = (a + 11 * h + 22 * l) \ 451
        Dim Mes As Integer = (h + l - 7 * m + 114) \ 31
        Return New Date(Ano, Mes, ((h + l - 7 * m + 114) Mod 31) + 1)
    End Function

    ''' <summary>Writes one row of the log of the exports to SIGE (table M_LogSige).</summary>
    Public Sub GravaLOGSige(ByVal IDTurma As Integer, ByVal AnoLectivo As Integer, ByVal Accao As String, ByVal Utilizador As String, ByVal EnderecoIP As String)
        Dim Valores As New Dictionary(Of String, Object) From {{"@turma", IDTurma}, {"@ano", AnoLectivo}, {"@accao", Accao}, {"@utilizador", Utilizador}, {"@ip", EnderecoIP}}
        DbBridge.Execute(SubsonicProviderHelpers.Recorrente, "INSERT INTO M_LogSige (FK_Turma, AnoLectivo, Accao, Utilizador, EnderecoIP, Data) VALUES (@turma, @ano, @accao, @utilizador, @ip, NOW())", Valores)
    End Sub

End Class
End Namespace
