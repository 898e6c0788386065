' Builds lists of Matriz records describing discipline slots (discipline, option group, training
' component and discipline name) from two sources: a course's curricular matrix joined to
' discipline names, or the discipline rows stored for one recurring habilitation. Both methods
' return the same Matriz shape, but ID holds the matrix key in the first and the
' habilitation-discipline key in the second. No state is kept between calls.
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data

Public Class ConfigHabilitacaoService
    ' Métodos Públicos
    Function ListaDisciplinasParaHabs(idCurso As Integer) As List(Of Matriz)
        Dim result As List(Of Matriz) = New List(Of Matriz)
        ' Joins each matrix row to its discipline to get the full name; a course with no matrix
        ' rows yields an empty list, not Nothing.
        Dim dt As DataTable = DB.Select().From(MatrizCurricular.Schema).InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn).Where(MatrizCurricular.Columns.Fk_Curso).IsEqualTo(idCurso).ExecuteDataSet.Tables(0)
        For Each x As DataRow In dt.Rows
            Dim idM, idD, idO, idC As Integer
            Dim nome As String

            ' Try falls back to 0 (or an empty name), so a matrix row without an option group or
            ' component gives 0 for that field.
            idM = x.Try(MatrizCurricular.Columns.Pk_MatrizCurricular, 0)
            idD = x.Try(MatrizCurricular.Columns.Fk_Disciplina, 0)
            idO = x.Try(MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            idC = x.Try(MatrizCurricular.Columns.Fk_ComponenteFormacao, 0)
            nome = x.Try(Disciplina.Columns.NomeExtenso, "")
            result.Add(New Matriz(idM, idD, idO, idC, nome))
        Next
        Return result
    End Function

    Function LoadHabilitacao(idHab As Integer) As List(Of Matriz)
        ' Loads every discipline row linked to the given habilitation, in whatever order the
        ' collection loads them.
        Dim rawData As HabilitacoesRecorrenteDisciplinaCollection = New HabilitacoesRecorrenteDisciplinaCollection() _
            .Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, idHab) _
            .Load()
        Dim result As List(Of Matriz) = New List(Of Matriz)

        For Each r As HabilitacoesRecorrenteDisciplina In rawData
            result.Add(New Matriz(r.Pk_HabilitacoesRecorrenteDisciplinas, r.Fk_Disciplina, r.Fk_GrupoOpcaoDisciplina, r.Fk_Componente, r.NomeDisciplina))
        Next

        Return result
    End Function
End Class

''' <summary>
''' Plain data holder; the constructor copies its five arguments into the properties unchanged.
''' </summary>
Public Class Matriz
    Public Property ID As Integer
    Public Property IDDisciplina As Integer
    Public Property IDGrupo As Integer
    Public Property IDComponente As Integer
    Public Property Disciplina As String

    Sub New(ID As Integer, IDDisciplina As Integer, IDGrupo As Integer, IDComponente As Integer, Disciplina As String)
        Me.ID = ID
        Me.IDDisciplina = IDDisciplina
        Me.IDGrupo = IDGrupo
        Me.IDComponente = IDComponente
        Me.Disciplina = Disciplina
    End Sub
End Class
