Namespace DAL
    ''' <summary>A user's membership of a profile (table RM_UtilizadorEmPerfil).</summary>
    Public Class UtilizadorEmPerfil
        Inherits ActiveRecord(Of UtilizadorEmPerfil)

        ''' <summary>
        ''' No column handles or Columns constants are declared, unlike Utilizador. Callers
        ''' filtering this table must spell the column names themselves, exactly as the properties
        ''' below do.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("RM_UtilizadorEmPerfil", "PK_UtilizadorEmPerfil", "Recorrente")

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Each row holds one user and profile pair through this and Fk_Perfil. Nothing in this
        ''' class stops two rows from holding the same pair.
        ''' </summary>
        Public Property Fk_Utilizador As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Utilizador")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Utilizador", value)
            End Set
        End Property

        Public Property Fk_Perfil As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Perfil")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Perfil", value)
            End Set
        End Property
    End Class

    Public Class UtilizadorEmPerfilCollection
        Inherits ActiveList(Of UtilizadorEmPerfil, UtilizadorEmPerfilCollection)
    End Class
End Namespace
