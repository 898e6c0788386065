Namespace DAL
    ''' <summary>A student's guardian (table D_EncarregadoEducacao).</summary>
    Public Class EncarregadoEducacao
        Inherits ActiveRecord(Of EncarregadoEducacao)

        ''' <summary>
        ''' There is no Columns class or TableColumn field, so the accessors' literals are the only
        ''' record of this table's column names.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("D_EncarregadoEducacao", "PK_EncarregadoEducacao", "Recorrente")

        ''' <summary>
        ''' Only a parameterless constructor is declared.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Property Pk_EncarregadoEducacao As Integer
            Get
                ' The key has a public setter like the other columns.
                Return GetColumnValue(Of Integer)("PK_EncarregadoEducacao")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_EncarregadoEducacao", value)
            End Set
        End Property

        ''' <summary>
        ''' Tipo is an Integer code, and its meanings are not defined in this class.
        ''' </summary>
        Public Property Tipo As Integer
            Get
                Return GetColumnValue(Of Integer)("Tipo")
            End Get
            Set(value As Integer)
                SetColumnValue("Tipo", value)
            End Set
        End Property

        Public Property Nome As String
            Get
                Return GetColumnValue(Of String)("Nome")
            End Get
            Set(value As String)
                SetColumnValue("Nome", value)
            End Set
        End Property

        Public Property Residencia As String
            Get
                Return GetColumnValue(Of String)("Residencia")
            End Get
            Set(value As String)
                SetColumnValue("Residencia", value)
            End Set
        End Property

        ''' <summary>
        ''' FK_CodigoPostal is a plain Integer id; this class holds no object for the postal-code
        ''' row it names.
        ''' </summary>
        Public Property Fk_CodigoPostal As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_CodigoPostal")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_CodigoPostal", value)
            End Set
        End Property

        ''' <summary>
        ''' Telefone and Telemovel are strings, so leading zeros, spaces and a leading plus sign
        ''' survive as typed.
        ''' </summary>
        Public Property Telefone As String
            Get
                Return GetColumnValue(Of String)("Telefone")
            End Get
            Set(value As String)
                SetColumnValue("Telefone", value)
            End Set
        End Property

        Public Property Telemovel As String
            Get
                Return GetColumnValue(Of String)("Telemovel")
            End Get
            Set(value As String)
                SetColumnValue("Telemovel", value)
            End Set
        End Property

        Public Property Email As String
            Get
                Return GetColumnValue(Of String)("Email")
            End Get
            Set(value As String)
                SetColumnValue("Email", value)
            End Set
        End Property

        ''' <summary>
        ''' The property is spelled Nif but the column is "NIF"; only the literal decides which
        ''' column is used. As an Integer it holds up to 2,147,483,647, so any nine-digit number, up
        ''' to 999,999,999, fits, but leading zeros are not kept.
        ''' </summary>
        Public Property Nif As Integer
            Get
                Return GetColumnValue(Of Integer)("NIF")
            End Get
            Set(value As Integer)
                SetColumnValue("NIF", value)
            End Set
        End Property

        ''' <summary>
        ''' FK_Nacionalidade and FK_Naturalidade are separate integer ids with separate setters, so
        ''' changing one never changes the other.
        ''' </summary>
        Public Property Fk_Nacionalidade As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Nacionalidade")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Nacionalidade", value)
            End Set
        End Property

        Public Property Fk_Naturalidade As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Naturalidade")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Naturalidade", value)
            End Set
        End Property

        ''' <summary>
        ''' Like every FK_ property here, this is a bare Integer read and written as-is, with no
        ''' lookup of the row it refers to.
        ''' </summary>
        Public Property Fk_Freguesia As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Freguesia")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Freguesia", value)
            End Set
        End Property

        Public Property Fk_Profissao As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Profissao")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Profissao", value)
            End Set
        End Property

        ''' <summary>
        ''' This is the last column mapped for guardians; any other column of D_EncarregadoEducacao
        ''' must be reached by its literal name through the base.
        ''' </summary>
        Public Property Fk_SituacaoEmprego As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_SituacaoEmprego")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_SituacaoEmprego", value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Passing its own type to ActiveList lets the generic base refer to this concrete collection.
    ''' </summary>
    Public Class EncarregadoEducacaoCollection
        Inherits ActiveList(Of EncarregadoEducacao, EncarregadoEducacaoCollection)
    End Class
End Namespace
