' Builds the grade sheet for one turma and period, with one row per enrolment; each row holds
' justified absences, unjustified absences and a grade for each discipline, followed by an
' annotation text and the process number. DaCenas first loads the turma's enrolment lines with
' their modules (Matriculas), absence counts per enrolment line and absence type (Faltas), each
' student's habilitation modules (Habilitacoes) and the student identity records. It then filters
' those tables in memory, per enrolment and per discipline. The grade comes from the enrolment
' line or from the habilitation module, and an alinea sigla or a situation code can replace it.
' The annotation comes from three helpers that each load one matricula's lines.
Imports Recorrente
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports SubSonic
Imports InovarMais.Core.SQL
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports RecorrenteService.DALDTOs

Namespace Services
Public Class PautaR18Service

    ''' <summary>
    ''' Returns the sheet as a DataTable sorted by order number or by name. lDisc sets the order of
    ''' the discipline slots, and podeLancarNegativas lets students without habilitations appear and
    ''' enrolment-line grades be used. faltasacumuladas drops the inicio/termo filter on absences,
    ''' semNotasEquivalencia blanks equivalence grades, and soPresenciais turns situation 7 into NP.
    ''' </summary>
    Function DaCenas(lDisc As List(Of DTODisciplinasDaTurma), idTurma As Integer, periodo As Integer, anoLectivo As Integer,
    inicio As Date,
    termo As Date,
    nOrdem As Boolean, faltasacumuladas As Boolean,
    semNotasEquivalencia As Boolean,
    podeLancarNegativas As Boolean,
    Optional soPresenciais As Boolean = False) As DataTable
        ' Ten FJ/FI/CF slot triples are fixed. Rows are filled by position, so each discipline in
        ' lDisc must add exactly three values, in the order justified, unjustified, grade.
        Dim dtEmpty As New DataTable
        dtEmpty.Columns.Add("Num_Matricula", GetType(Integer))
        dtEmpty.Columns.Add("Nome", GetType(String))

        For i1 = 1 To 10
            dtEmpty.Columns.Add("FJ" & i1.ToString, GetType(String))
            dtEmpty.Columns.Add("FI" & i1.ToString, GetType(String))
            dtEmpty.Columns.Add("CF" & i1.ToString, GetType(String))
        Next

        dtEmpty.Columns.Add("Averbamentos", GetType(String))
        dtEmpty.Columns.Add("Num_Processo", GetType(String))
        dtEmpty.AcceptChanges()

        Dim uService As New UtilService

        Dim dtmatriculas = Matriculas(idTurma)
        ' Matriculas returns one row per enrolment line and module, so ids repeat and are
        ' de-duplicated here before being used for the absence, habilitation and identity queries.
        Dim lIdMatriculas = dtmatriculas.Distinct(Matricula.Columns.Pk_Matricula).ToList()
        Dim lIdAlunos = dtmatriculas.Distinct(Matricula.Columns.Fk_Aluno).ToList()

        Dim dtFaltas = Faltas(faltasacumuladas, lIdMatriculas, inicio, termo)
        Dim dtHabilitacoes = Habilitacoes(lIdAlunos, semNotasEquivalencia)
        Dim lIdentAlunos = Identificacao(lIdAlunos)

        Dim dtTurma As New GalmelioRecorrenteDAL.DAL.Turma(idTurma)
        Dim lAlineas = (New AlineasService).ListAlineas()
        Dim lAlineasUsadas As New List(Of GalmelioRecorrenteDAL.DAL.Alinea)

        For Each idMatricula In lIdMatriculas
            Dim aluno As New With {.id = 0}
            Dim lLineLn As New List(Of String)
            ' Every row of this enrolment, one per line and module, is filtered again below by
            ' discipline and by module.
            Dim matriculasRows() = dtmatriculas.Select(String.Concat(GalmelioRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula, " = ", idMatricula))

            If matriculasRows.Length <> 0 Then
                aluno.id = DataRows.Try(matriculasRows.First, GalmelioRecorrenteDAL.DAL.Matricula.Columns.Fk_Aluno, 0)
                Dim ordem = DataRows.Try(matriculasRows.First, Matricula.Columns.NumeroOrdemTurma, 0)

                Dim habilitacoesRows = dtHabilitacoes.Select(String.Concat(GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrente.Columns.Fk_Aluno, " = ", aluno.id))

                ' Unless negatives may be entered, a student with no habilitation rows gets no row
                ' on the sheet at all.
                If habilitacoesRows.Length = 0 And (Not podeLancarNegativas) Then Continue For '--- Alunos sem habilitações não tem negativas

                Dim objIdAlunos = lIdentAlunos.Find(Function(x) x.Pk_IdentAluno = aluno.id)

                ' The order number within the turma goes into the Num_Matricula column, which is
                ' also the sort key when nOrdem is set.
                lLineLn.Add(ordem)
                lLineLn.Add(objIdAlunos.Nome)
                ' Both values carry across all disciplines of the student. Any discipline whose
                ' line is in situation 3 marks the student as transferred, and the date of the
                ' last line found in situation 2, 3 or 4 is the one kept.
                Dim temtransferido As Boolean = False
                Dim dataSituacaoLm As New Date(1900, 1, 1)
                For Each dtr As DTODisciplinasDaTurma In lDisc
                    Dim dmod As Integer = 0

                    Dim myAno = dtTurma.Fk_Ano

                    ' Discipline rows are matched on discipline and option group, both for the
                    ' enrolment lines and for the habilitation modules.
                    Dim LmRows = matriculasRows.Where(Function(x) DataRows.Try(x, MatrizCurricular.Columns.Fk_Disciplina, 0) = dtr.FK_Disciplina _
                                                      And DataRows.Try(x, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0) = dtr.FK_GrupoOpcaoDisciplinar)
                    Dim lHabs = habilitacoesRows.Where(Function(x) DataRows.Try(x, HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, 0) = dtr.FK_Disciplina _
                                                      And DataRows.Try(x, HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, 0) = dtr.FK_GrupoOpcaoDisciplinar)

                    'Se não tem notas a mostrar nesta disciplina
                    Dim NaoTemNotasAMostrar As Boolean = (lHabs.Count = 0 And LmRows.Count = 0)
                    ' With neither enrolment rows nor habilitation rows for this discipline, the
                    ' slot gets "--" in all three columns.
                    If NaoTemNotasAMostrar Then
                        lLineLn.AddRange({"--", "--", "--"})
                        Continue For
                    End If

                    ' The habilitation count picks the module to show. For 3 rows the module is
                    ' the period. For 6 or 9 rows it is shifted by the year level, so 9 rows at
                    ' level Mais_12 in period 2 gives module 8. Any other count, including 0 with
                    ' only enrolment rows, leaves dmod at 0.
                    Select Case lHabs.Count 'Placeholder para o caso de ter notas em Fev-Junho e o aluno mudar de turma
                        Case 3
                            dmod = periodo
                        Case 6
                            Select Case myAno
                                Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                                    dmod = periodo
                                Case Nivel_IdadeEnum.Nivel_ID_Mais_11, Nivel_IdadeEnum.Nivel_ID_Mais_12
                                    dmod = periodo + 3
                            End Select
                        Case 9
                            Select Case myAno
                                Case Nivel_IdadeEnum.Nivel_ID_Mais_10
                                    dmod = periodo
                                Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                                    dmod = periodo + 3
                                Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                                    dmod = periodo + 6

                            End Select
                    End Select

                    '--Se o dmod é zero , quer dizer que nem é aluno de Fev-Jun , não mostramos nada relativo a notas desta disciplina
                    If dmod = 0 Then
                        lLineLn.AddRange({"--", "--", "--"})
                        Continue For
                    End If

                    'Nota actual
                    Dim lmodRows = LmRows.Where(Function(x) DataRows.Try(x, LinhaMatriculaModulo.Columns.Fk_Modulo, 0) = dmod)

                    ' Both the enrolment line grade and the habilitation grade are taken only for
                    ' module dmod.
                    Dim habsRows = lHabs.Where(Function(x) DataRows.Try(x, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, 0) = dmod)

                    '--Se não tem notas actuais
                    If semNotasEquivalencia And habsRows.Count > 0 Then
                        ' When equivalence grades are excluded and the first matching habilitation
                        ' module is flagged as an equivalence, the whole slot is blanked.
                        Dim notaEquivalencia = habsRows.First.Try(Of Boolean)(HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia, False)
                        If notaEquivalencia Then
                            lLineLn.AddRange({"--", "--", "--"})
                            Continue For
                        End If
                    End If


                    Dim dataNotaHab As New Date(1900, 1, 1)
                    Dim notaHab As String = ""
                    ' The enrolment line's grade is used first, but only when negatives may be
                    ' entered.
                    If podeLancarNegativas AndAlso lmodRows.Count > 0 Then
                        notaHab = DataRows.Try(lmodRows.First, LinhaMatriculaModulo.Columns.Nota, 0)
                    End If
                    ' An empty or "0" grade falls back to the habilitation grade, and only in that
                    ' case is the habilitation date read.
                    If habsRows.Count > 0 And notaHab.IsIn({"", "0"}) Then
                        notaHab = DataRows.Try(habsRows.First, HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, 0)
                        dataNotaHab = habsRows.First.Try(Of Date)(HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, New Date(1900, 1, 1))
                    End If
                    ' A habilitation grade dated before the sheet's start date is treated as
                    ' outside this sheet and blanked. The 1900-01-01 default means no date.
                    If dataNotaHab <> New Date(1900, 1, 1) AndAlso dataNotaHab < inicio Then
                        lLineLn.AddRange({"--", "--", "--"})
                        Continue For
                    End If
                    Dim IDAlinea As Integer = 0

                    If habsRows.Count > 0 Then
                        IDAlinea = DataRows.Try(habsRows.First, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, 0)
                        ' A zero grade that has an alinea shows the alinea's sigla instead, and
                        ' the alinea is collected for the Legenda text.
                        If notaHab = "0" And IDAlinea <> 0 Then
                            Dim alaux = lAlineas.Find(Function(x) x.Pk_Alineas = IDAlinea)
                            notaHab = alaux.Sigla
                            lAlineasUsadas.Add(alaux)
                        End If
                    End If

                    Dim idLinhamatricula As Integer = 0

                    If lmodRows.Count > 0 Then
                        idLinhamatricula = DataRows.Try(lmodRows.First, LinhaMatricula.Columns.Pk_LinhaMatricula, 0)
                        Dim sitR As Integer = DataRows.Try(lmodRows.First, LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)

                        ' Situations 2, 3 and 4 record the line's situation date for the
                        ' annotation, and they replace any grade with AM, TR or EF respectively.
                        If sitR.IsIn({2, 3, 4}) Then
                            dataSituacaoLm = lmodRows.First.Try(Of Date)(LinhaMatricula.Columns.DataSituacao, New Date(1900, 1, 1))
                        End If

                        Select Case sitR
                            Case 2
                                notaHab = "AM"
                            Case 3
                                notaHab = "TR"
                                temtransferido = True
                            Case 4
                                notaHab = "EF"
                        End Select

                    End If

                    'Classificador Geral da disciplina - se a disciplina tiver notas  (modulos de faltas aosTipos de Falta)
                    Dim R1 = dtFaltas.Select(LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & idLinhamatricula & _
                                             " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " = " & OpcoesTipoFaltaEnum.Faltas_Injustificadas)

                    Dim R4 = dtFaltas.Select(LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & idLinhamatricula & _
                                             " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " = " & OpcoesTipoFaltaEnum.Faltas_Justificadas)

                    ' Both counts stay 0 when no module row was found, because idLinhamatricula is
                    ' then 0.
                    Dim F1 As Integer = 0
                    Dim F4 As Integer = 0

                    ' Column 2 of the Faltas result is the COUNT, grouped per enrolment line and
                    ' absence type.
                    If R1.Length > 0 Then F1 = R1(0)(2)
                    If R4.Length > 0 Then F4 = R4(0)(2)

                    lLineLn.Add(uService.IfZeroReturnVal(F4, "--"))
                    lLineLn.Add(uService.IfZeroReturnVal(F1, "--"))

                    ' In presence-only mode the habilitation situation, when one exists, takes
                    ' precedence over the line situation when testing for 7. Without module rows
                    ' this branch is skipped.
                    If soPresenciais And lmodRows.Count > 0 Then
                        Dim sitR As Integer = DataRows.Try(lmodRows.First, LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                        If habsRows.Count > 0 Then
                            sitR = DataRows.Try(habsRows.First, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao, 0)

                        End If

                        If sitR = 7 Then
                            lLineLn.Add("NP")
                        Else
                            If IsNumeric(notaHab) Then
                                lLineLn.Add(uService.IfZeroReturnVal(CInt(notaHab), "--"))
                            Else
                                lLineLn.Add(notaHab)
                            End If
                        End If
                    Else
                        If IsNumeric(notaHab) Then
                            lLineLn.Add(uService.IfZeroReturnVal(CInt(notaHab), "--"))
                        Else
                            lLineLn.Add(notaHab)
                        End If
                    End If

                Next
                ' The three checks below each load every line of the matricula. Each is true only
                ' when all of those lines share one situation.
                Dim eAnulacao As Boolean = EAnulacaoAverbamento(idMatricula)
                Dim eEx As Boolean = EExcluidoPorFaltasAverbamento(idMatricula)
                Dim eMt As Boolean = EMTAverbamento(idMatricula)
                ' The school-year record is looked up by the turma's year value and supplies the
                ' period boundary dates.
                Dim anoL As New GalmelioRecorrenteDAL.DAL.AnoLectivo(GalmelioRecorrenteDAL.DAL.AnoLectivo.Columns.Ano, dtTurma.AnoLectivo)

                Dim textoDtSituacao As String = New UtilService().IfDefaultDataReturnVal(dataSituacaoLm, "")
                Dim vDate As String = If(textoDtSituacao <> "", " - " & textoDtSituacao, "")

                ' The line situation's date, or, when none was found, the first row's date. The
                ' cutoff below is checked against it.
                Dim dataSit As String = If(textoDtSituacao <> "", dataSituacaoLm, DataRows.Try(matriculasRows.First, LinhaMatricula.Columns.DataSituacao, New Date(1900, 1, 1))).To_ddmmyyyy_ZeroPadded
                Dim dataActividade As Date = Nothing
                ' The cutoff is the start of the next period, or the end of period 3. Any other
                ' periodo leaves it as Nothing.
                Select Case periodo
                    Case 1
                        dataActividade = anoL.P2DataInicio
                    Case 2
                        dataActividade = anoL.P3DataInicio
                    Case 3
                        dataActividade = anoL.P3DataFim
                End Select

                ' Only the first applicable annotation is written, in the order transferred,
                ' cancelled, excluded for absences, changed turma. Each one needs the situation
                ' date to be on or before the cutoff, and the date is appended when it is known.
                If temtransferido AndAlso dataSit <= dataActividade Then
                    If vDate = "" Then vDate = " - " & dataSit
                    lLineLn.Add("Transferido " & vDate)
                Else
                    If eAnulacao AndAlso dataSit <= dataActividade Then
                        If vDate = "" Then vDate = " - " & dataSit
                        lLineLn.Add("Anulou Matricula " & vDate)
                    Else
                        If eEx AndAlso dataSit <= dataActividade Then
                            If vDate = "" Then vDate = " - " & dataSit
                            lLineLn.Add("Excluido Por Faltas " & vDate)
                        Else
                            If eMt AndAlso dataSit <= dataActividade Then
                                If vDate = "" Then vDate = " - " & dataSit
                                lLineLn.Add("Mudou de Turma " & vDate)
                            Else
                                lLineLn.Add("")
                            End If
                        End If
                    End If

                End If

                lLineLn.Add(objIdAlunos.NumeroProcesso) 'Num_Processo

                ' The row is filled positionally from lLineLn.
                dtEmpty.Rows.Add(lLineLn.ToArray)
            End If



        Next

        Dim legenda As String = ""

        ' Each used alinea appears once in the legend, ordered by sigla, as "Sigla - Descricao; ".
        For Each al In (From x In lAlineasUsadas Distinct Order By x.Sigla)
            legenda &= al.Sigla & " - " & al.Descricao & "; "

        Next
        dtEmpty.AddColumn("Legenda", legenda)

        ' nOrdem sorts by the order number stored in Num_Matricula, and otherwise the sort is by
        ' name.
        Dim dt = dtEmpty.Sort(If(nOrdem, "Num_Matricula", "Nome"), True)
        Return dt.ToTable

    End Function

#Region "Funções Principais"

    ''' <summary>
    ''' Counts absences per enrolment line and absence type for the given matriculas, limited to
    ''' absence types 1 and 4.
    ''' </summary>
    Private Function Faltas(faltasAcumuladas As Boolean, lIdMatricula As List(Of Integer), inicio As Date, termo As Date) As DataTable
        Dim sql = DB.Select(LinhaMatricula.Columns.Pk_LinhaMatricula, TempoTipoFaltum.Columns.Fk_TipoFalta, "COUNT(" & LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta & ")").From(DAL.LinhaMatricula.Schema).InnerJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, DAL.LinhaMatricula.Pk_LinhaMatriculaColumn).InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).BuildSqlStatement
        sql &= " Where " & LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(lIdMatricula, "")

        If Not faltasAcumuladas Then
            ' Without accumulation, only absences between inicio and termo, both inclusive, are
            ' counted. The dates are passed as text and converted on the server with style 105.
            sql &= " AND " & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToShortDateString & "', 105) AND " & LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & termo.ToShortDateString & "', 105)"
        End If
        sql &= " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " IN (1, 4) GROUP BY " & LinhaMatricula.Columns.Pk_LinhaMatricula & ", " & TempoTipoFaltum.Columns.Fk_TipoFalta

        Return Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql)
    End Function

    ''' <summary>
    ''' Left-joining the modules keeps enrolment lines that have no module rows, with a null module
    ''' and grade. Only lines whose curricular offer belongs to the turma are returned.
    ''' </summary>
    Private Function Matriculas(idTurma As Integer) As DataTable
        Return DB _
            .Select(Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, _
                    MatrizCurricular.Columns.Fk_Disciplina, MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, LinhaMatricula.Columns.Pk_LinhaMatricula, LinhaMatricula.Columns.Fk_SituacaoMatricula, LinhaMatricula.Columns.DataSituacao, _
                    LinhaMatriculaModulo.Columns.Fk_Modulo, LinhaMatriculaModulo.Columns.Nota) _
            .From(Matricula.Schema) _
            .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
            .LeftOuterJoin(LinhaMatriculaModulo.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
            .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
            .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(idTurma).ExecuteDataSet.Tables(0)
    End Function

    ''' <summary>
    ''' Returns one row per habilitation module of each given student, carrying discipline, option
    ''' group, module, alinea, grade, date, equivalence flag and situation.
    ''' </summary>
    Private Function Habilitacoes(lIdAlunos As List(Of Integer), semEquivalencias As Boolean) As DataTable
        Dim sql = DB _
            .Select(HabilitacoesRecorrente.Columns.Fk_Aluno, HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina, HabilitacoesRecorrenteDisciplina.Columns.Fk_GrupoOpcaoDisciplina, HabilitacoesRecorrenteDisciplina.Columns.Fk_Componente, _
            HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo, HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota, _
            HabilitacoesRecorrenteDisciplinasModulo.Columns.NotaEquivalencia, _
            HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Situacao) _
            .From(HabilitacoesRecorrente.Schema) _
            .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
            .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn).BuildSqlStatement

        ' Prepending -1 keeps the IN list non-empty when there are no students.
        sql &= " Where " & DAL.HabilitacoesRecorrente.Columns.Fk_Aluno & " In (" & lIdAlunos.Prepend(-1).ToCsv & ") "
        Return Q(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sql)
    End Function

    ''' <summary>
    ''' The students' identity records, matched by Pk_IdentAluno against the student ids taken from
    ''' the enrolments.
    ''' </summary>
    Private Function Identificacao(lIdAlunos As List(Of Integer)) As List(Of DALIDENT.IdentAluno)

        Return New DALIDENT.IdentAlunoCollection().Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno, Comparison.In, lIdAlunos).Load.GetList

    End Function


