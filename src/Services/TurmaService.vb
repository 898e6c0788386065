Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data
Imports RecorrenteService.DALDTOs

Namespace Services
''' <summary>
''' A class's students, shift offerings and the modules its subjects take per school year.
''' </summary>
Public Class TurmaService

    ''' <summary>
    ''' The class roster: one entry per enrolment that has at least one line in an offering of the
    ''' class, in class order. Names and process numbers come from the identification database; a
    ''' student without an identity row gets an empty name and process number 0.
    ''' </summary>
    Function DaListaAlunosTurma(idTurma As Integer) As List(Of DTOListaAlunosDirectorTurma)
        Dim lista As New List(Of DTOListaAlunosDirectorTurma)

        Dim dtMatriculas As DataTable = DB.Select("DISTINCT " & Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma).From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
            .OrderAsc(Matricula.Columns.NumeroOrdemTurma, Matricula.Columns.Pk_Matricula).ExecuteDataSet.Tables(0)

        Dim idsAlunos As List(Of Integer) = dtMatriculas.Distinct(Matricula.Columns.Fk_Aluno)
        Dim alunos As List(Of DALIDENT.IdentAluno) = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(idsAlunos).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection).GetList

        For Each dr As DataRow In dtMatriculas.Rows
            Dim idAluno As Integer = dr.Try(Matricula.Columns.Fk_Aluno, 0)
            Dim ident As DALIDENT.IdentAluno = alunos.Find(Function(x) x.Pk_IdentAluno = idAluno)
            lista.Add(New DTOListaAlunosDirectorTurma With {.FK_Aluno = idAluno,
                                                           .IDMatricula = dr(Matricula.Columns.Pk_Matricula),
                                                           .NumOrdem = dr.Try(Matricula.Columns.NumeroOrdemTurma, 0),
                                                           .Processo = If(ident Is Nothing, 0, ident.NumeroProcesso),
                                                           .NomeAluno = If(ident Is Nothing, "", ident.Nome)})
        Next
        Return lista
    End Function

    ''' <summary>
    ''' Keys of every shift offering (OfertaTurno) of the class's curricular offerings.
    ''' </summary>
    Function DaListaOfertasTurnoTurma(idTurma As Integer) As List(Of Integer)
        Dim dt As DataTable = DB.Select(OfertaTurno.Columns.Pk_OfertaTurno).From(OfertaTurno.Schema) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma) _
            .OrderAsc(OfertaTurno.Columns.Pk_OfertaTurno).ExecuteDataSet.Tables(0)
        Return dt.Distinct(OfertaTurno.Columns.Pk_OfertaTurno)
    End Function

    ''' <summary>
    ''' Module numbers a subject of the course takes in the school year idAno (Fk_Ano 14, 15, 16).
    ''' The subject's number of curricular distributions sets its modules: 1 gives modules 1 to 3
    ''' in every year; 2 gives 1 to 3 in year 14 and 4 to 6 in years 15 and 16; 3 gives 1 to 3, 4 to
    ''' 6 and 7 to 9 in years 14, 15 and 16. Any other count or year gives an empty list. A missing
    ''' option group is matched as 0.
    ''' </summary>
    Function DaListaModulosParaAnoMatricula(idDisciplina As Integer, idGrupoOpcao As Integer, idCurso As Integer, idAno As Integer) As List(Of Integer)
        Dim lModulos As New List(Of Integer)

        Dim mc As MatrizCurricular = (New MatrizCurricularCollection).Where(MatrizCurricular.Columns.Fk_Curso, idCurso).Load.Find(Function(x) x.Fk_Disciplina = idDisciplina And x.Fk_GrupoOpcaoDisciplinar = idGrupoOpcao)
        If mc Is Nothing Then Return lModulos

        Dim nDistribuicoes As Integer = (New DistribuicaoCurricularCollection).Where(DistribuicaoCurricular.Columns.Fk_MatrizCurricular, mc.Pk_MatrizCurricular).Load.Count

        Dim primeiro As Integer = 0
        Select Case nDistribuicoes
            Case 1
                If idAno = Nivel_IdadeEnum.Nivel_ID_Mais_10 Or idAno = Nivel_IdadeEnum.Nivel_ID_Mais_11 Or idAno = Nivel_IdadeEnum.Nivel_ID_Mais_12 Then primeiro = 1
            Case 2
                Select Case idAno
                    Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                        primeiro = 1
                    Case Nivel_IdadeEnum.Nivel_ID_Mais_11, Nivel_IdadeEnum.Nivel_ID_Mais_12
                        primeiro = 4
                End Select
            Case 3
                Select Case idAno
                    Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                        primeiro = 1
                    Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                        primeiro = 4
                    Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                        primeiro = 7
                End Select
        End Select

        If primeiro <> 0 Then lModulos.AddRange({primeiro, primeiro + 1, primeiro + 2})
        Return lModulos
    End Function

End Class
End Namespace
