Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
    Partial Public Class ImpressoesServicesNew

#Region "Filtros das pautas de avaliação"

        ' Each predicate below finds the module record of one Case of DaListaAvaliacoesAlunos or
        ' DaListaAvaliacoesAlunosComNegativas. The module follows from the module count, the class
        ' year (Fk_Ano 14, 15, 16) and the period: with 3 modules it is the period; with 6, year 14
        ' gives 1 to 3 and years 15 and 16 give 4 to 6; with 9, years 14, 15 and 16 give 1 to 3,
        ' 4 to 6 and 7 to 9.
        Private Function NotaModulos6Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 6 modules, year 14, period 1 selects module 1. Like every predicate in this
            ' group, it compares only Fk_Modulo and no student or subject key. Its result is only
            ' meaningful on a list already narrowed to one student's subject modules, for example
            ' with EncontraModulos. On a wider list, Find would return module 1 of whichever
            ' record comes first.
            Return x.Fk_Modulo = 1
        End Function
        ''' <summary>
        ''' Uses the same module test as NotaModulos6Ano14Periodo1. The Nota, Alinea, Data and
        ''' Situacao predicates of one Case differ only by name, so changing the module of a Case
        ''' means changing all four together.
        ''' </summary>
        Private Function AlineaModulos6Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 1
        End Function
        Private Function DataModulos6Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 1
        End Function
        Private Function SituacaoModulos6Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 1
        End Function
        Private Function NotaModulos6Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 6 modules, year 14 uses the period directly as the module number: period 2
            ' gives module 2.
            Return x.Fk_Modulo = 2
        End Function
        Private Function AlineaModulos6Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function DataModulos6Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function SituacaoModulos6Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function NotaModulos6Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' This is the last year 14 module with 6 modules. Period 3 gives module 3, so year 14
            ' never reaches modules 4 to 6.
            Return x.Fk_Modulo = 3
        End Function
        Private Function AlineaModulos6Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 3
        End Function
        Private Function DataModulos6Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 3
        End Function
        Private Function SituacaoModulos6Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 3
        End Function
        Private Function NotaModulos6Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 6 modules, years 15 and 16 add 3 to the period. Year 15, period 1 gives 3 + 1 =
            ' 4.
            Return x.Fk_Modulo = 4
        End Function
        Private Function AlineaModulos6Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function DataModulos6Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function SituacaoModulos6Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function NotaModulos6Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function AlineaModulos6Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function DataModulos6Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function SituacaoModulos6Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function NotaModulos6Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' Year 15, period 3 gives 3 + 3 = 6, the highest module in the 6-module layout.
            Return x.Fk_Modulo = 6
        End Function
        Private Function AlineaModulos6Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function DataModulos6Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function SituacaoModulos6Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function NotaModulos6Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' Year 16 with 6 modules maps to the same modules as year 15. Period 1 gives module 4
            ' here too, so this predicate and NotaModulos6Ano15Periodo1 match exactly the same
            ' records.
            Return x.Fk_Modulo = 4
        End Function
        Private Function AlineaModulos6Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function DataModulos6Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function SituacaoModulos6Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function NotaModulos6Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function AlineaModulos6Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function DataModulos6Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function SituacaoModulos6Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function NotaModulos6Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' Year 16, period 3 gives module 6, the same as NotaModulos6Ano15Periodo3.
            Return x.Fk_Modulo = 6
        End Function
        Private Function AlineaModulos6Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function DataModulos6Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function SituacaoModulos6Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function NotaModulos9Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, the module is 3 × (year − 14) + period. Year 14, period 1 gives 3 ×
            ' 0 + 1 = 1.
            Return x.Fk_Modulo = 1
        End Function
        Private Function AlineaModulos9Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 1
        End Function
        Private Function DataModulos9Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 1
        End Function
        Private Function SituacaoModulos9Ano14Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 1
        End Function
        Private Function NotaModulos9Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function AlineaModulos9Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function DataModulos9Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function SituacaoModulos9Ano14Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 2
        End Function
        Private Function NotaModulos9Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, year 14 ends at period 3, which gives 3 × 0 + 3 = 3.
            Return x.Fk_Modulo = 3
        End Function
        Private Function AlineaModulos9Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 3
        End Function
        Private Function DataModulos9Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 3
        End Function
        Private Function SituacaoModulos9Ano14Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 3
        End Function
        Private Function NotaModulos9Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, year 15 starts at 3 × 1 + 1 = 4. This is the same number that year
            ' 15 gets with 6 modules.
            Return x.Fk_Modulo = 4
        End Function
        Private Function AlineaModulos9Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function DataModulos9Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function SituacaoModulos9Ano15Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 4
        End Function
        Private Function NotaModulos9Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function AlineaModulos9Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function DataModulos9Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function SituacaoModulos9Ano15Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 5
        End Function
        Private Function NotaModulos9Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, year 15, period 3 gives 3 × 1 + 3 = 6.
            Return x.Fk_Modulo = 6
        End Function
        Private Function AlineaModulos9Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function DataModulos9Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function SituacaoModulos9Ano15Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 6
        End Function
        Private Function NotaModulos9Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, year 16 starts at 3 × 2 + 1 = 7. Only with 9 modules do years 15 and
            ' 16 get different modules.
            Return x.Fk_Modulo = 7
        End Function
        Private Function AlineaModulos9Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 7
        End Function
        Private Function DataModulos9Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 7
        End Function
        Private Function SituacaoModulos9Ano16Periodo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 7
        End Function
        Private Function NotaModulos9Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, year 16, period 2 gives 3 × 2 + 2 = 8.
            Return x.Fk_Modulo = 8
        End Function
        Private Function AlineaModulos9Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 8
        End Function
        Private Function DataModulos9Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 8
        End Function
        Private Function SituacaoModulos9Ano16Periodo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 8
        End Function
        Private Function NotaModulos9Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            ' With 9 modules, year 16, period 3 gives 3 × 2 + 3 = 9, the highest module any
            ' predicate here selects.
            Return x.Fk_Modulo = 9
        End Function
        Private Function AlineaModulos9Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 9
        End Function
        Private Function DataModulos9Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 9
        End Function
        Private Function SituacaoModulos9Ano16Periodo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
            Return x.Fk_Modulo = 9
        End Function

        ''' <summary>
        ''' The period and subject of one sheet of DaListaAvaliacoesAlunos, shared by the
        ''' per-student filters.
        ''' </summary>
        Private Class FiltroPauta
            ''' <summary>
            ''' FiltroAluno and its nested FiltroAlinea compare this field straight to Fk_Modulo.
            ''' With 3 modules, period 2 therefore selects module 2.
            ''' </summary>
            Public periodo As Integer
            ''' <summary>
            ''' EncontraHabilitacaoDisciplina requires both IDDisciplina and IDGrupoOpcaoDisciplinar
            ''' of this subject to match. It must be set before that predicate runs, or reading it
            ''' throws a NullReferenceException.
            ''' </summary>
            Public disc As DTODisciplinaParaImpressao

            ''' <summary>Finds one student's identity, qualification, subject and modules.</summary>
            Public Class FiltroAluno
                ''' <summary>
                ''' Holds the sheet's period and subject through a shared FiltroPauta, so one
                ''' instance can serve every student of the sheet. EncontraHabilitacaoDisciplina and
                ''' the EncontraNota, EncontraData and EncontraSituacao predicates read it, so it
                ''' must not be Nothing when they run.
                ''' </summary>
                Public filtro As FiltroPauta
                ''' <summary>
                ''' EncontraIdent compares this value with Pk_IdentAluno, and EncontraHabilitacao
                ''' compares it with Fk_Aluno. Both lookups therefore use the same student id.
                ''' </summary>
                Public idAluno As Integer
                ''' <summary>
                ''' Only EncontraHabilitacaoDisciplina reads this field, taking its
                ''' Pk_HabilitacoesRecorrente. It must be assigned before that predicate is used;
                ''' otherwise the predicate throws a NullReferenceException.
                ''' </summary>
                Public hR As HabilitacoesRecorrente
                ''' <summary>
                ''' Only EncontraModulos reads this field, taking its
                ''' Pk_HabilitacoesRecorrenteDisciplinas. It must be assigned before the module
                ''' records are filtered.
                ''' </summary>
                Public hRD As HabilitacoesRecorrenteDisciplina

                ''' <summary>
                ''' Matches an identity record by primary key against idAluno.
                ''' </summary>
                Public Function EncontraIdent(ByVal x As DALIDENT.IdentAluno) As Boolean
                    Return x.Pk_IdentAluno = idAluno
                End Function
                ''' <summary>
                ''' Every qualification record with this student's Fk_Aluno matches. If the student
                ''' has several, a Find call returns the first in list order.
                ''' </summary>
                Public Function EncontraHabilitacao(ByVal x As HabilitacoesRecorrente) As Boolean
                    Return x.Fk_Aluno = idAluno
                End Function
                Public Function EncontraHabilitacaoDisciplina(ByVal x As HabilitacoesRecorrenteDisciplina) As Boolean
                    ' Three keys must all match: the qualification, the subject and the option
                    ' group. The same subject under a different option group is not taken.
                    Return x.Fk_HabilitacoesRecorrente = hR.Pk_HabilitacoesRecorrente AndAlso x.Fk_Disciplina = filtro.disc.IDDisciplina AndAlso x.Fk_GrupoOpcaoDisciplina = filtro.disc.IDGrupoOpcaoDisciplinar
                End Function
                Public Function EncontraModulos(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    ' Keeps only the module records of the selected subject record. Run this
                    ' first, because the period predicates compare only Fk_Modulo.
                    Return x.Fk_HabilitacoesRecorrenteDisciplinas = hRD.Pk_HabilitacoesRecorrenteDisciplinas
                End Function

                ' With 3 modules the period's module is the period itself.
                Public Function EncontraNota(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    ' EncontraNota, EncontraData and EncontraSituacao all use this same test. For
                    ' example, periodo 3 matches the record whose Fk_Modulo is 3.
                    Return x.Fk_Modulo = filtro.periodo
                End Function
                Public Function EncontraData(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = filtro.periodo
                End Function
                Public Function EncontraSituacao(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = filtro.periodo
                End Function

                ''' <summary>Finds the alínea of the period's module (3 modules) and its record.</summary>
                Public Class FiltroAlinea
                    ''' <summary>
                    ''' This is a nested class, not a subclass. Its filtro field is separate from
                    ''' the enclosing FiltroAluno's filtro and must be set on its own before
                    ''' EncontraModulo runs.
                    ''' </summary>
                    Public filtro As FiltroPauta
                    ''' <summary>
                    ''' EncontraAlinea compares this value with Pk_Alineas, so it should hold the
                    ''' Fk_Alinea value read from the chosen module record.
                    ''' </summary>
                    Public idAlinea As Integer

                    Public Function EncontraModulo(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                        ' Uses the same module test as FiltroAluno.EncontraNota. With 3 modules,
                        ' period 1 matches module 1.
                        Return x.Fk_Modulo = filtro.periodo
                    End Function
                    Public Function EncontraAlinea(ByVal x As Alinea) As Boolean
                        ' Matches the alínea record by primary key. At most one record is expected
                        ' per key.
                        Return x.Pk_Alineas = idAlinea
                    End Function
                End Class

                ' The alínea record of one Case with 6 or 9 modules (only idAlinea is used).
                Public Class FiltroAlinea6Ano14Periodo1 : Inherits FiltroAlinea : End Class
                ''' <summary>
                ''' These types add no fields or methods. Every instance behaves exactly like
                ''' FiltroAlinea, and EncontraModulo still compares against filtro.periodo.
                ''' </summary>
                Public Class FiltroAlinea6Ano14Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano14Periodo3 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano15Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano15Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano15Periodo3 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano16Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano16Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano16Periodo3 : Inherits FiltroAlinea : End Class
                ''' <summary>
                ''' The 9-module types follow the same pattern. FiltroAlinea9Ano16Periodo2
                ''' corresponds to module 8 by the header rule, but it carries no module value of
                ''' its own.
                ''' </summary>
                Public Class FiltroAlinea9Ano14Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano14Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano14Periodo3 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano15Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano15Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano15Periodo3 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano16Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano16Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea9Ano16Periodo3 : Inherits FiltroAlinea : End Class
            End Class
        End Class

        ''' <summary>
        ''' Finds one enrolment line's identity, qualification, subject and module records for
        ''' DaListaAvaliacoesAlunosComNegativas. EncontraLinhaModuloN and EncontraModuloN pick module N
        ''' of the line and of the record; which N each Case takes follows the module count, the
        ''' class year and the period, as above.
        ''' </summary>
        Private Class FiltroLinha
            ''' <summary>
            ''' Unlike FiltroAluno, this class holds the subject directly instead of sharing it
            ''' through a FiltroPauta. Each FiltroLinha therefore needs its own disc before
            ''' EncontraHabilitacaoDisciplina runs.
            ''' </summary>
            Public disc As DTODisciplinaParaImpressao
            ''' <summary>
            ''' Only EncontraLinhaModuloDoPeriodo and EncontraModuloDoPeriodo read this field. The
            ''' numbered EncontraLinhaModuloN and EncontraModuloN predicates ignore it.
            ''' </summary>
            Public periodo As Integer
            Public idAluno As Integer
            ''' <summary>
            ''' Every EncontraLinhaModulo predicate requires a matching Fk_LinhaMatricula. This lets
            ''' them search a list that holds the module records of many enrolment lines.
            ''' </summary>
            Public idLinhaMatricula As Integer
            ''' <summary>
            ''' Only EncontraHabilitacaoDisciplina reads this field. It must be assigned before that
            ''' predicate runs, or the predicate throws a NullReferenceException.
            ''' </summary>
            Public hR As HabilitacoesRecorrente
            ''' <summary>
            ''' Only EncontraModulos reads this field. It must be assigned before the module records
            ''' are filtered.
            ''' </summary>
            Public hRD As HabilitacoesRecorrenteDisciplina

            Public Function EncontraIdent(ByVal x As DALIDENT.IdentAluno) As Boolean
                ' Matches the identity record whose Pk_IdentAluno equals idAluno.
                Return x.Pk_IdentAluno = idAluno
            End Function
            Public Function EncontraHabilitacao(ByVal x As HabilitacoesRecorrente) As Boolean
                ' Any qualification record with this student's Fk_Aluno matches. If there are
                ' several, Find returns the first one in list order.
                Return x.Fk_Aluno = idAluno
            End Function
            Public Function EncontraHabilitacaoDisciplina(ByVal x As HabilitacoesRecorrenteDisciplina) As Boolean
                ' Uses the same three-key test as FiltroAluno.EncontraHabilitacaoDisciplina, but
                ' reads disc from this class instead of from a shared sheet filter.
                Return x.Fk_HabilitacoesRecorrente = hR.Pk_HabilitacoesRecorrente AndAlso x.Fk_Disciplina = disc.IDDisciplina AndAlso x.Fk_GrupoOpcaoDisciplina = disc.IDGrupoOpcaoDisciplinar
            End Function
            Public Function EncontraModulos(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                ' Narrows the module records to one subject record, which the EncontraModuloN
                ' predicates need because they compare only Fk_Modulo.
                Return x.Fk_HabilitacoesRecorrenteDisciplinas = hRD.Pk_HabilitacoesRecorrenteDisciplinas
            End Function

            ' 3 modules: the period's module.
            Public Function EncontraLinhaModuloDoPeriodo(ByVal x As LinhaMatriculaModulo) As Boolean
                ' Both keys must match. With idLinhaMatricula 12 and periodo 2, only a line module
                ' record with Fk_LinhaMatricula 12 and Fk_Modulo 2 is found.
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = periodo
            End Function
            Public Function EncontraModuloDoPeriodo(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                ' This predicate does not check the enrolment line or subject. Apply it only after
                ' EncontraModulos has narrowed the list.
                Return x.Fk_Modulo = periodo
            End Function
            Public Function EncontraLinhaModulo1(ByVal x As LinhaMatriculaModulo) As Boolean
                ' The number in each EncontraLinhaModuloN is fixed and never depends on periodo;
                ' the Case chooses which predicate to use. For example, 9 modules, year 15, period
                ' 3 takes EncontraLinhaModulo6.
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 1
            End Function
            Public Function EncontraLinhaModulo2(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 2
            End Function
            Public Function EncontraLinhaModulo3(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 3
            End Function
            Public Function EncontraLinhaModulo4(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 4
            End Function
            Public Function EncontraLinhaModulo5(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 5
            End Function
            Public Function EncontraLinhaModulo6(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 6
            End Function
            Public Function EncontraLinhaModulo7(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 7
            End Function
            Public Function EncontraLinhaModulo8(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 8
            End Function
            Public Function EncontraLinhaModulo9(ByVal x As LinhaMatriculaModulo) As Boolean
                ' This is the highest line module, used with 9 modules for year 16, period 3 (3 ×
                ' 2 + 3 = 9).
                Return x.Fk_LinhaMatricula = idLinhaMatricula AndAlso x.Fk_Modulo = 9
            End Function
            Public Function EncontraModulo1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                ' Each EncontraModuloN compares only Fk_Modulo against its fixed N. It pairs with
                ' the EncontraLinhaModuloN of the same N, and the list must already hold a single
                ' subject record's modules.
                Return x.Fk_Modulo = 1
            End Function
            Public Function EncontraModulo2(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 2
            End Function
            Public Function EncontraModulo3(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 3
            End Function
            Public Function EncontraModulo4(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 4
            End Function
            Public Function EncontraModulo5(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 5
            End Function
            Public Function EncontraModulo6(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                ' With 6 modules, both year 15 and year 16 in period 3 reach module 6, so those
                ' two Cases share this predicate.
                Return x.Fk_Modulo = 6
            End Function
            Public Function EncontraModulo7(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 7
            End Function
            Public Function EncontraModulo8(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 8
            End Function
            Public Function EncontraModulo9(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                ' Only the 9-module layout reaches module 9, for year 16, period 3.
                Return x.Fk_Modulo = 9
            End Function

            ''' <summary>Finds the alínea of one Case's module (with 3 modules, the period's) and its record.</summary>
            Public Class FiltroAlinea
                ''' <summary>
                ''' This field is independent of FiltroLinha.periodo and must be set separately.
                ''' EncontraModulo compares it straight to Fk_Modulo, so whatever module number it
                ''' holds is the one found. With 3 modules that number is the period.
                ''' </summary>
                Public periodo As Integer
                ''' <summary>
                ''' EncontraAlinea compares this value with Pk_Alineas, so it should hold the
                ''' Fk_Alinea value taken from the module record found by EncontraModulo.
                ''' </summary>
                Public idAlinea As Integer

                Public Function EncontraModulo(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    ' This predicate does not check the enrolment line or subject. On an
                    ' unfiltered list it returns the first record with that module number.
                    Return x.Fk_Modulo = periodo
                End Function
                Public Function EncontraAlinea(ByVal x As Alinea) As Boolean
                    ' Matches the alínea record by its primary key.
                    Return x.Pk_Alineas = idAlinea
                End Function
            End Class
        End Class

#End Region

    End Class
End Namespace
