Namespace DALIDENT
    ''' <summary>A log entry of a deleted teacher message (table D_NotificacaoApagadaProfessorLog).</summary>
    Public Class NotificacaoApagadaProfessorLog
        Inherits ActiveRecord(Of NotificacaoApagadaProfessorLog)

        ''' <summary>
        ''' There is no Columns class and no key property. The key column named here cannot be read
        ''' through this class, so a saved log row is reachable only by its other columns.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("D_NotificacaoApagadaProfessorLog", "PK_NotificacaoApagadaProfessorLog", "Ident")

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The deleted message's key is kept as a plain Integer. Nothing in this class requires the
        ''' matching NotificacaoProfessor row to still exist.
        ''' </summary>
        Public Property Fk_NotificacaoProfessor As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_NotificacaoProfessor")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_NotificacaoProfessor", value)
            End Set
        End Property

        ''' <summary>
        ''' The four teacher keys repeat NotificacaoProfessor's sender and recipient columns under
        ''' the same names, so values can be copied across one property at a time.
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
        ''' The NIF, Assunto and Notificacao columns match NotificacaoProfessor. Unlike the message,
        ''' the log has no Data column, so Hora, a String, is the only time value kept.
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

        Public Property Hora As String
            Get
                Return GetColumnValue(Of String)("Hora")
            End Get
            Set(value As String)
                SetColumnValue("Hora", value)
            End Set
        End Property

        ''' <summary>
        ''' Ip and Utilizador exist on the log but not on the message. Both are free-form strings
        ''' with no length or format check here.
        ''' </summary>
        Public Property Ip As String
            Get
                Return GetColumnValue(Of String)("Ip")
            End Get
            Set(value As String)
                SetColumnValue("Ip", value)
            End Set
        End Property

        ''' <summary>
        ''' This is stored as a String, not as an Integer key like Utilizador.Pk_Utilizador, so it
        ''' cannot be matched to that key by number.
        ''' </summary>
        Public Property Utilizador As String
            Get
                Return GetColumnValue(Of String)("Utilizador")
            End Get
            Set(value As String)
                SetColumnValue("Utilizador", value)
            End Set
        End Property
    End Class

    Public Class NotificacaoApagadaProfessorLogCollection
        Inherits ActiveList(Of NotificacaoApagadaProfessorLog, NotificacaoApagadaProfessorLogCollection)
    End Class
End Namespace
