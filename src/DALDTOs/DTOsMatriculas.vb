Namespace DALDTOs
''' <summary>
''' An enrolment with its subject lines, as handed to the enrolment menu.
''' </summary>
Public Class DTOMatriculaNew
    Public Property PK_Matricula As Integer
    Public Property FK_Aluno As Integer
    Public Property FK_Turma As Integer
    ''' <summary>
    ''' A new DTOMatriculaNew starts with an empty list, but this property can still be set to
    ''' Nothing later, so code that reads it should not assume it is non-null.
    ''' </summary>
    Public Property ListaDisciplinasMatricula As List(Of DTODisciplinasMatriculaNew)

    ''' <summary>
    ''' Creating the list here lets callers call Add on ListaDisciplinasMatricula straight after
    ''' New(), without building a list first.
    ''' </summary>
    Public Sub New()
        ListaDisciplinasMatricula = New List(Of DTODisciplinasMatriculaNew)
    End Sub
End Class

''' <summary>
''' One subject line of an enrolment (LinhaMatricula).
''' </summary>
Public Class DTODisciplinasMatriculaNew
    Public Property PK_Disciplina As Integer
    Public Property FK_GrupoOpcaoDisciplinar As Integer
    Public Property FK_LinhaMatricula As Integer
    Public Property FK_OfertaTurno As Integer
    Public Property FK_Situacao As Integer
    ''' <summary>1900-01-01 when there is none.</summary>
    Public Property DataSituacao As Date
    ''' <summary>
    ''' This is an Integer here but a Double in DTOMenuMatriculaNew. Moving a value from there to
    ''' here needs a conversion, and CInt rounds halves to even: CInt(14.5) gives 14 and CInt(15.5)
    ''' gives 16.
    ''' </summary>
    Public Property ClassificacaoFinal As Integer
    Public Property Texto As String
    Public Property Numero As Integer
    Public Property FK_Componente As Integer

    ''' <summary>
    ''' Each argument goes into the property with the same name minus the underscore. Nothing is
    ''' checked, so a date with no value must be passed by the caller as 1900-01-01.
    ''' </summary>
    Public Sub New(ByVal PKDisciplina As Integer, ByVal FKGrupoOpcaoDisciplinar As Integer, ByVal FKLinhaMatricula As Integer, ByVal FKOfertaTurno As Integer, ByVal FKSituacao As Integer, ByVal DataSituacao As Date, ByVal ClassificacaoFinal As Integer, ByVal Texto As String, ByVal Numero As Integer, ByVal FKComponente As Integer)
        Me.PK_Disciplina = PKDisciplina
        Me.FK_GrupoOpcaoDisciplinar = FKGrupoOpcaoDisciplinar
        Me.FK_LinhaMatricula = FKLinhaMatricula
        Me.FK_OfertaTurno = FKOfertaTurno
        Me.FK_Situacao = FKSituacao
        Me.DataSituacao = DataSituacao
        Me.ClassificacaoFinal = ClassificacaoFinal
        Me.Texto = Texto
        Me.Numero = Numero
        Me.FK_Componente = FKComponente
    End Sub
End Class

