Namespace DAL
    ''' <summary>An enrolment situation (table C_SituacaoMatricula).</summary>
    Public Class SituacaoMatricula
        Inherits ActiveRecord(Of SituacaoMatricula)

        ''' <summary>
        ''' Names table C_SituacaoMatricula, keyed by PK_SituacaoMatricula. This class has no
        ''' Columns class, so every column name appears only in its accessor.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_SituacaoMatricula", "PK_SituacaoMatricula", "Recorrente")

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Integer key read and written under PK_SituacaoMatricula.
        ''' </summary>
        Public Property Pk_SituacaoMatricula As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_SituacaoMatricula")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_SituacaoMatricula", value)
            End Set
        End Property

        ''' <summary>
        ''' Short form, read and written under Abreviatura. Descricao below holds the longer text.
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
        ''' Read and written under the column name Descricao.
        ''' </summary>
        Public Property Descricao As String
            Get
                Return GetColumnValue(Of String)("Descricao")
            End Get
            Set(value As String)
                SetColumnValue("Descricao", value)
            End Set
        End Property
    End Class

    Public Class SituacaoMatriculaCollection
        Inherits ActiveList(Of SituacaoMatricula, SituacaoMatriculaCollection)
    End Class
End Namespace
