Namespace DALDTOs
''' <summary>
''' One period row of a class's weekly timetable, with one cell per weekday.
''' </summary>
Public Class DTOHorarioSemanal
    Public Property Tempo As Integer
    Public Property FK_Turma As Integer
    Public Property Segunda As DTOHorarioDatas
    Public Property Terca As DTOHorarioDatas
    Public Property Quarta As DTOHorarioDatas
    Public Property Quinta As DTOHorarioDatas
    Public Property Sexta As DTOHorarioDatas
    Public Property Sabado As DTOHorarioDatas
End Class

''' <summary>
''' One timetable cell: a date and the lessons given in it.
''' </summary>
Public Class DTOHorarioDatas
    Public Property Data As Date
    Public Property DetalhesHorario As List(Of DTOHorarioDatasDetalhes)

    Public Sub New()
        DetalhesHorario = New List(Of DTOHorarioDatasDetalhes)
    End Sub
End Class

''' <summary>
''' One lesson of a timetable cell (a HorarioData row).
''' </summary>
Public Class DTOHorarioDatasDetalhes
    Public Property PK_HorarioDatas As Integer
    Public Property Fk_OfertaTurno As Integer
    Public Property SiglaDisciplina As String
    Public Property FK_Sala As Integer
    Public Property AbreviaturaSala As String
    Public Property FK_OfertaCurricular As Integer
    ''' <summary>False unless set.</summary>
    Public Property SumarioSistema As Boolean
    ''' <summary>False unless set.</summary>
    Public Property Leccionado As Boolean

    Public Sub New(ByVal PKHorarioDatas As Integer, ByVal FkOfertaTurno As Integer, ByVal SiglaDisciplina As String, ByVal FKSala As Integer, ByVal AbreviaturaSala As String, ByVal FKOfertaCurricular As Integer)
        Me.PK_HorarioDatas = PKHorarioDatas
        Me.Fk_OfertaTurno = FkOfertaTurno
        Me.SiglaDisciplina = SiglaDisciplina
        Me.FK_Sala = FKSala
        Me.AbreviaturaSala = AbreviaturaSala
        Me.FK_OfertaCurricular = FKOfertaCurricular
    End Sub
End Class

''' <summary>
''' One room for the timetable.
''' </summary>
Public Class DTOHorarioSala
    Public Property PK_Sala As Integer
    Public Property Abreviatura As String
    Public Property Sala As String

    Public Sub New(ByVal PKSala As Integer, ByVal Abreviatura As String, ByVal Sala As String)
        Me.PK_Sala = PKSala
        Me.Abreviatura = Abreviatura
        Me.Sala = Sala
    End Sub
End Class

''' <summary>
''' One subject (or one shift of it) that can be placed in a class's timetable.
''' </summary>
Public Class DTOHorarioDisciplina
    Public Property Activa As Boolean
    Public Property IDTurma As Integer
    Public Property IDDisciplina As Integer
    Public Property NomeAbreviado As String
    Public Property Nome As String
    Public Property Valor As Integer
    Public Property IDMatriz As Integer
    ''' <summary>0 for the entry that stands for all shifts.</summary>
    Public Property NumeroTurno As Integer
    ''' <summary>0 for the entry that stands for all shifts.</summary>
    Public Property IDOfertaTurno As Integer
    Public Property IDOfertaCurricular As Integer

    Public Sub New(ByVal Activa As Boolean, ByVal IDTurma As Integer, ByVal IDDisciplina As Integer, ByVal NomeAbreviado As String, ByVal Nome As String, ByVal Valor As Integer, ByVal IDMatriz As Integer, ByVal NumeroTurno As Integer, ByVal IDOfertaTurno As Integer, ByVal IDOfertaCurricular As Integer)
        Me.Activa = Activa
        Me.IDTurma = IDTurma
        Me.IDDisciplina = IDDisciplina
        Me.NomeAbreviado = NomeAbreviado
        Me.Nome = Nome
        Me.Valor = Valor
        Me.IDMatriz = IDMatriz
        Me.NumeroTurno = NumeroTurno
        Me.IDOfertaTurno = IDOfertaTurno
        Me.IDOfertaCurricular = IDOfertaCurricular
    End Sub
End Class
End Namespace