''' <summary>
''' One subject of the enrolment menu: the qualification subject with nine module slots
''' (three per year).
''' </summary>
Public Class DTOMenuMatriculaNew
    ''' <summary>
    ''' FK_LinhaMatricula and PK_Matricula tie this menu row back to
    ''' DTODisciplinasMatriculaNew.FK_LinhaMatricula and DTOMatriculaNew.PK_Matricula.
    ''' </summary>
    Public Property FK_LinhaMatricula As Integer
    Public Property PK_Matricula As Integer
    Public Property FK_Disciplina As Integer
    Public Property FK_GrupoOpcaoDisciplinar As Integer
    Public Property FK_Componente As Integer
    Public Property NomeDisciplina As String
    Public Property NumOfertaTurno As Integer
    Public Property TemNota As Boolean
    Public Property ClassificacaoFinal As Double
    ''' <summary>
    ''' In the slot names, the first number is the year and the second is the position within that
    ''' year. For example, Modulo11_2 is the second slot of year 11.
    ''' </summary>
    Public Property Modulo10_1 As DTOMenuMatriculaModuloNew
    Public Property Modulo10_2 As DTOMenuMatriculaModuloNew
    Public Property Modulo10_3 As DTOMenuMatriculaModuloNew
    Public Property Modulo11_1 As DTOMenuMatriculaModuloNew
    Public Property Modulo11_2 As DTOMenuMatriculaModuloNew
    Public Property Modulo11_3 As DTOMenuMatriculaModuloNew
    Public Property Modulo12_1 As DTOMenuMatriculaModuloNew
    Public Property Modulo12_2 As DTOMenuMatriculaModuloNew
    Public Property Modulo12_3 As DTOMenuMatriculaModuloNew

    ''' <summary>
    ''' The nine slot objects are stored by reference, not copied. If one DTOMenuMatriculaModuloNew
    ''' is passed to two slots, editing one slot also changes the other; pass Clone() results when
    ''' the slots must be edited separately.
    ''' </summary>
    Public Sub New(ByVal FKLinhaMatricula As Integer, ByVal PKMatricula As Integer, ByVal FKDisciplina As Integer, ByVal FKGrupoOpcaoDisciplinar As Integer, ByVal FKComponente As Integer, ByVal NomeDisciplina As String, ByVal NumOfertaTurno As Integer, ByVal TemNota As Boolean, ByVal ClassificacaoFinal As Double,
                   ByVal Modulo10_1 As DTOMenuMatriculaModuloNew, ByVal Modulo10_2 As DTOMenuMatriculaModuloNew, ByVal Modulo10_3 As DTOMenuMatriculaModuloNew,
                   ByVal Modulo11_1 As DTOMenuMatriculaModuloNew, ByVal Modulo11_2 As DTOMenuMatriculaModuloNew, ByVal Modulo11_3 As DTOMenuMatriculaModuloNew,
                   ByVal Modulo12_1 As DTOMenuMatriculaModuloNew, ByVal Modulo12_2 As DTOMenuMatriculaModuloNew, ByVal Modulo12_3 As DTOMenuMatriculaModuloNew)
        Me.FK_LinhaMatricula = FKLinhaMatricula
        Me.PK_Matricula = PKMatricula
        Me.FK_Disciplina = FKDisciplina
        Me.FK_GrupoOpcaoDisciplinar = FKGrupoOpcaoDisciplinar
        Me.FK_Componente = FKComponente
        Me.NomeDisciplina = NomeDisciplina
        Me.NumOfertaTurno = NumOfertaTurno
        Me.TemNota = TemNota
        Me.ClassificacaoFinal = ClassificacaoFinal
        Me.Modulo10_1 = Modulo10_1
        Me.Modulo10_2 = Modulo10_2
        Me.Modulo10_3 = Modulo10_3
        Me.Modulo11_1 = Modulo11_1
        Me.Modulo11_2 = Modulo11_2
        Me.Modulo11_3 = Modulo11_3
        Me.Modulo12_1 = Modulo12_1
        Me.Modulo12_2 = Modulo12_2
        Me.Modulo12_3 = Modulo12_3
    End Sub
End Class

''' <summary>
''' One module slot of the enrolment menu.
''' </summary>
Public Class DTOMenuMatriculaModuloNew
    Public Property Pk_HabModulo As Integer
    Public Property Fk_Modulo As Integer
    Public Property Nota As Double
    ''' <summary>1900-01-01 when there is none.</summary>
    Public Property DataNota As Date
    Public Property Fk_Situacao As Integer
    ''' <summary>Text shown for the slot: the grade, or the situation's abbreviation.</summary>
    Public Property Texto As String

    ''' <summary>
    ''' The values are stored exactly as given. Texto is not built from Nota or Fk_Situacao here, so
    ''' the caller must keep it consistent with them.
    ''' </summary>
    Public Sub New(ByVal PkHabModulo As Integer, ByVal FkModulo As Integer, ByVal Nota As Double, ByVal DataNota As Date, ByVal FkSituacao As Integer, ByVal Texto As String)
        Me.Pk_HabModulo = PkHabModulo
        Me.Fk_Modulo = FkModulo
        Me.Nota = Nota
        Me.DataNota = DataNota
        Me.Fk_Situacao = FkSituacao
        Me.Texto = Texto
    End Sub

    ''' <summary>
    ''' An independent copy: every member is a value or an immutable string, so changing the copy
    ''' leaves this object as it is.
    ''' </summary>
    Public Function Clone() As DTOMenuMatriculaModuloNew
        ' MemberwiseClone returns Object, which is why DirectCast is needed. The copy is shallow,
        ' so any member of a reference type added later would be shared between the copy and the
        ' original.
        Return DirectCast(MemberwiseClone(), DTOMenuMatriculaModuloNew)
    End Function
End Class
End Namespace
