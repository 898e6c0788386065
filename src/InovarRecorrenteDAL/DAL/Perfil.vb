Namespace DAL
    ''' <summary>A user profile of the program (table RM_Perfil).</summary>
    Public Class Perfil
        Inherits ActiveRecord(Of Perfil)

        ''' <summary>
        ''' Names table RM_Perfil, keyed by PK_Perfil. It is the only table in this folder with the
        ''' RM_ prefix.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("RM_Perfil", "PK_Perfil", "Recorrente")

        Public NotInheritable Class Columns
            ''' <summary>
            ''' Designacao appears only here. There is no property for it, so it is read through the
            ''' base class by name.
            ''' </summary>
            Public Shared Designacao As String = "Designacao"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Unlike the key-value constructors elsewhere, this one forwards a column name and a value
        ''' to the base class. Columns.Designacao is one name that can be passed.
        ''' </summary>
        Public Sub New(columnName As String, columnValue As Object)
            MyBase.New(columnName, columnValue)
        End Sub

        ''' <summary>
        ''' Integer key, read and written under PK_Perfil, which is the key column given to Schema.
        ''' </summary>
        Public Property Pk_Perfil As Integer
            Get
                Return GetColumnValue(Of Integer)("PK_Perfil")
            End Get
            Set(value As Integer)
                SetColumnValue("PK_Perfil", value)
            End Set
        End Property
    End Class

    Public Class PerfilCollection
        Inherits ActiveList(Of Perfil, PerfilCollection)
    End Class
End Namespace
