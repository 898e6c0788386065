Namespace DALIDENT
    ''' <summary>The link between a user and a teacher (table D_LigacaoUtilizadorProfessor).</summary>
    Public Class LigacaoUtilizadorProfessor
        Inherits ActiveRecord(Of LigacaoUtilizadorProfessor)

        Public Shared ReadOnly Schema As New TableSchema.Table("D_LigacaoUtilizadorProfessor", "PK_LigacaoUtilizadorProfessor", "Ident")

        ''' <summary>
        ''' Both foreign keys have constants, so a link can be looked up from either side: by
        ''' teacher through Fk_Professor or by user through Fk_Utilizador.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Professor As String = "FK_Professor"
            Public Shared Fk_Utilizador As String = "FK_Utilizador"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The pair goes unchanged to the base. Passing Columns.Fk_Utilizador or
        ''' Columns.Fk_Professor as the name keeps it spelled the way the properties spell it.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property Fk_Professor As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Professor")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Professor", value)
            End Set
        End Property

        ''' <summary>
        ''' This holds a key whose Utilizador table sits under Recorrente, while this row sits under
        ''' Ident. In this code the two sides are tied only by equal integer values.
        ''' </summary>
        Public Property Fk_Utilizador As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Utilizador")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Utilizador", value)
            End Set
        End Property
    End Class

    Public Class LigacaoUtilizadorProfessorCollection
        Inherits ActiveList(Of LigacaoUtilizadorProfessor, LigacaoUtilizadorProfessorCollection)
    End Class
End Namespace
