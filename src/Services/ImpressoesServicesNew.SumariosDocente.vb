' Builds a printable table of a class's lesson summaries ("sumários") for a date range, optionally
' limited to one teacher, with the absent students for each lesson. It first queries the summaries
' and the absences in that range, and loads the teachers involved in one batch. It then walks each
' summary row, matching absences on shift offering, time slot and date. It adds the shift number
' to the subject name and the teacher name to the row. Per-id caches keep repeated rows from
' reloading the same slot, student, offering or shift flag.
Imports RecorrenteService.Services
Imports System.Data
Imports InovarMais.Core.Extensions.Data
Imports System.Linq
Imports InovarRecorrenteDAL.SubSonicHelper.ConnString
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Namespace Services
Partial Public Class ImpressoesServicesNew

    Function ImprimirSumariosDocente(ByVal IDTurma As Integer, ByVal DataInicio As Date, ByVal DataFim As Date, ByVal IDProfessor As Integer, ByVal OrdemNaturalModulos As Boolean) As DataTable
        Dim ts As New TurmaService
        Dim _CursoService As New CursoService
        Dim sql As String
        Dim sqlFaltas As String
        Dim us As New UtilService
        Dim sumarioDT, faltasDT As DataSet
        Dim toRet As New DataTable
        toRet.Columns.Add("Data", GetType(DateTime))
        toRet.Columns.Add("Disciplina", GetType(String))
        toRet.Columns.Add("Docente", GetType(String))
        toRet.Columns.Add("NumSumario", GetType(Double))
        toRet.Columns.Add("Tempo", GetType(Double))
        toRet.Columns.Add("NumModulo", GetType(String))
        toRet.Columns.Add("TextoSumario", GetType(String))
        toRet.Columns.Add("FaltasAlunos", GetType(String))
        toRet.Columns.Add("Turma", GetType(String))
        ' The columns are created in this order because the Rows.Add call at the end passes values
        ' by position.
        toRet.AcceptChanges()
        ' The IN list of the class's shift offerings is used only to limit the absence query to
        ' this class.
        Dim inOfertasTurno As String = UtilService.BuildIN(ts.DaListaOfertasTurnoTurma(IDTurma), "")

        ' BuildSqlStatement yields the SELECT and JOINs without a WHERE, so the filters and
        ' ordering are appended as raw text below.
        sql = DB.Select(ProfessorSumario.Columns.Pk_ProfessorSumario, ProfessorSumario.Columns.DataSumario,
                       AnoLectivoTempoLectivo.Columns.Pk_AnoLectivoTempoLectivo,
                       AnoLectivoTempoLectivo.Columns.Tempo,
                       AnoLectivoTempoLectivo.Columns.HoraInicio,
                       AnoLectivoTempoLectivo.Columns.HoraTermo,
                       ProfessorSumario.Columns.NumeroSumario,
                        ProfessorSumario.Columns.DescricaoSumario,
                       ProfessorSumario.Columns.DataGravacao,
                       ProfessorSumario.Columns.Fk_DistribuicaoModulo,
                       ProfessorSumario.Columns.Fk_Professor,
                       Tables.Disciplina & "." & Disciplina.Columns.NomeExtenso & " AS NomeDisciplina", _
                         Tables.NomeAnoEscolar & "." & NomeAnoEscolar.Columns.Designacao & " AS Ano",
                          Tables.Turma & "." & Turma.Columns.Designacao & " AS Turma",
                          ProfessorSumario.Columns.Fk_OfertaTurno).From(ProfessorSumario.Schema) _
                     .InnerJoin(Turma.Pk_TurmaColumn, ProfessorSumario.Fk_TurmaColumn) _
                     .InnerJoin(Disciplina.Pk_DisciplinaColumn, ProfessorSumario.Fk_DisciplinaColumn) _
                      .InnerJoin(NomeAnoEscolar.Pk_NomeAnoEscolarColumn, Turma.Fk_AnoColumn) _
                     .InnerJoin(AnoLectivoTempoLectivo.Pk_AnoLectivoTempoLectivoColumn, ProfessorSumario.Fk_TempoLectivoColumn).BuildSqlStatement()

        ' An IDProfessor of 0 selects every teacher's summaries for the class. The dates are
        ' written as dd-MM-yyyy to match SQL Server CONVERT style 105, and BETWEEN includes both
        ' the start and end days.
        If IDProfessor <> 0 Then
            sql = sql & "WHERE " & "(" & ProfessorSumario.Columns.Fk_Professor & " = " & IDProfessor & ")" & " AND " & "(" _
                & ProfessorSumario.Columns.DataSumario & " BETWEEN " _
                & "CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105))" _
                & " AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
        Else
            sql = sql & "WHERE " & "(" & ProfessorSumario.Columns.DataSumario & " BETWEEN " _
                & "CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105))" _
                & " AND (" & ProfessorSumario.Columns.Fk_Turma & " = " & IDTurma & ") "
        End If

        ' Newest day first and, within a day, the latest time slot first. The output keeps this
        ' order because rows are appended while walking the table's Rows.
        sql = sql & "ORDER BY " & ProfessorSumario.Columns.DataSumario & " DESC, " & AnoLectivoTempoLectivo.Columns.Tempo & " DESC"


        sumarioDT = us.GetDataSet(SubsonicProviderHelpers.Recorrente, sql)

        ' Every teacher referenced by the summaries is fetched in one IN query, so the per-row
        ' lookup further down needs no database call.
        Dim dtList As List(Of Integer) = sumarioDT.Tables(0).Distinct(ProfessorSumario.Columns.Fk_Professor)
        Dim ListaProf As List(Of DALIDENT.Professor) =
         (New DALIDENT.ProfessorCollection).Where(DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, dtList).Load().GetList()

        Dim toAux As DataView = sumarioDT.Tables(0).DefaultView
        ' Sorting the view makes equal teacher ids adjacent, so comparing each id with the
        ' previous one collects each id once. For example, ids 5, 3, 5 sort to 3, 5, 5 and give
        ' [3, 5]. Because lastValue starts at 0, an id of 0 would never be added.
        toAux.Sort = "FK_Professor"
        Dim listProf As New List(Of Integer)
        Dim lastValue As Integer = 0
        For Each dr As DataRowView In toAux
            If lastValue <> CInt(dr("FK_Professor")) Then
                listProf.Add(CInt(dr("FK_Professor")))
            End If
            lastValue = CInt(dr("FK_Professor"))
        Next

        'Faltas
        sqlFaltas = DB.Select(Matricula.Columns.Fk_Aluno, LinhaMatricula.Columns.Fk_OfertaTurno, LinhaMatriculaFaltum.Columns.DataFalta, TempoTipoFaltum.Columns.Tempo).From(LinhaMatriculaFaltum.Schema) _
                .InnerJoin(LinhaMatricula.Pk_LinhaMatriculaColumn, LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
                .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
                .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                .InnerJoin(TipoFaltum.Pk_TipoFaltaColumn, TempoTipoFaltum.Fk_TipoFaltaColumn).BuildSqlStatement()


        sqlFaltas = sqlFaltas & "WHERE " & "(" & LinhaMatricula.Columns.Fk_OfertaTurno & " IN " & inOfertasTurno & ")" _
                        & " AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " BETWEEN " _
                        & "CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) "

        ' Grouping on student, offering, date and slot collapses several absence-type rows for the
        ' same lesson into one. This way a student is listed once per summary.
        sqlFaltas = sqlFaltas & "GROUP BY " & Matricula.Columns.Fk_Aluno & ", " & LinhaMatricula.Columns.Fk_OfertaTurno & ", " & LinhaMatriculaFaltum.Columns.DataFalta & ", " & TempoTipoFaltum.Columns.Tempo & " "
        sqlFaltas = sqlFaltas & "ORDER BY " & LinhaMatriculaFaltum.Columns.DataFalta & " "

        faltasDT = us.GetDataSet(SubsonicProviderHelpers.Recorrente, sqlFaltas)
        ' Each summary row is reached once through its teacher's id, and its school-year label is
        ' rewritten. For example, "10" becomes "1(10)", and any other label is left unchanged.
        ' AcceptChanges commits each edit on the row.
        For pr = 0 To listProf.Count - 1
            Dim count As Integer = sumarioDT.Tables(0).Select("FK_Professor = " & listProf(pr) & "").Length()
            For Each dr As DataRow In sumarioDT.Tables(0).Select("FK_Professor = " & listProf(pr) & "")
                Dim ano As String = dr("Ano")
                Select Case ano
                    Case "10"
                        dr("Ano") = "1(10)"
                    Case "11"
                        dr("Ano") = "2(11)"
                    Case "12"
                        dr("Ano") = "3(12)"
                End Select
                count -= 1
                dr.AcceptChanges()
            Next
        Next


        ' These caches are keyed by slot, student and offering id, so each entity is loaded from
        ' the database at most once per call.
        Dim tempoCache As New Dictionary(Of Integer, Integer)
        Dim alunoNumCache As New Dictionary(Of Integer, Integer)
        Dim temTurnoCache As New Dictionary(Of Integer, Boolean)
        Dim numeroTurnoCache As New Dictionary(Of Integer, Integer)
        Dim tempoSumarioCache As New Dictionary(Of Integer, Integer)
        For Each dr As DataRow In sumarioDT.Tables(0).Rows
            'Descobrir o ID do tempo correspondente ao sumario
            Dim idProf As Integer = InovarMais.Core.Extensions.Data.DataRows.Try(dr, ProfessorSumario.Columns.Fk_Professor, 0)
            Dim faltasAlunos As String = ""

            ' The slot's Tempo is read through the entity rather than the joined column.
            Dim idTempoAtual As Integer = CInt(dr("Pk_AnoLectivoTempoLectivo"))
            If Not tempoCache.ContainsKey(idTempoAtual) Then
                Dim ATL As New AnoLectivoTempoLectivo(CInt(dr("Pk_AnoLectivoTempoLectivo")))
                If ATL.TempoHasValue Then
                    tempoCache.Add(CInt(dr("Pk_AnoLectivoTempoLectivo")), ATL.Tempo)
                End If

            End If
            ' A slot with no Tempo is not cached and reads as 0, so no absence matches it.
            Dim tempoAtual As Integer = If(tempoCache.ContainsKey(idTempoAtual), tempoCache(idTempoAtual), 0)
            ' Ir ao sumario correspondente ao tempo e obter aluno faltas
            For Each dr2 As DataRow In faltasDT.Tables(0).Select("FK_OfertaTurno = " & CInt(dr("FK_OfertaTurno")) & " AND Tempo = " & tempoAtual & "")
                'Se faltou, comparar datas com o ProfessorSumario
                If UtilService.CDateMinha(dr2("DataFalta")) = UtilService.CDateMinha(dr("DataSumario")) Then
                    Dim numProcesso As Integer
                    ' The process number is cached per student so that a student absent in many
                    ' lessons is loaded once.
                    If Not alunoNumCache.ContainsKey(dr2("FK_Aluno")) Then
                        Dim ia As New DALIDENT.IdentAluno(CInt(dr2("FK_Aluno")))
                        alunoNumCache.Add(dr2("FK_Aluno"), ia.NumeroProcesso)
                    End If
                    numProcesso = alunoNumCache(dr2("FK_Aluno"))
                    ' Numbers are joined with ", ". For example, two absent students give "1203,
                    ' 1211", and a lesson with no absences keeps an empty string.
                    If Trim(faltasAlunos) = "" Then
                        faltasAlunos = numProcesso
                    Else
                        faltasAlunos = faltasAlunos & ", " & numProcesso
                    End If
                End If
            Next

            ' Whether the offering is split into shifts is asked once per offering id and then
            ' reused.
            Dim nomeDisciplinaTurno As String = dr("NomeDisciplina")
            If Not temTurnoCache.ContainsKey(dr("FK_OfertaTurno")) Then
                temTurnoCache.Add(dr("FK_OfertaTurno"), _CursoService.VerificaDisciplinaTemTurno(CInt(dr("FK_OfertaTurno"))))
            End If
            Dim temTurno As Boolean = temTurnoCache(dr("FK_OfertaTurno"))
            If temTurno Then
                ' Offering id 0 is labelled "(T0)" without loading an OfertaTurno. Any other id
                ' appends that offering's Numero, as in "Matemática (T2)".
                If CInt(dr("FK_OfertaTurno")) = 0 Then
                    nomeDisciplinaTurno = nomeDisciplinaTurno & " (T0)"
                Else
                    If Not numeroTurnoCache.ContainsKey(dr("FK_OfertaTurno")) Then
                        Dim oft As New OfertaTurno(CInt(dr("FK_OfertaTurno")))
                        numeroTurnoCache.Add(dr("FK_OfertaTurno"), oft.Numero)
                    End If
                    nomeDisciplinaTurno = nomeDisciplinaTurno & " (T" & numeroTurnoCache(dr("FK_OfertaTurno")) & ")"
                End If
            End If

            ' The lookup uses the teacher list loaded in one batch above. A summary whose teacher
            ' was not found there is left out of the output.
            Dim p = ListaProf.Find(Function(ByVal p1 As DALIDENT.Professor) p1.Pk_Professor = idProf)

            If p Is Nothing Then
                Continue For
            End If
            ' Values follow the column order declared at the top. NumModulo is always an empty
            ' string, and Turma joins the rewritten year with the class name, such as "1(10) B".
            toRet.Rows.Add(dr("DataSumario"), nomeDisciplinaTurno, p.Nome, dr("NumeroSumario"), dr("Tempo"), "", dr("DescricaoSumario"), faltasAlunos, CStr(dr("Ano")) & " " & CStr(dr("Turma")))
        Next

        ' Accepting the changes marks every returned row as unchanged, so callers see no pending
        ' additions.
        toRet.AcceptChanges()
        Return toRet

    End Function

End Class
End Namespace
