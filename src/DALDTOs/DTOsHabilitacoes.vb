Namespace DALDTOs
''' <summary>
''' One qualification record (HabilitacoesRecorrente) of a student, with its subjects.
''' </summary>
Public Class DTOHabilitacaoDoAluno
    Public Property PK_HabilitacoesRecorrente As Integer
    Public Property FK_Curso As Integer
    Public Property FK_Aluno As Integer
    Public Property MediaCurso As Double
    Public Property DataCartaCurso As Date
    Public Property MediaAcessoES As Double
    Public Property TermoLivro As String
    Public Property TermoFolha As String
    Public Property AnoLectivoConclusao As String
    Public Property NomeCurso As String
    Public Property ListaDisciplinasHabilitacao As List(Of DTOHabilitacaoDisciplina)
    ''' <summary>The record's Data column.</summary>
    Public Property DataConclusao As Date

    Public Sub New(ByVal PKHabilitacoesRecorrente As Integer, ByVal FKCurso As Integer, ByVal FKAluno As Integer, ByVal MediaCurso As Double, ByVal DataCartaCurso As Date, ByVal MediaAcessoES As Double, ByVal TermoLivro As String, ByVal TermoFolha As String, ByVal AnoLectivoConclusao As String, ByVal NomeCurso As String, ByVal ListaDisciplinasHabilitacao As List(Of DTOHabilitacaoDisciplina), ByVal DataConclusao As Date)
        Me.PK_HabilitacoesRecorrente = PKHabilitacoesRecorrente
        Me.FK_Curso = FKCurso
        Me.FK_Aluno = FKAluno
        Me.MediaCurso = MediaCurso
        Me.DataCartaCurso = DataCartaCurso
        Me.MediaAcessoES = MediaAcessoES
        Me.TermoLivro = TermoLivro
        Me.TermoFolha = TermoFolha
        Me.AnoLectivoConclusao = AnoLectivoConclusao
        Me.NomeCurso = NomeCurso
        ' Stored as given, not copied.
        Me.ListaDisciplinasHabilitacao = ListaDisciplinasHabilitacao
        Me.DataConclusao = DataConclusao
    End Sub
End Class

''' <summary>
''' One subject of a qualification record (HabilitacoesRecorrenteDisciplina), with its modules.
''' </summary>
Public Class DTOHabilitacaoDisciplina
    Public Property PK_HabilitacoesRecorrenteDisciplina As Integer
    Public Property FK_HabilitacoesRecorrente As Integer
    ''' <summary>Spelled Fk_ because Lists.Distinct reads it by that name.</summary>
    Public Property Fk_Disciplina As Integer
    Public Property FK_GrupoOpcaoDisciplinar As Integer
    Public Property NomeDisciplina As String
    Public Property ClassificacaoFinal As Double
    Public Property ListaModulos As List(Of DTOHabilitacaoDisciplinaModulo)
    Public Property FK_Componente As Integer
    Public Property Ordem As Integer

    Public Sub New(ByVal PKHabilitacoesRecorrenteDisciplina As Integer, ByVal FKHabilitacoesRecorrente As Integer, ByVal FKDisciplina As Integer, ByVal FKGrupoOpcaoDisciplinar As Integer, ByVal NomeDisciplina As String, ByVal ClassificacaoFinal As Double, ByVal ListaModulos As List(Of DTOHabilitacaoDisciplinaModulo), ByVal FKComponente As Integer, ByVal Ordem As Integer)
        Me.PK_HabilitacoesRecorrenteDisciplina = PKHabilitacoesRecorrenteDisciplina
        Me.FK_HabilitacoesRecorrente = FKHabilitacoesRecorrente
        Me.Fk_Disciplina = FKDisciplina
        Me.FK_GrupoOpcaoDisciplinar = FKGrupoOpcaoDisciplinar
        Me.NomeDisciplina = NomeDisciplina
        Me.ClassificacaoFinal = ClassificacaoFinal
        ' Stored as given, not copied.
        Me.ListaModulos = ListaModulos
        Me.FK_Componente = FKComponente
        Me.Ordem = Ordem
    End Sub
End Class

