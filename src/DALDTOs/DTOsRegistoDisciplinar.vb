Namespace DALDTOs
''' <summary>
''' One disciplinary record of a student.
''' </summary>
Public Class DTORegistoDisciplinar
    Public Property PK_RegistoDisciplinar As Integer
    Public Property FK_Escola As Integer
    Public Property FK_Aluno As Integer
    Public Property FK_Turma As Integer
    Public Property FK_Matricula As Integer
    Public Property DataOcorrencia As Date
    ''' <summary>
    ''' This holds a DTOMotivoDisciplinar.PK_MotivoDisciplinar value; the example passes
    ''' motivo.PK_MotivoDisciplinar for it.
    ''' </summary>
    Public Property FK_MotivoDisciplinar As Integer
    Public Property DescricaoMotivo As String
    Public Property NumProcessoDisciplinar As String
    Public Property FK_PenaDisciplinar As Integer
    Public Property DescricaoPena As String
    ''' <summary>The penalty date as text; "" when there is none.</summary>
    Public Property DataPena As String
    Public Property Observacoes As String

    ''' <summary>
    ''' The thirteen arguments map one-to-one onto the properties, in declaration order.
    ''' DescricaoMotivo and DescricaoPena are plain text passed in alongside their keys. They are
    ''' not looked up from FK_MotivoDisciplinar or FK_PenaDisciplinar, so the caller must keep the
    ''' text and the keys matching.
    ''' </summary>
    Public Sub New(ByVal PKRegistoDisciplinar As Integer, ByVal FKEscola As Integer, ByVal FKAluno As Integer, ByVal FKTurma As Integer, ByVal FKMatricula As Integer, ByVal DataOcorrencia As Date, ByVal FKMotivoDisciplinar As Integer, ByVal DescricaoMotivo As String, ByVal NumProcessoDisciplinar As String, ByVal FKPenaDisciplinar As Integer, ByVal DescricaoPena As String, ByVal DataPena As String, ByVal Observacoes As String)
        Me.PK_RegistoDisciplinar = PKRegistoDisciplinar
        Me.FK_Escola = FKEscola
        Me.FK_Aluno = FKAluno
        Me.FK_Turma = FKTurma
        Me.FK_Matricula = FKMatricula
        ' DataOcorrencia is a real Date, whereas DataPena is text; code that compares or sorts the
        ' two must convert one of them first.
        Me.DataOcorrencia = DataOcorrencia
        Me.FK_MotivoDisciplinar = FKMotivoDisciplinar
        Me.DescricaoMotivo = DescricaoMotivo
        Me.NumProcessoDisciplinar = NumProcessoDisciplinar
        Me.FK_PenaDisciplinar = FKPenaDisciplinar
        Me.DescricaoPena = DescricaoPena
        Me.DataPena = DataPena
        Me.Observacoes = Observacoes
    End Sub
End Class

''' <summary>
''' One disciplinary reason of a school's catalogue.
''' </summary>
Public Class DTOMotivoDisciplinar
    Public Property PK_MotivoDisciplinar As Integer
    Public Property Codigo As String
    ''' <summary>The Descricao column.</summary>
    Public Property Designacao As String

    ''' <summary>
    ''' The example builds a new reason with key 0 before saving it, then reads the saved key back
    ''' from DaListaMotivosDisciplinares.
    ''' </summary>
    Public Sub New(ByVal PKMotivoDisciplinar As Integer, ByVal Codigo As String, ByVal Designacao As String)
        Me.PK_MotivoDisciplinar = PKMotivoDisciplinar
        Me.Codigo = Codigo
        Me.Designacao = Designacao
    End Sub
End Class

''' <summary>
''' One disciplinary penalty of a school's catalogue.
''' </summary>
Public Class DTOPenaDisciplinar
    Public Property PK_PenaDisciplinar As Integer
    Public Property Codigo As String
    ''' <summary>The Descricao column.</summary>
    Public Property Designacao As String

    ''' <summary>
    ''' The example builds a new penalty with key 0 before saving it, then reads the saved key back
    ''' from DaListaPenasDisciplinares.
    ''' </summary>
    Public Sub New(ByVal PKPenaDisciplinar As Integer, ByVal Codigo As String, ByVal Designacao As String)
        Me.PK_PenaDisciplinar = PKPenaDisciplinar
        Me.Codigo = Codigo
        Me.Designacao = Designacao
    End Sub
End Class
End Namespace
