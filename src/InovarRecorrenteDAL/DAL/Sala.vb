Namespace DAL
    ''' <summary>A room (table C_Sala).</summary>
    Public Class Sala
        Inherits ActiveRecord(Of Sala)

        ''' <summary>
        ''' Names table C_Sala with primary key PK_Sala.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_Sala", "PK_Sala", "Recorrente")

        ''' <summary>
        ''' Built from Schema, so Schema must stay declared above. Shared fields initialize in
        ''' textual order.
        ''' </summary>
        Public Shared ReadOnly Pk_SalaColumn As TableSchema.TableColumn = Schema.GetColumn("PK_Sala")

        Public NotInheritable Class Columns
            Public Shared Abreviatura As String = "Abreviatura"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Forwards the key value to the ActiveRecord base constructor unchanged.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' Read and written under Abreviatura, which is also the only name Columns holds.
        ''' </summary>
        Public Property Abreviatura As String
            Get
                Return GetColumnValue(Of String)("Abreviatura")
            End Get
            Set(value As String)
                SetColumnValue("Abreviatura", value)
            End Set
        End Property

        ''' <summary>
        ''' Maps to the column named Sala, not SalaX. Queries must use the column name Sala even
        ''' though the property is called SalaX.
        ''' </summary>
        Public Property SalaX As String
            Get
                Return GetColumnValue(Of String)("Sala")
            End Get
            Set(value As String)
                SetColumnValue("Sala", value)
            End Set
        End Property
    End Class

    Public Class SalaCollection
        Inherits ActiveList(Of Sala, SalaCollection)
    End Class
End Namespace
