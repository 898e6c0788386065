Namespace DALIMAGENS
    ''' <summary>A document attached to a lesson summary (table M_DocumentosSumariosRecorrente).</summary>
    Public Class DocumentosSumariosRecorrente
        Inherits ActiveRecord(Of DocumentosSumariosRecorrente)

        ''' <summary>
        ''' The key column is PK_DocumentoSumarioProfissional even though the table name says
        ''' Recorrente. Schema, the Columns constant and the key property all use this exact string
        ''' and must change together.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_DocumentosSumariosRecorrente", "PK_DocumentoSumarioProfissional", "Imagens")

        ''' <summary>
        ''' Constants cover the summary key, the file name and the primary key, so documents can be
        ''' selected by summary or by name. Descricao and Documento have no constant.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Sumario As String = "FK_Sumario"
            Public Shared NomeFicheiro As String = "NomeFicheiro"
            Public Shared Pk_DocumentoSumarioProfissional As String = "PK_DocumentoSumarioProfissional"
        End Class

        Public Sub New()
        End Sub

        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' This reads and writes the same key string that Schema names. It passes through
        ''' SetColumnValue like every other column, with no special handling here.
        ''' </summary>
        Public Property Pk_DocumentoSumarioProfissional As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_DocumentoSumarioProfissional")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_DocumentoSumarioProfissional", value)
            End Set
        End Property

        ''' <summary>
        ''' The document is linked to a summary only by integer value. Several documents can carry
        ''' the same Fk_Sumario, since nothing here limits it.
        ''' </summary>
        Public Property Fk_Sumario As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Sumario")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Sumario", value)
            End Set
        End Property

        Public Property NomeFicheiro As String
            Get
                Return GetColumnValue(Of String)("NomeFicheiro")
            End Get
            Set(value As String)
                SetColumnValue("NomeFicheiro", value)
            End Set
        End Property

        Public Property Descricao As String
            Get
                Return GetColumnValue(Of String)("Descricao")
            End Get
            Set(value As String)
                SetColumnValue("Descricao", value)
            End Set
        End Property

        ''' <summary>
        ''' The file bytes are held apart from NomeFicheiro and Descricao. Setting the name or
        ''' description neither changes nor checks this content.
        ''' </summary>
        Public Property Documento As Byte()
            Get
                Return GetColumnValue(Of Byte())("Documento")
            End Get
            Set(value As Byte())
                SetColumnValue("Documento", value)
            End Set
        End Property
    End Class

    Public Class DocumentosSumariosRecorrenteCollection
        Inherits ActiveList(Of DocumentosSumariosRecorrente, DocumentosSumariosRecorrenteCollection)
    End Class
End Namespace
