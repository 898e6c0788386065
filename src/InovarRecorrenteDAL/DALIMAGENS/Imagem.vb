Namespace DALIMAGENS
    ''' <summary>A student's photo (table I_Imagem).</summary>
    Public Class Imagem
        Inherits ActiveRecord(Of Imagem)

        Public Shared ReadOnly Schema As New TableSchema.Table("I_Imagem", "PK_Imagem", "Imagens")

        ''' <summary>
        ''' ImagemX maps to the column Imagem. The constant's name differs from its value, so query
        ''' code must use Columns.ImagemX to get the string Imagem.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Fk_Aluno As String = "FK_Aluno"
            Public Shared ImagemX As String = "Imagem"
        End Class

        Public Sub New()
        End Sub

        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' A caller can pass a column and value, for example Columns.Fk_Aluno with a student key,
        ''' straight to the base. This class adds no checking of its own.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        Public Property Pk_Imagem As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Imagem")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Imagem", value)
            End Set
        End Property

        ''' <summary>
        ''' This is the student's key as a plain Integer. Nothing in this class limits a student to
        ''' a single photo row.
        ''' </summary>
        Public Property Fk_Aluno As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Aluno")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Aluno", value)
            End Set
        End Property

        ''' <summary>
        ''' The property is named ImagemX but uses the column string Imagem. Only the string has to
        ''' match the table, so the property name can change without touching it.
        ''' </summary>
        Public Property ImagemX As Byte()
            Get
                Return GetColumnValue(Of Byte())("Imagem")
            End Get
            Set(value As Byte())
                SetColumnValue("Imagem", value)
            End Set
        End Property
    End Class

    Public Class ImagemCollection
        Inherits ActiveList(Of Imagem, ImagemCollection)
    End Class
End Namespace
