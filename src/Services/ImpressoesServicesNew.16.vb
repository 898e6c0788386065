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
            Return x.Fk_Modulo = 1
        End Function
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
            Public periodo As Integer
            Public disc As DTODisciplinaParaImpressao

            ''' <summary>Finds one student's identity, qualification, subject and modules.</summary>
            Public Class FiltroAluno
                Public filtro As FiltroPauta
                Public idAluno As Integer
                Public hR As HabilitacoesRecorrente
                Public hRD As HabilitacoesRecorrenteDisciplina

                Public Function EncontraIdent(ByVal x As DALIDENT.IdentAluno) As Boolean
                    Return x.Pk_IdentAluno = idAluno
                End Function
                Public Function EncontraHabilitacao(ByVal x As HabilitacoesRecorrente) As Boolean
                    Return x.Fk_Aluno = idAluno
                End Function
                Public Function EncontraHabilitacaoDisciplina(ByVal x As HabilitacoesRecorrenteDisciplina) As Boolean
                    Return x.Fk_HabilitacoesRecorrente = hR.Pk_HabilitacoesRecorrente AndAlso x.Fk_Disciplina = filtro.disc.IDDisciplina AndAlso x.Fk_GrupoOpcaoDisciplina = filtro.disc.IDGrupoOpcaoDisciplinar
                End Function
                Public Function EncontraModulos(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_HabilitacoesRecorrenteDisciplinas = hRD.Pk_HabilitacoesRecorrenteDisciplinas
                End Function

                ' With 3 modules the period's module is the period itself.
                Public Function EncontraNota(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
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
                    Public filtro As FiltroPauta
                    Public idAlinea As Integer

                    Public Function EncontraModulo(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                        Return x.Fk_Modulo = filtro.periodo
                    End Function
                    Public Function EncontraAlinea(ByVal x As Alinea) As Boolean
                        Return x.Pk_Alineas = idAlinea
                    End Function
                End Class

                ' The alínea record of one Case with 6 or 9 modules (only idAlinea is used).
                Public Class FiltroAlinea6Ano14Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano14Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano14Periodo3 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano15Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano15Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano15Periodo3 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano16Periodo1 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano16Periodo2 : Inherits FiltroAlinea : End Class
                Public Class FiltroAlinea6Ano16Periodo3 : Inherits FiltroAlinea : End Class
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
        ''' DaListaAvaliacoesAlunosComNegativas. The numbered predicates follow the Case order: for
        ''' 6 modules flm/fM 1, 4, 7 (year 14), 10, 13, 16 (year 15), 19, 22, 25 (year 16), periods
        ''' 1 to 3; for 9 modules flna 2, 5, ... 26 and fnM 1, 4, ... 25 in the same order.
        ''' </summary>
        Private Class co
            Public fore As ImpressoesServicesNew
            Public pfv As DTODisciplinaParaImpressao
            Public periodo As Integer
            Public Idaluno As Integer
            Public idLm As Integer
            Public Fhgr As HabilitacoesRecorrente
            Public Fhgrd As HabilitacoesRecorrenteDisciplina

            Public Function fiiAl(ByVal x As DALIDENT.IdentAluno) As Boolean
                Return x.Pk_IdentAluno = Idaluno
            End Function
            Public Function fiHgr(ByVal x As HabilitacoesRecorrente) As Boolean
                Return x.Fk_Aluno = Idaluno
            End Function
            Public Function fiHgrd(ByVal x As HabilitacoesRecorrenteDisciplina) As Boolean
                Return x.Fk_HabilitacoesRecorrente = Fhgr.Pk_HabilitacoesRecorrente AndAlso x.Fk_Disciplina = pfv.IDDisciplina AndAlso x.Fk_GrupoOpcaoDisciplina = pfv.IDGrupoOpcaoDisciplinar
            End Function
            Public Function fiHgrdm(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_HabilitacoesRecorrenteDisciplinas = Fhgrd.Pk_HabilitacoesRecorrenteDisciplinas
            End Function

            ' 3 modules: the period's module.
            Public Function fLm(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = periodo
            End Function
            Public Function fD(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = periodo
            End Function
            Public Function fs(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = periodo
            End Function

            ' 6 modules.
            Public Function flm1(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 1
            End Function
            Public Function flm4(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 2
            End Function
            Public Function flm7(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 3
            End Function
            Public Function flm10(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 4
            End Function
            Public Function flm13(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 5
            End Function
            Public Function flm16(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 6
            End Function
            Public Function flm19(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 4
            End Function
            Public Function flm22(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 5
            End Function
            Public Function flm25(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 6
            End Function
            Public Function fM1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 1
            End Function
            Public Function fM4(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 2
            End Function
            Public Function fM7(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 3
            End Function
            Public Function fM10(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 4
            End Function
            Public Function fM13(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 5
            End Function
            Public Function fM16(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 6
            End Function
            Public Function fM19(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 4
            End Function
            Public Function fM22(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 5
            End Function
            Public Function fM25(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 6
            End Function

            ' 9 modules.
            Public Function flna2(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 1
            End Function
            Public Function flna5(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 2
            End Function
            Public Function flna8(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 3
            End Function
            Public Function flna11(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 4
            End Function
            Public Function flna14(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 5
            End Function
            Public Function flna17(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 6
            End Function
            Public Function flna20(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 7
            End Function
            Public Function flna23(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 8
            End Function
            Public Function flna26(ByVal x As LinhaMatriculaModulo) As Boolean
                Return x.Fk_LinhaMatricula = idLm AndAlso x.Fk_Modulo = 9
            End Function
            Public Function fnM1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 1
            End Function
            Public Function fnM4(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 2
            End Function
            Public Function fnM7(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 3
            End Function
            Public Function fnM10(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 4
            End Function
            Public Function fnM13(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 5
            End Function
            Public Function fnM16(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 6
            End Function
            Public Function fnM19(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 7
            End Function
            Public Function fnM22(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 8
            End Function
            Public Function fnM25(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                Return x.Fk_Modulo = 9
            End Function

            ''' <summary>Finds the alínea of the module of one Case and its record.</summary>
            Public Class M1
                Public pfv As DTODisciplinaParaImpressao
                Public periodo As Integer
                Public IdAl As Integer

                Public Function fi(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = periodo
                End Function
                Public Function fill(ByVal x As Alinea) As Boolean
                    Return x.Pk_Alineas = IdAl
                End Function
                Public Function fim1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 1
                End Function
                Public Function fillm1(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim4(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 2
                End Function
                Public Function fillm4(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim7(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 3
                End Function
                Public Function fillm7(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim10(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 4
                End Function
                Public Function fillm10(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim13(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 5
                End Function
                Public Function fillm13(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim16(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 6
                End Function
                Public Function fillm16(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim19(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 4
                End Function
                Public Function fillm19(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim22(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 5
                End Function
                Public Function fillm22(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function fim25(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 6
                End Function
                Public Function fillm25(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm1(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 1
                End Function
                Public Function fillnm1(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm4(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 2
                End Function
                Public Function fillnm4(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm7(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 3
                End Function
                Public Function fillnm7(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm10(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 4
                End Function
                Public Function fillnm10(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm13(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 5
                End Function
                Public Function fillnm13(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm16(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 6
                End Function
                Public Function fillnm16(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm19(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 7
                End Function
                Public Function fillnm19(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm22(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 8
                End Function
                Public Function fillnm22(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
                Public Function finm25(ByVal x As HabilitacoesRecorrenteDisciplinasModulo) As Boolean
                    Return x.Fk_Modulo = 9
                End Function
                Public Function fillnm25(ByVal x As Alinea) As Boolean
                    Return fill(x)
                End Function
            End Class
        End Class

#End Region

    End Class
End Namespace
