Namespace DAL
    ''' <summary>An older qualification entry keyed by enrolment (table M_Habilitacao).</summary>
    Public Class Habilitacao
        Inherits ActiveRecord(Of Habilitacao)

        ''' <summary>
        ''' Qualification entries in M_Habilitacao are keyed on PK_Habilitacao.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_Habilitacao", "PK_Habilitacao", "Recorrente")

        Public NotInheritable Class Columns
            Public Shared Fk_Matricula As String = "FK_Matricula"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The key is passed as Object to the base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' This is the only typed property, so the key and every other column are reached by
        ''' literal names.
        ''' </summary>
        Public Property Fk_Matricula As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Matricula")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Matricula", value)
            End Set
        End Property
    End Class

    Public Class HabilitacaoCollection
        Inherits ActiveList(Of Habilitacao, HabilitacaoCollection)
    End Class
End Namespace