#End Region

    ''' <summary>
    ''' True when every line of the matricula is in situation 4. Because the count of all lines is
    ''' compared with the count of matches, a matricula with no lines would also return true.
    ''' </summary>
    Private Function EExcluidoPorFaltasAverbamento(idMatricula As Integer) As Boolean

        Dim lLm = (New DAL.LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load).GetList

        'Ao serem todas excluidas , porque nesta turma tivemos o aluno excluido ,, ou seja esta matricula foi anulada por averbamento
        Dim F1 = lLm.FindAll(Function(x) x.Fk_SituacaoMatricula = 4)
        Return lLm.Count = F1.Count

    End Function

    ''' <summary>
    ''' True when every line of the matricula is in situation 2. The same all-lines comparison is
    ''' used as in the exclusion check.
    ''' </summary>
    Private Function EAnulacaoAverbamento(idMatricula As Integer) As Boolean

        Dim lLm = (New DAL.LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load).GetList

        'Ao serem todas Anuladas , porque nesta turma tivemos o aluno excluido ,, ou seja esta matricula foi anulada por averbamento
        Dim F1 = lLm.FindAll(Function(x) x.Fk_SituacaoMatricula = 2)
        Return lLm.Count = F1.Count

    End Function

    ''' <summary>
    ''' True when every line of the matricula is in situation 10.
    ''' </summary>
    Private Function EMTAverbamento(idMatricula As Integer) As Boolean

        Dim lLm = (New DAL.LinhaMatriculaCollection().Where(LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load).GetList

        'Ao serem todas mudouTurma
        Dim F1 = lLm.FindAll(Function(x) x.Fk_SituacaoMatricula = 10)
        Return lLm.Count = F1.Count

    End Function


End Class
End Namespace
