' Builds the DataTable behind a per-period grade sheet for one discipline, with one row per
' enrolment line holding order number, name, grade text, absence count and module number, plus a
' legend column. DaListaAvaliacoesAlunos first loads the enrolments for the discipline's matriz in
' the school year, optionally limited to one class. It then counts absences in the date range with
' a hand-built SQL query, and fetches HabilitacoesRecorrente, their disciplines, their modules and
' the student identities in chunked IN queries, each level keyed by the ids of the level before.
' For each enrolment row it walks that chain with FiltroAluno predicates and picks one module
' record from the module count, the class's Fk_Ano and the period. It replaces an empty grade with
' an Alinea sigla, filters rows by situation and grade date, relabels situations 2, 3 and 4, and
' joins the used alineas into the legend before sorting by number or name.
Imports InovarMais.Core
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarRecorrenteDAL.SubSonicHelper


Namespace Services
    Partial Public Class ImpressoesServicesNew

#Region "Impressoes"

#Region "Pautas"

#Region "Avaliacoes"

#Region "Novas"

        ''' <summary>
        ''' Returns the sheet for disciplina disc in period periodo. idTurma always selects the
        ''' Turma whose Fk_Ano drives module selection, but it filters enrolments only when porTurma
        ''' is True. inicio and fim bound the absence count at both ends and feed the grade-date and
        ''' situation-date checks. nOrdem chooses sorting by Numero instead of Nome, and lSit lists
        ''' the enrolment situations to keep.
        ''' </summary>
        Public Function DaListaAvaliacoesAlunos(ByVal disc As DTODisciplinaParaImpressao, ByVal idTurma As Integer, ByVal porTurma As Boolean, ByVal periodo As Integer, ByVal anoLectivo As Integer, ByVal inicio As Date, ByVal fim As Date, ByVal nOrdem As Boolean, ByVal lSit As List(Of Integer)) As DataTable

            ' FiltroPauta carries the period and discipline into the FiltroAluno and three-record
            ' FiltroAlinea objects built below, so their Encontra predicate methods can read them
            ' while scanning lists.
            Dim filtro As New FiltroPauta
            filtro.periodo = periodo
            filtro.disc = disc

            ' This instance only runs the hand-built absence SQL against the Recorrente
            ' connection; the other queries go through SubSonic directly.
            Dim c As New UtilService


            ' Situation 4 is always added, so rows whose final situation is 4 pass the situation
            ' filter near the end whatever the caller sends. The Add goes into the caller's own
            ' list object. Calling again adds another 4, which Contains treats the same as one.
            lSit.Add(4)

            Dim result As New DataTable

            'Cria tabela de resultado
            With result
                ' The five columns match, in order, the values passed to Rows.Add for each kept
                ' enrolment; the Legenda column is appended only after the loop.
                .Columns.Add("Numero", GetType(Integer))
                .Columns.Add("Nome", GetType(String))
                .Columns.Add("Classificacao", GetType(String))
                .Columns.Add("Faltas", GetType(Integer))
                ' Modulo receives the module number chosen by the Select Case below, or 0 when no
                ' Case matched.
                .Columns.Add("Modulo", GetType(Integer))
                .AcceptChanges()
            End With


            ' The class is loaded even when porTurma is False, because its Fk_Ano is what the
            ' module-selection cases compare against. With porTurma False, students from other
            ' classes in the same year are still matched against this class's Fk_Ano.
            Dim t As New Turma(idTurma)

            'Vai buscar as matriculas dos alunos desta turma a esta disciplina
            Dim queryMatriculas As SubSonic.SqlQuery = DB.Select(Matricula.Columns.Pk_Matricula, Matricula.Columns.Fk_Aluno, Matricula.Columns.NumeroOrdemTurma, LinhaMatricula.Columns.Fk_SituacaoMatricula, LinhaMatricula.DataSituacaoColumn.QualifiedName).From(Matricula.Schema).InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn).InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn).Where(MatrizCurricular.Columns.Pk_MatrizCurricular).IsEqualTo(disc.IDMatriz).And(Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo)
            ' The select above returns one row per enrolment line whose OfertaCurricular belongs
            ' to disc.IDMatriz in anoLectivo, carrying the line's situation and situation date. A
            ' student with several matching lines gives several rows, and each row is processed
            ' separately in the loop below. When porTurma is True the extra condition narrows the
            ' rows to class idTurma.
            If porTurma Then
                queryMatriculas.And(Turma.Columns.Pk_Turma).IsEqualTo(idTurma)
            End If
            ' Tables(0) holds the single result set; its columns are read later by the Matricula
            ' and LinhaMatricula column names.
            Dim dtMatriculas As DataTable = queryMatriculas.ExecuteDataSet().Tables(0)
            'Acrescentar um campo tipo coluna na tabela, com o número de faltas dos alunos

            'Lista com os Ids das matriculas
            'Cria uma lista com o id das matriculas
            Dim lMatriculas As List(Of List(Of Integer)) = UtilService.GetSplitList(DataTables.Distinct(dtMatriculas, Matricula.Columns.Fk_Aluno).ToList)
            ' lMatriculas, just above, holds the distinct Fk_Aluno values cut by GetSplitList into
            ' sublists, each sent as one IN list, with the loops below concatenating the results.
            ' lIDMatriculas keeps the distinct Pk_Matricula values unsplit, for the absence query
            ' only.
            Dim lIDMatriculas As List(Of Integer) = DataTables.Distinct(dtMatriculas, Matricula.Columns.Pk_Matricula)

            ' Counts TempoTipoFalta rows per Fk_Matricula, reached through LinhaMatriculaFalta and
            ' limited to the discipline's matriz via OfertaTurno and OfertaCurricular. Both dates
            ' pass through ToShortDateString into CONVERT style 105 (dd-mm-yyyy), and the >= and
            ' <= make the range inclusive at both ends. The result has Fk_Matricula in column 0
            ' and the count in column 1. An enrolment with no absences in range produces no row at
            ' all.
            Dim sqlFaltas As String = DB.Select(LinhaMatricula.Columns.Fk_Matricula, String.Concat("COUNT(", TempoTipoFaltum.Columns.Pk_TempoTipoFalta, ")")).From(LinhaMatricula.Schema).InnerJoin(LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn, LinhaMatricula.Pk_LinhaMatriculaColumn).InnerJoin(TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn).InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn).InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn).BuildSqlStatement() & " Where " & LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(lIDMatriculas, "") & " AND " & LinhaMatriculaFaltum.Columns.DataFalta & " >= CONVERT(DATETIME, '" & inicio.ToShortDateString & "', 105) AND " & LinhaMatriculaFaltum.Columns.DataFalta & " <= CONVERT(DATETIME, '" & fim.ToShortDateString & "', 105) AND " & OfertaCurricular.Columns.Fk_MatrizCurricular & " = " & disc.IDMatriz & " GROUP BY " & LinhaMatricula.Columns.Fk_Matricula

            ' The statement runs through GetDataSet rather than a SubSonic executor because the
            ' WHERE and GROUP BY are appended as text after BuildSqlStatement.
            Dim dtFaltas As DataTable = c.GetDataSet(ConnString.SubsonicProviderHelpers.Recorrente, sqlFaltas).Tables(0)

            ' First level of the chain: every HabilitacoesRecorrente whose Fk_Aluno is one of the
            ' students, gathered sublist by sublist.
            Dim hR As New List(Of HabilitacoesRecorrente)
            For Each l As List(Of Integer) In lMatriculas
                hR.AddRange(DB.Select().From(HabilitacoesRecorrente.Schema).Where(HabilitacoesRecorrente.Columns.Fk_Aluno).In(l).ExecuteAsCollection(Of HabilitacoesRecorrenteCollection)().GetList())
            Next

            '*****************************************

            Dim lHR As List(Of List(Of Integer)) = UtilService.GetSplitList(Lists.Distinct(hR, HabilitacoesRecorrente.Columns.Pk_HabilitacoesRecorrente).ToList)

            ' Second level, keyed by the distinct Pk_HabilitacoesRecorrente of the first. A
            ' student with no HabilitacoesRecorrente contributes nothing here or further down.
            Dim hRD As New List(Of HabilitacoesRecorrenteDisciplina)
            For Each l As List(Of Integer) In lHR
                hRD.AddRange(DB.Select().From(HabilitacoesRecorrenteDisciplina.Schema).Where(HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente).In(l).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinaCollection)().GetList())
            Next

            '*****************************************

            Dim lHRD As List(Of List(Of Integer)) = UtilService.GetSplitList(Lists.Distinct(hRD, HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas).ToList)

            ' Third level: module records keyed by the distinct
            ' Pk_HabilitacoesRecorrenteDisciplinas of the second. The per-student subset is taken
            ' from this combined list inside the loop.
            Dim hRDM As New List(Of HabilitacoesRecorrenteDisciplinasModulo)
            For Each l As List(Of Integer) In lHRD
                hRDM.AddRange(DB.Select().From(HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(l).ExecuteAsCollection(Of HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList())
            Next

            '*****************************************

            Dim iA As New List(Of DALIDENT.IdentAluno)
            ' Identities are matched on Pk_IdentAluno using the same Fk_Aluno values, so an
            ' IdentAluno key is expected to equal the student's Fk_Aluno.
            For Each l As List(Of Integer) In lMatriculas
                iA.AddRange(DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(l).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)().GetList())
            Next

            '*** ALINEAS ***

            Dim aList As List(Of Alinea) = (New AlineaCollection).Load().GetList()

            ' aList, loaded whole just above, is the lookup for every Alinea match. useAlinea
            ' collects each Alinea that replaced a grade, repeats included, and feeds the legend
            ' after the loop.
            Dim useAlinea As New List(Of Alinea)

            'Percorre a lista de matriculas
            For Each rowMatricula As DataRow In dtMatriculas.Rows

                ' rAux carries the student's id and, once found, its hR and hRD. Its Encontra
                ' predicates can then match the next level of the chain for this student.
                Dim rAux As New FiltroPauta.FiltroAluno()
                rAux.filtro = filtro
                rAux.idAluno = rowMatricula.Item(Matricula.Columns.Fk_Aluno)
                ' These three columns are converted to Integer with no fallback, so they must hold
                ' values; only DataSituacao has a default.
                Dim idM As Integer = rowMatricula.Item(Matricula.Columns.Pk_Matricula)
                Dim numOrd As Integer = rowMatricula.Item(Matricula.Columns.NumeroOrdemTurma)
                Dim idSM As Integer = rowMatricula.Item(LinhaMatricula.Columns.Fk_SituacaoMatricula)
                ' DataSituacao falls back to 1 Jan 1900 through the Try extension when absent.
                ' That fallback is earlier than any fim after 1900, so a missing date still lets
                ' the AM/TR/EF relabelling below apply.
                Dim data As Date = rowMatricula.Try(LinhaMatricula.Columns.DataSituacao, New Date(1900, 1, 1)).Date

                ' The identity is looked up before the chain checks but used only when the row is
                ' added. Any student that passes the checks needs a match here, because ident.Nome
                ' is read then.
                Dim ident As DALIDENT.IdentAluno = iA.Find(AddressOf rAux.EncontraIdent)

                'Vai buscar as HabilitacoesRecorrente
                'Como tem de ter uma para poder exibir informação, basta verificar se existe ou não
                'Poderia ser sempre verdade...
                rAux.hR = hR.Find(AddressOf rAux.EncontraHabilitacao)
                ' Students with no HabilitacoesRecorrente are left out of the sheet entirely, not
                ' shown with an empty grade.
                If rAux.hR Is Nothing Then

                    Continue For

                End If

                '**********************************************************************************

                'Vai buscar as HabilitacoesRecorrenteDisciplina
                rAux.hRD = hRD.Find(AddressOf rAux.EncontraHabilitacaoDisciplina)
                ' When EncontraHabilitacaoDisciplina finds no record, the enrolment row is
                ' likewise left out.
                If rAux.hRD Is Nothing Then

                    Continue For

                End If

                '**********************************************************************************

                'Vai buscar as HabilitacoesRecorrenteDisciplinasModulo
                Dim listRecDiscMod As List(Of HabilitacoesRecorrenteDisciplinasModulo) = hRDM.FindAll(AddressOf rAux.EncontraModulos)

                ' FindAll yields a list, empty when no module record matches. An empty list
                ' matches none of the Case counts below, which leaves the defaults in place and
                ' leads to the date skip explained at dataNota.
                If listRecDiscMod Is Nothing Then

                    Continue For

                End If

                ' "0" is the value the cases treat as no grade recorded, which triggers the Alinea
                ' lookup. If no Case runs, it stays "0" with modulo 0.
                Dim nota As String = "0"

                Dim modulo As Integer = 0

                ' dataNota stays at Date's default, 1 Jan 0001, when no Case runs. That value is
                ' before any inicio and is not the 1900 marker, so the date check after the Select
                ' skips the row.
                Dim dataNota As Date

                '1º PERÍODO COM 1 AVALIAÇÃO

                Select Case True
                    ' Select Case True runs the first Case whose condition is True. The conditions
                    ' do not overlap, since each pairs a record count of 3, 6 or 9 with, for 6 and
                    ' 9, one Fk_Ano and one period. In every Case each Find must locate a record,
                    ' because Nota, Fk_Alinea, DataNota and Fk_Situacao are read straight from
                    ' Find's result. With three records, Fk_Ano is not consulted at all.
                    Case listRecDiscMod.Count = 3

                        '************

                        nota = listRecDiscMod.Find(AddressOf rAux.EncontraNota).Nota

                        ' A grade of "0" means the module has no numeric grade. The module's
                        ' Fk_Alinea, when set, supplies a sigla shown in its place, and that
                        ' Alinea is added to useAlinea for the legend.
                        If nota = "0" Then

                            ' r shares the same FiltroPauta, and r.idAlinea is assigned before
                            ' EncontraAlinea scans aList with it.
                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea
                            r.filtro = filtro

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf r.EncontraModulo).Fk_Alinea

                            ' An unset Fk_Alinea leaves "0" as the printed grade. When it is set,
                            ' a matching Alinea must exist in aList, because its Sigla is read
                            ' from the match.
                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf rAux.EncontraData).DataNota

                        ' The module's situation overrides the enrolment line's situation only
                        ' when it is set. The later lSit filter and the AM/TR/EF labels then use
                        ' whichever value is final.
                        Dim idSR1 = listRecDiscMod.Find(AddressOf rAux.EncontraSituacao).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If


                        ' With three records the module number simply copies the period, so
                        ' periodo 2 gives modulo 2.
                        modulo = periodo

                    ' Six records with Fk_Ano Nivel_ID_Mais_10 map periods 1, 2 and 3 to modules
                    ' 1, 2 and 3. The class-level predicates named after count, Ano and period,
                    ' not rAux, choose which of the student's records is read.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10 And periodo = 1

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano14Periodo1).Nota

                        If nota = "0" Then

                            ' This FiltroAlinea variant is created without assigning filtro; only
                            ' idAlinea is set before EncontraAlinea runs over aList.
                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano14Periodo1

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano14Periodo1).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano14Periodo1).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano14Periodo1).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        ' Here modulo is a fixed number for the case rather than a copy of
                        ' periodo.
                        modulo = 1

                    ' Same six-record layout for Nivel_ID_Mais_10, second period, giving module 2.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10 And periodo = 2

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano14Periodo2).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano14Periodo2

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano14Periodo2).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano14Periodo2).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano14Periodo2).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 2

                    ' Same six-record layout for Nivel_ID_Mais_10, third period, giving module 3.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10 And periodo = 3


                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano14Periodo3).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano14Periodo3

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano14Periodo3).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano14Periodo3).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano14Periodo3).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 3

                    ' Six records with Nivel_ID_Mais_11 map periods 1, 2 and 3 to modules 4, 5 and
                    ' 6, so period 1 here prints modulo 4.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11 And periodo = 1

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano15Periodo1).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano15Periodo1

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano15Periodo1).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano15Periodo1).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano15Periodo1).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 4

                    ' Nivel_ID_Mais_11, second period of the six-record layout, giving module 5.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11 And periodo = 2

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano15Periodo2).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano15Periodo2

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano15Periodo2).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano15Periodo2).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano15Periodo2).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 5

                    ' Nivel_ID_Mais_11, third period of the six-record layout, giving module 6.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11 And periodo = 3

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano15Periodo3).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano15Periodo3

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano15Periodo3).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano15Periodo3).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano15Periodo3).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 6

                    ' Six records with Nivel_ID_Mais_12 also map periods 1, 2 and 3 to modules 4,
                    ' 5 and 6, the same numbers Nivel_ID_Mais_11 gets.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12 And periodo = 1

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano16Periodo1).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano16Periodo1

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano16Periodo1).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano16Periodo1).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano16Periodo1).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 4

                    ' Nivel_ID_Mais_12, second period of the six-record layout, giving module 5.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12 And periodo = 2

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano16Periodo2).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano16Periodo2

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano16Periodo2).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano16Periodo2).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano16Periodo2).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 5

                    ' Nivel_ID_Mais_12, third period of the six-record layout, giving module 6.
                    Case listRecDiscMod.Count = 6 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12 And periodo = 3

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos6Ano16Periodo3).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea6Ano16Periodo3

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos6Ano16Periodo3).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos6Ano16Periodo3).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos6Ano16Periodo3).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 6

                    ' Nine records split into three groups: Nivel_ID_Mais_10 gives modules 1 to 3,
                    ' Nivel_ID_Mais_11 gives 4 to 6, and Nivel_ID_Mais_12 gives 7 to 9. Period 1
                    ' takes the first of each group, so period 3 with Nivel_ID_Mais_12 gives
                    ' module 9.
                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10 And periodo = 1

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano14Periodo1).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano14Periodo1

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano14Periodo1).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano14Periodo1).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano14Periodo1).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 1

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10 And periodo = 2

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano14Periodo2).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano14Periodo2

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano14Periodo2).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano14Periodo2).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano14Periodo2).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 2

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_10 And periodo = 3

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano14Periodo3).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano14Periodo3

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano14Periodo3).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano14Periodo3).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano14Periodo3).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 3

                    ' Nivel_ID_Mais_11 in the nine-record layout starts at module 4 for period 1.
                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11 And periodo = 1

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano15Periodo1).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano15Periodo1

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano15Periodo1).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano15Periodo1).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano15Periodo1).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 4

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11 And periodo = 2

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano15Periodo2).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano15Periodo2

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano15Periodo2).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano15Periodo2).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano15Periodo2).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 5

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_11 And periodo = 3

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano15Periodo3).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano15Periodo3

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano15Periodo3).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano15Periodo3).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano15Periodo3).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 6
                        '********************************

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12 And periodo = 1

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano16Periodo1).Nota

                        ' This is the Nivel_ID_Mais_12, period 1 case of the nine-record layout,
                        ' the first of the three that go beyond module 6.
                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano16Periodo1

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano16Periodo1).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano16Periodo1).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano16Periodo1).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        ' Module 7 opens the Nivel_ID_Mais_12 group in the nine-record layout;
                        ' periods 2 and 3 follow with 8 and 9.
                        modulo = 7

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12 And periodo = 2

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano16Periodo2).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano16Periodo2

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano16Periodo2).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano16Periodo2).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano16Periodo2).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 8

                    Case listRecDiscMod.Count = 9 And t.Fk_Ano = Nivel_IdadeEnum.Nivel_ID_Mais_12 And periodo = 3

                        '************

                        nota = listRecDiscMod.Find(AddressOf NotaModulos9Ano16Periodo3).Nota

                        If nota = "0" Then

                            Dim r As New FiltroPauta.FiltroAluno.FiltroAlinea9Ano16Periodo3

                            'Vai buscar o Fk_Alinea
                            r.idAlinea = listRecDiscMod.Find(AddressOf AlineaModulos9Ano16Periodo3).Fk_Alinea

                            If Not r.idAlinea = Nothing Then

                                'Dá Load dos dados da Alinea
                                Dim a As Alinea = aList.Find(AddressOf r.EncontraAlinea)

                                'Adiciona à lista de Alineads para o Legenda
                                useAlinea.Add(a)

                                'E a Nota fica
                                nota = a.Sigla

                            End If
                        End If

                        '******************

                        dataNota = listRecDiscMod.Find(AddressOf DataModulos9Ano16Periodo3).DataNota

                        Dim idSR1 = listRecDiscMod.Find(AddressOf SituacaoModulos9Ano16Periodo3).Fk_Situacao

                        If Not idSR1 = Nothing Then

                            idSM = idSR1

                        End If

                        modulo = 9


                End Select

                ' The filter uses the final idSM, possibly replaced by the module's situation,
                ' against lSit plus the 4 added at the top. For example, lSit {1} keeps situations
                ' 1 and 4 and drops 2 and 3.
                If Not lSit.Contains(idSM) Then

                    Continue For

                End If

                ' A grade dated before inicio drops the row, except for the 1 Jan 1900 marker;
                ' grades after fim are not dropped. For example, with inicio on 15 Sep a DataNota
                ' of 10 Sep skips the student, while a DataNota of 1 Jan 1900 keeps them.
                If dataNota < inicio And dataNota <> New Date(1900, 1, 1) Then

                    Continue For

                End If

                ' DataTable.Select filters the absence table on Fk_Matricula. At most one row is
                ' expected per enrolment because the SQL groups by that column.
                Dim aR = dtFaltas.Select(LinhaMatricula.Columns.Fk_Matricula & " = " & idM)

                Dim numFaltas As Integer = 0
                If aR.Length > 0 Then

                    ' Column 1 holds the COUNT. For example, enrolment 120 with five absence
                    ' records in range gives 5, while an enrolment with none has no row and keeps
                    ' 0.
                    numFaltas = CType(aR(0)(1), Integer)

                End If


                ' Situations 2, 3 and 4 replace the grade with AM, TR or EF, but only when the
                ' enrolment line's DataSituacao falls on or before fim's date. The situation may
                ' come from the module, while the date always comes from the enrolment line. For
                ' example, idSM 3 with DataSituacao after fim leaves the grade or sigla unchanged.
                If idSM = 2 AndAlso data.Date <= fim.Date Then

                    nota = "AM"

                End If

                If idSM = 3 AndAlso data.Date <= fim.Date Then

                    nota = "TR"

                End If

                If idSM = 4 AndAlso data.Date <= fim.Date Then

                    nota = "EF"

                End If

                ' Values follow the column order Numero, Nome, Classificacao, Faltas and Modulo,
                ' and ident must be non-null here.
                result.Rows.Add(numOrd, ident.Nome, nota, numFaltas, modulo)

            Next

            ' All added rows are marked unchanged before the legend column is attached.
            result.AcceptChanges()

            Dim legenda As String = ""

            ' Each distinct entry of useAlinea is written once, ordered by Sigla. With siglas B
            ' and A used, legenda reads "A - <Descricao>; B - <Descricao>; " with a trailing
            ' separator. When no alinea replaced a grade, the legend stays empty.
            For Each a In useAlinea.Distinct.OrderBy(Function(q) q.Sigla)

                legenda &= a.Sigla & " - " & a.Descricao & "; "

            Next

            ' The AddColumn extension attaches the finished legend text under the name Legenda,
            ' after every row has been added.
            result.AddColumn("Legenda", legenda)

            ' Sort returns an object whose ToTable builds the returned DataTable. Numero holds
            ' NumeroOrdemTurma values and Nome holds the identity's name.
            If nOrdem Then

                Return result.Sort("Numero", True).ToTable

            Else

                Return result.Sort("Nome", True).ToTable

            End If

        End Function

#End Region

#End Region

#End Region

#End Region


    End Class

End Namespace
