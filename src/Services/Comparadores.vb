Imports RecorrenteService.DALDTOs

Namespace Services
''' <summary>
''' Orders a class roster by student name.
''' </summary>
Public Class ComparadorDTOAlunosTurma
    Implements IComparer(Of DTOListaAlunosDirectorTurma)

    Public Function Compare(ByVal x As DTOListaAlunosDirectorTurma, ByVal y As DTOListaAlunosDirectorTurma) As Integer Implements IComparer(Of DTOListaAlunosDirectorTurma).Compare
        Return String.Compare(x.NomeAluno, y.NomeAluno, StringComparison.CurrentCulture)
    End Function
End Class

''' <summary>
''' Orders a class roster by process number.
''' </summary>
Public Class ComparadorDTOAlunosTurmaProcesso
    Implements IComparer(Of DTOListaAlunosDirectorTurma)

    Public Function Compare(ByVal x As DTOListaAlunosDirectorTurma, ByVal y As DTOListaAlunosDirectorTurma) As Integer Implements IComparer(Of DTOListaAlunosDirectorTurma).Compare
        Return x.Processo.CompareTo(y.Processo)
    End Function
End Class

''' <summary>
''' Orders a class roster by the students' order number in the class.
''' </summary>
Public Class ComparadorDTOAlunosTurmaOrdem
    Implements IComparer(Of DTOListaAlunosDirectorTurma)

    Public Function Compare(ByVal x As DTOListaAlunosDirectorTurma, ByVal y As DTOListaAlunosDirectorTurma) As Integer Implements IComparer(Of DTOListaAlunosDirectorTurma).Compare
        Return x.NumOrdem.CompareTo(y.NumOrdem)
    End Function
End Class

''' <summary>
''' Absence types, by their TipoFalta key.
''' </summary>
Public Enum OpcoesTipoFaltaEnum
    Faltas_Injustificadas = 1
    Material = 2
    Disciplinar = 3
    Faltas_Justificadas = 4
End Enum

''' <summary>
''' School-year levels, by their Ano key (Turma.Fk_Ano): 10th, 11th and 12th grade.
''' </summary>
Public Enum Nivel_IdadeEnum
    Nivel_ID_Mais_10 = 14
    Nivel_ID_Mais_11 = 15
    Nivel_ID_Mais_12 = 16
End Enum
End Namespace
