Namespace DALIMAGENS
    ''' <summary>A school's report logos (table C_LogotiposRelatoriosRecorrente).</summary>
    Public Class LogotiposRelatoriosRecorrente
        Inherits ActiveRecord(Of LogotiposRelatoriosRecorrente)

        ''' <summary>
        ''' The first two arguments name the table and its primary key; the third, "Imagens", is the
        ''' same provider name that DALIMAGENS.DB's summary gives for the images database.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("C_LogotiposRelatoriosRecorrente", "PK_LogotiposRelatoriosRecorrente", "Imagens")

        ''' <summary>
        ''' Queries refer to columns through these names; LogotipoEscolaDireita has no entry here
        ''' and is read and written by its literal name below.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Escola As String = "FK_Escola"
            Public Shared LogotipoEscola As String = "LogotipoEscola"
            Public Shared LogotipoMinisterio As String = "LogotipoMinisterio"
            Public Shared LogotipoMinisterioTrabalho As String = "LogotipoMinisterioTrabalho"
            Public Shared LogotipoFundoSocialEuropeu As String = "LogotipoFundoSocialEuropeu"
        End Class

        ''' <summary>
        ''' Creates a new, empty record with no row loaded.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Hands the column and value to ActiveRecord, which loads the row whose column holds that
        ''' value.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        ''' <summary>
        ''' Each logo is kept as raw image bytes in its own column and passed through unchanged by
        ''' both accessors.
        ''' </summary>
        Public Property LogotipoEscola As Byte()
            Get
                Return GetColumnValue(Of Byte())("LogotipoEscola")
            End Get
            Set(value As Byte())
                SetColumnValue("LogotipoEscola", value)
            End Set
        End Property

        Public Property LogotipoMinisterio As Byte()
            Get
                Return GetColumnValue(Of Byte())("LogotipoMinisterio")
            End Get
            Set(value As Byte())
                SetColumnValue("LogotipoMinisterio", value)
            End Set
        End Property

        Public Property LogotipoMinisterioTrabalho As Byte()
            Get
                Return GetColumnValue(Of Byte())("LogotipoMinisterioTrabalho")
            End Get
            Set(value As Byte())
                SetColumnValue("LogotipoMinisterioTrabalho", value)
            End Set
        End Property

        Public Property LogotipoFundoSocialEuropeu As Byte()
            Get
                Return GetColumnValue(Of Byte())("LogotipoFundoSocialEuropeu")
            End Get
            Set(value As Byte())
                SetColumnValue("LogotipoFundoSocialEuropeu", value)
            End Set
        End Property

        ''' <summary>
        ''' The flag is read as a Boolean; use LogotipoEscolaDireitaHasValue to tell a stored False
        ''' from no stored value.
        ''' </summary>
        Public Property LogotipoEscolaDireita As Boolean
            Get
                Return GetColumnValue(Of Boolean)("LogotipoEscolaDireita")
            End Get
            Set(value As Boolean)
                SetColumnValue("LogotipoEscolaDireita", value)
            End Set
        End Property

        ''' <summary>
        ''' Reading reports whether the column holds a value. Setting False writes DBNull to clear
        ''' it, while setting True does nothing, so a value can only be stored by assigning
        ''' LogotipoEscolaDireita.
        ''' </summary>
        Public Property LogotipoEscolaDireitaHasValue As Boolean
            Get
                Return HasColumnValue("LogotipoEscolaDireita")
            End Get
            Set(value As Boolean)
                If Not value Then SetColumnValue("LogotipoEscolaDireita", DBNull.Value)
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Holds lists of these records; ActiveList supplies the loading and filtering, as the other
    ''' collections show with Where and Load.
    ''' </summary>
    Public Class LogotiposRelatoriosRecorrenteCollection
        Inherits ActiveList(Of LogotiposRelatoriosRecorrente, LogotiposRelatoriosRecorrenteCollection)
    End Class
End Namespace
