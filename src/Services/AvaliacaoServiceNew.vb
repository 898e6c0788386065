' Reads and writes module assessments for students enrolled in a turn offer who also hold a
' recurring habilitation for that offer's discipline and option group.
' DaModulosAvaliarNaTurmaDisciplina lists the modules that can be assessed. DaRegistoParaAvaliacao
' builds one DTO per eligible enrolment line for a chosen module, saving any missing
' enrolment-module row as it goes. GuardaAvaliacoes writes edited DTOs back to both the
' habilitation-module and enrolment-module records, then recomputes a discipline's final
' classification once all its modules have grades. Student names and process numbers come from the
' separate DALIDENT database, keyed by the same student ids.
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.DALIDENT
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports ServiceStack.Text
Imports SubSonic
Imports InovarRecorrenteDAL

Namespace Services
Public Class AvaliacaoServiceNew

    ''' <summary>
    ''' Walks turn offer, then curricular offer, then matrix to get the discipline, option group and
    ''' course used in the module lookup.
    ''' </summary>
    Function DaModulosAvaliarNaTurmaDisciplina(idTurma As Integer, idOTurno As Integer) As IList(Of Integer)
        Dim ts As New TurmaService
        Dim t As GalmelioRecorrenteDAL.DAL.Turma = New Turma(idTurma)
        Dim otur As OfertaTurno = New OfertaTurno(idOTurno)
        Dim ocur As OfertaCurricular = New OfertaCurricular(otur.Fk_OfertaCurricular)
        Dim mc As MatrizCurricular = New MatrizCurricular(ocur.Fk_MatrizCurricular)
        ' When GlobalX is set, the lists for levels Mais_10, Mais_11 and Mais_12 are concatenated
        ' in that order; AddRange keeps any module repeated across levels.
        If t.GlobalX Then
            Dim l As List(Of Integer) = ts.DaListaModulosParaAnoMatricula(mc.Fk_Disciplina, mc.Fk_GrupoOpcaoDisciplinar, mc.Fk_Curso, Nivel_IdadeEnum.Nivel_ID_Mais_10)
            l.AddRange(ts.DaListaModulosParaAnoMatricula(mc.Fk_Disciplina, mc.Fk_GrupoOpcaoDisciplinar, mc.Fk_Curso, Nivel_IdadeEnum.Nivel_ID_Mais_11))
            l.AddRange(ts.DaListaModulosParaAnoMatricula(mc.Fk_Disciplina, mc.Fk_GrupoOpcaoDisciplinar, mc.Fk_Curso, Nivel_IdadeEnum.Nivel_ID_Mais_12))


            Return l
        Else
            ' Otherwise only the class's own year is used.
            Return ts.DaListaModulosParaAnoMatricula(mc.Fk_Disciplina, mc.Fk_GrupoOpcaoDisciplinar, mc.Fk_Curso, t.Fk_Ano)
        End If
    End Function

    ''' <summary>
    ''' Returns Nothing rather than an empty list when the turn offer has no matrix row.
    ''' </summary>
    Function DaRegistoParaAvaliacao(idOfertaTurno As Integer, nModulo As Integer) As List(Of DTOAvaliacaoNew)
        Dim result As New List(Of DTOAvaliacaoNew)

        ' Only enrolment lines whose situation is 6 or 7 take part.
        Dim ltur As List(Of LinhaMatricula) = New LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_OfertaTurno, idOfertaTurno).Load.GetList.FindAll(Function(x) {6, 7}.Contains(x.Fk_SituacaoMatricula))
        ' Preloads the existing module rows for those lines and this module, so the loop below
        ' creates only the missing ones.
        Dim lmod As List(Of LinhaMatriculaModulo) = GalmelioRecorrenteDAL.DAL.DB.Select().From(LinhaMatriculaModulo.Schema).Where(LinhaMatriculaModulo.Columns.Fk_LinhaMatricula).In(From x In ltur Select x.Pk_LinhaMatricula Distinct).And(LinhaMatriculaModulo.Columns.Fk_Modulo).IsEqualTo(nModulo).ExecuteAsCollection(Of LinhaMatriculaModuloCollection).GetList
        Dim dt, dtHabs As DataTable
        dt = GalmelioRecorrenteDAL.DAL.DB.Select(MatrizCurricular.Columns.Pk_MatrizCurricular, MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar).From(OfertaTurno.Schema).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(OfertaTurno.Columns.Pk_OfertaTurno).IsEqualTo(idOfertaTurno).ExecuteDataSet.Tables(0)
        If dt.Rows.Count = 0 Then Return Nothing
        Dim idDisc As Integer = dt.Rows(0)(MatrizCurricular.Columns.Fk_Disciplina)
        ' A missing option group becomes 0, and the habilitation query then filters on group 0.
        Dim idGrpO As Integer = dt.Rows(0).Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
        Dim idMat As Integer = dt.Rows(0)(MatrizCurricular.Columns.Pk_MatrizCurricular)

        Dim mats As IEnumerable(Of Integer) = ltur.Distinct(LinhaMatricula.Columns.Fk_Matricula)
        Dim lmats = GalmelioRecorrenteDAL.DAL.DB.Select().From(Matricula.Schema).Where(Matricula.Columns.Pk_Matricula).In(mats).ExecuteAsCollection(Of MatriculaCollection).GetList
        Dim alunos As IEnumerable(Of Integer) = lmats.Distinct(Matricula.Columns.Fk_Aluno)

        ' One row per habilitation-module entry, filtered by module, discipline, option group and
        ' the enrolled students.
        dtHabs = GalmelioRecorrenteDAL.DAL.DB.Select(HabilitacoesRecorrente.Columns.Fk_Aluno, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, HabilitacoesRecorrenteDisciplinasModulo.Columns.Pk_HabilitacoesRecorrenteDisciplinasModulos, HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea).From(HabilitacoesRecorrente.Schema).InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn).InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo).IsEqualTo(nModulo).And(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisc).And(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina).IsEqualTo(idGrpO).And(HabilitacoesRecorrente.Columns.Fk_Aluno).In(alunos).ExecuteDataSet.Tables(0)

        Dim alunosI As List(Of IdentAluno) = GalmelioRecorrenteDAL.DALIDENT.DB.Select().From(IdentAluno.Schema).Where(IdentAluno.Columns.Pk_IdentAluno).In(alunos).ExecuteAsCollection(Of IdentAlunoCollection).GetList
        For Each x In ltur
            Dim m As Matricula = lmats.Find(Function(y) y.Pk_Matricula = x.Fk_Matricula)
            Dim idAluno = m.Fk_Aluno
            ' DataTable.Select with a filter such as "Fk_Aluno = 42"; when a student has several
            ' matching rows, only the first one, dr(0), is used below.
            Dim dr = dtHabs.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & idAluno)
            ' A nonzero length converts to True, so students with no habilitation row for this
            ' module get no DTO.
            If dr.Length Then
                Dim identAl As IdentAluno = alunosI.Find(Function(y) y.Pk_IdentAluno = idAluno)

                'modulo
                Dim lmtrMod As LinhaMatriculaModulo = lmod.Find(Function(z) z.Fk_LinhaMatricula = x.Pk_LinhaMatricula)
                ' A zero-grade row is saved here so the DTO always carries a
                ' Pk_LinhaMatriculaModulo that GuardaAvaliacoes can reload.
                If lmtrMod Is Nothing Then
                    lmtrMod = New LinhaMatriculaModulo
                    lmtrMod.Fk_LinhaMatricula = x.Pk_LinhaMatricula
                    lmtrMod.Nota = 0
                    lmtrMod.Fk_Modulo = nModulo
                    lmtrMod.Save()
                End If

                Dim idHabMod As Integer = dr(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Pk_HabilitacoesRecorrenteDisciplinasModulos)
                Dim idHabDisc As Integer = dr(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas)
                Dim nota As Integer = dr(0).Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0)
                ' A missing or non-date DataNota becomes 1900-01-01, which GuardaAvaliacoes treats
                ' as "no date".
                Dim dNota As Date = If(Not IsDate(dr(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota)), New Date(1900, 1, 1), dr(0)(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota))
                Dim idAlinea As Integer = (dr(0)).Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, 0)
                ' The DTO carries both grades: the enrolment-module grade and date, and the
                ' habilitation-module grade and date.
                result.Add(New DTOAvaliacaoNew(idHabMod, idAluno, identAl.Nome, identAl.NumeroProcesso, m.NumeroOrdemTurma, lmtrMod.Nota, lmtrMod.Data, idHabDisc, idAlinea, lmtrMod.Pk_LinhaMatriculaModulo, nota, dNota))
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Each DTO's two records are reloaded by key, changed in memory, and saved in batches after
    ''' the loop.
    ''' </summary>
    Sub GuardaAvaliacoes(lista As List(Of DTOAvaliacaoNew), utilizador As String)
        Dim iDisc As IEnumerable(Of Integer) = lista.Distinct("Fk_HabDisciplina")

        Dim hrmod As New HabilitacoesRecorrenteDisciplinasModuloCollection
        Dim lmatMod As New LinhaMatriculaModuloCollection
        For Each x In lista
            Dim hrmo As HabilitacoesRecorrenteDisciplinasModulo = New HabilitacoesRecorrenteDisciplinasModulo(x.Pk_HabilitacaoModulo)
            ' The habilitation grade only rises: it is replaced when the new grade is above 9 and
            ' above the stored one. For example, stored 8 with new 10 becomes 10, while stored 12
            ' with new 11 stays 12.
            If x.Nota > 9 And x.Nota > hrmo.Nota Then
                hrmo.Nota = x.Nota
                ' The date is copied only with an accepted grade, and never when it is the
                ' 1900-01-01 placeholder.
                If x.DataNota <> New Date(1900, 1, 1) Then
                    hrmo.DataNota = x.DataNota
                End If
            End If
            ' The alínea is taken from the DTO whether or not the grade changed.
            If x.Fk_Alinea <> hrmo.Fk_Alinea Then hrmo.Fk_Alinea = x.Fk_Alinea
            hrmod.Add(hrmo)

            ' The enrolment-module row is overwritten with the DTO's grade and date, even when
            ' that grade is lower or the date is the placeholder.
            Dim lmtr As LinhaMatriculaModulo = New LinhaMatriculaModulo(x.Fk_LinhaMatriculaModulo)
            lmtr.Data = x.DataNota
            lmtr.Nota = x.Nota
            lmatMod.Add(lmtr)
        Next
        hrmod.BatchSave(utilizador)
        lmatMod.BatchSave(utilizador)
        lmatMod.BatchSave()

        ' Reads, after the saves, every module of each touched habilitation discipline, including
        ' modules not in lista.
        Dim lmods As List(Of HabilitacoesRecorrenteDisciplinasModulo) = GalmelioRecorrenteDAL.DAL.DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(iDisc).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList
        Dim hdd As New HabilitacoesRecorrenteDisciplinaCollection
        For Each id In iDisc
            Dim iHabD As Integer = id
            Dim ll As List(Of HabilitacoesRecorrenteDisciplinasModulo) = lmods.FindAll(Function(x) x.Fk_HabilitacoesRecorrenteDisciplinas = iHabD)
            ' The final grade is set when every loaded module has a nonzero grade.
            Dim ll0Nota As Integer = ll.FindAll(Function(y) Not y.Nota = 0).Count
            If ll.Count = ll0Nota Then
                Dim numTotAval As Double = ll.Sum(Function(d) d.Nota)
                ' Mean of the module grades, rounded half away from zero. For example, 10, 13 and
                ' 14 give 37/3 = 12.33, which rounds to 12, while 10 and 11 give 10.5, which
                ' rounds to 11.
                Dim classFinal As Double = Math.Round(numTotAval / ll.Count, 0, MidpointRounding.AwayFromZero)
                Dim hd As HabilitacoesRecorrenteDisciplina = New HabilitacoesRecorrenteDisciplina(iHabD)
                hd.ClassificacaoFinal = classFinal
                hdd.Add(hd)
            End If
        Next
        ' Only disciplines whose classification was recomputed are saved, under the given user.
        hdd.BatchSave(utilizador)
    End Sub
End Class
End Namespace
