Namespace DALDTOs
''' <summary>
''' One subject of a class as offered there (one per curricular offer).
''' </summary>
Public Class DTODisciplinasDaTurma
    Public Property PK_OfertaCurricular As Integer
    Public Property FK_Disciplina As Integer
    ''' <summary>0 when there is none.</summary>
    Public Property FK_GrupoOpcaoDisciplinar As Integer
    Public Property Nome As String
    Public Property PK_MatrizCurricular As Integer
    Public Property Ordem As Integer
    Public Property FK_ComponenteFormacao As Integer

    ''' <summary>
    ''' Arguments 5 to 7 and 10 are taken but not kept: their builder always passes 0 and "" and
    ''' nothing reads them.
    ''' </summary>
    Public Sub New(ByVal PKOfertaCurricular As Integer, ByVal FKDisciplina As Integer, ByVal FKGrupoOpcaoDisciplinar As Integer, ByVal Nome As String, ByVal Valor1 As Integer, ByVal Valor2 As Integer, ByVal Valor3 As Integer, ByVal PKMatrizCurricular As Integer, ByVal Ordem As Integer, ByVal Texto As String, ByVal FKComponenteFormacao As Integer)
        Me.PK_OfertaCurricular = PKOfertaCurricular
        Me.FK_Disciplina = FKDisciplina
        Me.FK_GrupoOpcaoDisciplinar = FKGrupoOpcaoDisciplinar
        Me.Nome = Nome
        Me.PK_MatrizCurricular = PKMatrizCurricular
        Me.Ordem = Ordem
        Me.FK_ComponenteFormacao = FKComponenteFormacao
    End Sub
End Class

''' <summary>
''' One subject offered for printing, keyed by subject and option group.
''' </summary>
Public Class DTODisciplinaParaImpressao
    ''' <summary>Subject and option group joined as text.</summary>
    Public Property Chave As String
    Public Property IDDisciplina As Integer
    ''' <summary>0 when there is none.</summary>
    Public Property IDGrupoOpcaoDisciplinar As Integer
    Public Property IDComponenteFormacao As Integer
    Public Property IDMatriz As Integer
    Public Property Nome As String
    Public Property Ordem As Integer

    Public Sub New(ByVal Chave As String, ByVal IDDisciplina As Integer, ByVal IDGrupoOpcaoDisciplinar As Integer, ByVal IDComponenteFormacao As Integer, ByVal IDMatriz As Integer, ByVal Nome As String, ByVal Ordem As Integer)
        Me.Chave = Chave
        Me.IDDisciplina = IDDisciplina
        Me.IDGrupoOpcaoDisciplinar = IDGrupoOpcaoDisciplinar
        Me.IDComponenteFormacao = IDComponenteFormacao
        Me.IDMatriz = IDMatriz
        Me.Nome = Nome
        Me.Ordem = Ordem
    End Sub
End Class

''' <summary>
''' One student of a class roster (one entry per enrolment line in the class).
''' </summary>
Public Class DTOListaAlunosDirectorTurma
    Public Property FK_Aluno As Integer
    Public Property IDMatricula As Integer
    Public Property Processo As Integer
    Public Property NumOrdem As Integer
    Public Property NomeAluno As String
End Class

''' <summary>
''' One student of a teacher's subject and shift.
''' </summary>
Public Class DTOAlunosDaDisciplinaDoProfessor
    Public Property NumOrdem As Integer
    Public Property Processo As Integer
    Public Property NomeAluno As String
    Public Property Numero_Turno As Integer
End Class

''' <summary>
''' A student's absences in one class, per subject.
''' </summary>
Public Class DTOFaltasAluno
    Public Property Nome As String
    Public Property ListaFaltasPorDisciplina As List(Of DTOFaltaAlunoDisciplina)
    Public Property Processo As Integer
    Public Property NumeroOrdem As Integer
    Public Property PK_Aluno As Integer

    Public Sub New(ByVal Nome As String, ByVal ListaFaltasPorDisciplina As List(Of DTOFaltaAlunoDisciplina), ByVal Processo As Integer, ByVal NumeroOrdem As Integer, ByVal PKAluno As Integer)
        Me.Nome = Nome
        ' Stored as given, not copied.
        Me.ListaFaltasPorDisciplina = ListaFaltasPorDisciplina
        Me.Processo = Processo
        Me.NumeroOrdem = NumeroOrdem
        Me.PK_Aluno = PKAluno
    End Sub
End Class

''' <summary>
''' A student's absence counts in one subject, by absence type.
''' </summary>
Public Class DTOFaltaAlunoDisciplina
    Public Property FK_Disciplina As Integer
    Public Property FK_GrupoOpcaoDisciplinar As Integer
    Public Property NFaltasInjustificadas As Integer
    Public Property NFaltasMaterial As Integer
    ''' <summary>Justified absences (the name is spelled so where it is read).</summary>
    Public Property NFaltasJustifucadas As Integer
    Public Property NFaltasDisciplinar As Integer

    Public Sub New(ByVal FKDisciplina As Integer, ByVal FKGrupoOpcaoDisciplinar As Integer, ByVal NFaltasInjustificadas As Integer, ByVal NFaltasMaterial As Integer, ByVal NFaltasJustificadas As Integer, ByVal NFaltasDisciplinar As Integer)
        Me.FK_Disciplina = FKDisciplina
        Me.FK_GrupoOpcaoDisciplinar = FKGrupoOpcaoDisciplinar
        Me.NFaltasInjustificadas = NFaltasInjustificadas
        Me.NFaltasMaterial = NFaltasMaterial
        Me.NFaltasJustifucadas = NFaltasJustificadas
        Me.NFaltasDisciplinar = NFaltasDisciplinar
    End Sub
End Class

''' <summary>
''' One page of the list of students by situation: the table and its subject column headers.
''' </summary>
Public Class DTOListagemAlunosRegime
    Public Property Tabela As System.Data.DataTable
    ''' <summary>The subject abbreviations heading the subject columns, in column order.</summary>
    Public Property Cabecalhos As List(Of String)

    Public Sub New(ByVal Tabela As System.Data.DataTable, ByVal Cabecalhos As List(Of String))
        Me.Tabela = Tabela
        Me.Cabecalhos = Cabecalhos
    End Sub
End Class

''' <summary>
''' A class handed to the export of students and classes.
''' </summary>
Public Class DTOTurmaNew
    Public Property PK_Turma As Integer
    Public Property Designacao As String
End Class
End Namespace
