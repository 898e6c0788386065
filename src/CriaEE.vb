Imports InovarServices
Imports InovarMais.Core
Imports InovarMais.Core.[Shared]
Imports InovarRecorrenteDAL

''' <summary>
''' Gives a guardian to each enrolment of a school year that has none, building the guardian from
''' the mother's, the father's or the student's own identification data.
''' </summary>
Public Class CriaEE
    ''' <summary>
    ''' This field is created in the constructor and read only by CriaEEProprio, to fetch the
    ''' student's identification record.
    ''' </summary>
    Private ServicoAluno As Services.AlunoService

    ''' <summary>
    ''' Selects the source of the new guardian. With mae or pai, Run calls AdicionaEncarregado with
    ''' the flag True or False. With proprio, Run calls CriaEEProprio instead.
    ''' </summary>
    Public Enum TipoEE
        pai
        mae
        proprio
    End Enum

    Public Sub New()
        ServicoAluno = New Services.AlunoService
    End Sub

    ''' <summary>
    ''' Finds the enrolments whose turma belongs to anoLetivo and whose EncarregadoEducacao is 0 or
    ''' NULL, then creates one guardian per enrolment. The joins exist only to reach the turma's
    ''' AnoLectivo through the enrolment lines. GROUP BY folds the several lines of one enrolment
    ''' into a single row, so an enrolment is handled once per run. An enrolment that gets linked
    ''' stops matching the filter on later runs.
    ''' </summary>
    Public Sub Run(ByVal anoLetivo As Integer, ByVal tipo As TipoEE)
        Dim Q As String
        Dim dt As DataTable

        Q = "SELECT M_Matricula.PK_Matricula, M_Matricula.FK_Aluno "
        Q &= "FROM M_LinhaMatricula INNER JOIN "
        Q &= "M_OfertaTurno ON M_LinhaMatricula.FK_OfertaTurno = M_OfertaTurno.PK_OfertaTurno INNER JOIN "
        Q &= "M_OfertaCurricular ON M_OfertaTurno.FK_OfertaCurricular = M_OfertaCurricular.PK_OfertaCurricular INNER JOIN "
        Q &= "M_Turma ON M_OfertaCurricular.FK_Turma = M_Turma.PK_Turma INNER JOIN "
        Q &= "M_Matricula ON M_LinhaMatricula.FK_Matricula = M_Matricula.PK_Matricula "
        Q &= "WHERE (M_Turma.AnoLectivo = " & anoLetivo & ") AND ((M_Matricula.EncarregadoEducacao = 0) OR (M_Matricula.EncarregadoEducacao IS NULL)) "
        Q &= "GROUP BY M_Matricula.PK_Matricula, M_Matricula.FK_Aluno"

        dt = SQL.Q(BdItem.Inovar, Q)

        Dim con As Integer = 0
        For Each dr As DataRow In dt.Rows
            Dim IDMatricula As Integer = 0
            Dim IDAluno As Integer = 0

            ' A NULL key leaves its variable at 0, and the check below then skips that row.
            If Not dr("PK_Matricula") Is DBNull.Value Then
                IDMatricula = dr("PK_Matricula")
            End If

            If Not dr("FK_Aluno") Is DBNull.Value Then
                IDAluno = dr("FK_Aluno")
            End If
            ' The empty branch skips rows that lack either key, so no guardian is created without
            ' an enrolment and a student to attach to.
            If IDAluno = 0 Or IDMatricula = 0 Then

            Else
                con = con + 1

                ' tipo holds a single value, so at most one of these three calls runs for each
                ' row.
                If tipo = TipoEE.mae Then
                    AdicionaEncarregado(IDMatricula, IDAluno, True)
                End If

                If tipo = TipoEE.pai Then
                    AdicionaEncarregado(IDMatricula, IDAluno, False)
                End If

                If tipo = TipoEE.proprio Then
                    CriaEEProprio(IDMatricula, IDAluno)
                End If


            End If
        Next

    End Sub

    ''' <summary>
    ''' Copies the student's own name, residence, contacts, tax number and places into a new
    ''' guardian record through the DAL object. It saves that record, then loads the enrolment by
    ''' key and points it at the new guardian.
    ''' </summary>
    Private Sub CriaEEProprio(ByVal IDMatricula As Integer, ByVal IDAluno As Integer)
        Dim Aluno As DALIDENT.IdentAluno
        Dim EE As DAL.EncarregadoEducacao
        Dim Matricula As DAL.Matricula

        Aluno = ServicoAluno.LerIdentificacao(IDAluno)

        EE = New DAL.EncarregadoEducacao
        EE.Tipo = 9 'proprio alunos
        EE.Nome = Aluno.Nome
        EE.Residencia = Aluno.Residencia
        EE.Fk_CodigoPostal = Aluno.Id_Codigo_Postal
        EE.Telefone = Aluno.TELEFONE1
        EE.Telemovel = Aluno.Telemovel
        EE.Email = Aluno.Email
        EE.Nif = Aluno.NFiscal
        ' Nationality and birth country are copied only when the student has them. Otherwise the
        ' guardian's fields keep whatever the new DAL object starts with.
        If Aluno.Id_NacionalidadeHasValue Then
            EE.Fk_Nacionalidade = Aluno.Id_Nacionalidade
        End If
        If Aluno.Id_NaturalidadePaisHasValue Then
            EE.Fk_Naturalidade = Aluno.Id_NaturalidadePais
        End If
        EE.Fk_Freguesia = Aluno.Id_Freguesia_Residencia
        ' Profession and employment situation are not taken from the student; fixed codes are
        ' written instead.
        EE.Fk_Profissao = 9999
        EE.Fk_SituacaoEmprego = 5 'Não tem pq não trabalha

        ' Save runs before Pk_EncarregadoEducacao is read, so the enrolment is linked with the key
        ' as it stands after saving.
        EE.Save()

        Matricula = New DAL.Matricula(IDMatricula)
        Matricula.EncarregadoEducacao = EE.Pk_EncarregadoEducacao
        Matricula.Save()

    End Sub


    ''' <summary>
    ''' Reads the parent's data from I_IdentAluno in the Ident database and inserts a guardian row
    ''' in the Inovar database. It then writes the new key into the enrolment. EEMae picks the
    ''' mother's columns when True and the father's when False.
    ''' </summary>
    Private Sub AdicionaEncarregado(ByVal IDMatricula As Integer, ByVal IDAluno As Integer, ByVal EEMae As Boolean)
        Dim dt As DataTable
        Dim DT2 As DataTable
        Dim EMAIL As String
        Dim FaxPAIMAE As String
        Dim CodigoPostal As Integer
        Dim CondID As Integer
        Dim DistID As Integer
        Dim FormacaoProf As Integer
        Dim FreID As Integer
        Dim PaisNacionalidade As Integer
        Dim PaisNaturalidade As Integer
        Dim CodigoSocio As Integer
        Dim SituacaoEmpr As Integer
        Dim NIF As Integer
        Dim NomePAIMAE As String
        Dim Q As String = ""
        Dim Residencia As String
        Dim Telefone As String
        Dim TelemovelPAIMAE As String
        ' Holds the guardian Tipo: it stays 2 on the mother's path, and the father's path sets it
        ' to 1.
        Dim TIPOUSER As Integer = 2
        Dim CodFreg As String

        ' These defaults go into the INSERT whenever a column is NULL or the student row is
        ' missing. For example, Codigo_Socio_Mae = 0 leaves CodigoSocio at 9998. Telefone and
        ' FaxPAIMAE are never filled, so they are always inserted as empty strings.
        NomePAIMAE = ""
        Residencia = ""
        CodigoPostal = 0
        Telefone = ""
        TelemovelPAIMAE = ""
        FaxPAIMAE = ""
        EMAIL = ""
        NIF = 0
        PaisNacionalidade = 620
        PaisNaturalidade = 620
        DistID = 0
        CondID = 0
        FreID = 0
        FormacaoProf = 13
        CodigoSocio = 9998
        SituacaoEmpr = 8

        'Tipo é calculado em baixo tambem

        Q = "SELECT PAI, MAE, RESIDENCIA, Codigo_Socio_Pai, Codigo_Socio_Mae, NFiscalPAI, NFiscalMAE, ID_Nacionalidade_Pai, ID_Nacionalidade_Mae, ID_SituacaoEmp_Pai, "
        Q &= "ID_SituacaoEmp_Mae, ID_Naturalidade_Mae, ID_Naturalidade_Pai, EMAIL_Pai, EMAIL_Mae, Telemovel_Pai, Telemovel_Mae, ID_Freguesia_Residencia, ID_Codigo_Postal "
        Q &= "FROM I_IdentAluno "
        Q &= "WHERE (PK_IdentAluno = " & IDAluno & ")"

        ' The lookup is by primary key, so the loop sees one row or none. With none, the guardian
        ' is still inserted, with an empty name and the defaults above.
        dt = SQL.Q(BdItem.Ident, Q)

        'Preenche dados
        For Each dr As DataRow In dt.Rows
            If Not dr("RESIDENCIA") Is DBNull.Value Then
                ' Apostrophes in the residence become spaces here, because the value is placed
                ' between quotes in the INSERT.
                Residencia = Replace(dr("RESIDENCIA"), "'", " ")
            End If
            If Not dr("ID_Codigo_Postal") Is DBNull.Value Then
                CodigoPostal = dr("ID_Codigo_Postal")
            End If
            ' The district and municipality come from prefixes of the parish code. For example, a
            ' CodFreg of "110654" gives a municipality code of "1106" and a district code of "11".
            ' An unknown parish yields "", and both lookups then return 0.
            If Not dr("ID_Freguesia_Residencia") Is DBNull.Value Then
                FreID = dr("ID_Freguesia_Residencia")
                CodFreg = DaCodigoFreguesia(FreID)
                CondID = DAIDConcelho(Mid(CodFreg, 1, 4))
                DistID = DAIDDistrito(Mid(CodFreg, 1, 2))
            End If

            If EEMae Then
                If Not dr("MAE") Is DBNull.Value Then
                    NomePAIMAE = dr("Mae")
                End If

                If Not dr("Codigo_Socio_Mae") Is DBNull.Value Then
                    ' A code, nationality, employment situation or birth country of 0 counts as
                    ' missing, just like NULL, and keeps the default. The NIF has no such check,
                    ' so a stored 0 is taken as is.
                    If Not CInt(dr("Codigo_Socio_Mae")) = 0 Then
                        CodigoSocio = dr("Codigo_Socio_Mae")
                    End If
                End If

                If Not dr("NFiscalMAE") Is DBNull.Value Then
                    NIF = dr("NFiscalMAE")
                End If

                If Not dr("ID_Nacionalidade_Mae") Is DBNull.Value Then
                    If Not CInt(dr("ID_Nacionalidade_Mae")) = 0 Then
                        PaisNacionalidade = dr("ID_Nacionalidade_Mae")
                    End If
                End If

                If Not dr("ID_SituacaoEmp_Mae") Is DBNull.Value Then
                    If Not CInt(dr("ID_SituacaoEmp_Mae")) = 0 Then
                        SituacaoEmpr = dr("ID_SituacaoEmp_Mae")
                    End If
                End If

                If Not dr("ID_Naturalidade_Mae") Is DBNull.Value Then
                    If Not CInt(dr("ID_Naturalidade_Mae")) = 0 Then
                        PaisNaturalidade = dr("ID_Naturalidade_Mae")
                    End If
                End If

                If Not dr("EMAIL_Mae") Is DBNull.Value Then
                    EMAIL = dr("EMAIL_Mae")
                End If

                If Not dr("Telemovel_Mae") Is DBNull.Value Then
                    TelemovelPAIMAE = dr("Telemovel_Mae")
                End If
            Else
                TIPOUSER = 1
                If Not dr("PAI") Is DBNull.Value Then
                    NomePAIMAE = dr("PAI")
                End If

                If Not dr("Codigo_Socio_Pai") Is DBNull.Value Then
                    If Not CInt(dr("Codigo_Socio_Pai")) = 0 Then
                        CodigoSocio = dr("Codigo_Socio_Pai")
                    End If
                End If

                If Not dr("NFiscalPai") Is DBNull.Value Then
                    NIF = dr("NFiscalPai")
                End If

                If Not dr("ID_Nacionalidade_Pai") Is DBNull.Value Then
                    If Not CInt(dr("ID_Nacionalidade_Pai")) = 0 Then
                        PaisNacionalidade = dr("ID_Nacionalidade_Pai")
                    End If
                End If

                If Not dr("ID_SituacaoEmp_Pai") Is DBNull.Value Then
                    If Not CInt(dr("ID_SituacaoEmp_Pai")) = 0 Then
                        SituacaoEmpr = dr("ID_SituacaoEmp_Pai")
                    End If
                End If

                If Not dr("ID_Naturalidade_Pai") Is DBNull.Value Then
                    If Not CInt(dr("ID_Naturalidade_Pai")) = 0 Then
                        PaisNaturalidade = dr("ID_Naturalidade_Pai")
                    End If
                End If

                If Not dr("EMAIL_Pai") Is DBNull.Value Then
                    EMAIL = dr("EMAIL_Pai")
                End If

                If Not dr("Telemovel_Pai") Is DBNull.Value Then
                    TelemovelPAIMAE = dr("Telemovel_Pai")
                End If
            End If
        Next
        'Fim preenche dados
        Q = "INSERT INTO D_EncarregadoEducacao (Tipo, Nome, Residencia, FK_CodigoPostal, Telefone, Telemovel, Fax, Email, NIF, FK_Nacionalidade, FK_Naturalidade, FK_Distrito, FK_Concelho, FK_Freguesia, FK_FormacaoProfissional, FK_Profissao, FK_SituacaoEmprego) "
        Q &= "VALUES (" & TIPOUSER & ", '" & Replace(NomePAIMAE, "'", " ") & "', '" & Residencia & "', " & CodigoPostal & ", '" & Telefone & "', '" & Replace(TelemovelPAIMAE, "'", "''") & "', '" & FaxPAIMAE & "', '" & Replace(EMAIL, "'", "''") & "', " & NIF & ", " & PaisNacionalidade & ", " & PaisNaturalidade & ", " & DistID & " "
        Q &= ", " & CondID & ", " & FreID & ", " & FormacaoProf & ", " & CodigoSocio & ", " & SituacaoEmpr & ")"

        ' The new guardian's key is read in the same batch as its insert.
        Q &= "; SELECT SCOPE_IDENTITY() AS Ultimo"
        ' Both statements go in one call, and the table that comes back holds the Ultimo column.
        ' SCOPE_IDENTITY returns only the identity generated in this batch's scope.
        DT2 = SQL.Q(BdItem.Inovar, Q)

        ' With no row or a NULL key, the enrolment is left unlinked and will match again on the
        ' next Run.
        If DT2.Rows.Count = 0 Then
        Else
            If DT2.Rows(0)(0) Is DBNull.Value Then
            Else
                Q = "UPDATE M_Matricula SET EncarregadoEducacao = " & DT2.Rows(0)(0) & " WHERE (PK_Matricula = " & IDMatricula & ")"
                SQL.Q(BdItem.Inovar, Q)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps a parish key to its code in the Estatistica database. GROUP BY collapses duplicate
    ''' codes and the first row is used. It returns "" when nothing is found or the value is NULL.
    ''' </summary>
    Private Function DaCodigoFreguesia(ByVal IDFreguesia As Integer) As String
        Dim Q As String
        Dim dtf As DataTable

        Q = ""
        Q = "SELECT CodFreg FROM Freguesias_MISI WHERE (PK_FreguesiasMISI = " & IDFreguesia & ") GROUP BY CodFreg"

        dtf = SQL.Q(BdItem.Estatistica, Q)

        If dtf.Rows.Count = 0 Then
            Return ""
        End If

        If dtf.Rows(0)(0) Is DBNull.Value Then
            Return ""
        End If

        Return dtf.Rows(0)(0)

    End Function

    ''' <summary>
    ''' Finds the municipality key whose CodConc matches the given prefix. It returns 0 when there
    ''' is no match, and that 0 is stored as FK_Concelho.
    ''' </summary>
    Private Function DAIDConcelho(ByVal CodConcelho As String) As Integer
        Dim Q As String
        Dim dtc As DataTable

        Q = ""
        Q = "SELECT PK_ConcelhosMISI FROM Concelhos_MISI WHERE (CodConc = '" & Replace(CodConcelho, "'", "''") & "') GROUP BY PK_ConcelhosMISI"

        dtc = SQL.Q(BdItem.Estatistica, Q)

        If dtc.Rows.Count = 0 Then
            Return 0
        End If

        If dtc.Rows(0)(0) Is DBNull.Value Then
            Return 0
        End If

        Return dtc.Rows(0)(0)

    End Function

    ''' <summary>
    ''' Works like DAIDConcelho, but against Distritos_MISI using the two-character prefix. A miss
    ''' returns 0, and that 0 becomes FK_Distrito.
    ''' </summary>
    Private Function DAIDDistrito(ByVal CodDistrito As String) As Integer
        Dim Q As String
        Dim dtd As DataTable

        Q = ""
        Q = "SELECT  PK_DistritosMISI FROM Distritos_MISI WHERE (CodDist = '" & Replace(CodDistrito, "'", "''") & "') GROUP BY PK_DistritosMISI"

        dtd = SQL.Q(BdItem.Estatistica, Q)

        If dtd.Rows.Count = 0 Then
            Return 0
        End If

        If dtd.Rows(0)(0) Is DBNull.Value Then
            Return 0
        End If

        Return dtd.Rows(0)(0)

    End Function

End Class
