' Builds a per-student table of one module grade, absence count and module number for a discipline
' in a given period, plus a legend of the alinea codes used in place of missing grades. The single
' method first bulk-loads everything it needs: enrolment lines, module grades, absence counts,
' habilitation records in three nested levels, and student identities. It then walks each
' enrolment row, matching it in memory against those lists through predicate methods on a
' FiltroLinha instance. The module to read is chosen from the habilitation's module count, the
' class year level and the period. Rows are filtered by situation and evaluation date, then sorted
' by number or name.
Imports InovarMais.Core.Extensions.Collections

Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions
Imports SubSonic
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Services


Namespace Services

    Partial Public Class ImpressoesServicesNew

        ''' <summary>
        ''' Returns a new DataTable with columns Numero, Nome, Classificacao, Faltas, Modulo and
        ''' Legenda, one row per enrolment line that passes every filter. lSit is the set of allowed
        ''' situation codes and is changed by this call; inicio and fim bound both the absence count
        ''' and the evaluation-date filter. When porTurma is False, students of every class in
        ''' anoLectivo that use disc.IDMatriz are included, but the year level used to pick modules
        ''' still comes from the idTurma class.
        ''' </summary>
        Public Function DaListaAvaliacoesAlunosComNegativas(ByVal disc As DTODisciplinaParaImpressao, ByVal idTurma As Integer, ByVal porTurma As Boolean, ByVal periodo As Integer, ByVal anoLectivo As Integer, ByVal inicio As Date, ByVal fim As Date, ByVal nOrdem As Boolean, ByVal lSit As List(Of Integer)) As DataTable
            ' Used only to run the raw absence SQL.
            Dim us As New UtilService

            ' Code 4 is added to the caller's own list, so it stays there after the call and
            ' repeated calls with the same list keep adding it; duplicates do not change the
            ' Contains check further down.
            lSit.Add(4)

            ' Column order here matters because rows are later added positionally as (number,
            ' name, grade, absences, module).
            Dim dtRes As New DataTable
            dtRes.Columns.Add("Numero", GetType(Integer))
            dtRes.Columns.Add("Nome", GetType(String))
            dtRes.Columns.Add("Classificacao", GetType(String))
            dtRes.Columns.Add("Faltas", GetType(Integer))
            dtRes.Columns.Add("Modulo", GetType(Integer))
            dtRes.AcceptChanges()

            ' Loaded once; only its Fk_Ano is read, to pick which module of a 6- or 9-module
            ' discipline applies to the period.
            Dim t As New Turma(idTurma)

            '---------------------------------------
            'Obtem os alunos existentes na turma
            '---------------------------------------
            Dim sql1 As SubSonic.SqlQuery = DAL.DB.Select(Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, LinhaMatricula.Columns.Fk_SituacaoMatricula, LinhaMatricula.DataSituacaoColumn.QualifiedName, LinhaMatricula.Columns.Pk_LinhaMatricula) _
                                .From(Matricula.Schema) _
                                 .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                                 .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                .Where(MatrizCurricular.Columns.Pk_MatrizCurricular).IsEqualTo(disc.IDMatriz) _
                                .And(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo)
            ' Without porTurma the query spans all classes of the year offering the same
            ' curricular matrix.
            If porTurma Then sql1.And(Turma.Columns.Pk_Turma).IsEqualTo(idTurma)
            ' Each row is one enrolment line, carrying its matricula id, student id, class order
            ' number, situation code, situation date and line id.
            Dim dtMat As DataTable = sql1.ExecuteDataSet.Tables(0)

            '-----------------------------------------
            'Obtém as avaliações do periodo atribuidas à disciplina e aos alunos desta turma
            '-----------------------------------------
            Dim lMatIds As List(Of Integer) = dtMat.Distinct(LinhaMatricula.Columns.Pk_LinhaMatricula)
            ' All module grade rows for these enrolment lines are fetched in one IN query and
            ' searched in memory per student.
            Dim lLms As List(Of LinhaMatriculaModulo) = New LinhaMatriculaModuloCollection().Where(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula, Comparison.In, lMatIds).Load().GetList
            ' Student ids are split into sublists by GetSplitList, and each sublist is queried
            ' separately with IN in the loops below.
            Dim ll As List(Of List(Of Integer)) = UtilService.GetSplitList(dtMat.Distinct(Matricula.Columns.Fk_Aluno).ToList)
            ' Distinct matricula ids; these key the absence query and the later absence lookup.
            Dim lAlSel As List(Of Integer) = dtMat.Distinct(Matricula.Columns.Pk_Matricula)

            '' obtem lista das falta dos alunos da turma nas varias disciplinas ''
            Dim dtFaltas As DataTable = Nothing
            ' Counts TempoTipoFalta rows per matricula for absences dated from inicio to fim
            ' inclusive, only for offers of this discipline's matrix. The dates are written with
            ' ToShortDateString and parsed by SQL Server CONVERT style 105, which reads
            ' day-month-year, so the current culture's short date must follow that order. Example:
            ' a matricula with three timed absence rows in range gets a count of 3.
            Dim sqlF As String = DAL.DB.Select(LinhaMatricula.Columns.Fk_Matricula, "COUNT(" & TempoTipoFaltum.Columns.Pk_TempoTipoFalta & ")") _
                        .From(LinhaMatricula.Schema) _
                        .InnerJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
                        .InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                        .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                        .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                        .BuildSqlStatement &
                        " Where " & LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(lAlSel, "") & " AND " & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToShortDateString & "', 105)" &
                        " AND " & LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & fim.ToShortDateString & "', 105)" &
                        " AND " & OfertaCurricular.Columns.Fk_MatrizCurricular & " = " & disc.IDMatriz & " GROUP BY " & LinhaMatricula.Columns.Fk_Matricula

            ' The result has the matricula id in column 0 and the count in column 1; matriculas
            ' with no absences in range have no row at all.
            dtFaltas = us.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sqlF).Tables(0)

            '-----------------------------------------
            'Obtem dados das habilitações
            '-----------------------------------------
            Dim lHR As New List(Of HabilitacoesRecorrente)
            ' Habilitation records for every selected student, one query per batch of student ids.
            For Each l1 As List(Of Integer) In ll
                lHR.AddRange(DAL.DB.Select().From(HabilitacoesRecorrente.Schema) _
                        .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).In(l1).ExecuteAsCollection(Of HabilitacoesRecorrenteCollection).GetList)
            Next
            ' The three lookups chain downward: habilitations give the ids used to load their
            ' disciplines, and disciplines give the ids used to load their modules.
            Dim ll2 As List(Of List(Of Integer)) = UtilService.GetSplitList(lHR.Distinct(HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente).ToList)

            Dim lHRD As New List(Of HabilitacoesRecorrenteDisciplina)
            For Each l2 As List(Of Integer) In ll2
                lHRD.AddRange(DAL.DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema) _
                        .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(l2).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection).GetList)
            Next
            Dim ll3 As List(Of List(Of Integer)) = UtilService.GetSplitList(lHRD.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas).ToList)

            Dim lHRDM As New List(Of HabilitacoesRecorrenteDisciplinasModulo)
            For Each l3 As List(Of Integer) In ll3
                lHRDM.AddRange(DAL.DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
                        .Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(l3).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList)
            Next

            ' Identity rows are matched by their primary key against the same student-id batches,
            ' so Pk_IdentAluno is expected to hold the student id; the name printed in each row
            ' comes from here.
            Dim lIdNum As New List(Of DALIDENT.IdentAluno)
            For Each l4 As List(Of Integer) In ll
                lIdNum.AddRange(DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema) _
                      .Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(l4).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList)
            Next

            ' Every alinea is loaded; lAlincUtilizadas collects those actually shown as a grade,
            ' which later become the legend.
            Dim lAlincs As List(Of Alinea) = New AlineaCollection().Load().GetList
            Dim lAlincUtilizadas As New List(Of Alinea)

            For Each dr As DataRow In dtMat.Rows
                ' c carries the current row's discipline, period, student and enrolment-line ids,
                ' plus the habilitation and discipline found so far, for its Encontra* predicates
                ' passed through AddressOf; a new instance per row keeps one row's values from
                ' leaking into the next.
                Dim c As New FiltroLinha With {.disc = disc, .periodo = periodo}
                c.idAluno = dr(Matricula.Columns.Fk_Aluno)
                Dim idmat, numOrd As Integer
                idmat = dr(Matricula.Columns.Pk_Matricula)
                numOrd = dr(Matricula.Columns.NumeroOrdemTurma)
                Dim sit As Integer = dr(LinhaMatricula.Columns.Fk_SituacaoMatricula)
                ' 1900-01-01 is the fallback when the situation date can't be read, which is
                ' earlier than any realistic fim, so such rows still qualify for the AM/TR/EF
                ' overrides below.
                Dim dataSit As Date = dr.Try(LinhaMatricula.Columns.DataSituacao, New DateTime(1900, 1, 1)).Date

                ' Set before any lookup that may depend on the enrolment line, including the
                ' module-grade searches in lLms.
                c.idLinhaMatricula = dr(LinhaMatricula.Columns.Pk_LinhaMatricula)

                '**************************
                'Obtem dados do aluno
                '**************************
                Dim iAl As DALIDENT.IdentAluno = lIdNum.Find(AddressOf c.EncontraIdent)

                '*****************************
                'Obtem habilitacao do aluno
                '*****************************
                c.hR = lHR.Find(AddressOf c.EncontraHabilitacao)
                ' Students with no habilitation record are left out of the result entirely.
                If c.hR Is Nothing Then Continue For
                '*****************************
                'Obtem disciplina da habilitacao
                '*****************************
                c.hRD = lHRD.Find(AddressOf c.EncontraHabilitacaoDisciplina)
                ' Also skipped when the habilitation has no entry for this discipline, since its
                ' modules can't be found.
                If c.hRD Is Nothing Then Continue For
                '***************************
                'Obtem os modulos
                '***************************
                Dim ldmh As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lHRDM.FindAll(AddressOf c.EncontraModulos)
                If ldmh Is Nothing Then Continue For

                ' Defaults used when no branch matches: grade "0", module 0 and dataAval left at
                ' Date's default of 01/01/0001.
                Dim nota As String = "0"
                Dim modulo As Integer = 0
                Dim dataAval As Date
                ' The first Case whose expression is True runs. With 3 modules the module number
                ' equals the period; with 6 or 9 it also depends on the class year level. If
                ' nothing matches, such as 5 modules or another level, dataAval stays at
                ' 01/01/0001, which is before inicio and not the 1900 sentinel, so the row is
                ' dropped by the date filter.
                Select Case True
                    Case ldmh.Count = 3
                        ' The stored grade for the period's module; a missing row and a stored
                        ' grade of 0 both give "0".
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModuloDoPeriodo)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        ' A "0" grade is replaced by the sigla of the alinea set on the
                        ' habilitation module, when that alinea id is non-zero, and the alinea is
                        ' remembered for the legend. Example: grade row missing and Fk_Alinea = 5
                        ' gives nota = the sigla of alinea 5.
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea With {.periodo = periodo}
                            r.idAlinea = ldmh.Find(AddressOf r.EncontraModulo).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        ' The evaluation date is taken from the habilitation module record, not
                        ' from the grade row, and is later compared with inicio.
                        dataAval = ldmh.Find(AddressOf c.EncontraModuloDoPeriodo).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModuloDoPeriodo).Fk_Situacao
                        ' Only enrolment situations 8 and 9 are replaced by the module's own
                        ' situation; every other code is kept as is.
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        ' For 3-module disciplines the reported module is the period number
                        ' itself.
                        modulo = periodo
                    ' With six modules, the level-10 class maps periods 1, 2 and 3 to modules 1, 2
                    ' and 3.
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10) And (periodo = 1)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo1)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            ' Unlike the 3-module branch, this FiltroAlinea gets no periodo; it
                            ' only needs idAlinea for EncontraAlinea.
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo1).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        ' Each branch performs the same three steps with its own fixed module
                        ' number: read the grade or alinea, take date and situation from the
                        ' habilitation module, and record the module number.
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo1).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo1).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 1
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10) And (periodo = 2)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo2)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo2).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo2).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo2).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 2
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10) And (periodo = 3)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo3)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo3).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo3).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo3).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 3

                    ' With six modules, the level-11 class maps periods 1, 2 and 3 to modules 4, 5
                    ' and 6.
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11) And (periodo = 1)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo4)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo4).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo4).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo4).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 4
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11) And (periodo = 2)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo5)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo5).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo5).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo5).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 5
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11) And (periodo = 3)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo6)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo6).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo6).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo6).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 6

                    ' The level-12 class with six modules uses the same modules 4, 5 and 6 as
                    ' level 11, not a further range.
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12) And (periodo = 1)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo4)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo4).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo4).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo4).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 4
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12) And (periodo = 2)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo5)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo5).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo5).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo5).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 5
                    Case (ldmh.Count = 6) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12) And (periodo = 3)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo6)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo6).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo6).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo6).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 6

                    ' With nine modules, level 10 takes modules 1 to 3, level 11 takes 4 to 6 and
                    ' level 12 takes 7 to 9, one per period.
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10) And (periodo = 1)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo1)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo1).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo1).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo1).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 1
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10) And (periodo = 2)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo2)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo2).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo2).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo2).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 2
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10) And (periodo = 3)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo3)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo3).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo3).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo3).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 3

                    ' Same as the six-module level-11 mapping: period 1 reads module 4.
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11) And (periodo = 1)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo4)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo4).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo4).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo4).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 4
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11) And (periodo = 2)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo5)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo5).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo5).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo5).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 5
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11) And (periodo = 3)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo6)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo6).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo6).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo6).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 6

                    ' Worked example: nine modules, level 12, period 1 gives module 1 + 6 = 7, so
                    ' the lookups use the *Modulo7 predicates and modulo is 7.
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12) And (periodo = 1)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo7)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo7).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo7).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo7).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 7
                    ' Period 2 at level 12 with nine modules reads module 8.
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12) And (periodo = 2)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo8)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo8).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo8).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo8).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 8
                    ' Period 3 at level 12 with nine modules reads module 9, the last one.
                    Case (ldmh.Count = 9) And (t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12) And (periodo = 3)
                        Dim linhaMatMod As LinhaMatriculaModulo = lLms.Find(AddressOf c.EncontraLinhaModulo9)
                        nota = If(linhaMatMod Is Nothing, "0", CStr(linhaMatMod.Nota))
                        If nota = "0" Then
                            Dim r As New FiltroLinha.FiltroAlinea
                            r.idAlinea = ldmh.Find(AddressOf c.EncontraModulo9).Fk_Alinea
                            If Not r.idAlinea = 0 Then
                                Dim il As Alinea = lAlincs.Find(AddressOf r.EncontraAlinea)
                                lAlincUtilizadas.Add(il)
                                nota = il.Sigla
                            End If
                        End If
                        dataAval = ldmh.Find(AddressOf c.EncontraModulo9).DataNota
                        Dim sitMod As Integer = ldmh.Find(AddressOf c.EncontraModulo9).Fk_Situacao
                        Select Case sit
                            Case 8, 9
                                sit = sitMod
                        End Select
                        modulo = 9
                End Select

                ' The situation here may already be the module's situation when the enrolment line
                ' had 8 or 9; rows whose final code is not in lSit are dropped.
                If Not lSit.Contains(sit) Then Continue For

                ' Evaluations dated before the period start are dropped, except those carrying the
                ' 1900-01-01 date, which are kept. Example: inicio = 1 January and dataAval = 15
                ' December of the year before drops the row.
                If dataAval < inicio And (Not dataAval = New DateTime(1900, 1, 1)) Then Continue For

                ' Looks up this matricula's count from the absence table built earlier; no match
                ' means zero absences.
                Dim rowf As DataRow() = dtFaltas.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & idmat)
                Dim fal As Integer = 0
                ' Column 1 is the COUNT column of the absence query.
                If rowf.Length > 0 Then fal = rowf(0)(1)

                ' Situation codes 2, 3 and 4 override whatever grade was found, but only when the
                ' situation date is on or before fim. These overrides run last, so they also
                ' replace alinea siglas. At most one applies, since sit holds a single value.
                If sit = 2 AndAlso dataSit.Date <= fim.Date Then nota = "AM"
                If sit = 3 AndAlso dataSit.Date <= fim.Date Then nota = "TR"
                If sit = 4 AndAlso dataSit.Date <= fim.Date Then nota = "EF"

                ' The name comes from the identity row matched by student id; the row is added in
                ' the column order defined at the top.
                dtRes.Rows.Add(numOrd, iAl.Nome, nota, fal, modulo)
            Next
            dtRes.AcceptChanges()

            Dim dtAlincs As String = ""
            ' The legend lists each used alinea once, in sigla order, as "sigla - description; "
            ' pairs. Repeats are removed according to Alinea's equality, since the same alinea is
            ' added once per student that uses it.
            For Each a As Alinea In lAlincUtilizadas.Distinct.OrderBy(Function(x) x.Sigla)
                dtAlincs &= a.Sigla & " - " & a.Descricao & "; "
            Next

            ' The same legend string is passed for the whole table, so every row carries the full
            ' list of alineas used.
            dtRes.AddColumn("Legenda", dtAlincs)

            Dim dtvRes As DataView
            ' nOrdem chooses sorting by class order number; otherwise rows are sorted by student
            ' name.
            If nOrdem Then
                dtvRes = dtRes.Sort("Numero", True)
            Else
                dtvRes = dtRes.Sort("Nome", True)
            End If

            ' ToTable copies the sorted view into a new table, so the caller receives rows already
            ' in the chosen order.
            Return dtvRes.ToTable
        End Function

    End Class
End Namespace
