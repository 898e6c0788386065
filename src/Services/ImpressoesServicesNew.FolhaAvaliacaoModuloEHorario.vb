' Builds two DataTables for printed reports. One lists each student graded in a discipline module
' on a given date, with the grade, an absence count for the period and a legend of the alinea
' codes shown instead of zero grades. The other lays out a class's weekly timetable as one row per
' lesson period, with discipline and room columns for Monday to Saturday. Both methods start a
' query with the DB.Select builder, append WHERE text to the generated SQL, and then shape the
' rows in memory.
Imports System.Web
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Utils.Validation
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.Utils.Log.BLL
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Data
Imports System.Data.SqlClient

Imports RecorrenteService.Utils.TypesProcessaFicheiros
Imports RecorrenteService.Utils.Criptografia
Imports System.Security.Cryptography
Imports System.Web.HttpServerUtility
Imports InovarWebReports.BLL
Imports InovarWebReports.DTO
Imports InovarWebReports
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Enumerables

Namespace Services
    Partial Public Class ImpressoesServicesNew
        ''' <summary>
        ''' Runs the grade query first; its distinct student ids then drive the absence query and
        ''' the student list. Each student's first grade row and absence count become one output
        ''' row, and the legend is added last.
        ''' </summary>
        Function ListaAvaliacoesParaImpresso(ByVal idDisciplina As Integer, ByVal idMod As Integer, ByVal data As Date, dataInicioPeriodo As Date, idTurma As Integer) As DataTable
            Dim dtAvaliacoes As New DataTable

            ' Column order matters because the rows are added positionally further down as number,
            ' name, grade, absences.
            dtAvaliacoes.Columns.Add("Numero", GetType(Integer))
            dtAvaliacoes.Columns.Add("Nome", GetType(String))
            dtAvaliacoes.Columns.Add("Classificacao", GetType(String))
            dtAvaliacoes.Columns.Add("Faltas", GetType(Integer))

            dtAvaliacoes.AcceptChanges()

            Dim dtAvaliacao As DataTable
            Dim dtFaltas As DataTable
            Dim sqlstring As String

            sqlstring = DB.Select(HabilitacoesRecorrente.Columns.Fk_Aluno,
                                  HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina,
                                  HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota,
                                  HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota,
                                  HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea) _
            .From(HabilitacoesRecorrente.Schema) _
            .InnerJoin(HabilitacoesRecorrenteDisciplina.Fk_HabilitacoesRecorrenteColumn, HabilitacoesRecorrente.Pk_HabilitacoesRecorrenteColumn) _
            .InnerJoin(HabilitacoesRecorrenteDisciplinasModulo.Fk_HabilitacoesRecorrenteDisciplinasColumn, HabilitacoesRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinasColumn).BuildSqlStatement()

            ' The filters are appended after BuildSqlStatement, so the date is compared as text
            ' converted with SQL Server style 105 (dd-mm-yyyy). ToShortDateString must therefore
            ' produce day-month-year under the running culture for the match to hold. DataNota
            ' must equal the given date exactly.
            sqlstring &= " WHERE " & HabilitacoesRecorrenteDisciplina.Columns.Fk_Disciplina & " = " & idDisciplina _
                        & " AND " & HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Modulo & " = " & idMod _
                        & " AND " & HabilitacoesRecorrenteDisciplinasModulo.Columns.DataNota & " = CONVERT(DATETIME, '" & data.ToShortDateString() & "', 105)"

            dtAvaliacao = (New UtilService).GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sqlstring).Tables(0)

            ' Only students with a grade row on that date are used from here on, so a student with
            ' no such row never appears in the output.
            Dim idsAlunos = dtAvaliacao.Distinct(HabilitacoesRecorrente.Columns.Fk_Aluno)

            sqlstring = DB.Select(Matricula.Columns.Fk_Aluno,
                                  MatrizCurricular.Columns.Fk_Disciplina,
                                  MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar,
                                  LinhaMatriculaFaltum.Columns.DataFalta,
                                  TempoTipoFaltum.Columns.Fk_TipoFalta) _
            .From(InovarRecorrenteDAL.DAL.Turma.Schema) _
            .InnerJoin(OfertaCurricular.Fk_TurmaColumn, InovarRecorrenteDAL.DAL.Turma.Pk_TurmaColumn) _
            .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
            .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
            .InnerJoin(LinhaMatricula.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
            .InnerJoin(Matricula.Pk_MatriculaColumn, LinhaMatricula.Fk_MatriculaColumn) _
            .LeftOuterJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn) _
            .LeftOuterJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).BuildSqlStatement()

            ' Absences are limited to type ids 1 and 4, and to dates from dataInicioPeriodo to
            ' data inclusive, or a null date. The parentheses keep the OR inside the date
            ' condition so it does not override the discipline and student filters.
            sqlstring &= " WHERE " & MatrizCurricular.Columns.Fk_Disciplina & " = " & idDisciplina _
                        & " AND " & TempoTipoFaltum.Columns.Fk_TipoFalta & " IN (1, 4) AND " _
                        & Matricula.Columns.Fk_Aluno & " IN " & UtilService.BuildIN(idsAlunos, "") _
                        & " AND (" & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & dataInicioPeriodo.ToShortDateString() & "', 105) AND " _
                        & LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & data.ToShortDateString() & "', 105)  OR " _
                        & LinhaMatriculaFaltum.Columns.DataFalta & " IS NULL)"

            ' An idTurma of 0 means no class filter, so matching rows from every class are
            ' counted.
            If idTurma <> 0 Then
                sqlstring &= " AND " & InovarRecorrenteDAL.DAL.Turma.Columns.Pk_Turma & " = " & idTurma
            End If

            dtFaltas = (New UtilService).GetDataSet(InovarRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, sqlstring).Tables(0)

            ' Students are fetched already sorted by name, which fixes the row order of the
            ' printed list.
            Dim listaAlunos = InovarRecorrenteDAL.DALIDENT.DB.Select() _
                .From(InovarRecorrenteDAL.DALIDENT.IdentAluno.Schema) _
                .Where(InovarRecorrenteDAL.DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(idsAlunos) _
                .OrderAsc(InovarRecorrenteDAL.DALIDENT.IdentAluno.Columns.Nome) _
                .ExecuteAsCollection(Of InovarRecorrenteDAL.DALIDENT.IdentAlunoCollection)().GetList()

            ' All alineas are loaded once so the lookup inside the loop needs no further queries.
            Dim listaAlinea = (New AlineaCollection).Load.GetList
            Dim listaAlineaAuxiliar As New List(Of Alinea)

            Dim sb As String


            For Each aluno In listaAlunos

                Dim rowDisciplina = dtAvaliacao.Select(HabilitacoesRecorrente.Columns.Fk_Aluno & " = " & aluno.Pk_IdentAluno)
                ' Counts every absence row returned for the student. Each joined absence-type
                ' record counts as one, with no further grouping.
                Dim faltas As Integer = dtFaltas.Select(Matricula.Columns.Fk_Aluno & " = " & aluno.Pk_IdentAluno).Count
                ' Only the first grade row is used if a student has more than one. A student
                ' reaching this loop always has at least one row, since the ids came from
                ' dtAvaliacao. The second argument is the fallback given to Try, and Nothing as an
                ' Integer is 0.
                Dim nota As String = rowDisciplina(0).[Try](Of String)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Nota, "")
                Dim idAlinea As Integer = rowDisciplina(0).[Try](Of Integer)(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_Alinea, Nothing)

                ' A grade stored as "0" is printed as the code of its alinea. For example, "0"
                ' with Fk_Alinea 3 shows the Sigla of alinea 3. That alinea is also remembered for
                ' the legend. With no matching alinea, "0" stays as it is.
                If (nota = "0") Then
                    Dim alineaAux = listaAlinea.Find(Function(x) x.Pk_Alineas = idAlinea)
                    If (alineaAux IsNot Nothing) Then
                        nota = alineaAux.Sigla
                        listaAlineaAuxiliar.Add(alineaAux)
                    End If
                End If


                ' The values follow the column order declared at the top. NumeroProcesso goes into
                ' the integer Numero column.
                dtAvaliacoes.Rows.Add(aluno.NumeroProcesso, aluno.Nome, nota, faltas)
            Next

            sb = ""

            ' Find returns instances from the single listaAlinea load, so repeated alineas are the
            ' same object and Distinct collapses them. Each legend entry reads "Sigla - Descricao;
            ' " in Sigla order.
            For Each alinea In listaAlineaAuxiliar.Distinct.OrderBy(Function(x) x.Sigla)
                sb += alinea.Sigla & " - " & alinea.Descricao & "; "
            Next
            ' The legend is built only after the loop because it depends on the alineas used
            ' across all students.
            dtAvaliacoes.AddColumn("Legenda", sb)
            Return dtAvaliacoes

        End Function

        ''' <summary>
        ''' Produces one row per lesson period returned by HorariosService. Each weekday contributes
        ''' a discipline cell and a room cell, and periods whose start time is missing or "00:00"
        ''' are dropped.
        ''' </summary>
        Public Function ImprimirHorario(ByVal IDEscola As Integer, ByVal IDTurma As Integer, ByVal datasDaSemana As List(Of DateTime), InicioAnoLect As DateTime, FimAnoLect As DateTime) As DataTable

            Dim horariosService As New HorariosService
            Dim anoLectivoService As New AnoLectivoService
            Dim listDTOSemanadeAulas As List(Of DTOHorarioSemanal)
            Dim dtHorario As New DataTable
            Dim horasTempo As List(Of String)


            Dim IdAnoLectivo As Integer = 0

            Dim disciplina2Feira As String = ""
            Dim disciplina3Feira As String = ""
            Dim disciplina4Feira As String = ""
            Dim disciplina5Feira As String = ""
            Dim disciplina6Feira As String = ""
            Dim disciplinaSab As String = ""
            Dim sala2Feira As String = ""
            Dim sala3Feira As String = ""
            Dim sala4Feira As String = ""
            Dim sala5Feira As String = ""
            Dim sala6Feira As String = ""
            Dim salaSab As String = ""

            dtHorario.Columns.Add("Horas_Intervalo", GetType(String))
            dtHorario.Columns.Add("Disciplina_2Feira", GetType(String))
            dtHorario.Columns.Add("Sala_2Feira", GetType(String))
            dtHorario.Columns.Add("Disciplina_3Feira", GetType(String))
            dtHorario.Columns.Add("Sala_3Feira", GetType(String))
            dtHorario.Columns.Add("Disciplina_4Feira", GetType(String))
            dtHorario.Columns.Add("Sala_4Feira", GetType(String))
            dtHorario.Columns.Add("Disciplina_5Feira", GetType(String))
            dtHorario.Columns.Add("Sala_5Feira", GetType(String))
            dtHorario.Columns.Add("Disciplina_6Feira", GetType(String))
            dtHorario.Columns.Add("Sala_6Feira", GetType(String))
            dtHorario.Columns.Add("Disciplina_Sabado", GetType(String))
            dtHorario.Columns.Add("Sala_Sabado", GetType(String))
            dtHorario.AcceptChanges()

            ' The class is loaded to get its AnoLectivo, which is needed both for the weekly
            ' timetable lookup and for the period times.
            Dim tur = New InovarRecorrenteDAL.DAL.Turma(IDTurma)
            IdAnoLectivo = tur.AnoLectivo

            ' Each DTOHorarioSemanal holds one period (Tempo) across the week, with the lesson
            ' details for each day.
            listDTOSemanadeAulas = horariosService.DaListaHorario(IdAnoLectivo, IDTurma, datasDaSemana, InicioAnoLect, FimAnoLect)

            For Each HorarioSemanal As DTOHorarioSemanal In listDTOSemanadeAulas
                ' The day strings are reset for each period so one row's lessons do not carry into
                ' the next.
                disciplina2Feira = ""
                sala2Feira = ""
                disciplina3Feira = ""
                sala3Feira = ""
                disciplina4Feira = ""
                sala4Feira = ""
                disciplina5Feira = ""
                sala5Feira = ""
                disciplina6Feira = ""
                sala6Feira = ""
                disciplinaSab = ""
                salaSab = ""
                'Segunda Feira
                For Each DTODaAula As DTOHorarioDatasDetalhes In HorarioSemanal.Segunda.DetalhesHorario.FindAll(Function(x) x.SumarioSistema = Nothing Or x.Leccionado = True)
                    If Trim(disciplina2Feira) = "" Then
                        disciplina2Feira = DTODaAula.SiglaDisciplina
                        sala2Feira = DTODaAula.AbreviaturaSala
                    Else
                        disciplina2Feira = disciplina2Feira & vbCrLf & DTODaAula.SiglaDisciplina
                        sala2Feira = sala2Feira & vbCrLf & DTODaAula.AbreviaturaSala
                    End If
                Next

                'Terca Feira
                For Each DTODaAula As DTOHorarioDatasDetalhes In HorarioSemanal.Terca.DetalhesHorario.FindAll(Function(x) x.SumarioSistema = Nothing Or x.Leccionado = True)
                    If Trim(disciplina3Feira) = "" Then
                        disciplina3Feira = DTODaAula.SiglaDisciplina
                        sala3Feira = DTODaAula.AbreviaturaSala
                    Else
                        disciplina3Feira = disciplina3Feira & vbCrLf & DTODaAula.SiglaDisciplina
                        sala3Feira = sala3Feira & vbCrLf & DTODaAula.AbreviaturaSala
                    End If
                Next

                'Quarta Feira
                For Each DTODaAula As DTOHorarioDatasDetalhes In HorarioSemanal.Quarta.DetalhesHorario.FindAll(Function(x) x.SumarioSistema = Nothing Or x.Leccionado = True)
                    If Trim(disciplina4Feira) = "" Then
                        disciplina4Feira = DTODaAula.SiglaDisciplina
                        sala4Feira = DTODaAula.AbreviaturaSala
                    Else
                        disciplina4Feira = disciplina4Feira & vbCrLf & DTODaAula.SiglaDisciplina
                        sala4Feira = sala4Feira & vbCrLf & DTODaAula.AbreviaturaSala
                    End If
                Next

                'Quinta Feira
                For Each DTODaAula As DTOHorarioDatasDetalhes In HorarioSemanal.Quinta.DetalhesHorario.FindAll(Function(x) x.SumarioSistema = Nothing Or x.Leccionado = True)
                    If Trim(disciplina5Feira) = "" Then
                        disciplina5Feira = DTODaAula.SiglaDisciplina
                        sala5Feira = DTODaAula.AbreviaturaSala
                    Else
                        disciplina5Feira = disciplina5Feira & vbCrLf & DTODaAula.SiglaDisciplina
                        sala5Feira = sala5Feira & vbCrLf & DTODaAula.AbreviaturaSala
                    End If
                Next

                'Sexta Feira
                For Each DTODaAula As DTOHorarioDatasDetalhes In HorarioSemanal.Sexta.DetalhesHorario.FindAll(Function(x) x.SumarioSistema = Nothing Or x.Leccionado = True)
                    If Trim(disciplina6Feira) = "" Then
                        disciplina6Feira = DTODaAula.SiglaDisciplina
                        sala6Feira = DTODaAula.AbreviaturaSala
                    Else
                        disciplina6Feira = disciplina6Feira & vbCrLf & DTODaAula.SiglaDisciplina
                        sala6Feira = sala6Feira & vbCrLf & DTODaAula.AbreviaturaSala
                    End If
                Next

                'Sabado
                For Each DTODaAula As DTOHorarioDatasDetalhes In HorarioSemanal.Sabado.DetalhesHorario.FindAll(Function(x) x.SumarioSistema = Nothing Or x.Leccionado = True)
                    If Trim(disciplinaSab) = "" Then
                        disciplinaSab = DTODaAula.SiglaDisciplina
                        salaSab = DTODaAula.AbreviaturaSala
                    Else
                        disciplinaSab = disciplinaSab & vbCrLf & DTODaAula.SiglaDisciplina
                        salaSab = salaSab & vbCrLf & DTODaAula.AbreviaturaSala
                    End If
                Next

                ' Returns the period's start time at index 0 and its end time at index 1, for the
                ' school and the class's school year.
                horasTempo = anoLectivoService.DaHoraInicioFimTempoLectivo(IDEscola, tur.AnoLectivo, HorarioSemanal.Tempo)

                ' Periods with no configured start time ("00:00" or blank) produce no row, even if
                ' lessons were collected for them.
                If horasTempo(0) <> "00:00" And Trim(horasTempo(0)) <> "" Then
                    ' The hours cell combines start and end on two lines, for example
                    ' "08:30\r\n09:20". The other values follow the column order declared above,
                    ' pairing discipline then room per day.
                    dtHorario.Rows.Add(horasTempo(0) & vbCrLf & horasTempo(1), disciplina2Feira, sala2Feira, disciplina3Feira, sala3Feira, disciplina4Feira, sala4Feira, disciplina5Feira, sala5Feira, disciplina6Feira, sala6Feira, disciplinaSab, salaSab)
                    ' Marks the new row as unchanged; the row's values and its place in the table
                    ' stay the same.
                    dtHorario.AcceptChanges()
                End If
            Next

            Return dtHorario
        End Function

    End Class
End Namespace
