' Builds the DataTables behind printed student records, and checks whether an enrolment counts as
' annulled at a given date. FichaInformacao is the main path. A join query selects the student's
' enrolment lines for one class and school year, and a hand-built SQL query counts absences per
' line. The student's grade record and module grades are loaded up front and matched in memory,
' line by line, into one output row per subject. ImprimirFotoAluno returns a one-column table
' holding the student's photo when one is stored. The annulment checks load every line of one
' enrolment and compare the number of annulled lines with the total.
Imports InovarMais.Core.Extensions
Imports InovarMais.Core.Enumerados.Documentos.TipoOrigem
Imports ServiceStack.Text

Namespace Services
Partial Public Class ImpressoesServicesNew

    ''' <summary>
    ''' True when every enrolment line of idMatricula is annulled by DataReferencia. It loads all
    ''' lines, filters them with the per-line EAnulacaoAverbamento overload and compares the two
    ''' counts. An enrolment with no lines gives 0 = 0 and so returns True. Example: 3 lines, 2
    ''' annulled by the reference date, so 3 &lt;&gt; 2 and the result is False.
    ''' </summary>
    Private Function EExcluidoPorFaltasAverbamento(ByVal idMatricula As Integer, ByVal DataReferencia As DateTime) As Boolean
        'retorna true quando todas as linhas da matrícula são excluidas

        Dim linhas = (New GalmelioRecorrenteDAL.DAL.LinhaMatriculaCollection).Where(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load.GetList
        ' The lambda passes a LinhaMatricula, so overload resolution picks the per-line check
        ' rather than the Integer overload.
        Dim linhasExcluidas As List(Of GalmelioRecorrenteDAL.DAL.LinhaMatricula) = linhas.FindAll(Function(it) EAnulacaoAverbamento(it, DataReferencia))

        Return linhas.Count = linhasExcluidas.Count

    End Function


    ''' <summary>
    ''' Integer overload with the same body as EExcluidoPorFaltasAverbamento: it loads all lines of
    ''' the enrolment and counts the annulled ones. It returns True when the counts match, which
    ''' includes an enrolment with no lines.
    ''' </summary>
    Private Function EAnulacaoAverbamento(ByVal idMatricula As Integer, ByVal DataReferencia As DateTime) As Boolean
        'retorna true quando TODAS AS Linhas  estão excluidas
        Dim linhas = (New GalmelioRecorrenteDAL.DAL.LinhaMatriculaCollection).Where(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Fk_Matricula, idMatricula).Load.GetList
        ' Here the lambda argument is a LinhaMatricula, so this call resolves to the per-line
        ' overload and does not recurse into the Integer overload it sits in.
        Dim linhasExcluidas As List(Of GalmelioRecorrenteDAL.DAL.LinhaMatricula) = linhas.FindAll(Function(it) EAnulacaoAverbamento(it, DataReferencia))


        Return linhas.Count = linhasExcluidas.Count

    End Function

    ''' <summary>
    ''' True when the enrolment line is annulled (situation 2) with its situation date on or before DataReferencia.
    ''' </summary>
    Private Function EAnulacaoAverbamento(ByVal linha As GalmelioRecorrenteDAL.DAL.LinhaMatricula, ByVal DataReferencia As DateTime) As Boolean
        ' Both conditions must hold. Example: a line with situation 2 and DataSituacao on 10
        ' March, checked against 1 March, gives False, so that line still counts as active at the
        ' reference date.
        Return linha.Fk_SituacaoMatricula = 2 AndAlso linha.DataSituacao <= DataReferencia
    End Function

    ''' <summary>
    ''' Returns a table with a single Byte() column, Foto. It holds one row with the stored image
    ''' when an Imagem exists for the student and no rows otherwise, so a report bound to it finds
    ''' the column either way.
    ''' </summary>
    Public Function ImprimirFotoAluno(ByVal IDAluno As Integer) As DataTable

        Dim finalTable As New DataTable
        finalTable.Columns.Add("Foto", GetType(Byte()))
        finalTable.AcceptChanges()

        ' The constructor looks up the Imagem by Fk_Aluno; the IsNew check below treats a record
        ' that was not loaded as "no stored photo".
        Dim Fotoaluno As New GalmelioRecorrenteDAL.DALIMAGENS.Imagem(GalmelioRecorrenteDAL.DALIMAGENS.Imagem.Columns.Fk_Aluno, IDAluno)

        If Not Fotoaluno.IsNew Then
            With finalTable
                .Rows.Add(Fotoaluno.ImagemX)
                .AcceptChanges()
            End With
        End If

        Return finalTable

    End Function

    ''' <summary>
    ''' Lays out one Disciplina column followed by four blocks of nine columns, suffixed 1 to 4.
    ''' Each block repeats school year, year label, class, order number, three term grades, final
    ''' result and enrolment key, so four years fit side by side in 37 columns.
    ''' </summary>
    Public Function ImprimeRegistoBiograficoAluno(ByVal idAluno As Integer) As DataTable
        Dim finalTable As New DataTable
        Dim linhas As DataTable
        Dim matriculas As GalmelioRecorrenteDAL.DAL.MatriculaCollection

        finalTable.Columns.Add("Disciplina", GetType(String))
        For I = 1 To 4
            finalTable.Columns.Add("AnoEscolar" & I, GetType(String))     '1º Ano
            finalTable.Columns.Add("Ano" & I, GetType(String))            '2013/2014
            finalTable.Columns.Add("Turma" & I, GetType(String))          '6ºB
            finalTable.Columns.Add("NumeroOrdem" & I, GetType(String))    '55
            finalTable.Columns.Add("PrimeiroPeriodo" & I, GetType(String))
            finalTable.Columns.Add("SegundoPeriodo" & I, GetType(String))
            finalTable.Columns.Add("TerceiroPeriodo" & I, GetType(String))
            finalTable.Columns.Add("ResultadoFinal" & I, GetType(String))
            finalTable.Columns.Add("PK_Matricula" & I, GetType(Integer))
        Next

        finalTable.AcceptChanges()

        ' Loads every enrolment of the student, with no filter on school year.
        matriculas = (New GalmelioRecorrenteDAL.DAL.MatriculaCollection).Where(GalmelioRecorrenteDAL.DAL.Matricula.Columns.Fk_Aluno, idAluno).Load()

        Return linhas

    End Function


    ''' <summary>
    ''' Produces one row per enrolment line of the student in class idTurma and year anoLectivo that
    ''' has a matching grade record. Each row carries the student's name and process number, the
    ''' subject's full name, nine fixed module labels, nine module grades, and the unjustified and
    ''' justified absence counts between inicio and fim.
    ''' </summary>
    Public Function FichaInformacao(ByVal idAluno As Integer, ByVal anoLectivo As Integer, ByVal inicio As DateTime, ByVal fim As DateTime, idTurma As Integer) As DataTable


        Dim nomeDisciplinas As List(Of GalmelioRecorrenteDAL.DAL.Disciplina)
        Dim faltas As DataTable
        Dim aluno As GalmelioRecorrenteDAL.DALIDENT.IdentAluno
        Dim resultados As DataTable
        Dim strSQL As String
        Dim util As New UtilService


        aluno = New GalmelioRecorrenteDAL.DALIDENT.IdentAluno(idAluno)


        ' Campo1 to Campo9 hold the fixed labels "Mod. 1" to "Mod. 9", and Campo23 to Campo31 hold
        ' the matching grades. Rows.Add at the end fills columns by position, so the order of
        ' these Columns.Add calls must match the order of the values there.
        resultados = New DataTable
        resultados.Columns.Add("Nome", GetType(String))
        resultados.Columns.Add("NumProcesso", GetType(String))
        resultados.Columns.Add("Disciplina", GetType(String))
        resultados.Columns.Add("Campo1", GetType(String))
        resultados.Columns.Add("Campo2", GetType(String))
        resultados.Columns.Add("Campo3", GetType(String))
        resultados.Columns.Add("Campo4", GetType(String))
        resultados.Columns.Add("Campo5", GetType(String))
        resultados.Columns.Add("Campo6", GetType(String))
        resultados.Columns.Add("Campo7", GetType(String))
        resultados.Columns.Add("Campo8", GetType(String))
        resultados.Columns.Add("Campo9", GetType(String))
        resultados.Columns.Add("Campo23", GetType(String))
        resultados.Columns.Add("Campo24", GetType(String))
        resultados.Columns.Add("Campo25", GetType(String))
        resultados.Columns.Add("Campo26", GetType(String))
        resultados.Columns.Add("Campo27", GetType(String))
        resultados.Columns.Add("Campo28", GetType(String))
        resultados.Columns.Add("Campo29", GetType(String))
        resultados.Columns.Add("Campo30", GetType(String))
        resultados.Columns.Add("Campo31", GetType(String))
        resultados.Columns.Add("FaltasInjustificadas", GetType(String))
        resultados.Columns.Add("FaltasJustificadas", GetType(String))
        resultados.AcceptChanges()


        Dim disciplinas As DataTable

        ' Each row of this join is one enrolment line with its enrolment, subject and option
        ' group, reached through shift offer, curricular offer and curricular matrix. The Turma
        ' join restricts lines to the requested class and school year. Because all joins are
        ' inner, a line missing any link in that chain is left out.
        disciplinas = GalmelioRecorrenteDAL.DAL.DB.Select(GalmelioRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula,
                                GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Pk_LinhaMatricula,
                                GalmelioRecorrenteDAL.DAL.MatrizCurricular.Columns.Fk_Disciplina,
                                GalmelioRecorrenteDAL.DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar) _
                                .From(GalmelioRecorrenteDAL.DAL.Matricula.Schema).InnerJoin(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Fk_MatriculaColumn,
                                                                                          GalmelioRecorrenteDAL.DAL.Matricula.Pk_MatriculaColumn) _
                                .InnerJoin(GalmelioRecorrenteDAL.DAL.OfertaTurno.Pk_OfertaTurnoColumn,
                                           GalmelioRecorrenteDAL.DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                                           .InnerJoin(GalmelioRecorrenteDAL.DAL.OfertaCurricular.Pk_OfertaCurricularColumn,
                                                      GalmelioRecorrenteDAL.DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                                                      .InnerJoin(GalmelioRecorrenteDAL.DAL.MatrizCurricular.Pk_MatrizCurricularColumn,
                                                                 GalmelioRecorrenteDAL.DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
                                                                 .InnerJoin(GalmelioRecorrenteDAL.DAL.Disciplina.Pk_DisciplinaColumn,
                                                                            GalmelioRecorrenteDAL.DAL.MatrizCurricular.Fk_DisciplinaColumn) _
                                                                            .InnerJoin(GalmelioRecorrenteDAL.DAL.Turma.Pk_TurmaColumn,
                                                                                       GalmelioRecorrenteDAL.DAL.OfertaCurricular.Fk_TurmaColumn) _
                                .Where(GalmelioRecorrenteDAL.DAL.Matricula.Columns.Fk_Aluno).IsEqualTo(idAluno).And(GalmelioRecorrenteDAL.DAL.Turma.Columns.AnoLectivo).IsEqualTo(anoLectivo).And(GalmelioRecorrenteDAL.DAL.Turma.Columns.Pk_Turma).IsEqualTo(idTurma).ExecuteDataSet.Tables(0)


        ' The distinct enrolment and subject keys feed IN lists, so each subject name is fetched
        ' once rather than once per line.
        Dim idMatriculas = InovarMais.Core.Extensions.Data.DataTables.Distinct(disciplinas, GalmelioRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula)

        Dim IDsdisciplinas = InovarMais.Core.Extensions.Data.DataTables.Distinct(disciplinas, GalmelioRecorrenteDAL.DAL.MatrizCurricular.Columns.Fk_Disciplina)

        nomeDisciplinas = GalmelioRecorrenteDAL.DAL.DB.Select().From(GalmelioRecorrenteDAL.DAL.Disciplina.Schema).Where(GalmelioRecorrenteDAL.DAL.Disciplina.Columns.Pk_Disciplina).In(IDsdisciplinas).ExecuteAsCollection(Of GalmelioRecorrenteDAL.DAL.DisciplinaCollection)().GetList

        Dim matriculas As GalmelioRecorrenteDAL.DAL.MatriculaCollection
        matriculas = GalmelioRecorrenteDAL.DAL.DB.Select().From(GalmelioRecorrenteDAL.DAL.Matricula.Schema).Where(GalmelioRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula).In(idMatriculas).ExecuteAsCollection(Of GalmelioRecorrenteDAL.DAL.MatriculaCollection)()

        ' Counts absences per enrolment line and absence type, keeping only types 1 and 4.
        ' Grouping by both keys leaves at most one row per line and type, with the count in the
        ' third column. The WHERE clause is appended as text to the built statement. CONVERT style
        ' 105 reads dd-mm-yyyy, so ToShortDateString must give that form under the running
        ' culture. Both bounds become midnight of their date, so an absence stored with a time
        ' after 00:00 on fim's date falls outside the range.
        strSQL = GalmelioRecorrenteDAL.DAL.DB.Select(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Pk_LinhaMatricula,
                            GalmelioRecorrenteDAL.DAL.TempoTipoFaltum.Columns.Fk_TipoFalta,
                            "COUNT(" & GalmelioRecorrenteDAL.DAL.LinhaMatriculaFaltum.Columns.Pk_LinhaMatriculaFalta & ")") _
                    .From(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Schema) _
                    .InnerJoin(GalmelioRecorrenteDAL.DAL.LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn,
                               GalmelioRecorrenteDAL.DAL.LinhaMatricula.Pk_LinhaMatriculaColumn) _
                    .InnerJoin(GalmelioRecorrenteDAL.DAL.TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn,
                               GalmelioRecorrenteDAL.DAL.LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                    .BuildSqlStatement & " Where " & GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Fk_Matricula & " IN " & UtilService.BuildIN(idMatriculas, "") & " AND " &
                    GalmelioRecorrenteDAL.DAL.LinhaMatriculaFaltum.Columns.DataFalta & " >= " & "CONVERT(DATETIME, '" & inicio.ToShortDateString & "', 105)" & " AND " &
                    GalmelioRecorrenteDAL.DAL.LinhaMatriculaFaltum.Columns.DataFalta & " <= " & "CONVERT(DATETIME, '" & fim.ToShortDateString & "', 105)" & " AND " &
                    GalmelioRecorrenteDAL.DAL.TempoTipoFaltum.Columns.Fk_TipoFalta & " IN (1, 4)" & " GROUP BY " & GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & ", " &
                    GalmelioRecorrenteDAL.DAL.TempoTipoFaltum.Columns.Fk_TipoFalta

        ' Runs the text on the Recorrente connection; the single SELECT yields one result set,
        ' read as Tables(0).
        faltas = util.GetDataSet(GalmelioRecorrenteDAL.SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, strSQL).Tables(0)


        'Obter notas na tabela Habilitações recorrente e habilitações recortente disciplinas

        Dim habilitacaoRecorrente As New GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrente(GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrente.Columns.Fk_Aluno, idAluno)
        Dim HabilitacoesRecorrenteDisciplina As List(Of GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina)
        ' The student's grade record, loaded by Fk_Aluno just above, supplies the key for its
        ' per-subject grade rows.
        HabilitacoesRecorrenteDisciplina = (New GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinaCollection).Where(GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina.Columns.Fk_HabilitacoesRecorrente, habilitacaoRecorrente.Pk_HabilitacoesRecorrente).Load.GetList
        ' Loads the module grades for all of those subject rows in one IN query; they are narrowed
        ' per subject inside the loop instead of being queried once per line.
        Dim habilitacoesRecorrenteModulos As List(Of GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo) = GalmelioRecorrenteDAL.DAL.DB.Select().From(GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo.Schema).Where(GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo.Columns.Fk_HabilitacoesRecorrenteDisciplinas).In(InovarMais.Core.Extensions.Collections.Lists.Distinct(HabilitacoesRecorrenteDisciplina, GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina.Columns.Pk_HabilitacoesRecorrenteDisciplinas)).ExecuteAsCollection(Of GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModuloCollection)().GetList
        ' One pass per enrolment line from the join, so two lines of the same subject and option
        ' group give two rows.
        For Each dataRowDisciplina As DataRow In disciplinas.Rows

            Dim habilitacaoRecorrenteDisciplinaModulos As List(Of GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplinasModulo)
            Dim idMatricula As Integer
            Dim idLinhaMatricula As Integer
            Dim idDisciplina As Integer
            Dim idGropoOpcaoDisciplinar As Integer
            idMatricula = dataRowDisciplina(GalmelioRecorrenteDAL.DAL.Matricula.Columns.Pk_Matricula)
            idLinhaMatricula = dataRowDisciplina(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Pk_LinhaMatricula)
            idDisciplina = dataRowDisciplina(GalmelioRecorrenteDAL.DAL.MatrizCurricular.Columns.Fk_Disciplina)
            ' The option group column may be empty for some subjects, and 0 is supplied as the
            ' fallback. That value is compared as-is with Fk_GrupoOpcaoDisciplina in the Find
            ' below.
            idGropoOpcaoDisciplinar = InovarMais.Core.Extensions.Data.DataRows.Try(dataRowDisciplina, GalmelioRecorrenteDAL.DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar, 0)
            ' The filter is built from integer keys, so it needs no quoting. Thanks to the GROUP
            ' BY, each Select returns zero or one row, and ItemArray(2) is its COUNT. Example: a
            ' line with 5 grouped type-1 absences gives nFaltasInjustificadas = 5. Type 1 feeds
            ' FaltasInjustificadas and type 4 feeds FaltasJustificadas.
            Dim faltasInjustificadas As DataRow() = faltas.Select(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & idLinhaMatricula & " AND " & GalmelioRecorrenteDAL.DAL.TempoTipoFaltum.Columns.Fk_TipoFalta & " = 1")
            Dim faltasJustificadas As DataRow() = faltas.Select(GalmelioRecorrenteDAL.DAL.LinhaMatricula.Columns.Pk_LinhaMatricula & " = " & idLinhaMatricula & " AND " & GalmelioRecorrenteDAL.DAL.TempoTipoFaltum.Columns.Fk_TipoFalta & " = 4")
            Dim nFaltasInjustificadas = 0
            Dim nFaltasJustificadas = 0

            ' No row means no absences of that type in the period, so the count stays 0.
            If faltasInjustificadas.Length > 0 Then
                nFaltasInjustificadas = faltasInjustificadas(0).ItemArray(2)
            End If

            If faltasJustificadas.Length > 0 Then
                nFaltasJustificadas = faltasJustificadas(0).ItemArray(2)
            End If


            ' Grades are matched by subject and option group.
            Dim habilitacaoRecorrenteDisciplina As GalmelioRecorrenteDAL.DAL.HabilitacoesRecorrenteDisciplina = HabilitacoesRecorrenteDisciplina.Find(
                Function(p)
                    Return p.Fk_Disciplina = idDisciplina AndAlso p.Fk_GrupoOpcaoDisciplina = idGropoOpcaoDisciplinar
                End Function)


            ' Lines with no grade record for their subject get no row on the sheet.
            If habilitacaoRecorrenteDisciplina Is Nothing Then
                Continue For
            End If


            ' Narrows the preloaded module grades to this subject's grade record.
            habilitacaoRecorrenteDisciplinaModulos = habilitacoesRecorrenteModulos.FindAll(
                Function(p)
                    Return p.Fk_HabilitacoesRecorrenteDisciplinas = habilitacaoRecorrenteDisciplina.Pk_HabilitacoesRecorrenteDisciplinas
                End Function)

            ' "--" is printed for any module that has no grade row.
            Dim campo1 = "--"
            Dim campo2 = "--"
            Dim campo3 = "--"
            Dim campo4 = "--"
            Dim campo5 = "--"
            Dim campo6 = "--"
            Dim campo7 = "--"
            Dim campo8 = "--"
            Dim campo9 = "--"


            ' Find returns the first match, so if a module number appears twice for one subject
            ' only the first grade is printed. Module numbers outside 1 to 9 never reach the
            ' sheet.
            Dim modulo1 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 1)
            Dim modulo2 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 2)
            Dim modulo3 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 3)
            Dim modulo4 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 4)
            Dim modulo5 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 5)
            Dim modulo6 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 6)
            Dim modulo7 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 7)
            Dim modulo8 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 8)
            Dim modulo9 = habilitacaoRecorrenteDisciplinaModulos.Find(Function(p) p.Fk_Modulo = 9)

            If Not modulo1 Is Nothing Then
                campo1 = modulo1.Nota
            End If
            If Not modulo2 Is Nothing Then
                campo2 = modulo2.Nota
            End If
            If Not modulo3 Is Nothing Then
                campo3 = modulo3.Nota
            End If
            If Not modulo4 Is Nothing Then
                campo4 = modulo4.Nota
            End If
            If Not modulo5 Is Nothing Then
                campo5 = modulo5.Nota
            End If
            If Not modulo6 Is Nothing Then
                campo6 = modulo6.Nota
            End If
            If Not modulo7 Is Nothing Then
                campo7 = modulo7.Nota
            End If
            If Not modulo8 Is Nothing Then
                campo8 = modulo8.Nota
            End If
            If Not modulo9 Is Nothing Then
                campo9 = modulo9.Nota
            End If


            Dim disciplina As GalmelioRecorrenteDAL.DAL.Disciplina
            ' The IDs came from the Fk_Disciplina values of rows that joined to Disciplina, so the
            ' name lookup loaded at 149 holds a match for every idDisciplina here.
            disciplina = nomeDisciplinas.Find(Function(p) p.Pk_Disciplina = idDisciplina)
            ' The value order follows the column order: labels go into Campo1 to Campo9, grades
            ' into Campo23 to Campo31 and absence counts into the last two columns. The integer
            ' counts are stored in String columns, with the conversion left to the DataTable.
            resultados.Rows.Add(aluno.Nome, aluno.NumeroProcesso, disciplina.NomeExtenso, "Mod. 1", "Mod. 2", "Mod. 3", "Mod. 4", "Mod. 5", "Mod. 6", "Mod. 7", "Mod. 8", "Mod. 9", campo1, campo2, campo3, campo4, campo5, campo6, campo7, campo8, campo9, nFaltasInjustificadas, nFaltasJustificadas)

        Next


        ' The table has no rows when the student has no lines in that class and year, or when none
        ' of the lines has a grade record for its subject.
        Return resultados

    End Function


End Class
End Namespace
