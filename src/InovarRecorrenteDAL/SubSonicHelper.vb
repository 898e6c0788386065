Imports System.Configuration

Namespace SubSonicHelper.ConnString
    ''' <summary>Connection strings of the DAL's databases, from the host's configuration.</summary>
    Public NotInheritable Class SubsonicProviderHelpers
        ''' <summary>
        ''' The entry is read on every access; if the name is absent, the indexer returns Nothing
        ''' and reading ConnectionString throws.
        ''' </summary>
        Public Shared ReadOnly Property Recorrente As String
            Get
                Return ConfigurationManager.ConnectionStrings("Recorrente").ConnectionString
            End Get
        End Property

        ''' <summary>
        ''' The Ident entry is read the same way, also on every access.
        ''' </summary>
        Public Shared ReadOnly Property Ident As String
            Get
                Return ConfigurationManager.ConnectionStrings("Ident").ConnectionString
            End Get
        End Property
    End Class
End Namespace
