' Reads and writes a student's disciplinary records and the per-school catalogues of motivos and
' penas that those records refer to, using SubSonic queries and active-record objects. The read
' methods return DTOs in which the motivo and pena foreign keys are resolved to their Codigo text
' and the optional pena date is formatted as a string. GravaRegistoDisciplinar parses that string
' back. The delete methods do no reference check, so catalogue entries should be removed only
' after the matching VerificaPodeApagar call returns True.
Imports System.Web
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports System.Collections.Generic
Imports System.Data
Imports RecorrenteService.Services.UtilService

Namespace Services
Public Class RegistoDisciplinarService

    ''' <summary>
    ''' Returns all of the student's disciplinary records ordered by occurrence date, oldest first.
    ''' A student with no records gets an empty list, not Nothing.
    ''' </summary>
    Public Function DaListaRegistoDisciplinarAluno(ByVal IDAluno As Integer) As List(Of RecorrenteService.DALDTOs.DTORegistoDisciplinar)
        Dim ListaRegistoDisciplinarr As New List(Of RecorrenteService.DALDTOs.DTORegistoDisciplinar)
        Dim dtwRegistos As DataSet
        Dim linha As DataRow
        Dim DataPena As String
        Dim Motivo As MotivoDisciplinar
        Dim Pena As PenaDisciplinar
        Dim strMotivo As String
        Dim strPena As String

        dtwRegistos = DB.Select().From(RegistoDisciplinar.Schema).Where(RegistoDisciplinar.Columns.Fk_Aluno).IsEqualTo(IDAluno).OrderAsc(RegistoDisciplinar.Columns.DataOcorrencia).ExecuteDataSet()

        For Each linha In dtwRegistos.Tables(0).Rows

            ' Reset on each row so that text from the previous record never carries over when this
            ' row has no pena or a null DataPena.
            strMotivo = ""
            strPena = ""
            DataPena = ""
            Motivo = New MotivoDisciplinar(CInt(linha("FK_MotivoDisciplinar")))
            strMotivo = Motivo.Codigo
            Pena = New PenaDisciplinar(CInt(linha("FK_PenaDisciplinar")))
            ' The pena code is taken only when that pena record exists. A dangling or zero
            ' FK_PenaDisciplinar leaves DescricaoPena as an empty string.
            If Not Pena.IsNew Then
                strPena = Pena.Codigo
            End If
            ' A null DataPena stays an empty string, which GravaRegistoDisciplinar treats as "no
            ' pena date". Otherwise the day part is turned back into text with CStr, so its format
            ' follows the current culture.
            If linha("DataPena") IsNot DBNull.Value Then
                DataPena = CStr(CDateMinha(CStr(linha("DataPena"))).Date)
            End If

            ' The remaining columns go straight through CInt and CStr, which expects them to be
            ' non-null in the row.
            ListaRegistoDisciplinarr.Add(New DALDTOs.DTORegistoDisciplinar(CInt(linha("PK_RegistoDisciplinar")), CInt(linha("FK_Escola")), CInt(linha("FK_Aluno")), CInt(linha("FK_Turma")), CInt(linha("FK_Matricula")), (CDateMinha(CStr(linha("DataOcorrencia"))).Date), CInt(linha("FK_MotivoDisciplinar")), strMotivo, CStr(linha("NumProcessoDisciplinar")), CInt(linha("FK_PenaDisciplinar")), strPena, DataPena, CStr(linha("Observacoes"))))

        Next

        Return ListaRegistoDisciplinarr
    End Function

    ''' <summary>
    ''' Returns the record with the given key. When no row matches, it returns a blank DTO built
    ''' from the supplied IDs, with today's date, zero motivo and pena keys and empty texts. For
    ''' example, IDRegistoDisciplinar 0 gives a DTO that a caller can fill in as a new record.
    ''' </summary>
    Public Function DaLinhaRegistoDisciplinarAluno( _
            ByVal IDRegistoDisciplinar As Integer, ByVal IDAluno As Integer, ByVal IDTurma As Integer, ByVal IDMatricula As Integer, ByVal IDEscola As Integer) As RecorrenteService.DALDTOs.DTORegistoDisciplinar

        Dim RegistoDisciplinarDTOActual As New RecorrenteService.DALDTOs.DTORegistoDisciplinar(IDRegistoDisciplinar, IDEscola, IDAluno, IDTurma, IDMatricula, Date.Now.Date, 0, "", "", 0, "", "", "")
        Dim dtwRegistos As DataSet
        Dim linha As DataRow
        Dim DataPena As String
        Dim DataOcorrencia As Date
        Dim Motivo As MotivoDisciplinar
        Dim Pena As PenaDisciplinar
        Dim strMotivo As String
        Dim strPena As String

        dtwRegistos = DB.Select().From(RegistoDisciplinar.Schema).Where(RegistoDisciplinar.Columns.Pk_RegistoDisciplinar).IsEqualTo(IDRegistoDisciplinar).ExecuteDataSet()

        ' The filter is on the primary key, so at most one row is expected. A matching row
        ' overwrites every field, so the ID arguments survive only when nothing is found.
        For Each linha In dtwRegistos.Tables(0).Rows

            strMotivo = ""
            strPena = ""
            DataPena = ""
            Motivo = New MotivoDisciplinar(CInt(linha("FK_MotivoDisciplinar")))
            strMotivo = Motivo.Codigo
            Pena = New PenaDisciplinar(CInt(linha("FK_PenaDisciplinar")))
            If Not Pena.IsNew Then
                strPena = Pena.Codigo
            End If
            If linha("DataPena") IsNot DBNull.Value Then
                DataPena = CStr(CDateMinha(CStr(linha("DataPena"))).Date)
            End If

            RegistoDisciplinarDTOActual.PK_RegistoDisciplinar = CInt(linha("PK_RegistoDisciplinar"))
            RegistoDisciplinarDTOActual.FK_Escola = CInt(linha("FK_Escola"))
            RegistoDisciplinarDTOActual.FK_Aluno = CInt(linha("FK_Aluno"))
            RegistoDisciplinarDTOActual.FK_Turma = CInt(linha("FK_Turma"))
            RegistoDisciplinarDTOActual.FK_Matricula = CInt(linha("FK_Matricula"))
            DataOcorrencia = CDateMinha(CStr(linha("DataOcorrencia")))
            RegistoDisciplinarDTOActual.DataOcorrencia = DataOcorrencia.Date
            RegistoDisciplinarDTOActual.FK_MotivoDisciplinar = CInt(linha("FK_Motivodisciplinar"))
            RegistoDisciplinarDTOActual.DescricaoMotivo = strMotivo
            RegistoDisciplinarDTOActual.NumProcessoDisciplinar = CStr(linha("NumProcessoDisciplinar"))
            RegistoDisciplinarDTOActual.FK_PenaDisciplinar = CInt(linha("FK_PenaDisciplinar"))
            RegistoDisciplinarDTOActual.DescricaoPena = strPena
            RegistoDisciplinarDTOActual.DataPena = DataPena
            RegistoDisciplinarDTOActual.Observacoes = CStr(linha("Observacoes"))
        Next

        Return RegistoDisciplinarDTOActual
    End Function

    ''' <summary>
    ''' Loads the RegistoDisciplinar by IDRegistoDisciplinar and overwrites every field from the
    ''' arguments. SubSonic's Save then updates the existing row or, if the key matched nothing
    ''' (such as 0), inserts a new one.
    ''' </summary>
    Public Sub GravaRegistoDisciplinar(ByVal IDRegistoDisciplinar As Integer, ByVal IDEscola As Integer, ByVal IDAluno As Integer, ByVal IDTurma As Integer, _
                                       ByVal IDMatricula As Integer, ByVal DataOcorrencia As Date, ByVal IDMotivo As Integer, ByVal ProcessoDisciplinar As String, _
                                       ByVal IDPena As Integer, ByVal DataPena As String, ByVal Observacoes As String)
        Dim objRegDisciplinar As RegistoDisciplinar = New RegistoDisciplinar(IDRegistoDisciplinar)
        objRegDisciplinar.Fk_Escola = IDEscola
        objRegDisciplinar.Fk_Aluno = IDAluno
        objRegDisciplinar.Fk_Turma = IDTurma
        objRegDisciplinar.Fk_Matricula = IDMatricula
        objRegDisciplinar.DataOcorrencia = DataOcorrencia.Date
        objRegDisciplinar.Fk_MotivoDisciplinar = IDMotivo
        objRegDisciplinar.NumProcessoDisciplinar = ProcessoDisciplinar
        objRegDisciplinar.Fk_PenaDisciplinar = IDPena
        ' A blank or whitespace-only DataPena such as "  " marks the stored date as having no
        ' value. Any other text must parse through CDateMinha, and only its day part is kept.
        If Trim(DataPena) = "" Then
            objRegDisciplinar.DataPenaHasValue = False
        Else
            objRegDisciplinar.DataPena = CDateMinha(DataPena).Date
        End If
        objRegDisciplinar.Observacoes = Observacoes

        objRegDisciplinar.Save()

    End Sub

    Public Function DaListaPenasDisciplinares(ByVal IDEscola As Integer) As List(Of RecorrenteService.DALDTOs.DTOPenaDisciplinar)
        Dim ListaPenasDisciplinares As New List(Of RecorrenteService.DALDTOs.DTOPenaDisciplinar)
        Dim dtwRegistos As DataSet
        Dim linha As DataRow


        dtwRegistos = DB.Select().From(PenaDisciplinar.Schema).Where(PenaDisciplinar.Columns.Fk_Escola).IsEqualTo(IDEscola).OrderAsc(PenaDisciplinar.Columns.Codigo).ExecuteDataSet()

        For Each linha In dtwRegistos.Tables(0).Rows

            ListaPenasDisciplinares.Add(New DALDTOs.DTOPenaDisciplinar(CInt(linha("PK_PenaDisciplinar")), CStr(linha("Codigo")), CStr(linha("Descricao"))))

        Next

        Return ListaPenasDisciplinares


    End Function
    Public Function DaListaMotivosDisciplinares(ByVal IDEscola As Integer) As List(Of RecorrenteService.DALDTOs.DTOMotivoDisciplinar)
        Dim ListaMotivosDisciplinares As New List(Of RecorrenteService.DALDTOs.DTOMotivoDisciplinar)
        Dim dtwRegistos As DataSet
        Dim linha As DataRow


        dtwRegistos = DB.Select().From(MotivoDisciplinar.Schema).Where(MotivoDisciplinar.Columns.Fk_Escola).IsEqualTo(IDEscola).OrderAsc(MotivoDisciplinar.Columns.Codigo).ExecuteDataSet()

        For Each linha In dtwRegistos.Tables(0).Rows

            ListaMotivosDisciplinares.Add(New DALDTOs.DTOMotivoDisciplinar(CInt(linha("PK_MotivoDisciplinar")), CStr(linha("Codigo")), CStr(linha("Descricao"))))

        Next

        Return ListaMotivosDisciplinares


    End Function

    Public Sub ApagaRegistoDisciplinar(ByVal IDRegisto As Integer)

        RegistoDisciplinar.Delete(IDRegisto)

    End Sub

    ''' <summary>
    ''' Returns True when no disciplinary record references the pena, so it can be deleted without
    ''' leaving records that point at it. Only the key column is selected because all that matters
    ''' is whether a row exists.
    ''' </summary>
    Public Function VerificaPodeApagarPenaDisciplinar(ByVal IDPena As Integer) As Boolean
        Dim dtwRegistos As DataSet

        dtwRegistos = DB.Select(RegistoDisciplinar.Columns.Pk_RegistoDisciplinar).From(RegistoDisciplinar.Schema).Where(RegistoDisciplinar.Columns.Fk_PenaDisciplinar).IsEqualTo(IDPena).ExecuteDataSet()
        If dtwRegistos.Tables(0).Rows.Count = 0 Then

            Return True
        Else

            ' A returned row whose key cell is null is treated the same as no row at all.
            If dtwRegistos.Tables(0).Rows(0)(0) Is DBNull.Value Then

                Return True
            Else

                Return False

            End If

        End If

    End Function
    ''' <summary>
    ''' Applies the same rule as VerificaPodeApagarPenaDisciplinar, but to FK_MotivoDisciplinar.
    ''' </summary>
    Public Function VerificaPodeApagarMotivoDisciplinar(ByVal IDMotivo As Integer) As Boolean
        Dim dtwRegistos As DataSet


        dtwRegistos = DB.Select(RegistoDisciplinar.Columns.Pk_RegistoDisciplinar).From(RegistoDisciplinar.Schema).Where(RegistoDisciplinar.Columns.Fk_MotivoDisciplinar).IsEqualTo(IDMotivo).ExecuteDataSet()
        If dtwRegistos.Tables(0).Rows.Count = 0 Then

            Return True
        Else

            If dtwRegistos.Tables(0).Rows(0)(0) Is DBNull.Value Then

                Return True
            Else

                Return False

            End If

        End If
    End Function

    ''' <summary>
    ''' Deletes without any check, so call VerificaPodeApagarMotivoDisciplinar first to avoid
    ''' removing a motivo that records still use.
    ''' </summary>
    Public Sub ApagaMotivoDisciplinar(ByVal IDMotivo As Integer)

        MotivoDisciplinar.Delete(IDMotivo)

    End Sub
    Public Sub ApagaPenaDisciplinar(ByVal IDPena As Integer)

        PenaDisciplinar.Delete(IDPena)

    End Sub
    ''' <summary>
    ''' Saves each DTO in list order, updating or inserting depending on whether
    ''' PK_MotivoDisciplinar finds an existing row. The DTO's Designacao goes into the Descricao
    ''' column, and every entry is assigned to IDEscola whatever school it had before.
    ''' </summary>
    Public Sub GravaMotivoDisciplinar(ByVal Lista As List(Of RecorrenteService.DALDTOs.DTOMotivoDisciplinar), ByVal IDEscola As Integer)

        Dim objMotivo As MotivoDisciplinar
        For Each MotivoDisc As RecorrenteService.DALDTOs.DTOMotivoDisciplinar In Lista
            objMotivo = New MotivoDisciplinar(MotivoDisc.PK_MotivoDisciplinar)
            objMotivo.Fk_Escola = IDEscola
            objMotivo.Codigo = MotivoDisc.Codigo
            objMotivo.Descricao = MotivoDisc.Designacao

            objMotivo.Save()

        Next
    End Sub
    ''' <summary>
    ''' Follows the same update-or-insert pattern as GravaMotivoDisciplinar, but for penas.
    ''' </summary>
    Public Sub GravaPenaDisciplinar(ByVal Lista As List(Of RecorrenteService.DALDTOs.DTOPenaDisciplinar), ByVal IDEscola As Integer)

        Dim objPena As PenaDisciplinar
        For Each PenaDisc As RecorrenteService.DALDTOs.DTOPenaDisciplinar In Lista
            objPena = New PenaDisciplinar(PenaDisc.PK_PenaDisciplinar)
            objPena.Fk_Escola = IDEscola
            objPena.Codigo = PenaDisc.Codigo
            objPena.Descricao = PenaDisc.Designacao

            objPena.Save()

        Next
    End Sub

End Class
End Namespace
