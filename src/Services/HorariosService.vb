' Reads and writes a class's timetable slots, which are HorarioData rows carrying a class, a date,
' a lesson period, a room and a course offer or shift, using SubSonic queries. DaHorarioDia
' flattens one day into Horario objects, taking start and end times from the academic year's
' period table. DaListaHorario builds a week grid of DTOHorarioSemanal rows, one per period, whose
' weekday properties point at shared DTOHorarioDatas cells. CopiaHorarioParaFuturo takes such a
' grid, deletes the class's slots from the following Monday onward, and re-creates them day by day
' up to an end date. The remaining methods list subjects and rooms for editing, save or delete
' single slots and rooms, and clear slots by date or by weekday.
Imports System.Data
Imports SubSonic
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Data
Imports InovarMais.Core.Extensions.Collections
Imports System.Web
Imports InovarRecorrenteDAL.DAL
Imports RecorrenteService.DALDTOs
Imports DAL = InovarRecorrenteDAL.DAL
Imports DALIDENT = InovarRecorrenteDAL.DALIDENT


Namespace Services

    ''' <summary>
    ''' Declares no fields, so an instance carries no state between calls; every method runs its own
    ''' queries.
    ''' </summary>
    Public Class HorariosService

        ''' <summary>
        ''' Returns one Horario for each distinct slot-and-professor row of the class on the given
        ''' day, so a slot whose shift has two professors appears twice. Period numbers become times
        ''' through the AnoLectivoTempoLectivo rows of the year whose Ano equals anoLectivo. An
        ''' unknown year therefore gives an empty list, and a period missing from that table is
        ''' dropped.
        ''' </summary>
        Public Shared Function DaHorarioDia(idTurma As Integer, dia As DateTime, anoLectivo As Integer) As List(Of Horario)
            Dim lista As New List(Of Horario)
            ' This raw query runs through InovarMais.Core.SQL.Q with this connection string, not
            ' through the SubSonic provider that the other queries in this class use.
            Dim connString As String = GalmelioRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente
            Dim tabela As DataTable
            ' The SubSonic builder produces only the SELECT and the joins; the WHERE clause is
            ' appended as text. Prefixing the first column with " distinct " turns the statement
            ' into SELECT DISTINCT. Rooms are left-joined, so slots without a room still appear,
            ' while the inner join on ProfessorTurno drops slots whose shift has no professor.
            ' Both ends of BETWEEN are the same day value.
            tabela = InovarMais.Core.SQL.Q(connString, DAL.DB.Select(" distinct " & HorarioData.Columns.Pk_HorarioDatas, HorarioData.Columns.Data, HorarioData.Columns.TempoLectivo, _
                                              HorarioData.Columns.Fk_OfertaTurno, HorarioData.Columns.Fk_OfertaCurricular, OfertaTurno.Columns.Numero, Sala.Columns.Abreviatura, _
                                              HorarioData.Columns.Fk_Sala, Disciplina.Columns.Pk_Disciplina, Disciplina.Columns.NomeExtenso, _
                                              ProfessorTurno.Columns.Fk_Professor) _
                                              .From(HorarioData.Schema) _
                                              .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, HorarioData.Fk_OfertaCurricularColumn) _
                                              .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                              .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                              .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, HorarioData.Fk_OfertaTurnoColumn) _
                                              .InnerJoin(ProfessorTurno.Fk_OfertaTurnoColumn, OfertaTurno.Pk_OfertaTurnoColumn) _
                                              .LeftOuterJoin(Sala.Pk_SalaColumn, HorarioData.Fk_SalaColumn) _
                                              .BuildSqlStatement() & _
                                              " Where " & HorarioData.Fk_TurmaColumn.QualifiedName & " = " & idTurma & _
                                              " And " & HorarioData.Columns.Data & " between '" & dia.ToSqlDate & "' and '" & dia.ToSqlDate & "' ")

            ' The period numbers and professor ids found in the rows feed the IN filters of the
            ' two lookups below, so those lookups load only what this day uses.
            Dim _listaTempoL As List(Of Integer) = tabela.Distinct(HorarioData.Columns.TempoLectivo)
            Dim _listaProfessor As List(Of Integer) = tabela.Distinct(ProfessorTurno.Columns.Fk_Professor)
            ' Professor names come from the DALIDENT database and are keyed by Pk_Professor, so
            ' each row can find its name without another query.
            Dim _dictProfessor As Dictionary(Of Integer, String) = DALIDENT.DB.Select().From(DALIDENT.Professor.Schema) _
                                                   .Where(DALIDENT.Professor.Columns.Pk_Professor) _
                                                   .In(_listaProfessor) _
                                                   .ExecuteAsCollection(Of DALIDENT.ProfessorCollection)() _
                                                   .ToDictionary(Function(k) k.Pk_Professor, Function(v) v.Nome)

            Dim ltl As AnoLectivoCollection = DAL.DB.Select().From(DAL.AnoLectivo.Schema) _
                                              .Where(DAL.AnoLectivo.Columns.Ano).IsEqualTo(anoLectivo) _
                                              .ExecuteAsCollection(Of AnoLectivoCollection)()
            ' Only the first year matching the number is used. When no year matches, no times can
            ' be resolved, and the empty list is returned before any row is read.
            If ltl.Count = 0 Then Return lista

            ' Start and end times for each period of that year, limited to the periods that appear
            ' in the day's rows.
            Dim Tempo As AnoLectivoTempoLectivoCollection = DAL.DB.Select().From(AnoLectivoTempoLectivo.Schema) _
                                             .Where(AnoLectivoTempoLectivo.Columns.Fk_AnoLectivo).IsEqualTo(ltl.First.Pk_AnoLectivo) _
                                             .And(AnoLectivoTempoLectivo.Columns.Tempo).In(_listaTempoL) _
                                             .ExecuteAsCollection(Of AnoLectivoTempoLectivoCollection)()


            For Each row As DataRow In tabela.Rows

                ' A row whose TempoLectivo has no entry in the period table is skipped rather than
                ' given empty times.
                Dim lt As AnoLectivoTempoLectivo = Tempo.FirstOrDefault(Function(x As AnoLectivoTempoLectivo) x.Tempo = row.Try(HorarioData.Columns.TempoLectivo, 0))
                If lt Is Nothing Then
                    Continue For
                End If
                Dim h1 As String = lt.HoraInicio
                Dim h2 As String = lt.HoraTermo

                ' NomeExtenso is passed as both the disciplina and the disciplinaExtenso
                ' arguments. The professor name is looked up by the row's Fk_Professor, and the
                ' ano and turma arguments are empty strings.
                lista.Add(New Horario(row.Try(HorarioData.Columns.Data, Now), _
                                        h1, _
                                        h2, _
                                        row.Try(OfertaTurno.Columns.Numero, 0), _
                                        row.Try(ProfessorTurno.Columns.Fk_Professor, 0), _
                                        idTurma, _
                                        row.Try(Disciplina.Columns.Pk_Disciplina, 0), _
                                        row.Try(Disciplina.Columns.NomeExtenso, ""), _
                                        row.Try(Sala.Columns.Abreviatura, ""), _
                                        _dictProfessor.Try(row.Try(ProfessorTurno.Columns.Fk_Professor, 0), Nothing), _
                                        row.Try(Disciplina.Columns.NomeExtenso), _
                                        "", ""))

            Next


            Return lista
        End Function

        ''' <summary>
        ''' Lists every room, sorted by abbreviation, as DTOs. The abbreviation is passed as both
        ''' the second and the third constructor argument.
        ''' </summary>
        Public Function DaListaDeSalas() As List(Of DTOHorarioSala)

            Dim lista As New List(Of DTOHorarioSala)
            Dim salas As DALIDENT.SalaCollection = DALIDENT.DB.Select().From(DALIDENT.Sala.Schema) _
                                                        .OrderAsc(DALIDENT.Sala.Columns.Abreviatura) _
                                                        .ExecuteAsCollection(Of DALIDENT.SalaCollection)()

            For Each i As DALIDENT.Sala In salas
                lista.Add(New DTOHorarioSala(i.Pk_Sala, i.Abreviatura, i.Abreviatura))
            Next

            Return lista

        End Function

        ''' <summary>
        ''' Builds the subject choices for a class's timetable editor from the class's course offers
        ''' that have CargaHoraria above zero, with one query row per offer and shift. A subject
        ''' taught in several shifts gets one entry per shift labelled "(T&lt;n&gt;)". The first
        ''' time such a subject is met, it also gets one combined "(T. Turnos)" entry whose shift
        ''' number and shift id are 0.
        ''' </summary>
        Public Function DaListaDisciplinasPorTurmaParaHorario(IDTurma As Integer) As List(Of DTOHorarioDisciplina)

            Dim TurmaService As New TurmaService

            Dim cursoSrv As New CursoService

            Dim lista As New List(Of DTOHorarioDisciplina)
            Dim listaDistintos As New List(Of String)

            ' Grouping on every selected column acts as a DISTINCT and gives one row per course
            ' offer and shift; the aliases are the names the loop reads back. Offers with no
            ' OfertaTurno row are dropped by the inner join.
            Dim _disc As DataSet = DAL.DB.Select(New [Aggregate](Disciplina.Pk_DisciplinaColumn, "IDDisciplina", AggregateFunction.GroupBy), _
                                             New [Aggregate](Disciplina.NomeExtensoColumn, "Nome", AggregateFunction.GroupBy), _
                                             New [Aggregate](OfertaCurricular.OrdemColumn, "Ordem", AggregateFunction.GroupBy), _
                                             New [Aggregate](OfertaCurricular.Pk_OfertaCurricularColumn, "IDOfertaCurricular", AggregateFunction.GroupBy), _
                                             New [Aggregate](OfertaCurricular.CargaHorariaColumn, "CargaHoraria", AggregateFunction.GroupBy), _
                                             New [Aggregate](OfertaCurricular.Fk_TurmaColumn, AggregateFunction.GroupBy), _
                                             New [Aggregate](OfertaTurno.NumeroColumn, "NumeroTurno", AggregateFunction.GroupBy), _
                                             New [Aggregate](OfertaTurno.Pk_OfertaTurnoColumn, "IDOfertaTurno", AggregateFunction.GroupBy), _
                                             New [Aggregate](Disciplina.SiglaColumn, "NomeAbreviado", AggregateFunction.GroupBy), _
                                             New [Aggregate](MatrizCurricular.Pk_MatrizCurricularColumn, "IDMatriz", AggregateFunction.GroupBy), _
                                             New [Aggregate](MatrizCurricular.Fk_ComponenteFormacaoColumn, "IDComponenteFormacao", AggregateFunction.GroupBy), _
                                             New [Aggregate](MatrizCurricular.Fk_GrupoOpcaoDisciplinarColumn, "IDGrupoOpcaoDisciplinar", AggregateFunction.GroupBy)) _
                                             .From(OfertaCurricular.Schema) _
                                             .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                                             .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                                             .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                                             .Where(OfertaCurricular.Columns.Fk_Turma).IsEqualTo(IDTurma) _
                                             .And(OfertaCurricular.Columns.CargaHoraria).IsGreaterThan(0) _
                                             .OrderAsc(MatrizCurricular.Columns.Pk_MatrizCurricular).ExecuteDataSet()

            For Each row As DataRow In _disc.Tables(0).Rows

                ' A null component leaves idcompformacao at 0.
                Dim idcompformacao As Integer = 0
                Dim formacaoTecnica As String = ""
                If Not row("IDComponenteFormacao") Is DBNull.Value Then
                    ' Component 14 with a non-null option group adds the " - F. Técnica" suffix to
                    ' every label built for this row.
                    If CInt(row("IDComponenteFormacao")) = 14 And Not row("IDGrupoOpcaoDisciplinar") Is DBNull.Value Then
                        formacaoTecnica = " - F. Técnica"

                    End If
                    idcompformacao = row("IDComponenteFormacao")
                End If

                Dim ligado As String = ""
                Dim distinto As String = ""
                ' The subject id and component id are joined as text. For example, 12 and 3 give
                ' "12-3".
                Dim mistura As String = CStr(row("IDDisciplina")) & "-" & idcompformacao

                ' Counts the rows of the same result that share this subject, component and option
                ' group, with null groups compared as 0; more than one row means the subject is
                ' split into shifts. Example: subject 12, component 3, shifts 1 and 2, name "Mat".
                ' The first row gives "Mat (T. Turnos)" and "Mat (T1)", and the second row gives
                ' only "Mat (T2)".
                If _disc.Tables(0).Select("IDDisciplina = " & CInt(row("IDDisciplina")) & " AND IDComponenteFormacao = " & idcompformacao & " AND ISNULL(IDGrupoOpcaoDisciplinar, 0) = " & row.Try("IDGrupoOpcaoDisciplinar", 0)).Length > 1 Then

                    ' listaDistintos keys on subject and component only, so the combined entry is
                    ' emitted once per pair, whatever the option group.
                    If Not listaDistintos.Contains(mistura) Then
                        listaDistintos.Add(mistura)
                        distinto = CStr(row("Nome")) & " (T. Turnos)" & formacaoTecnica
                    End If

                    ligado = CStr(row("Nome")) & " (T" & CStr(row("NumeroTurno")) & ")" & formacaoTecnica

                Else
                    ligado = CStr(row("Nome")) & formacaoTecnica
                End If

                ' The combined entry is added before the row's own shift entry, and it carries 0
                ' for both the shift number and the OfertaTurno id.
                If distinto <> "" Then

                    lista.Add(New DTOHorarioDisciplina(True, IDTurma, row("IDDisciplina"), row("NomeAbreviado"), _
                                                       distinto, 0, row("IDMatriz"), 0, 0, row("IDOfertaCurricular")))

                End If

                lista.Add(New DTOHorarioDisciplina(True, IDTurma, row("IDDisciplina"), row("NomeAbreviado"), _
                                                   ligado, 0, row("IDMatriz"), row("NumeroTurno"), CInt(row("IDOfertaTurno")), row("IDOfertaCurricular")))

            Next

            Return lista

        End Function

        ''' <summary>
        ''' Builds the week grid for a class. There is one DTOHorarioSemanal per period number from
        ''' 1 up to the year's highest period, and each holds a DTOHorarioDatas cell per weekday
        ''' with the slots stored for that date and period. datas must hold at least six dates,
        ''' because the first six are read by index; all of its dates filter the slot query, but
        ''' only those six are laid out.
        ''' </summary>
        Public Function DaListaHorario(AnoLectivo As Integer, idTurma As Integer, datas As List(Of Date), inicioPriPeriodo As DateTime, termoTerPeriodo As DateTime) As List(Of DTOHorarioSemanal)

            Dim horarioDs As DataSet

            Dim tempos As New Dictionary(Of Integer, DTOHorarioSemanal)

            Dim anoletivo As DataSet = DAL.DB.Select(AnoLectivoTempoLectivo.Columns.Tempo) _
                                           .From(AnoLectivoTempoLectivo.Schema) _
                                           .InnerJoin(DAL.AnoLectivo.Pk_AnoLectivoColumn, AnoLectivoTempoLectivo.Fk_AnoLectivoColumn) _
                                           .Where(DAL.AnoLectivo.Columns.Ano).IsEqualTo(AnoLectivo) _
                                           .OrderDesc(AnoLectivoTempoLectivo.Columns.Tempo).ExecuteDataSet()


            ' The highest Tempo of the year sets how many rows the grid has. With no matching
            ' year, or no periods, or a null value, the grid uses 15 rows.
            Dim maxTempo As Integer = 15
            If anoletivo.Tables(0).Rows.Count <> 0 Then
                If anoletivo.Tables(0).Rows(0)(0) IsNot DBNull.Value Then
                    maxTempo = anoletivo.Tables(0).Rows(0)(0)
                End If

            End If

            ' Loads all slots of the class on the given dates, with the ids used below to find
            ' subject abbreviations and rooms.
            horarioDs = DAL.DB.Select(HorarioData.Columns.Pk_HorarioDatas, HorarioData.Columns.Data, HorarioData.Columns.TempoLectivo, _
                                      HorarioData.Columns.Fk_OfertaTurno, HorarioData.Columns.Fk_Sala, HorarioData.Columns.Fk_OfertaCurricular) _
                    .From(HorarioData.Schema) _
                    .Where(HorarioData.Columns.Fk_Turma).IsEqualTo(idTurma) _
                    .And(HorarioData.Columns.Data).In(datas) _
                    .OrderAsc(HorarioData.Columns.Data).ExecuteDataSet()

            ' _dse2 maps each pair of Fk_OfertaCurricular and Pk_OfertaTurno to a subject
            ' abbreviation and shift number, for every shift the slots use. Its column order
            ' (Sigla, Pk_Disciplina, Numero, Pk_OfertaTurno, FK_OfertaCurricular) matters, because
            ' rows are appended by position below.
            Dim _dse2 As DataSet = DAL.DB.Select(New [Aggregate](Disciplina.Columns.Sigla, "Sigla", AggregateFunction.GroupBy), _
                                                 New [Aggregate](Disciplina.Columns.Pk_Disciplina, "Pk_Disciplina", AggregateFunction.GroupBy), _
                                                 New [Aggregate](OfertaTurno.Columns.Numero, "Numero", AggregateFunction.GroupBy), _
                                                 New [Aggregate](OfertaTurno.Columns.Pk_OfertaTurno, "Pk_OfertaTurno", AggregateFunction.GroupBy), _
                                                 New [Aggregate](OfertaTurno.Columns.Fk_OfertaCurricular, "FK_OfertaCurricular", AggregateFunction.GroupBy)) _
                .From(OfertaCurricular.Schema) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
                .InnerJoin(OfertaTurno.Fk_OfertaCurricularColumn, OfertaCurricular.Pk_OfertaCurricularColumn) _
                .Where(OfertaTurno.Columns.Pk_OfertaTurno) _
                .In(horarioDs.Tables(0).Distinct(Of Integer)(HorarioData.Columns.Fk_OfertaTurno)).ExecuteDataSet()


            ' Slots stored with Fk_OfertaTurno 0 belong to the course offer as a whole and have no
            ' shift row to join, so their offers are collected and resolved separately.
            Dim _listaOfertasCurriculares As New List(Of Integer)
            For Each _rowq As DataRow In horarioDs.Tables(0).Select("FK_OfertaTurno = 0")
                _listaOfertasCurriculares.Add(_rowq("FK_OfertaCurricular"))
            Next

            Dim _dse3 As DataSet = DAL.DB.Select(New [Aggregate](Disciplina.Columns.Sigla, "Sigla", AggregateFunction.GroupBy), _
                                                 New [Aggregate](Disciplina.Columns.Pk_Disciplina, "Pk_Disciplina", AggregateFunction.GroupBy), _
                                                 New [Aggregate](OfertaCurricular.Columns.Pk_OfertaCurricular, "Pk_OfertaCurricular", AggregateFunction.GroupBy)) _
           .From(OfertaCurricular.Schema) _
           .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
           .InnerJoin(Disciplina.Pk_DisciplinaColumn, MatrizCurricular.Fk_DisciplinaColumn) _
           .Where(OfertaCurricular.Columns.Pk_OfertaCurricular) _
           .In(_listaOfertasCurriculares).ExecuteDataSet()

            ' Each such offer is appended to _dse2 with Numero and Pk_OfertaTurno set to 0. The
            ' grid loop's lookup by offer and shift 0 then finds it, and the label gets no shift
            ' suffix.
            For Each row As DataRow In _dse3.Tables(0).Rows
                _dse2.Tables(0).Rows.Add(CStr(row("Sigla")), CInt(row("PK_Disciplina")), 0, 0, CInt(row("Pk_OfertaCurricular")))
            Next

            ' Commits the appended rows inside the DataSet; nothing is written to the database.
            _dse2.AcceptChanges()

            ' Every room is loaded into a dictionary keyed by Pk_Sala, so each slot's abbreviation
            ' is a lookup rather than a query.
            Dim _sala As New Dictionary(Of Integer, DALIDENT.Sala)

            For Each salaItem As DALIDENT.Sala In (New DALIDENT.SalaCollection).Load()
                _sala(salaItem.Pk_Sala) = salaItem
            Next

            ' _dateLista shares one DTOHorarioDatas per date and period, keyed by the short date
            ' string followed by the period number, so all slots of one cell end up in the same
            ' detail list.
            Dim _dateLista As New Dictionary(Of String, DTOHorarioDatas)

            ' Only indexes 0 to 5 of datas are laid out, one pass per day, and each day visits
            ' every period from 1 to maxTempo.
            For indiceDia As Integer = 0 To 5

                Dim dia As Date = datas(indiceDia)

                For tempo As Integer = 1 To maxTempo

                    ' DataTable.Select expects date literals written as #month/day/year#, whatever
                    ' the current culture is.
                    Dim row() As DataRow = _
                        horarioDs.Tables(0).Select(HorarioData.Columns.TempoLectivo & " = " & tempo & " AND " & HorarioData.Columns.Data & " = #" & dia.Month & "/" & dia.Day & "/" & dia.Year & "#")

                    ' An empty cell still gets a DTOHorarioDatas with an empty detail list, so the
                    ' weekday property for that date is filled.
                    If row.Count = 0 Then

                        Dim semana As DTOHorarioSemanal
                        If Not tempos.ContainsKey(tempo) Then
                            tempos(tempo) = New DTOHorarioSemanal
                        End If
                        semana = tempos(tempo)
                        semana.Tempo = tempo

                        semana.FK_Turma = idTurma

                        ' Example: periods 1 and 11 on the same day give keys ending in "1" and
                        ' "11"; the date part is identical, so the keys stay distinct.
                        Dim _dInd As String = dia.ToShortDateString & tempo

                        If Not _dateLista.ContainsKey(_dInd) Then
                            _dateLista(_dInd) = New DTOHorarioDatas
                        End If

                        Dim dtmp As DTOHorarioDatas = _dateLista(_dInd)

                        dtmp.Data = dia


                        dtmp.DetalhesHorario = New List(Of DTOHorarioDatasDetalhes)

                        ' There is no Sunday property, so a Sunday cell is built but not attached
                        ' to the row.
                        Select Case dia.DayOfWeek
                            Case DayOfWeek.Monday
                                semana.Segunda = dtmp
                            Case DayOfWeek.Tuesday
                                semana.Terca = dtmp
                            Case DayOfWeek.Wednesday
                                semana.Quarta = dtmp
                            Case DayOfWeek.Thursday
                                semana.Quinta = dtmp
                            Case DayOfWeek.Friday
                                semana.Sexta = dtmp
                            Case DayOfWeek.Saturday
                                semana.Sabado = dtmp
                        End Select

                        Continue For

                    End If


                    ' Several slots can share a day and period, for example one per shift, and
                    ' their details are appended to the same cell.
                    For Each r As DataRow In row
                        Dim semana As DTOHorarioSemanal
                        Dim _tmp As Integer = CInt(r(HorarioData.Columns.TempoLectivo))

                        If Not tempos.ContainsKey(_tmp) Then
                            tempos(_tmp) = New DTOHorarioSemanal
                        End If
                        semana = tempos(_tmp)
                        semana.Tempo = _tmp
                        semana.FK_Turma = idTurma

                        Dim detalhes As New List(Of DTOHorarioDatasDetalhes)

                        ' The same Select on the slot's offer and shift is repeated inside the
                        ' loop for each index. For whole-offer slots the shift is 0, which matches
                        ' the rows appended earlier.
                        For indiceLinha As Integer = 0 To _dse2.Tables(0).Select("Fk_OfertaCurricular = " & CInt(r(HorarioData.Columns.Fk_OfertaCurricular)) & _
                                                                         " AND Pk_OfertaTurno = " & CInt(r(HorarioData.Columns.Fk_OfertaTurno))).Length - 1

                            Dim row2 As DataRow = _
                                _dse2.Tables(0).Select("Fk_OfertaCurricular = " & CInt(r(HorarioData.Columns.Fk_OfertaCurricular)) & _
                                                                             " AND Pk_OfertaTurno = " & CInt(r(HorarioData.Columns.Fk_OfertaTurno)))(indiceLinha)

                            Dim _lTurno As Integer = CInt(row2("Numero"))
                            Dim _sigla As String = ""
                            Dim salaa As String = ""
                            ' The shift suffix is added only when the offer has several rows in
                            ' _dse2, which gives a label such as "Mat T(2)". A single-shift offer,
                            ' or shift number 0, shows the plain abbreviation.
                            If _dse2.Tables(0).Select("Fk_OfertaCurricular = " & CInt(r(HorarioData.Columns.Fk_OfertaCurricular)) & "").Length > 1 Then

                                If _lTurno = 0 Then
                                    _sigla = CStr(row2("Sigla"))
                                Else
                                    _sigla = CStr(row2("Sigla")) & " T(" & _lTurno & ")"
                                End If


                            Else
                                _sigla = CStr(row2("Sigla"))

                            End If

                            ' A room id missing from the dictionary leaves the room abbreviation
                            ' empty.
                            If _sala.ContainsKey(r(HorarioData.Columns.Fk_Sala)) Then
                                salaa = _sala(r(HorarioData.Columns.Fk_Sala)).Abreviatura
                            End If

                            detalhes.Add(New DTOHorarioDatasDetalhes(r(HorarioData.Columns.Pk_HorarioDatas), r(HorarioData.Columns.Fk_OfertaTurno), _
                                                                 _sigla, r(HorarioData.Columns.Fk_Sala), _
                                                                salaa, r(HorarioData.Columns.Fk_OfertaCurricular)))


                        Next

                        Dim _ind As String = dia.ToShortDateString & _tmp

                        If Not _dateLista.ContainsKey(_ind) Then
                            _dateLista(_ind) = New DTOHorarioDatas
                        End If

                        Dim dtmp As DTOHorarioDatas = _dateLista(_ind)

                        dtmp.Data = dia
                        ' Unlike the empty case, the existing detail list is extended rather than
                        ' replaced, so the details of every slot in the cell are kept.
                        dtmp.DetalhesHorario.AddRange(detalhes)

                        Select Case dia.DayOfWeek
                            Case DayOfWeek.Monday
                                semana.Segunda = dtmp
                            Case DayOfWeek.Tuesday
                                semana.Terca = dtmp
                            Case DayOfWeek.Wednesday
                                semana.Quarta = dtmp
                            Case DayOfWeek.Thursday
                                semana.Quinta = dtmp
                            Case DayOfWeek.Friday
                                semana.Sexta = dtmp
                            Case DayOfWeek.Saturday
                                semana.Sabado = dtmp
                        End Select

                    Next

                Next

            Next

            ' Each DTOHorarioSemanal is created on the first day, in ascending period order, the
            ' first time its period is visited.
            Return tempos.Values.ToList



        End Function

        ''' <summary>
        ''' A flat record of one lesson, as built by DaHorarioDia.
        ''' </summary>
        Public Class Horario

            Public Property Dia As DateTime
            Public Property HoraInicio As String
            Public Property HoraTermo As String
            Public Property NumeroTurno As Integer
            Public Property FK_Professor As Integer
            Public Property FK_Turma As Integer
            Public Property FK_Disciplina As Integer
            Public Property Professor As String
            Public Property Disciplina As String
            Public Property DisciplinaExtenso As String
            Public Property Sala As String
            Public Property Ano As String
            Public Property Turma As String

            ''' <summary>
            ''' Dia keeps only the date part, and both times pass through UtilService.ListarHora
            ''' before they are stored.
            ''' </summary>
            Public Sub New(dia As DateTime, horainicio As String, horatermo As String, _
                           numeroTurno As Integer, fkProfessor As Integer, fkTurma As Integer, _
                           fkDisciplina As Integer, disciplina As String, sala As String, professor As String, _
                           disciplinaExtenso As String, ano As String, turma As String)

                Me.Dia = dia.Date
                Me.HoraInicio = UtilService.ListarHora(horainicio)
                Me.HoraTermo = UtilService.ListarHora(horatermo)
                Me.FK_Professor = fkProfessor
                Me.FK_Turma = fkTurma
                Me.FK_Disciplina = fkDisciplina
                Me.Disciplina = disciplina
                Me.NumeroTurno = numeroTurno
                Me.Professor = professor
                Me.DisciplinaExtenso = disciplinaExtenso
                Me.Ano = ano
                Me.Turma = turma
                Me.Sala = sala

            End Sub

        End Class

        ''' <summary>
        ''' Loads the first HorarioData whose Fk_Sala equals the id. IsNew stays true when none
        ''' matched, which means no slot refers to the room.
        ''' </summary>
        Public Function VerificaPodeApagarSala(IDSala As Integer) As Boolean
            Dim h As New HorarioData(HorarioData.Columns.Fk_Sala, IDSala)

            If h.IsNew Then Return True

            Return False
        End Function

        ''' <summary>
        ''' Repeats a week grid, as returned by DaListaHorario, on every date from the Monday after
        ''' that week up to dataTermoTerPeriodo inclusive. The first entry's Sabado cell must be
        ''' set, because its date fixes the start, and its FK_Turma chooses the class whose later
        ''' slots are deleted. Sundays, and days that UtilService.DiaFeriado flags, get no slots.
        ''' </summary>
        Public Sub CopiaHorarioParaFuturo(listaOriginal As List(Of DTOHorarioSemanal), dataTermoTerPeriodo As Date)

            Dim _util As New UtilService


            If listaOriginal.Count = 0 Then Return

            ' Saturday plus two days is the following Monday. For example, if the week's Sabado is
            ' day N, copying starts on day N+2.
            Dim _iniCopia As Date = listaOriginal(0).Sabado.Data.AddDays(2)

            Dim _listaNew As New HorarioDataCollection

            ' Existing slots from that Monday onward are removed before copying, so a repeated run
            ' does not duplicate them. If dataTermoTerPeriodo is earlier than the start, the loop
            ' below does not run, but this deletion has already happened.
            ApagaRegistosApartirDe(_iniCopia, listaOriginal(0).FK_Turma)

            ' DateDiff counts whole days, and the loop includes both ends, so a start and end six
            ' days apart cover seven days.
            For ij As Integer = 0 To DateDiff(DateInterval.Day, _iniCopia, dataTermoTerPeriodo)

                Dim _iDia As DateTime = _iniCopia.AddDays(ij)

                If _util.DiaFeriado(_iDia) Then Continue For

                For Each horarioSemanal As DTOHorarioSemanal In listaOriginal
                    Dim _listaDetalhe As New List(Of DTOHorarioDatasDetalhes)

                    Select Case _iDia.DayOfWeek
                        Case DayOfWeek.Monday
                            _listaDetalhe = horarioSemanal.Segunda.DetalhesHorario
                        Case DayOfWeek.Tuesday
                            _listaDetalhe = horarioSemanal.Terca.DetalhesHorario
                        Case DayOfWeek.Wednesday
                            _listaDetalhe = horarioSemanal.Quarta.DetalhesHorario
                        Case DayOfWeek.Thursday
                            _listaDetalhe = horarioSemanal.Quinta.DetalhesHorario
                        Case DayOfWeek.Friday
                            _listaDetalhe = horarioSemanal.Sexta.DetalhesHorario
                        Case DayOfWeek.Saturday
                            _listaDetalhe = horarioSemanal.Sabado.DetalhesHorario
                        Case DayOfWeek.Sunday
                            ' Continue For moves to the next grid row, so a Sunday adds nothing.
                            Continue For
                    End Select

                    For Each detalhe As DTOHorarioDatasDetalhes In _listaDetalhe

                        ' Each copy is a new row; slot ids from the original week are not reused.
                        Dim hdata As New HorarioData()
                        hdata.Data = _iDia
                        hdata.Fk_OfertaTurno = detalhe.Fk_OfertaTurno
                        hdata.Fk_Sala = detalhe.FK_Sala
                        hdata.Fk_Turma = horarioSemanal.FK_Turma
                        hdata.TempoLectivo = horarioSemanal.Tempo
                        hdata.Fk_OfertaCurricular = detalhe.FK_OfertaCurricular

                        _listaNew.Add(hdata)

                    Next

                Next


            Next
            ' All copies are written in one BatchSave after the loop.
            _listaNew.BatchSave()
        End Sub

        ''' <summary>
        ''' Each DTO's PK_Sala loads the matching Sala, whose abbreviation and SalaX are then
        ''' overwritten. Save writes each room in its own call.
        ''' </summary>
        Public Sub GravaSalas(L As List(Of DTOHorarioSala))
            For Each t In L
                Dim e As New Sala(t.PK_Sala)
                e.Abreviatura = t.Abreviatura
                e.SalaX = t.Sala
                e.Save()
            Next
        End Sub

        ''' <summary>
        ''' Saves the slots of one grid cell. Each detail's PK_HorarioDatas loads its HorarioData,
        ''' which is then given the cell's date, the class, the period, and the detail's shift, room
        ''' and offer; BatchSave runs once at the end.
        ''' </summary>
        Public Sub CriarDisciplinaSenaoExistir(horario As DTOHorarioDatas, fkTurma As Integer, tempo As Integer)

            Dim novoHorario As New HorarioDataCollection

            For Each diasemana As DTOHorarioDatasDetalhes In horario.DetalhesHorario
                Dim item As New HorarioData(diasemana.PK_HorarioDatas)

                item.Data = horario.Data
                item.Fk_OfertaTurno = diasemana.Fk_OfertaTurno
                item.Fk_Sala = diasemana.FK_Sala
                item.Fk_Turma = fkTurma
                item.TempoLectivo = tempo
                item.Fk_OfertaCurricular = diasemana.FK_OfertaCurricular

                novoHorario.Add(item)

            Next

            novoHorario.BatchSave()

        End Sub

        ''' <summary>
        ''' Deletes the slots whose ids are in the list with a single DELETE that uses an IN filter.
        ''' </summary>
        Public Sub ApagaDisciplinaSeNaoChecked(idsHorario As List(Of Integer))
            DAL.DB.Delete().From(HorarioData.Schema) _
                .Where(HorarioData.Columns.Pk_HorarioDatas).In(idsHorario).Execute()
        End Sub

        ''' <summary>
        ''' Removes the room by id; VerificaPodeApagarSala reports whether any slot still refers to
        ''' it.
        ''' </summary>
        Public Sub ApagaSala(IDSala As Integer)
            Sala.Delete(IDSala)
        End Sub

        ''' <summary>
        ''' Deletes every slot of the class dated on or after data; CopiaHorarioParaFuturo calls it
        ''' before writing its copies.
        ''' </summary>
        Private Sub ApagaRegistosApartirDe(data As DateTime, idTurma As Integer)
            DAL.DB.Delete().From(HorarioData.Schema) _
                .Where(HorarioData.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .And(HorarioData.Columns.Data).IsGreaterThanOrEqualTo(data).Execute()
        End Sub

        ''' <summary>
        ''' Deletes the class's slots whose Data equals the given value exactly.
        ''' </summary>
        Public Sub ApagaRegistoDia(data As DateTime, idTurma As Integer, NomeFicheiro As String, Ficheiro As Byte())
            DAL.DB.Delete().From(HorarioData.Schema) _
                .Where(HorarioData.Columns.Fk_Turma).IsEqualTo(idTurma) _
                .And(HorarioData.Columns.Data).IsEqualTo(data).Execute()
        End Sub

        ''' <summary>
        ''' Deletes the class's slots on every date from dataInicio to DataFim inclusive that falls
        ''' on the same weekday as dataInicio, with one DELETE per matching date. Example: starting
        ''' on a Wednesday with DataFim 15 days later clears days 0, 7 and 14.
        ''' </summary>
        Public Sub ApagaRegistoDiaDaSemana(dataInicio As DateTime, DataFim As DateTime, idTurma As Integer, NomeFicheiro As String, Ficheiro As Byte())

            Dim DiaSemana As DayOfWeek = dataInicio.DayOfWeek

            For ii As Integer = 0 To DateDiff(DateInterval.Day, dataInicio, DataFim)

                Dim _dataTmp As DateTime = DateAdd(DateInterval.Day, ii, dataInicio)

                If _dataTmp.DayOfWeek = DiaSemana Then

                    DAL.DB.Delete().From(HorarioData.Schema) _
                        .Where(HorarioData.Columns.Fk_Turma).IsEqualTo(idTurma) _
                        .And(HorarioData.Columns.Data).IsEqualTo(_dataTmp).Execute()
                End If

            Next

        End Sub

    End Class


End Namespace
