Namespace DALIDENT
    ''' <summary>A grade of a secondary-school qualification (table I_HabilitacoesSecundarioNota).</summary>
    Public Class HabilitacoesSecundarioNota
        Inherits ActiveRecord(Of HabilitacoesSecundarioNota)

        Public Shared ReadOnly Schema As New TableSchema.Table("I_HabilitacoesSecundarioNota", "PK_HabilitacoesSecundarioNota", "Ident")

        ''' <summary>
        ''' FK_HabilitacoesSecundario is the only column constant. The class declares no properties,
        ''' so this and the key named in Schema are all it names itself.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_HabilitacoesSecundario As String = "FK_HabilitacoesSecundario"
        End Class

        Public Sub New()
        End Sub
    End Class

    Public Class HabilitacoesSecundarioNotaCollection
        Inherits ActiveList(Of HabilitacoesSecundarioNota, HabilitacoesSecundarioNotaCollection)
    End Class
End Namespace
