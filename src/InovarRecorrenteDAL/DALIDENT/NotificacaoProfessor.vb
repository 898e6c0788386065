Namespace DALIDENT
    ''' <summary>A message between teachers (table D_NotificacaoProfessor).</summary>
    Public Class NotificacaoProfessor
        Inherits ActiveRecord(Of NotificacaoProfessor)

        Public Shared ReadOnly Schema As New TableSchema.Table("D_NotificacaoProfessor", "PK_NotificacaoProfessor", "Ident")

        ''' <summary>
        ''' Each constant names a column for selecting messages: by date, by the sender and
        ''' recipient keys, or by the two deletion flags. The NIF, Assunto and Notificacao columns
        ''' are not listed.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Data As String = "Data"
            Public Shared Fk_ProfessorAlunos As String = "FK_ProfessorAlunos"
            Public Shared Fk_ProfessorProfissional As String = "FK_ProfessorProfissional"
            Public Shared Fk_ProfessorDestinatarioAlunos As String = "FK_ProfessorDestinatarioAlunos"
            Public Shared Fk_ProfessorDestinatarioProfissional As String = "FK_ProfessorDestinatarioProfissional"
            Public Shared Apagado As String = "Apagado"
            Public Shared ApagadoDestinatario As String = "ApagadoDestinatario"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' keyID goes unchanged to the base. Because the parameter is Object, nothing here checks
        ''' that it is an Integer like Pk_NotificacaoProfessor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        Public Property Pk_NotificacaoProfessor As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_NotificacaoProfessor")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_NotificacaoProfessor", value)
            End Set
        End Property

        ''' <summary>
        ''' The sender is held in two keys, this one and Fk_ProfessorProfissional, and the recipient
        ''' in the matching Destinatario pair. The class does not say which key of a pair is filled,
        ''' so a reader has to check both.
        ''' </summary>
        Public Property Fk_ProfessorAlunos As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_ProfessorAlunos")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_ProfessorAlunos", value)
            End Set
        End Property

        Public Property Fk_ProfessorProfissional As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_ProfessorProfissional")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_ProfessorProfissional", value)
            End Set
        End Property

        Public Property Fk_ProfessorDestinatarioAlunos As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_ProfessorDestinatarioAlunos")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_ProfessorDestinatarioAlunos", value)
            End Set
        End Property

        Public Property Fk_ProfessorDestinatarioProfissional As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_ProfessorDestinatarioProfissional")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_ProfessorDestinatarioProfissional", value)
            End Set
        End Property

        ''' <summary>
        ''' The NIF strings are stored beside the keys. Nothing here keeps them consistent with the
        ''' Professor rows those keys name.
        ''' </summary>
        Public Property NIFProfessor As String
            Get
                Return GetColumnValue(Of String)("NIFProfessor")
            End Get
            Set(value As String)
                SetColumnValue("NIFProfessor", value)
            End Set
        End Property

        Public Property NIFProfessorDestinatario As String
            Get
                Return GetColumnValue(Of String)("NIFProfessorDestinatario")
            End Get
            Set(value As String)
                SetColumnValue("NIFProfessorDestinatario", value)
            End Set
        End Property

        Public Property Assunto As String
            Get
                Return GetColumnValue(Of String)("Assunto")
            End Get
            Set(value As String)
                SetColumnValue("Assunto", value)
            End Set
        End Property

        Public Property Notificacao As String
            Get
                Return GetColumnValue(Of String)("Notificacao")
            End Get
            Set(value As String)
                SetColumnValue("Notificacao", value)
            End Set
        End Property

        ''' <summary>
        ''' The date and time are split: Data is a Date and Hora is a String. Ordering by Hora is
        ''' therefore textual and needs a fixed format; for example, "09:05" sorts before "10:00",
        ''' but "9:05" would sort after it.
        ''' </summary>
        Public Property Data As Date
            Get
                Return GetColumnValue(Of Date)("Data")
            End Get
            Set(value As Date)
                SetColumnValue("Data", value)
            End Set
        End Property

        Public Property Hora As String
            Get
                Return GetColumnValue(Of String)("Hora")
            End Get
            Set(value As String)
                SetColumnValue("Hora", value)
            End Set
        End Property

        ''' <summary>
        ''' Apagado and ApagadoDestinatario are separate flags, so a message can be marked deleted
        ''' on one side while the other flag stays False. Neither setter removes the row.
        ''' </summary>
        Public Property Apagado As Boolean
            Get
                Return GetColumnValue(Of Boolean)("Apagado")
            End Get
            Set(value As Boolean)
                SetColumnValue("Apagado", value)
            End Set
        End Property

        Public Property ApagadoDestinatario As Boolean
            Get
                Return GetColumnValue(Of Boolean)("ApagadoDestinatario")
            End Get
            Set(value As Boolean)
                SetColumnValue("ApagadoDestinatario", value)
            End Set
        End Property
    End Class

    Public Class NotificacaoProfessorCollection
        Inherits ActiveList(Of NotificacaoProfessor, NotificacaoProfessorCollection)
    End Class
End Namespace