''' <summary>
''' One module of a qualification subject (HabilitacoesRecorrenteDisciplinasModulo).
''' </summary>
Public Class DTOHabilitacaoDisciplinaModulo
    Public Property PK_HabilitacaoDisciplinaModulo As Integer
    Public Property FK_HabilitacoesDisciplinas As Integer
    Public Property FK_Modulo As Integer
    Public Property Nota As Double
    ''' <summary>1900-01-01 when there is no date.</summary>
    Public Property DataNota As Date
    Public Property ProvaRecuperacao As Boolean
    Public Property NotaEquivalencia As Boolean
    ''' <summary>The curricular module's name.</summary>
    Public Property Designacao As String
    ''' <summary>The curricular module's code.</summary>
    Public Property Codigo As String
    Public Property FK_Situacao As Integer
    Public Property AprovacaoAdm As Boolean

    Public Sub New(ByVal PKHabilitacaoDisciplinaModulo As Integer, ByVal FKHabilitacoesDisciplinas As Integer, ByVal FKModulo As Integer, ByVal Nota As Double, ByVal DataNota As Date, ByVal ProvaRecuperacao As Boolean, ByVal NotaEquivalencia As Boolean, ByVal Designacao As String, ByVal Codigo As String, ByVal FKSituacao As Integer, ByVal AprovacaoAdm As Boolean)
        Me.PK_HabilitacaoDisciplinaModulo = PKHabilitacaoDisciplinaModulo
        Me.FK_HabilitacoesDisciplinas = FKHabilitacoesDisciplinas
        Me.FK_Modulo = FKModulo
        Me.Nota = Nota
        Me.DataNota = DataNota
        Me.ProvaRecuperacao = ProvaRecuperacao
        Me.NotaEquivalencia = NotaEquivalencia
        Me.Designacao = Designacao
        Me.Codigo = Codigo
        Me.FK_Situacao = FKSituacao
        Me.AprovacaoAdm = AprovacaoAdm
    End Sub
End Class

''' <summary>
''' One module row of the grading sheet of a shift: the qualification module and the enrolment
''' module it is graded through.
''' </summary>
Public Class DTOAvaliacaoNew
    Public Property Pk_HabilitacaoModulo As Integer
    Public Property FK_Aluno As Integer
    Public Property Nome As String
    Public Property NumeroProcesso As Integer
    Public Property NumeroOrdemTurma As Integer
    ''' <summary>Grade stored on the enrolment module (LinhaMatriculaModulo).</summary>
    Public Property NotaLinhaMatriculaModulo As Double
    ''' <summary>Date stored on the enrolment module (LinhaMatriculaModulo).</summary>
    Public Property DataLinhaMatriculaModulo As Date
    ''' <summary>Spelled so because Lists.Distinct reads it by this name.</summary>
    Public Property Fk_HabDisciplina As Integer
    ''' <summary>0 when there is none.</summary>
    Public Property Fk_Alinea As Integer
    Public Property Fk_LinhaMatriculaModulo As Integer
    ''' <summary>The qualification module's grade.</summary>
    Public Property Nota As Double
    ''' <summary>The qualification module's date; 1900-01-01 when there is none.</summary>
    Public Property DataNota As Date

    Public Sub New(ByVal PkHabilitacaoModulo As Integer, ByVal FKAluno As Integer, ByVal Nome As String, ByVal NumeroProcesso As Integer, ByVal NumeroOrdemTurma As Integer, ByVal NotaLinhaMatriculaModulo As Double, ByVal DataLinhaMatriculaModulo As Date, ByVal FkHabDisciplina As Integer, ByVal FkAlinea As Integer, ByVal FkLinhaMatriculaModulo As Integer, ByVal Nota As Double, ByVal DataNota As Date)
        Me.Pk_HabilitacaoModulo = PkHabilitacaoModulo
        Me.FK_Aluno = FKAluno
        Me.Nome = Nome
        Me.NumeroProcesso = NumeroProcesso
        Me.NumeroOrdemTurma = NumeroOrdemTurma
        Me.NotaLinhaMatriculaModulo = NotaLinhaMatriculaModulo
        Me.DataLinhaMatriculaModulo = DataLinhaMatriculaModulo
        Me.Fk_HabDisciplina = FkHabDisciplina
        Me.Fk_Alinea = FkAlinea
        Me.Fk_LinhaMatriculaModulo = FkLinhaMatriculaModulo
        Me.Nota = Nota
        Me.DataNota = DataNota
    End Sub
End Class
End Namespace
