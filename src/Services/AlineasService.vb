Imports InovarRecorrenteDAL.DAL

Namespace Services

    ''' <summary>
    ''' The grading codes (alíneas) shown instead of a grade.
    ''' </summary>
    Public Class AlineasService

        ''' <summary>
        ''' Every alínea, one instance per row.
        ''' </summary>
        Public Function ListAlineas() As List(Of Alinea)
            Return New AlineaCollection().Load().GetList()
        End Function

    End Class

End Namespace
