Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Data

Namespace Services
''' <summary>
''' The situation recorded on a single module of a student's qualification record.
''' </summary>
Public Class SituacaoModuloService

    ''' <summary>
    ''' The situation (a SituacaoMatricula key) set on the student's module for the period, or 0
    ''' when none is set. The module comes from the student's qualification subject with this subject
    ''' and option group (a missing group is matched as 0), and is picked by its number (Fk_Modulo)
    ''' from the subject's module count, the class year idAno (Fk_Ano) and the period: 3 modules give
    ''' module = period; 6 give period in year 14 and period + 3 in years 15 and 16; 9 give period,
    ''' period + 3 and period + 6 in years 14, 15 and 16. Any other count or year picks no module.
    ''' When the student has the subject in several qualification records, the first one whose
    ''' module carries a situation is used.
    ''' </summary>
    Public Shared Function GetSitacao(idAluno As Integer, idDisciplina As Integer, idGrupoOpcaoDisciplinar As Integer, idAno As Integer, periodo As Integer) As Integer
        Dim dtModulos As DataTable = DB.Select(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo,
                                               HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao, HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina) _
            .From(HabilitacoesRecorrenteDisciplinasModulo.Schema) _
            .InnerJoin(HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn) _
            .InnerJoin(HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn) _
            .Where(HabilitacoesRecorrente.Columns.Fk_Aluno).IsEqualTo(idAluno) _
            .And(HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina).IsEqualTo(idDisciplina) _
            .OrderAsc(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).ExecuteDataSet.Tables(0)

        For Each idHabDisciplina In dtModulos.Distinct(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas)
            Dim modulos As List(Of DataRow) = dtModulos.Rows.Cast(Of DataRow).Where(Function(r) r.Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas, 0) = idHabDisciplina).ToList
            If modulos(0).Try(HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0) <> idGrupoOpcaoDisciplinar Then Continue For

            Dim nModulo As Integer = 0
            Select Case modulos.Count
                Case 3
                    nModulo = periodo
                Case 6
                    Select Case idAno
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                            nModulo = periodo
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_11, Nivel_IdadeEnum.Nivel_ID_Mais_12
                            nModulo = periodo + 3
                    End Select
                Case 9
                    Select Case idAno
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                            nModulo = periodo
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                            nModulo = periodo + 3
                        Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                            nModulo = periodo + 6
                    End Select
            End Select
            If nModulo = 0 Then Continue For

            Dim modulo As DataRow = modulos.Find(Function(r) r.Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, 0) = nModulo)
            If modulo Is Nothing Then Continue For
            Dim idSituacao As Integer = modulo.Try(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao, 0)
            If idSituacao <> 0 Then Return idSituacao
        Next
        Return 0
    End Function

End Class
End Namespace
