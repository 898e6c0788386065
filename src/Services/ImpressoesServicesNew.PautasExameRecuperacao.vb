' Builds two printable report tables for a recovery exam: an exam sheet (Mapa 26) and a
' submitted-grades sheet (Mapa 28). Both methods follow the same path. They take the exam option
' group from a suffix on the subject name, find the single matching exam, and load its
' registrations and the students' identity data. They then take each student's class and enrolment
' situation from a joined enrolment query, filter by regime, and emit one row per registration.
' The two methods share no state; each builds its own lookups, so they can be called in any order.
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core.Extensions.Collections
Imports InovarMais.Core.Extensions.Data
Imports SubSonic

Namespace Services
    Partial Public Class ImpressoesServicesNew


#Region "Mapa de Provas de Exame Nacional - Mapa 26"


        ''' <summary>
        ''' Returns an empty table, with the columns but no rows, when no exam matches the epoch,
        ''' subject, module string and option group. Otherwise it returns one row per kept
        ''' registration, in registration order unless a sort flag is set.
        ''' </summary>
        Function ImprimirMapa26(ByVal pkEpoca As Integer, ByVal nomeDisciplina As String, ByVal modulo As String, ByVal sala As String, ByVal anolectivo As Integer, ByVal ordenarAlf As Boolean, ByVal ordenarProc As Boolean, ByVal escolhaRegime As String, ByVal periodo As Integer) As DataTable

            Dim dt As New DataTable
            ' NumeroProcesso is a String column here, so sorting by it is textual: "100" comes
            ' before "20". Mapa 28 declares it Integer, so it sorts numerically there.
            dt.Columns.Add("NumeroProcesso", GetType(String))
            dt.Columns.Add("Nome", GetType(String))
            dt.Columns.Add("Regime", GetType(String))
            dt.Columns.Add("Turma", GetType(String))
            dt.Columns.Add("ClassOral", GetType(String))
            dt.Columns.Add("ClassEscrita", GetType(String))
            dt.Columns.Add("ClassFinal", GetType(String))
            dt.Columns.Add("Data", GetType(String))
            dt.AcceptChanges()

            Dim nomeDisciplinaSearch As String = nomeDisciplina
            Dim grupoOpcao As Integer = 0

            ' The suffix picks a fixed option-group id and is removed before the subject is looked
            ' up by full name. The three checks run in sequence, so if a name held more than one
            ' suffix, the last match would set the group. A name with no suffix searches with
            ' group 0.
            If nomeDisciplina.Contains(" (Geral 10/11)") Then
                grupoOpcao = 21
                nomeDisciplinaSearch = nomeDisciplina.Replace(" (Geral 10/11)", "")
            End If
            If nomeDisciplina.Contains(" (Esp. 10/11)") Then
                grupoOpcao = 24
                nomeDisciplinaSearch = nomeDisciplina.Replace(" (Esp. 10/11)", "")
            End If
            If nomeDisciplina.Contains(" (Esp. 12)") Then
                grupoOpcao = 43
                nomeDisciplinaSearch = nomeDisciplina.Replace(" (Esp. 12)", "")
            End If

            ' Loads the subject whose NomeExtenso equals the stripped name. Its key drives the
            ' exam lookup, the enrolment join and the situation service.
            Dim disc As New Disciplina(Disciplina.Columns.NomeExtenso, nomeDisciplinaSearch)

            ' Every filter must match, and IDsModulos is compared to the module argument as an
            ' exact string. If several exams match, only the first returned is used.
            Dim exame As ExameRecuperacao = DB.Select().From(ExameRecuperacao.Schema) _
                                                                .Where(ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(pkEpoca) _
                                                                .And(ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
                                                                .And(ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo) _
                                                                .And(ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(grupoOpcao) _
                                                                .ExecuteAsCollection(Of ExameRecuperacaoCollection)().FirstOrDefault()

            If exame Is Nothing OrElse exame.Pk_ExameRecuperacao = 0 Then
                Return dt
            End If

            ' Registrations load as entity objects here, while Mapa 28 reads the same table as raw
            ' DataRows with defaults.
            Dim inscricoes As InscricaoExameCollection = New InscricaoExameCollection().Where(InscricaoExame.Columns.Fk_ExameRecuperacao, exame.Pk_ExameRecuperacao).Load()

            ' Passes each distinct student key once to the identity lookup and to the IN clause of
            ' the class query. A student registered twice still gets one identity entry, but
            ' produces two report rows.
            Dim distinctAlunos = inscricoes.Distinct(InscricaoExame.Columns.Fk_Aluno)
            Dim identAlunos As Dictionary(Of Integer, InovarRecorrenteDAL.DALIDENT.IdentAluno) = DaIdentAlunos(distinctAlunos.ToList())

            ' All enrolment situations are loaded once, so each student's situation id can be
            ' turned into its abbreviation in memory.
            Dim sitMat As List(Of SituacaoMatricula) = (New SituacaoMatriculaCollection()).Load().GetList()

            ' Finds each registered student's class and enrolment situation for the given school
            ' year. Only enrolment lines for this subject count, and situation ids 2, 3 and 5 are
            ' left out. DISTINCT can still yield several rows per student, for example one for
            ' each class.
            Dim queryTurmas As SqlQuery = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno & " Fk_Aluno", LinhaMatricula.Columns.Fk_SituacaoMatricula, Turma.Columns.Designacao & " Designacao", Turma.Columns.Fk_Ano) _
                .From(Matricula.Schema) _
                .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                .Where(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo) _
                .And(LinhaMatricula.Columns.Fk_SituacaoMatricula) _
                .NotIn(2, 3, 5) _
                .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
                .And(Matricula.Columns.Fk_Aluno).In(distinctAlunos)
            Dim ds1 As DataTable = queryTurmas.ExecuteDataSet().Tables(0)

            For Each inc As InscricaoExame In inscricoes
                ' The dictionary indexer throws if the identity lookup returned no entry for this
                ' student key.
                Dim aluno As InovarRecorrenteDAL.DALIDENT.IdentAluno = identAlunos(inc.Fk_Aluno)
                ' Only the first matching class row is used. A student with no row keeps situation
                ' 0, an empty class name and year 0.
                Dim row As DataRow() = ds1.Select("Fk_Aluno = " & inc.Fk_Aluno)

                Dim sitMatReal As Integer = 0
                Dim desgTurma As String = ""
                Dim turmaAno As Integer = 0
                If row.Length > 0 Then
                    sitMatReal = row(0).Try(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                    desgTurma = row(0).Try(Of String)("Designacao", "")
                    turmaAno = row(0).Try(Turma.Columns.Fk_Ano, 0)
                End If

                Dim sitAbreviatura As String = ""
                ' The per-module situation from the service takes precedence, and the
                ' enrolment-line situation is used only when the service returns 0. When both are
                ' 0, the abbreviation stays empty.
                Dim sitMatModulo As Integer = SituacaoModuloService.GetSitacao(inc.Fk_Aluno, disc.Pk_Disciplina, grupoOpcao, turmaAno, periodo)

                If sitMatModulo <> 0 Then
                    sitAbreviatura = sitMat.Find(Function(x) x.Pk_SituacaoMatricula = sitMatModulo).Abreviatura
                ElseIf sitMatReal <> 0 Then
                    sitAbreviatura = sitMat.Find(Function(x) x.Pk_SituacaoMatricula = sitMatReal).Abreviatura
                End If

                ' With "P" or "NP", only students whose abbreviation equals that value are kept,
                ' so students with an empty abbreviation drop out. Any other value keeps everyone.
                If escolhaRegime = "P" And sitAbreviatura <> "P" Then
                    Continue For
                ElseIf escolhaRegime = "NP" And sitAbreviatura <> "NP" Then
                    Continue For
                End If

                ' The oral column shows "--" when the exam has no oral part. When it does, the
                ' column shows the oral grade, or blank when the grade is 0.
                Dim oral As String = "--"
                If exame.SujeitoExameOral Then
                    oral = ""
                    If inc.NotaOral <> 0 Then
                        oral = inc.NotaOral
                    End If
                End If

                ' The final grade column shows "Faltou" for an absent student. Otherwise a grade
                ' of 0 shows as "--", and any other grade is converted to text. The date is left
                ' blank when it holds the default value.
                dt.Rows.Add(aluno.NumeroProcesso, aluno.Nome, sitAbreviatura, desgTurma, _
                            oral, inc.NotaEscrita, _
                            If(inc.Faltou, "Faltou", If(inc.Nota = 0, "--", CStr(inc.Nota))), _
                            New Services.UtilService().IfDefaultDataReturnVal(inc.DataAvaliacao, ""))
            Next

            ' Marks the added rows as unchanged, so the returned table reports no pending changes.
            dt.AcceptChanges()

            ' Alphabetical order wins if both flags are set. ToTable copies the rows into a new
            ' table in the view's sort order.
            If ordenarAlf Then
                Dim dv As DataView = dt.AsDataView()
                dv.Sort = "Nome"
                Return dv.ToTable()
            ElseIf ordenarProc Then
                Dim dv As DataView = dt.AsDataView()
                dv.Sort = "NumeroProcesso"
                Return dv.ToTable()
            Else
                Return dt
            End If

        End Function

#End Region


#Region "Mapa de Notas Submetidas - Mapa 28"

        ''' <summary>
        ''' Has the same lookup and filtering as Mapa 26. It adds a pass/fail outcome, and sitFaltou
        ''' decides whether an absence reads "Faltou" or "Não Aprovado".
        ''' </summary>
        Function ImprimirMapa28(ByVal pkEpoca As Integer, ByVal nomeDisciplina As String, ByVal modulo As String, ByVal sala As String, ByVal anolectivo As Integer, ByVal ordenarAlf As Boolean, ByVal ordenarProc As Boolean, _
                                ByVal escolhaRegime As String, ByVal periodo As Integer, ByVal sitFaltou As Boolean) As DataTable

            Dim dt As New DataTable
            dt.Columns.Add("NumeroProcesso", GetType(Integer))
            dt.Columns.Add("Nome", GetType(String))
            dt.Columns.Add("Regime", GetType(String))
            dt.Columns.Add("Turma", GetType(String))
            dt.Columns.Add("ClassOral", GetType(String))
            dt.Columns.Add("ClassEscrita", GetType(String))
            dt.Columns.Add("ClassFinal", GetType(String))
            dt.Columns.Add("Data", GetType(String))
            dt.AcceptChanges()

            Dim nomeDisciplinaSearch As String = nomeDisciplina
            Dim grupoOpcao As Integer = 0

            If nomeDisciplina.Contains(" (Geral 10/11)") Then
                grupoOpcao = 21
                nomeDisciplinaSearch = nomeDisciplina.Replace(" (Geral 10/11)", "")
            End If
            If nomeDisciplina.Contains(" (Esp. 10/11)") Then
                grupoOpcao = 24
                nomeDisciplinaSearch = nomeDisciplina.Replace(" (Esp. 10/11)", "")
            End If
            If nomeDisciplina.Contains(" (Esp. 12)") Then
                grupoOpcao = 43
                nomeDisciplinaSearch = nomeDisciplina.Replace(" (Esp. 12)", "")
            End If

            Dim disc As New Disciplina(Disciplina.Columns.NomeExtenso, nomeDisciplinaSearch)

            Dim exame As ExameRecuperacao = DB.Select().From(ExameRecuperacao.Schema) _
                                                                .Where(ExameRecuperacao.Columns.Fk_EpocaRecuperacao).IsEqualTo(pkEpoca) _
                                                                .And(ExameRecuperacao.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
                                                                .And(ExameRecuperacao.Columns.IDsModulos).IsEqualTo(modulo) _
                                                                .And(ExameRecuperacao.Columns.Fk_GrupoOpcaoDisciplinar).IsEqualTo(grupoOpcao) _
                                                                .ExecuteAsCollection(Of ExameRecuperacaoCollection)().FirstOrDefault()

            If exame Is Nothing OrElse exame.Pk_ExameRecuperacao = 0 Then
                Return dt
            End If

            ' Each registration is read as a DataRow, so every field below is read through Try
            ' with a default for null or missing values.
            Dim inscricoes As DataTable = DB.Select() _
            .From(InovarRecorrenteDAL.DAL.InscricaoExame.Schema) _
            .Where(InscricaoExame.Columns.Fk_ExameRecuperacao).IsEqualTo(exame.Pk_ExameRecuperacao) _
            .ExecuteDataSet().Tables(0)

            Dim distinctAlunos = inscricoes.Distinct(InscricaoExame.Columns.Fk_Aluno)
            Dim identAlunos As Dictionary(Of Integer, InovarRecorrenteDAL.DALIDENT.IdentAluno) = DaIdentAlunos(distinctAlunos.ToList())

            Dim sitMat As List(Of SituacaoMatricula) = (New SituacaoMatriculaCollection()).Load().GetList()

            Dim queryTurmas As SqlQuery = DB.Select("DISTINCT " & Matricula.Columns.Fk_Aluno & " Fk_Aluno", LinhaMatricula.Columns.Fk_SituacaoMatricula, Turma.Columns.Designacao & " Designacao", Turma.Columns.Fk_Ano) _
                .From(Matricula.Schema) _
                .InnerJoin(LinhaMatricula.Fk_MatriculaColumn, Matricula.Pk_MatriculaColumn) _
                .InnerJoin(OfertaTurno.Pk_OfertaTurnoColumn, LinhaMatricula.Fk_OfertaTurnoColumn) _
                .InnerJoin(OfertaCurricular.Pk_OfertaCurricularColumn, OfertaTurno.Fk_OfertaCurricularColumn) _
                .InnerJoin(MatrizCurricular.Pk_MatrizCurricularColumn, OfertaCurricular.Fk_MatrizCurricularColumn) _
                .InnerJoin(Turma.Pk_TurmaColumn, OfertaCurricular.Fk_TurmaColumn) _
                .Where(Turma.Columns.AnoLectivo).IsEqualTo(anolectivo) _
                .And(LinhaMatricula.Columns.Fk_SituacaoMatricula) _
                .NotIn(2, 3, 5) _
                .And(MatrizCurricular.Columns.Fk_Disciplina).IsEqualTo(disc.Pk_Disciplina) _
                .And(Matricula.Columns.Fk_Aluno).In(distinctAlunos)
            Dim ds1 As DataTable = queryTurmas.ExecuteDataSet().Tables(0)


            For Each drIncricao As DataRow In inscricoes.Rows
                ' A missing Fk_Aluno reads as 0. The identity indexer below then throws unless key
                ' 0 is present.
                Dim fkAluno As Integer = drIncricao.Try("Fk_Aluno", 0)
                Dim aluno As InovarRecorrenteDAL.DALIDENT.IdentAluno = identAlunos(fkAluno)
                Dim row As DataRow() = ds1.Select("Fk_Aluno = " & fkAluno)

                Dim sitMatReal As Integer = 0
                Dim nomeTurma As String = ""
                Dim turmaAno As Integer = 0
                If row.Length > 0 Then
                    sitMatReal = row(0).Try(LinhaMatricula.Columns.Fk_SituacaoMatricula, 0)
                    nomeTurma = row(0).Try(Of String)("Designacao", "")
                    turmaAno = row(0).Try(Turma.Columns.Fk_Ano, 0)
                End If

                Dim sitAbreviatura As String = ""
                Dim sitMatModulo As Integer = SituacaoModuloService.GetSitacao(fkAluno, disc.Pk_Disciplina, grupoOpcao, turmaAno, periodo)

                If sitMatModulo <> 0 Then
                    sitAbreviatura = sitMat.Find(Function(x) x.Pk_SituacaoMatricula = sitMatModulo).Abreviatura
                ElseIf sitMatReal <> 0 Then
                    sitAbreviatura = sitMat.Find(Function(x) x.Pk_SituacaoMatricula = sitMatReal).Abreviatura
                End If

                If escolhaRegime = "P" And sitAbreviatura <> "P" Then
                    Continue For
                ElseIf escolhaRegime = "NP" And sitAbreviatura <> "NP" Then
                    Continue For
                End If

                ' The final grade is rounded half away from zero before the test: 9.5 becomes 10
                ' and passes, while 9.4 becomes 9 and fails. A null Nota reads as 0.0 and fails.
                Dim situAproveitamento As String = "Não Aprovado"

                If Math.Round(drIncricao.Try(Of Double)("Nota", 0.0), 0, MidpointRounding.AwayFromZero) > 9 Then
                    situAproveitamento = "Aprovado"
                End If


                ' A null NotaOral shows as "--". The next step blanks the oral column whenever the
                ' exam has no oral part.
                Dim notaOral As String = drIncricao.Try(Of String)("NotaOral", "--")
                Dim notaEsc As String = drIncricao.Try(Of String)("NotaEscrita", "")
                Dim notaFinal As String = drIncricao.Try(Of String)("Nota", "")

                If Not exame.SujeitoExameOral Then
                    notaOral = ""
                End If

                ' A written-exam absence replaces all three grade columns. The outcome becomes
                ' "Faltou" only when sitFaltou is set, and "Não Aprovado" otherwise, even if the
                ' grade computed above would have passed.
                If drIncricao.Try(Of Boolean)("Faltou", False) Then
                    notaOral = "--"
                    notaEsc = "F"
                    notaFinal = "--"
                    If sitFaltou Then
                        situAproveitamento = "Faltou"
                    Else
                        situAproveitamento = "Não Aprovado"
                    End If
                End If

                ' Applies only to exams with an oral part, and runs after the written-absence
                ' step. A student marked absent from both therefore ends with "F" in both the oral
                ' and written columns, and "--" as the final grade.
                If drIncricao.Try(Of Boolean)("FaltouOral", False) And exame.SujeitoExameOral Then
                    notaOral = "F"
                    notaFinal = "--"
                    If sitFaltou Then
                        situAproveitamento = "Faltou"
                    Else
                        situAproveitamento = "Não Aprovado"
                    End If
                End If

                ' The eighth value, which goes into the column named Data, is the pass/fail/absent
                ' outcome rather than a date.
                dt.Rows.Add(aluno.NumeroProcesso, aluno.Nome, sitAbreviatura, nomeTurma, _
                              notaOral, notaEsc, notaFinal, situAproveitamento)
            Next

            dt.AcceptChanges()

            ' Same ordering as Mapa 26, except that NumeroProcesso is Integer here, so process
            ' numbers sort numerically.
            If ordenarAlf Then
                Dim dv As DataView = dt.AsDataView()
                dv.Sort = "Nome"
                Return dv.ToTable()
            ElseIf ordenarProc Then
                Dim dv As DataView = dt.AsDataView()
                dv.Sort = "NumeroProcesso"
                Return dv.ToTable()
            Else
                Return dt
            End If

        End Function

#End Region

    End Class
End Namespace
