' Builds the data sources for the print screens. The main routine collects the students enrolled
' in a given school year and academic year, reads their module history for one situation where the
' grade is missing, zero or below 10, and returns the pending module numbers per subject, split
' into pages of up to 23 subject columns. The other routines feed the print dropdowns: the
' subjects of a class, optionally limited to one teacher's shifts; three generated module entries
' per curricular year of a subject; and the distinct grade dates of one subject module.
Imports System.Data.SqlClient
Imports InovarMais.Core.Ext
Imports InovarMais.Core
Imports InovarMais.Core.Extensions.Data
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.SubSonicHelper
Imports SubSonic
Imports RecorrenteService.DALDTOs
Imports IdentDB = InovarRecorrenteDAL.DALIDENT
Imports IdentAluno = InovarRecorrenteDAL.DALIDENT.IdentAluno
Imports IdentAlunoCollection = InovarRecorrenteDAL.DALIDENT.IdentAlunoCollection

Namespace Services
Partial Public Class ImpressoesServicesNew

    ''' <summary>
    ''' Lista de alunos(dt) e de Disciplinas(strs) populada de acordo com o regime passado(situacao, ano(11,12) e anoLectivo)
    ''' </summary>
    ''' <param name="idAno"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DaListaAlunosPorRegime(ByVal idSituacao As Integer, ByVal idAno As Integer, ByVal anolectivo As Integer) As List(Of RecorrenteService.DALDTOs.DTOListagemAlunosRegime)

        Dim lista As New List(Of RecorrenteService.DALDTOs.DTOListagemAlunosRegime)

        ' Empty template for every page: process number, name and 23 subject columns. Each page
        ' later takes a schema copy of it, so the column layout stays the same across pages.
        Dim dt As New DataTable
        dt.Columns.Add("NumInterno", GetType(String))
        dt.Columns.Add("Nome", GetType(String))
        For index = 1 To 23
            dt.Columns.Add("Disc" & index, GetType(String))
        Next
        dt.AcceptChanges()


        ' Distinct student ids enrolled through any shift of a class that matches both the year
        ' and the academic year. This list limits the history query and also chooses which
        ' students are loaded.
        Dim lstAlunosmat =
            DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno) _
            .From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
            .Where(Turma.Columns.Fk_Ano).IsEqualTo(idAno) _
            .And(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo) _
            .ExecuteDataSet().Tables(0).Distinct(Matricula.Columns.Fk_Aluno)


        'Select ALunos/Disciplinas/Modulo from SituaçãoModulo History
        Dim query As String = DB.Select(HabilitacoesRecorrente.Columns.Fk_Aluno, HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo) _
                .From(HabilitacoesRecorrente.Schema) _
                .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
                .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
                .BuildSqlStatement()

        ' The student and situation filters are added to the generated SQL as text. The student
        ' ids are inlined through BuildIN, so the student list feeds straight into the statement.
        query = _
        query _
        & " WHERE " & HabilitacoesRecorrente.Columns.Fk_Aluno & " IN " & UtilService.BuildIN(lstAlunosmat, "") _
        & " AND " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao & " = " & idSituacao
        ' Only modules still open count: no grade, a zero grade, or a grade under 10. A grade of
        ' 10 or more leaves that module out of the listing.
        query = _
        query _
        & " AND (" & HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota & " IS NULL" _
        & " OR " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota & " = 0" _
        & " OR " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota & " < 10)" 'fica inscrito


        Dim dtAvaliados = (New UtilService).GetDataSet(ConnString.SubsonicProviderHelpers.Recorrente, query).Tables(0)

        Dim dvAvaliados As DataView = dtAvaliados.AsDataView()

        ' Distinct subject and option group pairs. One subject can appear under several groups,
        ' and each pair becomes its own column.
        Dim dtDiscPart = dvAvaliados.ToTable(True, HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina)

        Dim lstDisc = dtAvaliados.Distinct(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina)

        Dim discs = DB.Select().From(Disciplina.Schema).Where(Disciplina.Columns.Pk_Disciplina).In(lstDisc).ExecuteAsCollection(Of DisciplinaCollection).GetList()

        Dim lstMatCur As New List(Of MatrizCurricular)
        ''Start treating some data

        For Each row As DataRow In dtDiscPart.Rows
            ' Each pair is matched to the first curricular matrix row with the same subject and
            ' group. Pairs without a matrix row get no column, so their modules never print.
            Dim idDisc As Integer = row(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina)
            Dim idGrupo As Integer = row(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina)

            Dim mat = DB.Select().From(MatrizCurricular.Schema) _
            .Where(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(idDisc) _
            .And(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(idGrupo).ExecuteAsCollection(Of MatrizCurricularCollection).FirstOrDefault
            If mat IsNot Nothing Then lstMatCur.Add(mat)
        Next

        ' Ordered by subject id only. This order sets the column sequence and decides which
        ' subjects land on which page.
        Dim lstMatCur2 = lstMatCur.OrderBy(Function(p) p.Fk_Disciplina).ToList

        Dim qa As SqlQuery = IdentDB.DB.Select() _
            .From(IdentAluno.Schema) _
            .Where(IdentAluno.Columns.Pk_IdentAluno).In(lstAlunosmat)

        Dim lstAlunos = qa.OrderAsc(IdentAluno.Columns.Nome).ExecuteAsCollection(Of IdentAlunoCollection).GetList()


        ' Page count as a fraction. For example, 50 columns gives 2.17, so the loop runs for m =
        ' 0, 1 and 2, giving pages of 23, 23 and 4.
        Dim cc As Double = lstMatCur2.Count / 23

        For m As Double = 0 To cc 'Printing 23 disciplinas (at a time)
            Dim lmc As List(Of MatrizCurricular)
            ' Takes the next slice of up to 23 columns and removes it from the working list. Every
            ' pass therefore moves forward, and the original ordered list is used up.
            lmc = lstMatCur2.Take(Math.Min(23, lstMatCur2.Count)).ToList()
            lstMatCur2.RemoveRange(0, Math.Min(23, lstMatCur2.Count))
            ' With an exact multiple, such as 46 columns, cc is 2 and the third pass finds
            ' nothing, so the loop stops. If there are no columns at all, the first pass still
            ' runs and gives one page with no headers.
            If lmc.Count = 0 AndAlso m > 0 Then Exit For

            Dim dtClone As DataTable = dt.Copy

            ' The header abbreviations follow the same order as the lmc entries, so header i
            ' matches column Disc i on this page.
            Dim lstCabecalhos As New List(Of String)
            For Each m1 In lmc
                lstCabecalhos.Add(discs.Find(Function(p) p.Pk_Disciplina = m1.Fk_Disciplina).Sigla)
            Next

            For Each aln In lstAlunos
                ' Filter on the full history table. Students with no open modules at all are left
                ' out of every page.
                Dim rowsFA As DataRow() = dtAvaliados.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & aln.Pk_IdentAluno)
                If rowsFA.Length = 0 Then Continue For

                Dim row As New List(Of String)

                row.Add(aln.NumeroProcesso)
                row.Add(aln.Nome)

                ' Each cell lists the student's module numbers for that subject and group, in
                ' ascending order and separated by commas. For modules 3 and 1 the cell shows "1,
                ' 3". No match gives an empty string.
                For Each m1 In lmc
                    Dim RowsFF = rowsFA.Where(Function(p) p(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina) = m1.Fk_Disciplina AndAlso
                                                p(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina) = m1.Fk_GrupoOpcaoDisciplinar)
                    Dim txt As String = ""
                    For Each rw In RowsFF.OrderBy(Function(r) r(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo))
                        txt = txt & If(txt = "", "", ", ") & rw.Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo)
                    Next
                    row.Add(txt)
                Next

                ' The values fill the columns in order: number, name, then one per column on this
                ' page. On a short page the later Disc columns get no value.
                dtClone.Rows.Add(row.ToArray)

            Next

            dtClone.AcceptChanges()

            ' One DTO per page, holding the page's rows together with its header abbreviations.
            lista.Add(New DTOListagemAlunosRegime(dtClone, lstCabecalhos))

        Next

        Return lista

    End Function

    ''' <summary>
    ''' dt com disciplinas para a popular o dropbox nas impressões
    ''' </summary>
    ''' <param name="idTurma"></param>
    ''' <param name="idProf"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DaListaDisciplinasImp(ByVal idTurma As Integer, ByVal idProf As Integer) As DataTable
        Dim turma As New Turma(idTurma)
        ' A teacher who is the class director is treated like no teacher given, and sees every
        ' subject of the class.
        Dim isDirTurma As Boolean = idProf = turma.Fk_ProfessorDirectorTurma
        Dim q = DB.Select("DISTINCT " & Disciplina.Columns.Pk_Disciplina, Disciplina.Columns.NomeExtenso).From(Disciplina.Schema) _
            .InnerJoin(MatrizCurricular.Fk_DisciplinaColumn, Disciplina.Pk_DisciplinaColumn) _
            .InnerJoin(OfertaCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn)

        ' With a teacher who is not the director, only subjects offered through shifts that
        ' teacher is assigned to in this class are returned.
        If idProf <> 0 And Not isDirTurma Then
            Return q.InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .And(ProfessorTurno.Columns.Fk_Professor).IsEqualTo(idProf) _
                .ExecuteDataSet().Tables(0)
        Else
            ' With idProf 0 or the director, all distinct subjects offered to the class are
            ' returned.
            Return q.Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
           .ExecuteDataSet().Tables(0)
        End If

    End Function


    ''' <summary>
    ''' Dt com módulos para a popular o dropbox nas impressões
    ''' </summary>
    ''' <param name="idDisciplina"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DaListaModulosDisciplina(ByVal idDisciplina As Integer) As DataTable

        ' Distinct curricular years in which the subject is distributed. Only the number of years
        ' is used below.
        Dim dtAN = DB.Select("DISTINCT " & DistribuicaoCurricular.Columns.Ano).From(MatrizCurricular.Schema) _
        .InnerJoin(DistribuicaoCurricular.Fk_MatrizCurricularColumn, MatrizCurricular.Pk_MatrizCurricularColumn) _
        .Where(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(idDisciplina) _
        .ExecuteDataSet().Tables(0)


        Dim dtModulos As New DataTable
        dtModulos.Columns.Add("IDMod", GetType(Integer))
        dtModulos.Columns.Add("Mod", GetType(String))

        dtModulos.AcceptChanges()

        ' Three module entries are made for each year. For example, 2 years give IDMod 1 to 6,
        ' labelled "Mod. 1" to "Mod. 6". With no years the table is empty.
        For index = 1 To dtAN.Rows.Count * 3
            dtModulos.Rows.Add(index, "Mod. " & index)
        Next

        dtModulos.AcceptChanges()

        Return dtModulos

    End Function
    ''' <summary>
    ''' Dt com datastartModulos para a popular o dropbox nas impressões
    ''' </summary>
    ''' <param name="idDisciplina"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DaListaDatasComAvaliacoes(ByVal idDisciplina As Integer, ByVal idMod As Integer) As DataTable

        Dim q = DB.Select("DISTINCT " & HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota).From(HabilitacoesRecorrenteDisciplina.Schema) _
            .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn) _
            .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisciplina) _
            .And(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo).IsEqualTo(idMod)

        ' Distinct grade dates for the subject and module, from earliest to latest. The records
        ' are not filtered by student or class.
        Return q.OrderAsc(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota).ExecuteDataSet().Tables(0)

    End Function

End Class
End Namespace
