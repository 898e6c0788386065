' Builds the untyped DataTables used to print meeting minutes, a student's term sheet of module
' grades, and the subjects of non-official courses. Every query goes through the SubSonic builder
' on DB, and its rows are copied into new tables by position, so column order matters.
' ImprimirActas takes one of two paths: agenda points for the sub-report, or an attendance list of
' teachers and other members that each carry the minute's text. GeraTermosAluno and
' DaListaDisciplinasEmCursoNaoOficial load related records in batched queries and match them in
' memory.
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs


Namespace Services
Partial Public Class ImpressoesServicesNew

    ''' <summary>
    ''' ActaDireccaoTurma picks the EquipaPedagogica tables or the ActasDireccaoCurso tables at
    ''' every step. ProfessoresDaTurma only matters when SubReport is False. Only one of the two
    ''' tables is filled, and that is the one returned.
    ''' </summary>
    Public Function ImprimirActas(ByVal IDActa As Integer, ByVal IDTurma As Integer, ByVal SubReport As Boolean, ByVal ActaDireccaoTurma As Boolean, ByVal ProfessoresDaTurma As Boolean) As DataTable

        ' Rows are added by position, so the order disciplina, docente, assuntos must match the
        ' Rows.Add calls further down.
        Dim dtProfessorPassadoParaImpressao As New DataTable
        dtProfessorPassadoParaImpressao.Columns.Add("Disciplina", GetType(String))
        dtProfessorPassadoParaImpressao.Columns.Add("Docente", GetType(String))
        dtProfessorPassadoParaImpressao.Columns.Add("AssuntosDeliberacoes", GetType(String))
        dtProfessorPassadoParaImpressao.AcceptChanges()

        Dim dtOrdemTrabalhosImpressao As New DataTable
        dtOrdemTrabalhosImpressao.Columns.Add("NumeroPonto", GetType(String))
        dtOrdemTrabalhosImpressao.Columns.Add("DescricaoPonto", GetType(String))
        dtOrdemTrabalhosImpressao.AcceptChanges()

        Dim resultOrdemTrabalhosInternalDB = New DataSet

        ' In sub-report mode only the agenda points are read, and all teacher and minute queries
        ' are skipped.
        If SubReport Then
            If ActaDireccaoTurma Then
                resultOrdemTrabalhosInternalDB = DB.Select().From(EquipaPedagogicaActasOrdemTrabalho.Schema).Where(EquipaPedagogicaActasOrdemTrabalho.Columns.Fk_EquipaPedagogicaActas).IsEqualTo(IDActa).OrderAsc(EquipaPedagogicaActasOrdemTrabalho.Columns.Pk_EquipaPedagogicaActasOrdemTrabalhos).ExecuteDataSet()
            Else
                resultOrdemTrabalhosInternalDB = DB.Select().From(ActasDireccaoCursoOrdemTrabalho.Schema).Where(ActasDireccaoCursoOrdemTrabalho.Columns.Fk_ActaDireccaoCurso).IsEqualTo(IDActa).OrderAsc(ActasDireccaoCursoOrdemTrabalho.Columns.Pk_ActaDireccaoCursoOrdemTrabalhos).ExecuteDataSet()
            End If


            For Each rowOrdem As DataRow In resultOrdemTrabalhosInternalDB.Tables(0).Rows
                ' NumeroPonto is always left empty. Points keep their primary-key order, which is
                ' their insertion order.
                dtOrdemTrabalhosImpressao.Rows.Add("", rowOrdem("OrdemTrabalhos"))
                dtOrdemTrabalhosImpressao.AcceptChanges()
            Next
        Else
            ' This branch takes the curricular offer of this class only, while the other branch
            ' takes every class of the same school year in the class's course. Both keep only
            ' subjects with CargaHoraria above zero. Grouping on teacher and ProfessorActivo gives
            ' one row per subject, teacher and activo value, with the highest shift number.
            If ProfessoresDaTurma Then
                resultOrdemTrabalhosInternalDB =
                   DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Nome", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(OfertaCurricular.OrdemColumn, "Ordem", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(OfertaCurricular.CargaHorariaColumn, "CargaHoraria", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "Numero", SubSonic.AggregateFunction.Max),
                             New SubSonic.Aggregate(Disciplina.SiglaColumn, "NomeAbreviado", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(ProfessorTurno.Fk_ProfessorColumn, "IDProf", SubSonic.AggregateFunction.GroupBy),
                             New SubSonic.Aggregate(ProfessorTurno.ActivoColumn, "ProfessorActivo", SubSonic.AggregateFunction.GroupBy)).From(OfertaCurricular.Schema).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma).And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0).OrderAsc(OfertaCurricular.Columns.Ordem).ExecuteDataSet()
            Else
                ' If DaCursoDaTurma finds no course for the class, reading Pk_Curso fails before
                ' any query runs.
                Dim turmaLocal = New Turma(IDTurma)
                Dim cursoIDLocal As Integer = New CursoServiceNew().DaCursoDaTurma(IDTurma).Pk_Curso
                resultOrdemTrabalhosInternalDB =
                    DB.Select(New SubSonic.Aggregate(Disciplina.Pk_DisciplinaColumn, "IDDisciplina", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(Disciplina.NomeExtensoColumn, "Nome", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(OfertaCurricular.OrdemColumn, "Ordem", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(OfertaCurricular.CargaHorariaColumn, "CargaHoraria", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(OfertaCurricular.Fk_TurmaColumn, SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(OfertaTurno.NumeroColumn, "Numero", SubSonic.AggregateFunction.Max),
                              New SubSonic.Aggregate(Disciplina.SiglaColumn, "NomeAbreviado", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(ProfessorTurno.Fk_ProfessorColumn, "IDProf", SubSonic.AggregateFunction.GroupBy),
                              New SubSonic.Aggregate(ProfessorTurno.ActivoColumn, "ProfessorActivo", SubSonic.AggregateFunction.GroupBy)).From(OfertaCurricular.Schema).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).Where(Turma.Columns.AnoLectivo).IsEqualTo(turmaLocal.AnoLectivo).And(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(cursoIDLocal).And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0).OrderAsc(OfertaCurricular.Columns.Ordem).ExecuteDataSet()
            End If


            ' All teachers are loaded in one IN query from the distinct IDProf values, then
            ' matched per row in memory.
            Dim Profs = resultOrdemTrabalhosInternalDB.Tables(0).Distinct("IDProf")
            Dim professoresTurma = New DALIDENT.ProfessorCollection().Where(DALIDENT.Professor.Columns.Pk_Professor, SubSonic.Comparison.In, Profs).Load.GetList


            Dim discProfList As List(Of String) = New List(Of String)

            For Each rowOrdem As DataRow In resultOrdemTrabalhosInternalDB.Tables(0).Rows
                ' A row whose teacher is not among the loaded Professor records is skipped.
                Dim idProf As Integer = rowOrdem.Try("IDProf", 0)
                Dim prof As DALIDENT.Professor = professoresTurma.Find(Function(p) p.Pk_Professor = idProf)
                If prof Is Nothing Then
                    Continue For
                End If

                ' This is the duplicate key. For a class-direction minute it joins subject id and
                ' name, so a teacher named X in subjects 5 and 7 gives "5#X" and "7#X" and is
                ' listed twice. Otherwise the key is the name alone, so X is listed once, under
                ' the first subject by Ordem.
                Dim discProf As String = ""
                If ActaDireccaoTurma Then
                    discProf = CStr(rowOrdem("IDDisciplina")) & "#" & prof.Nome
                Else
                    discProf = prof.Nome
                End If

                ' Only rows with an active teacher assignment are printed, and only those record
                ' the key.
                If discProfList.Contains(discProf) = False AndAlso CBool(rowOrdem("ProfessorActivo")) Then
                    dtProfessorPassadoParaImpressao.Rows.Add(rowOrdem("Nome"), prof.Nome, "")
                    dtProfessorPassadoParaImpressao.AcceptChanges()
                    discProfList.Add(discProf)
                End If

            Next

            ' Other attending members are appended after the teachers, ordered by their Disciplina
            ' column.
            If ActaDireccaoTurma Then
                resultOrdemTrabalhosInternalDB =
                   DB.Select().From(EquipaPedagogicaActasOutrosElemento.Schema).Where(EquipaPedagogicaActasOutrosElemento.Columns.Fk_EquipaPedagogicaActas).IsEqualTo(IDActa).OrderAsc(EquipaPedagogicaActasOutrosElemento.Columns.Disciplina).ExecuteDataSet()
            Else
                resultOrdemTrabalhosInternalDB =
                   DB.Select().From(ActasDireccaoCursoOutrosElemento.Schema).Where(ActasDireccaoCursoOutrosElemento.Columns.Fk_ActaDireccaoCurso).IsEqualTo(IDActa).OrderAsc(ActasDireccaoCursoOutrosElemento.Columns.Disciplina).ExecuteDataSet()
            End If


            For Each rowOrdem As DataRow In resultOrdemTrabalhosInternalDB.Tables(0).Rows
                ' Try reads the cells leniently, so a missing value does not stop the row from
                ' being added.
                dtProfessorPassadoParaImpressao.Rows.Add(rowOrdem.Try("Disciplina"), rowOrdem.Try("Professor"), "")
                dtProfessorPassadoParaImpressao.AcceptChanges()
            Next

            ' Only the Acta text column of the single minute record is read.
            If ActaDireccaoTurma Then
                resultOrdemTrabalhosInternalDB =
                    DB.Select(EquipaPedagogicaActa.Columns.Acta).From(EquipaPedagogicaActa.Schema).Where(EquipaPedagogicaActa.Columns.Pk_EquipaPedagogicaActas).IsEqualTo(IDActa).ExecuteDataSet()
            Else
                resultOrdemTrabalhosInternalDB =
                    DB.Select(ActasDireccaoCurso.Columns.Acta).From(ActasDireccaoCurso.Schema).Where(ActasDireccaoCurso.Columns.Pk_ActaDireccaoCurso).IsEqualTo(IDActa).ExecuteDataSet()
            End If

            ' The row count is used as a Boolean, so any nonzero count is True. The same minute
            ' text is then copied into every row, the other members included. A null Acta makes
            ' CStr fail.
            If resultOrdemTrabalhosInternalDB.Tables(0).Rows.Count Then
                For Each row As DataRow In dtProfessorPassadoParaImpressao.Rows
                    row("AssuntosDeliberacoes") = CStr(resultOrdemTrabalhosInternalDB.Tables(0).Rows(0)(0))
                    row.AcceptChanges()
                Next
            End If

        End If

        If SubReport Then
            Return dtOrdemTrabalhosImpressao
        Else
            Return dtProfessorPassadoParaImpressao
        End If

    End Function

    ''' <summary>
    ''' Produces one row per module of each subject in the habilitation, all carrying the student's
    ''' name and process number. When comEq is True, each module grade gets " (Equi.)" appended.
    ''' </summary>
    Public Function GeraTermosAluno(idHab As Integer, idAluno As Integer, comEq As Boolean) As DataTable

        Dim serviceUtil As New UtilService
        Dim dtTermos = New DataTable
        dtTermos.Columns.Add("NomeAluno", GetType(String))
        dtTermos.Columns.Add("NumProcesso", GetType(String))
        dtTermos.Columns.Add("Disciplina", GetType(String))
        dtTermos.Columns.Add("DesignacaoModulo", GetType(String))
        dtTermos.Columns.Add("Classificacao", GetType(String))
        dtTermos.Columns.Add("ClassificacaoFinal", GetType(String))
        dtTermos.Columns.Add("Data", GetType(String))
        dtTermos.Columns.Add("NumTermo", GetType(String))
        dtTermos.Columns.Add("NumModulos", GetType(String))
        dtTermos.AcceptChanges()

        Dim alunoLocal = New DALIDENT.IdentAluno(idAluno)

        ' The habilitation's subject links drive the outer loop, and their order fixes the
        ' NumTermo numbering.
        Dim discBD = New HabilitacoesRecorrenteDisciplinaCollection().Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHab).Load()

        ' These id sets let subjects and modules be fetched in two queries instead of one per
        ' subject.
        Dim idsDisciplina As IEnumerable(Of Integer) = discBD.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina)
        Dim idsHabRecDisc As IEnumerable(Of Integer) = discBD.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)


        Dim discsLocal = DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(idsDisciplina).ExecuteAsCollection(Of DisciplinaCollection).GetList
        Dim modulosLocal = DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(idsHabRecDisc).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection).GetList

        Dim nDisc = 1

        For Each habRecDisc In discBD
            Dim idHabRecDisc = habRecDisc.Pk_HabilitacoesRecorrenteDisciplinas
            Dim idDisc = habRecDisc.Fk_Disciplina


            Dim modulosHab = modulosLocal.FindAll(Function(m) m.Fk_HabilitacoesRecorrenteDisciplinas = idHabRecDisc)
            ' If a linked subject is not found, discLocal is Nothing, and the row build below
            ' fails as soon as that subject has a module.
            Dim discLocal = discsLocal.Find(Function(di) di.Pk_Disciplina = idDisc)


            For Each modulo In modulosHab


                ' Grades pass through CInt, which rounds to the nearest whole number with halves
                ' going to even, before IfZeroReturnVal with "--". For example, a Nota of 14.6 is
                ' printed as 15. NumModulos is the module count of this subject.
                dtTermos.Rows.Add(alunoLocal.Nome, alunoLocal.NumeroProcesso, discLocal.NomeExtenso, "Módulo " & modulo.Fk_Modulo, serviceUtil.IfZeroReturnVal(CInt(modulo.Nota), "--") & If(comEq, " (Equi.)", ""), serviceUtil.IfZeroReturnVal(CInt(habRecDisc.ClassificacaoFinal), "--"), serviceUtil.IfDefaultDataReturnVal(modulo.DataNota, ""), nDisc, modulosHab.Count)


            Next
            ' The counter advances even for a subject with no modules. If the second subject has
            ' none, the third subject's rows carry NumTermo 3.
            nDisc += 1

        Next


        Return dtTermos
    End Function

#Region "determina disciplinas em Curso Nao Oficial"

    ''' <summary>
    ''' Lists subjects of courses with CursoOficial = 0 that have at least one enrollment line,
    ''' since LinhaMatricula is inner-joined. DISTINCT is prefixed to the first column, so it
    ''' applies to all four columns. The same subject in two option groups therefore yields two
    ''' entries.
    ''' </summary>
    Public Function DaListaDisciplinasEmCursoNaoOficial(Optional ByVal usaNomeExterno As Boolean = False) As List(Of DTODisciplinaParaImpressao)

        Dim listDisciplinas As New List(Of DTODisciplinaParaImpressao)

        Dim dtLinha = DB.Select(String.Concat("DISTINCT ", Disciplina.Columns.Pk_Disciplina), MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, Disciplina.Columns.Sigla, Disciplina.Columns.NomeExtenso).
        From(OfertaCurricular.Schema).
        InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn).
        InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn).
        InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).
        InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).
        InnerJoin(Curso.Pk_CursoColumn, MatrizCurricular.Fk_CursoColumn).
        Where(Curso.Columns.CursoOficial).IsEqualTo(0).ExecuteDataSet.Tables(0)

        For Each rowDisc As DataRow In dtLinha.Rows

            Dim idDisc = CInt(rowDisc(Disciplina.Columns.Pk_Disciplina))
            ' A null option group becomes 0, which the key below shows as "#0".
            Dim idGrupo = rowDisc.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            Dim sigla = rowDisc.Try(Of String)(Disciplina.Columns.Sigla, "")
            Dim nomeExtenso = CStr(rowDisc(Disciplina.Columns.NomeExtenso))

            ' An empty abbreviation falls back to the full name, and usaNomeExterno forces the
            ' full name in every case.
            If sigla = "" Then
                sigla = nomeExtenso
            End If

            If usaNomeExterno Then
                sigla = nomeExtenso
            End If

            ' The key joins the two ids as text: subject 12 in group 3 gives "12#3", and with no
            ' group it gives "12#0".
            listDisciplinas.Add(New DTODisciplinaParaImpressao(CStr(idDisc) & "#" & CStr(idGrupo), idDisc, idGrupo, 0, 0, sigla, 0))

        Next

        Return listDisciplinas
    End Function

#End Region

End Class
End Namespace
