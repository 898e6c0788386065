Namespace DAL
    ''' <summary>Another attendee of a pedagogical-team meeting (table M_EquipaPedagogicaActasOutrosElementos).</summary>
    Public Class EquipaPedagogicaActasOutrosElemento
        Inherits ActiveRecord(Of EquipaPedagogicaActasOutrosElemento)

        ''' <summary>
        ''' Mirrors ActasDireccaoCursoOutrosElemento, but hangs off pedagogical-team minutes instead
        ''' of course-direction minutes.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_EquipaPedagogicaActasOutrosElementos", "PK_EquipaPedagogicaActasOutrosElementos", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' Both child tables of EquipaPedagogicaActa use this same foreign-key name.
            ''' </summary>
            Public Shared Fk_EquipaPedagogicaActas As String = "FK_EquipaPedagogicaActas"
            ''' <summary>
            ''' This is a column of this table; nothing here ties it to the Disciplina class.
            ''' </summary>
            Public Shared Disciplina As String = "Disciplina"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class EquipaPedagogicaActasOutrosElementoCollection
        Inherits ActiveList(Of EquipaPedagogicaActasOutrosElemento, EquipaPedagogicaActasOutrosElementoCollection)
    End Class
End Namespace
