Namespace DALIDENT
    ''' <summary>A room of the school: Recorrente's table C_Sala, the one DAL.Sala saves and deletes.</summary>
    Public Class Sala
        Inherits ActiveRecord(Of Sala)

        ''' <summary>
        ''' The third argument here is Recorrente, the same value DAL.Utilizador uses. The other
        ''' DALIDENT classes use Ident, so the namespace alone does not tell which value a class's
        ''' Schema carries.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_Sala", "PK_Sala", "Recorrente")

        Public NotInheritable Class Columns
            Public Shared Abreviatura As String = "Abreviatura"
        End Class

        Public Sub New()
        End Sub

        Public Property Pk_Sala As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Sala")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Sala", value)
            End Set
        End Property

        ''' <summary>
        ''' Abreviatura also has a Columns constant, so rooms can be filtered by it without retyping
        ''' the name.
        ''' </summary>
        Public Property Abreviatura As String
            Get
                Return GetColumnValue(Of String)("Abreviatura")
            End Get
            Set(value As String)
                SetColumnValue("Abreviatura", value)
            End Set
        End Property
    End Class

    Public Class SalaCollection
        Inherits ActiveList(Of Sala, SalaCollection)
    End Class
End Namespace
