Namespace DAL
    ''' <summary>A pedagogical-team meeting minute (table M_EquipaPedagogicaActas).</summary>
    Public Class EquipaPedagogicaActa
        Inherits ActiveRecord(Of EquipaPedagogicaActa)

        ''' <summary>
        ''' Same layout as ActasDireccaoCurso, but for pedagogical-team minutes in
        ''' M_EquipaPedagogicaActas.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_EquipaPedagogicaActas", "PK_EquipaPedagogicaActas", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' The field is spelled Pk_, while the value keeps the column's spelling PK_.
            ''' </summary>
            Public Shared Pk_EquipaPedagogicaActas As String = "PK_EquipaPedagogicaActas"
            Public Shared Acta As String = "Acta"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class EquipaPedagogicaActaCollection
        Inherits ActiveList(Of EquipaPedagogicaActa, EquipaPedagogicaActaCollection)
    End Class
End Namespace
