' Builds DataTables for printed reports: lesson summaries of a class with the students absent from
' each lesson, and behaviour records of one enrolment or a whole class. Each method declares its
' output columns, queries the recurring database, and loads every teacher referenced by the result
' rows in a single IN query. It then walks the rows to compose report lines, dropping any row
' whose teacher is not found in that list. The two methods share no state; each creates its own
' services.
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarMais.Core.Utils

Namespace Services
Partial Public Class ImpressoesServicesNew

    ''' <summary>
    ''' Returns one row per summary of class IDTurma dated between DataInicio and DataFim,
    ''' inclusive. Passing 0 as IDDisciplina covers all disciplines.
    ''' </summary>
    Public Function ImprimirSumariosDisciplina(ByVal IDTurma As Integer, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDDisciplina As Integer, ByVal OrdemNaturalModulos As Boolean) As DataTable
        Dim UtilServices As New UtilService
        Dim FaltasServices As New FaltasService
        Dim CursoServices As New CursoService
        Dim dtSumarios As New DataTable
        dtSumarios.Columns.Add("Docente", GetType(String))
        dtSumarios.Columns.Add("Disciplina", GetType(String))
        dtSumarios.Columns.Add("Turma", GetType(String))
        dtSumarios.Columns.Add("Data", GetType(Date))
        dtSumarios.Columns.Add("NumSumario", GetType(Integer))
        dtSumarios.Columns.Add("NumTempo", GetType(Integer))
        dtSumarios.Columns.Add("NumModulo", GetType(String))
        dtSumarios.Columns.Add("TextoSumario", GetType(String))
        dtSumarios.Columns.Add("FaltasAlunos", GetType(String))

        dtSumarios.AcceptChanges()
        Dim dsSumarios As DataSet

        ' The builder produces plain SQL text so that a hand-written WHERE and ORDER BY can be
        ' appended. The aliases NomeDisciplina, IDDisciplina, Ano and Turma are the names the row
        ' loops read later.
        Dim Sql As String = DAL.DB.Select(
        ProfessorSumario.Columns.Pk_ProfessorSumario, _
        ProfessorSumario.Columns.DataSumario, _
        AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo, _
        AnoLectivoTempoLectivo.Columns.Tempo, _
        AnoLectivoTempoLectivo.Columns.HoraInicio, _
        AnoLectivoTempoLectivo.Columns.HoraTermo, _
        ProfessorSumario.Columns.NumeroSumario, _
        ProfessorSumario.Columns.DescricaoSumario, _
        ProfessorSumario.Columns.DataGravacao, _
        ProfessorSumario.Columns.Fk_DistribuicaoModulo, _
        ProfessorSumario.Columns.Fk_Professor, _
        "" & Tables.Disciplina & "." & Disciplina.Columns.NomeExtenso & " AS NomeDisciplina", _
        "" & Tables.ProfessorSumario & "." & ProfessorSumario.Columns.Fk_Disciplina & " AS IDDisciplina", _
        "" & Tables.NomeAnoEscolar & "." & NomeAnoEscolar.Columns.Designacao & " AS Ano", _
        "" & Tables.Turma & "." & Turma.Columns.Designacao & " AS Turma", ProfessorSumario.Columns.Fk_OfertaTurno) _
        .From(ProfessorSumario.Schema).InnerJoin(Turma.Pk_TurmaColumn, ProfessorSumario.Fk_TurmaColumn) _
        .InnerJoin(Disciplina.Pk_DisciplinaColumn, ProfessorSumario.Fk_DisciplinaColumn) _
        .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
        .InnerJoin(AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, ProfessorSumario.Fk_TempoLectivoColumn) _
        .BuildSqlStatement

        ' Both dates are written as dd-MM-yyyy and parsed with CONVERT style 105, which expects
        ' that same day-month-year layout. Any time part of DataInicio and DataFim is dropped.
        If IDDisciplina <> 0 Then
            Sql = Sql & "WHERE (" & ProfessorSumario.Columns.Fk_Disciplina & " = " & IDDisciplina & ") AND (" & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
        Else
            Sql = Sql & "WHERE (" & ProfessorSumario.Columns.DataSumario & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
        End If

        ' Newest date first, then the highest period within a day. The output keeps this order
        ' because the final loop walks the table's Rows, not the sorted view.
        Sql = Sql & "ORDER BY " & ProfessorSumario.Columns.DataSumario & " DESC, " & AnoLectivoTempoLectivo.Columns.Tempo & " DESC"

        dsSumarios = UtilServices.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, Sql)

        Dim LinhasSumario As Integer = 0

        ' Distinct teacher ids feed one batched load, so each row can find its teacher in memory
        ' instead of querying the database.
        Dim ProfessorDist As List(Of Integer) = DataTables.Distinct(dsSumarios.Tables(0), ProfessorSumario.Columns.Fk_Professor)

        Dim tbProfs As List(Of Professor) = New ProfessorCollection().Where(Professor.Columns.Pk_Professor, SubSonic.Comparison.In, ProfessorDist).Load.GetList

        Dim Sumarios As DataView = dsSumarios.Tables(0).DefaultView
        ' Sorting the view by teacher groups equal ids together, so comparing each id with the
        ' previous one adds every teacher once. Because ProfAnterior starts at 0, a teacher id of
        ' 0 would never be listed.
        Sumarios.Sort = "FK_Professor"

        Dim ListaProfessores As List(Of Integer) = New List(Of Integer)
        Dim ProfAnterior As Integer = 0

        For Each itmSumario As DataRowView In Sumarios
            If ProfAnterior <> CInt(itmSumario("FK_Professor")) Then
                ListaProfessores.Add(itmSumario("FK_Professor"))
            End If

            ProfAnterior = itmSumario("FK_Professor")
        Next

        For i As Integer = 0 To ListaProfessores.Count - 1
            LinhasSumario = dsSumarios.Tables(0).Select("FK_Professor = " & ListaProfessores.Item(i) & "").Length

            For Each itmDtRowSumario As DataRow In dsSumarios.Tables(0).Select("FK_Professor = " & ListaProfessores.Item(i) & "")

                Dim Ano As String = itmDtRowSumario("Ano")

                ' Rewrites the year label in place for the three secondary years: "10" becomes
                ' "1(10)", "11" becomes "2(11)" and "12" becomes "3(12)". Any other value is left
                ' unchanged. Every row whose teacher is in ListaProfessores is visited exactly
                ' once, so no label is converted twice.
                Select Case Ano
                    Case "10"
                        itmDtRowSumario("Ano") = "1(10)"
                    Case "11"
                        itmDtRowSumario("Ano") = "2(11)"
                    Case "12"
                        itmDtRowSumario("Ano") = "3(12)"
                End Select

                LinhasSumario = LinhasSumario - 1
                itmDtRowSumario.AcceptChanges()
            Next
        Next

        ' For each summary, absences are looked up by the lesson date, the period key and a
        ' one-item list holding the row's shift offer.
        For Each itmDataRow As DataRow In dsSumarios.Tables(0).Rows
            Dim ListaOfertaTurno As New List(Of Integer)
            ListaOfertaTurno.Add(itmDataRow.Try("FK_OfertaTurno"))

            Dim listaAux As List(Of Integer)

            listaAux = FaltasServices.DaListaPKAlunosFaltaramDiaTempoLectivoDisciplina(UtilService.CDateMinha(itmDataRow.Try("DataSumario")), itmDataRow.Try("Pk_AnoLectivoTempoLectivo"), ListaOfertaTurno)
            Dim AlunosFaltaram As String = ""

            ' Process numbers are joined with ", ". For example, absentees with numbers 12, 15 and
            ' 20 give "12, 15, 20", and no absentees leaves an empty string.
            For int As Integer = 0 To listaAux.Count - 1
                Dim Aluno As New IdentAluno(listaAux.Item(int))

                If Trim(AlunosFaltaram) = "" Then
                    AlunosFaltaram = Aluno.NumeroProcesso
                Else
                    AlunosFaltaram = AlunosFaltaram & ", " & Aluno.NumeroProcesso
                End If
            Next

            Dim NomeCompleto As String

            NomeCompleto = itmDataRow.Try("NomeDisciplina")

            ' When the shift check is true, a shift tag is appended to the discipline name. Shift
            ' id 0 gives " (T0)". Any other id loads the OfertaTurno record and uses its number,
            ' so a shift numbered 2 yields "Name (T2)".
            If CursoServices.VerificaDisciplinaTemTurno(itmDataRow.Try("FK_OfertaTurno")) Then
                If itmDataRow.Try("FK_OfertaTurno") = 0 Then
                    NomeCompleto = NomeCompleto & " (T0)"
                Else
                    Dim OfertaTurno As New OfertaTurno(itmDataRow.Try("FK_OfertaTurno"))
                    NomeCompleto = NomeCompleto & " (T" & OfertaTurno.Numero & ")"
                End If

            End If

            Dim IDProf As Integer = itmDataRow.Try(ProfessorSumario.Columns.Fk_Professor, 0)
            Dim prof = tbProfs.Find(Function(p) p.Pk_Professor = IDProf)

            ' Rows whose teacher was not loaded are silently left out of the report, even though
            ' their absences were already computed.
            If prof Is Nothing Then
                Continue For
            End If

            ' The Turma column joins the converted year label and the class designation, for
            ' example "1(10) A". NumModulo is always written as an empty string.
            dtSumarios.Rows.Add(prof.Nome, NomeCompleto, itmDataRow.Try("Ano") & " " & itmDataRow.Try("Turma"), itmDataRow.Try("DataSumario"), itmDataRow.Try("NumeroSumario"), itmDataRow.Try("Tempo"), "", itmDataRow.Try("DescricaoSumario"), AlunosFaltaram)
        Next

        dtSumarios.AcceptChanges()
        Return dtSumarios
    End Function

    ''' <summary>
    ''' When IDMatricula is not 0, lists the behaviour records of that enrolment. Otherwise it lists
    ''' every record whose Fk_Turma equals IDTurma. There is one output row per record whose teacher
    ''' is found.
    ''' </summary>
    Public Function ImprimirComportamentoAluno(ByVal IDMatricula As Integer, ByVal IDTurma As Integer) As DataTable
        Dim dtSumarios As New DataTable
        dtSumarios.Columns.Add("Aluno", GetType(String))
        dtSumarios.Columns.Add("Data", GetType(Date))
        dtSumarios.Columns.Add("Docente", GetType(String))
        dtSumarios.Columns.Add("Disciplina", GetType(String))
        dtSumarios.Columns.Add("TextoComportamento", GetType(String))
        dtSumarios.Columns.Add("NumProcesso", GetType(Integer))
        dtSumarios.AcceptChanges()

        Dim dsSumarios As DataSet

        If IDMatricula <> 0 Then
            dsSumarios = DAL.DB.Select(Matricula.Columns.Fk_Aluno, MatriculaComportamentoAluno.Columns.Data, Disciplina.Columns.NomeExtenso, MatriculaComportamentoAluno.Columns.Comportamento, MatriculaComportamentoAluno.Columns.Fk_Professor) _
                .From(Matricula.Schema).InnerJoin(MatriculaComportamentoAluno.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatriculaComportamentoAluno.Fk_DisciplinaColumn) _
                .Where(MatriculaComportamentoAluno.Columns.Fk_Matricula).IsEqualTo(IDMatricula).ExecuteDataSet()
        Else
            dsSumarios = DAL.DB.Select(Matricula.Columns.Fk_Aluno, MatriculaComportamentoAluno.Columns.Data, Disciplina.Columns.NomeExtenso, MatriculaComportamentoAluno.Columns.Comportamento, MatriculaComportamentoAluno.Columns.Fk_Professor) _
                .From(Matricula.Schema).InnerJoin(MatriculaComportamentoAluno.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatriculaComportamentoAluno.Fk_DisciplinaColumn) _
                .Where(MatriculaComportamentoAluno.Columns.Fk_Turma).IsEqualTo(IDTurma).ExecuteDataSet()
        End If

        'Carrega os professores
        Dim ProfessorDist As List(Of Integer) = DataTables.Distinct(dsSumarios.Tables(0), MatriculaComportamentoAluno.Columns.Fk_Professor)
        ' One IN query loads every distinct teacher referenced by the records. Each row then finds
        ' its teacher in memory.
        Dim tbProfs As List(Of Professor) = New ProfessorCollection().Where(Professor.Columns.Pk_Professor, SubSonic.Comparison.In, ProfessorDist).Load.GetList

        Dim UtilServices As New UtilService

        For Each itmDataRow As DataRow In dsSumarios.Tables(0).Rows
            ' The student is loaded once per row for the name and process number, so a student
            ' with many records is loaded many times.
            Dim ALuno As New IdentAluno(CInt(itmDataRow("FK_Aluno")))
            Dim professorrow As Professor
            ' 0 is the fallback passed to Try when the teacher column cannot be read. Such a row,
            ' like any row whose teacher is not loaded, is skipped by the check below.
            Dim IDProf As Integer = itmDataRow.Try(MatriculaComportamentoAluno.Columns.Fk_Professor, 0)
            professorrow = tbProfs.Find(Function(p) p.Pk_Professor = IDProf)
            If professorrow Is Nothing Then
                Continue For
            End If

            ' Docente here uses the teacher's short name (NomeReduzido), whereas the summary
            ' report uses the full Nome.
            dtSumarios.Rows.Add(ALuno.Nome, itmDataRow("Data"), professorrow.NomeReduzido, itmDataRow("NomeExtenso"), itmDataRow("Comportamento"), ALuno.NumeroProcesso)
        Next

        dtSumarios.AcceptChanges()
        Return dtSumarios
    End Function

End Class
End Namespace
