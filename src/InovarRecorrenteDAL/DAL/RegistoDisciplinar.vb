Namespace DAL
    ''' <summary>A student's disciplinary record (table M_RegistoDisciplinar).</summary>
    Public Class RegistoDisciplinar
        Inherits ActiveRecord(Of RegistoDisciplinar)

        ''' <summary>
        ''' Names table M_RegistoDisciplinar with primary key PK_RegistoDisciplinar.
        ''' </summary>
        Public Shared ReadOnly Schema As New TableSchema.Table("M_RegistoDisciplinar", "PK_RegistoDisciplinar", "Recorrente")

        ''' <summary>
        ''' Five names for queries. FK_Escola, FK_Turma, FK_Matricula, DataPena,
        ''' NumProcessoDisciplinar and Observacoes are not listed, so they are spelled only in their
        ''' accessors.
        ''' </summary>
        Public NotInheritable Class Columns
            Public Shared Pk_RegistoDisciplinar As String = "PK_RegistoDisciplinar"
            Public Shared Fk_Aluno As String = "FK_Aluno"
            Public Shared DataOcorrencia As String = "DataOcorrencia"
            Public Shared Fk_PenaDisciplinar As String = "FK_PenaDisciplinar"
            Public Shared Fk_MotivoDisciplinar As String = "FK_MotivoDisciplinar"
        End Class

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Passes the key value unchanged to the ActiveRecord base constructor.
        ''' </summary>
        Public Sub New(keyID As Object)
            MyBase.New(keyID)
        End Sub

        ''' <summary>
        ''' Carries a school of its own, alongside the FK_Escola kept by the MotivoDisciplinar and
        ''' PenaDisciplinar entries that this record points to.
        ''' </summary>
        Public Property Fk_Escola As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Escola")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Escola", value)
            End Set
        End Property

        Public Property Fk_Aluno As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Aluno")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Aluno", value)
            End Set
        End Property

        Public Property Fk_Turma As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Turma")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Turma", value)
            End Set
        End Property

        Public Property Fk_Matricula As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_Matricula")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_Matricula", value)
            End Set
        End Property

        ''' <summary>
        ''' Date value type. Unlike DataPena, it has no HasValue companion, so a missing occurrence
        ''' date cannot be expressed through this property.
        ''' </summary>
        Public Property DataOcorrencia As Date
            Get
                Return GetColumnValue(Of Date)("DataOcorrencia")
            End Get
            Set(value As Date)
                SetColumnValue("DataOcorrencia", value)
            End Set
        End Property

        ''' <summary>
        ''' Points at a C_MotivoDisciplinar row, read and written under FK_MotivoDisciplinar.
        ''' </summary>
        Public Property Fk_MotivoDisciplinar As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_MotivoDisciplinar")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_MotivoDisciplinar", value)
            End Set
        End Property

        ''' <summary>
        ''' A String, not a number, so any process numbering format is kept exactly as entered.
        ''' </summary>
        Public Property NumProcessoDisciplinar As String
            Get
                Return GetColumnValue(Of String)("NumProcessoDisciplinar")
            End Get
            Set(value As String)
                SetColumnValue("NumProcessoDisciplinar", value)
            End Set
        End Property

        ''' <summary>
        ''' Points at a C_PenaDisciplinar row. It is independent of DataPena, which is cleared or
        ''' tested through DataPenaHasValue.
        ''' </summary>
        Public Property Fk_PenaDisciplinar As Integer
            Get
                Return GetColumnValue(Of Integer)("FK_PenaDisciplinar")
            End Get
            Set(value As Integer)
                SetColumnValue("FK_PenaDisciplinar", value)
            End Set
        End Property

        ''' <summary>
        ''' Date cannot hold Nothing as a missing value. Absence of a penalty date is therefore
        ''' handled by DataPenaHasValue, not by this property.
        ''' </summary>
        Public Property DataPena As Date
            Get
                Return GetColumnValue(Of Date)("DataPena")
            End Get
            Set(value As Date)
                SetColumnValue("DataPena", value)
            End Set
        End Property

        ''' <summary>
        ''' The getter asks the base class whether DataPena holds a value. Setting False writes
        ''' DBNull.Value into DataPena. Setting True does nothing, so for example assigning DataPena
        ''' a date and then DataPenaHasValue = True keeps that date, while DataPenaHasValue = False
        ''' clears it.
        ''' </summary>
        Public Property DataPenaHasValue As Boolean
            Get
                Return HasColumnValue("DataPena")
            End Get
            Set(value As Boolean)
                ' DBNull.Value is written because DataPena's Date type cannot carry a null itself.
                If Not value Then SetColumnValue("DataPena", DBNull.Value)
            End Set
        End Property

        ''' <summary>
        ''' Free text, read and written under the name Observacoes.
        ''' </summary>
        Public Property Observacoes As String
            Get
                Return GetColumnValue(Of String)("Observacoes")
            End Get
            Set(value As String)
                SetColumnValue("Observacoes", value)
            End Set
        End Property
    End Class

    Public Class RegistoDisciplinarCollection
        Inherits ActiveList(Of RegistoDisciplinar, RegistoDisciplinarCollection)
    End Class
End Namespace
