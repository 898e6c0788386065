Namespace DALIMAGENS
    ''' <summary>A file attached to a teacher message (table D_AnexosNotificacoesProfessores).</summary>
    Public Class AnexosNotificacoesProfessore
        Inherits ActiveRecord(Of AnexosNotificacoesProfessore)

        ''' <summary>
        ''' The table and key names end in Professores, while the class name drops the final s. The
        ''' strings here, not the class name, select the table and key.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("D_AnexosNotificacoesProfessores", "PK_AnexosNotificacoesProfessores", "Imagens")

        Public NotInheritable Class Columns
            Public Shared Fk_NotificacaoProfessor As String = "FK_NotificacaoProfessor"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' keyID goes unchanged to the base. Because it is an Object, it is not checked here
        ''' against the Integer type of the key.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' The message key is kept as a plain Integer under Imagens, while NotificacaoProfessor
        ''' sits under Ident. Nothing here loads or checks the matching message.
        ''' </summary>
        Public Property Fk_NotificacaoProfessor As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_NotificacaoProfessor")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_NotificacaoProfessor", value)
            End Set
        End Property

        Public Property NomeAnexo As String
            Get
                Return GetColumnValue(Of String)("NomeAnexo")
            End Get
            Set(value As String)
                SetColumnValue("NomeAnexo", value)
            End Set
        End Property

        ''' <summary>
        ''' The whole file content is held as a Byte array. NomeAnexo is kept separately, so the
        ''' name is not derived from these bytes, and changing one does not touch the other.
        ''' </summary>
        Public Property FicheiroAnexo As Byte()
            Get
                Return GetColumnValue(Of Byte())("FicheiroAnexo")
            End Get
            Set(value As Byte())
                SetColumnValue("FicheiroAnexo", value)
            End Set
        End Property
    End Class

    Public Class AnexosNotificacoesProfessoreCollection
        Inherits ActiveList(Of AnexosNotificacoesProfessore, AnexosNotificacoesProfessoreCollection)
    End Class
End Namespace
