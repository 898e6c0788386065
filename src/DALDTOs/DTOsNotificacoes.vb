Namespace DALDTOs
''' <summary>
''' The messages one teacher exchanged with another on one day, received ("R") or sent ("E").
''' </summary>
Public Class DTONotificacaoProfessor
    ''' <summary>The other teacher's key in the students' database; 0 when there is none.</summary>
    Public Property FK_ProfessorAlunos As Integer
    ''' <summary>The other teacher's key in this database; 0 when there is none.</summary>
    Public Property FK_ProfessorProfissional As Integer
    Public Property Data As Date
    ''' <summary>"R" received, "E" sent.</summary>
    Public Property Tipo As String
    Public Property ListaNotificacoes As List(Of DTONotificacoes)

    Public Sub New(ByVal FKProfessorAlunos As Integer, ByVal FKProfessorProfissional As Integer, ByVal Data As Date, ByVal Tipo As String, ByVal ListaNotificacoes As List(Of DTONotificacoes))
        Me.FK_ProfessorAlunos = FKProfessorAlunos
        Me.FK_ProfessorProfissional = FKProfessorProfissional
        Me.Data = Data
        Me.Tipo = Tipo
        ' Stored as given, not copied.
        Me.ListaNotificacoes = ListaNotificacoes
    End Sub
End Class

''' <summary>
''' One message between teachers.
''' </summary>
Public Class DTONotificacoes
    Public Property PK_NotificacaoProfessor As Integer
    ''' <summary>The other teacher's key in the students' database.</summary>
    Public Property FK_ProfessorAlunos As Integer
    ''' <summary>The other teacher's key in this database.</summary>
    Public Property FK_ProfessorProfissional As Integer
    Public Property Data As Date
    ''' <summary>"R" received, "E" sent.</summary>
    Public Property Tipo As String
    Public Property TemAnexos As Boolean
    Public Property Assunto As String
    Public Property Notificacao As String
    Public Property Hora As String

    Public Sub New(ByVal PKNotificacaoProfessor As Integer, ByVal FKProfessorAlunos As Integer, ByVal FKProfessorProfissional As Integer, ByVal Data As Date, ByVal Tipo As String, ByVal TemAnexos As Boolean, ByVal Assunto As String, ByVal Notificacao As String, ByVal Hora As String)
        Me.PK_NotificacaoProfessor = PKNotificacaoProfessor
        Me.FK_ProfessorAlunos = FKProfessorAlunos
        Me.FK_ProfessorProfissional = FKProfessorProfissional
        Me.Data = Data
        Me.Tipo = Tipo
        Me.TemAnexos = TemAnexos
        Me.Assunto = Assunto
        Me.Notificacao = Notificacao
        Me.Hora = Hora
    End Sub
End Class

''' <summary>
''' A teacher who can receive messages.
''' </summary>
Public Class DTOProfessoresNotificacoes
    Public Property PK_Professor As Integer
    Public Property FK_Escola As Integer
    Public Property Nome As String
    Public Property NumeroContribuinte As String

    Public Sub New(ByVal PKProfessor As Integer, ByVal FKEscola As Integer, ByVal Nome As String, ByVal NumeroContribuinte As String)
        Me.PK_Professor = PKProfessor
        Me.FK_Escola = FKEscola
        Me.Nome = Nome
        Me.NumeroContribuinte = NumeroContribuinte
    End Sub
End Class
End Namespace
