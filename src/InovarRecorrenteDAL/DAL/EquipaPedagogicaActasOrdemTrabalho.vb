Namespace DAL
    ''' <summary>An agenda point of a pedagogical-team minute (table M_EquipaPedagogicaActasOrdemTrabalhos).</summary>
    Public Class EquipaPedagogicaActasOrdemTrabalho
        Inherits ActiveRecord(Of EquipaPedagogicaActasOrdemTrabalho)

        ''' <summary>
        ''' The key column ends in the plural "Trabalhos" while the class name is singular; copy the
        ''' string as it stands.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_EquipaPedagogicaActasOrdemTrabalhos", "PK_EquipaPedagogicaActasOrdemTrabalhos", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' FK_EquipaPedagogicaActas matches, by name, the key of EquipaPedagogicaActa, and
            ''' agenda points are selected by this string because there is no typed property.
            ''' </summary>
            Public Shared Fk_EquipaPedagogicaActas As String = "FK_EquipaPedagogicaActas"
            Public Shared Pk_EquipaPedagogicaActasOrdemTrabalhos As String = "PK_EquipaPedagogicaActasOrdemTrabalhos"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class EquipaPedagogicaActasOrdemTrabalhoCollection
        Inherits ActiveList(Of EquipaPedagogicaActasOrdemTrabalho, EquipaPedagogicaActasOrdemTrabalhoCollection)
    End Class
End Namespace
