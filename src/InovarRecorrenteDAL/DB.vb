Namespace DAL
    ''' <summary>Queries on the Recorrente database (provider "Recorrente").</summary>
    Public NotInheritable Class DB
        ''' <summary>
        ''' With no arguments every column is selected, and From then names the table, as in
        ''' DaHoraInicioFimTempoLectivo.
        ''' </summary>
        Public Shared Function [Select]() As [Select]
            Return New [Select]()
        End Function

        ''' <summary>
        ''' Names are passed through as given, so a caller can put "DISTINCT " before the first one,
        ''' as ImprimirMapa24 does.
        ''' </summary>
        Public Shared Function [Select](ParamArray columns As String()) As [Select]
            Return New [Select](columns)
        End Function

        ''' <summary>
        ''' Aggregates let a query group rows; ImprimirActas combines GroupBy and Max this way.
        ''' </summary>
        Public Shared Function [Select](ParamArray aggregates As Aggregate()) As [Select]
            Return New [Select](aggregates)
        End Function

        ''' <summary>
        ''' Of the three DB classes, only this one offers Delete.
        ''' </summary>
        Public Shared Function Delete() As Delete
            Return New Delete()
        End Function
    End Class
End Namespace

Namespace DALIDENT
    ''' <summary>Queries on the identification database (provider "Ident").</summary>
    Public NotInheritable Class DB
        ''' <summary>
        ''' DaIdentAlunos uses this to read IdentAluno rows in batches.
        ''' </summary>
        Public Shared Function [Select]() As [Select]
            Return New [Select]()
        End Function

        Public Shared Function [Select](ParamArray columns As String()) As [Select]
            Return New [Select](columns)
        End Function
    End Class
End Namespace

Namespace DALIMAGENS
    ''' <summary>Queries on the images database (provider "Imagens").</summary>
    Public NotInheritable Class DB
        ''' <summary>
        ''' Only Select is offered for the images database.
        ''' </summary>
        Public Shared Function [Select]() As [Select]
            Return New [Select]()
        End Function

        Public Shared Function [Select](ParamArray columns As String()) As [Select]
            Return New [Select](columns)
        End Function
    End Class
End Namespace
