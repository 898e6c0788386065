' Exports students and their classes from the local Inovar database to a SIGE3 SOAP web service.
' CreateUser and CreateUsers each point a new client at the given URL and load the service's
' years, classes and escalões into the class fields. Then, for each student, they resolve or
' create the matching SIGE year and class, save the user, add it to the student group, set its
' escalão and attach it to the class. The cached lists must be loaded before DaEscalaoSige,
' DaAnoSige and DaTurmaSige run, and the last two reload them after creating an entry so later
' students reuse it. The other public members move every SIGE user to no class and test the
' connection.
Imports InovarRecorrenteDAL
Imports RecorrenteService.Common.Util
Imports RecorrenteService.DALDTOs
Imports RecorrenteService.Sige3ws36
Namespace Services
Public Class Sige3Service_36
    Implements ISige3Service
    ''' <summary>
    ''' Caches of the service's years, classes and escalões, filled at the start of CreateUser and
    ''' CreateUsers and replaced by DaAnoSige and DaTurmaSige after they create an entry.
    ''' </summary>
    Private AnosSige As List(Of WSAno)
    Private TurmasSige As List(Of WSTurma)
    Private EscaloesSige As List(Of WSEscalao)
    ''' <summary>
    ''' The student's Inovar key goes in as ExternalID and the process number as Processo, in that
    ''' order. Any exception is swallowed, so a failed key update does not stop the export of that
    ''' student.
    ''' </summary>
    Private Sub SincronizaExternalID(ByVal ws As SIGE3WebServiceSoap, ByVal ExternalID As String, ByVal Processo As Integer)
        Try
            ws.ActualizarChaveUtilizador(Processo, ExternalID)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Returns the ID of the first SIGE user group whose Tipo is aluno, or 0 when there is none;
    ''' every exported student is added to this group.
    ''' </summary>
    Private Function DaIDGrupoAlunosSige(ByVal ws As SIGE3WebServiceSoap) As Integer
        For Each g As WSUtilizadorGrupo In ws.GetAllGrupo()
            If g.Tipo = UtilizadorGrupoTipos.aluno Then
                Return g.ID
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' Reads the school code from the EscolasAgrupamento record whose Fk_EscolaSede is -1. It then
    ''' returns the ID of the first SIGE establishment whose IDMISI equals that code. A missing or
    ''' non-numeric code leaves CodigoEscola at 0. No match, or a failing service call, gives 0,
    ''' which callers read as "leave EstablecimentoID unset".
    ''' </summary>
    Private Function GetIDsEscolasMISI_SIGE(ByVal ws As SIGE3WebServiceSoap, ByVal IDTurma As Integer) As Integer
        Dim CodigoEscola As Integer = 0
        Dim IDEstaEscola As Integer
        Dim t As New DAL.Turma(IDTurma)
        Dim DadosEscola As New DALIDENT.EscolasAgrupamento(DALIDENT.EscolasAgrupamento.Columns.Fk_EscolaSede, -1)
        If Not DadosEscola.IsNew AndAlso DadosEscola.CodigoEscola IsNot Nothing AndAlso IsNumeric(DadosEscola.CodigoEscola) Then
            CodigoEscola = CInt(DadosEscola.CodigoEscola)
        End If
        Try
            For Each est In ws.GetAllEstablecimento
                If CodigoEscola = est.IDMISI Then
                    IDEstaEscola = est.ID
                    Exit For
                End If
            Next

        Catch ex As Exception
            Return 0
        End Try
        Return IDEstaEscola

    End Function
    ''' <summary>
    ''' Copies the service array into a list so it can be searched many times without calling the
    ''' service again.
    ''' </summary>
    Private Function DaListaAnosSige(ByVal ws As SIGE3WebServiceSoap) As List(Of WSAno)
        Dim listaAnos As New List(Of WSAno)
        For Each ano As WSAno In ws.GetAllAno()
            listaAnos.Add(ano)
        Next
        Return listaAnos
    End Function
    Private Function DaListaTurmasSige(ByVal ws As SIGE3WebServiceSoap) As List(Of WSTurma)
        Dim listaTurmas As New List(Of WSTurma)
        For Each turma As WSTurma In ws.GetAllTurma()
            listaTurmas.Add(turma)
        Next

        Return listaTurmas
    End Function
    Private Function DaListaEscaloesSige(ByVal ws As SIGE3WebServiceSoap) As List(Of WSEscalao)
        Dim listaEscaloes As New List(Of WSEscalao)
        For Each escalao As WSEscalao In ws.GetAllEscalao()
            listaEscaloes.Add(escalao)
        Next

        Return listaEscaloes
    End Function

    ''' <summary>
    ''' Prefers the regime whose trimmed, upper-cased name is PROFISSIONAL, so " Profissional " also
    ''' matches. Otherwise the second pass takes the first regime returned, and an empty result
    ''' leaves a new empty WSRegimeEnsino. Every class matched or created by DaTurmaSige uses this
    ''' regime.
    ''' </summary>
    Private Function DaRegimeTurmaProfissional(ByVal ws As SIGE3WebServiceSoap) As WSRegimeEnsino
        Dim Regime As New WSRegimeEnsino
        For Each wsregime In ws.GetAllRegimeEnsino()
            If UCase(Trim(wsregime.Nome)) = "PROFISSIONAL" Then
                Return wsregime
            End If
        Next
        For Each wsregime In ws.GetAllRegimeEnsino()
            Regime = wsregime
            Exit For
        Next

        Return Regime
    End Function

    ''' <summary>
    ''' Tries, in order: the configured equivalence, a letter or POPH match on the name, the
    ''' Normal/Ordinário escalão with the default ID, an exact case-insensitive name match, and any
    ''' escalão with the default ID. If none fits, an empty WSEscalao is returned. It reads the
    ''' EscaloesSige field, so that list must already be loaded.
    ''' </summary>
    Private Function DaEscalaoSige(ByVal ws As SIGE3WebServiceSoap, ByVal Escalao As String, ByVal EquivEscaloesSIGE3 As DTOConfigEscalaoSIGE3) As WSEscalao
        Dim escalaoDefault As New WSEscalao
        Dim wsEscalaoPadrao As Integer = 0

        ' The first equivalence whose Inovar name equals Escalao exactly (case-sensitive) and
        ' whose SIGE ID is in the cache wins. Without a configuration, wsEscalaoPadrao stays 0.
        If Not EquivEscaloesSIGE3 Is Nothing Then
            For Each equiv As DTOEquivaEscalaoSIGE3 In EquivEscaloesSIGE3.Lista_Escaloes

                If equiv.Nome_EscalaoInovar = Escalao Then
                    For Each escalaoSige In EscaloesSige

                        If escalaoSige.ID = equiv.PK_EscalaoSIGE Then
                            Return escalaoSige
                        End If
                    Next
                End If
            Next
            wsEscalaoPadrao = EquivEscaloesSIGE3.PK_EscalaoSIGENormal
        End If


        Dim nEscSIGE3 As String
        ' Example: input " b " becomes "B", and a SIGE escalão named "Escalão B" strips to "B" and
        ' matches. Likewise "Escalao POPH A" strips to "POPH A" and matches the input "POPH A".
        Select Case UCase(Trim(Escalao))
            Case "A", "B", "C", "POPHA", "POPHB", "POPH A", "POPH B"
                For Each escalaoSige In EscaloesSige
                    nEscSIGE3 = Trim(Replace(Replace(escalaoSige.Nome, "Escalão", ""), "Escalao", ""))
                    If UCase(nEscSIGE3) = UCase(Trim(Escalao)) Then
                        Return escalaoSige
                    End If
                Next
            ' Any other value is mapped to an escalão named Normal, Ordinário or Ordinario, but
            ' only if its ID equals the configured default.
            Case Else

                For Each escalaoSige In EscaloesSige
                    nEscSIGE3 = Trim(Replace(Replace(escalaoSige.Nome, "Escalão", ""), "Escalao", ""))
                    If (UCase(nEscSIGE3) = "NORMAL" Or UCase(nEscSIGE3) = "ORDINÁRIO" Or UCase(nEscSIGE3) = "ORDINARIO") And escalaoSige.ID = wsEscalaoPadrao Then
                        Return escalaoSige
                    End If
                Next

        End Select


        ' Full names are compared here without stripping the "Escalão" prefix, so "ESCALÃO C"
        ' matches "Escalão C".
        For Each escalaoSige In EscaloesSige
            If UCase(escalaoSige.Nome) = UCase(Escalao) Then
                Return escalaoSige
            End If

        Next

        For Each escalaoSige In EscaloesSige

            If escalaoSige.ID = wsEscalaoPadrao Then
                Return escalaoSige
            End If
        Next

        ' Callers take the ID of this empty object and then fall back to the configured default
        ' escalão.
        Return escalaoDefault
    End Function
    ''' <summary>
    ''' Loads all identity rows for the given keys in one query, sorted by name; callers then look
    ''' up each student in this list by key.
    ''' </summary>
    Private Function DaListaIdentificacoes(ByVal LIDAluno As List(Of Integer)) As List(Of DALIDENT.IdentAluno)
        Dim aColl As DALIDENT.IdentAlunoCollection = DALIDENT.DB.Select().From(DALIDENT.IdentAluno.Schema).Where(DALIDENT.IdentAluno.Columns.Pk_IdentAluno).In(LIDAluno).OrderAsc(DALIDENT.IdentAluno.Columns.Nome).ExecuteAsCollection(Of DALIDENT.IdentAlunoCollection)()
        Return aColl.GetList()
    End Function
    ''' <summary>
    ''' Matches the year by exact name, for example "10". A missing year is created in SIGE rather
    ''' than reported.
    ''' </summary>
    Private Function DaAnoSige(ByVal ws As SIGE3WebServiceSoap, ByVal ListaAnosSige As List(Of WSAno), ByVal Ano As String) As WSAno
        For Each AnoS As WSAno In ListaAnosSige
            If AnoS.Nome = Ano Then
                Return AnoS
            End If

        Next

        ' After saving, the AnosSige field is reloaded and searched again so the returned year
        ' carries the ID assigned by SIGE. If the reload still lacks it, the unsaved object is
        ' returned.
        Dim novoAno As New WSAno
        novoAno.ExternalID = ""
        novoAno.Nome = Ano
        ws.SalvarAno(novoAno, True)
        AnosSige = DaListaAnosSige(ws)
        For Each AnoS As WSAno In AnosSige
            If AnoS.Nome = Ano Then
                Return AnoS
            End If

        Next
        Return novoAno

    End Function
    ''' <summary>
    ''' A class matches only when year ID, name, ciclo ID and regime ID are all equal, so the same
    ''' name under another year or regime counts as a different class.
    ''' </summary>
    Private Function DaTurmaSige(ByVal ws As SIGE3WebServiceSoap, ByVal ListaTurmasSige As List(Of WSTurma), ByVal Ano As WSAno, ByVal Turma As String, ByVal Ciclo As Integer, ByVal Regime As WSRegimeEnsino, ByVal IDEscolaSige As Integer) As WSTurma
        For Each t As WSTurma In ListaTurmasSige
            If t.Ano.ID = Ano.ID And t.Nome = Turma And t.Ciclo.ID = Ciclo And t.Regime.ID = Regime.ID Then
                ' An existing class is re-saved with the establishment whenever one is known; in
                ' CreateUsers this happens once per student of the class.
                If IDEscolaSige <> 0 Then
                    t.EstablecimentoID = IDEscolaSige
                    ws.SalvarTurma(t, False)
                End If
                Return t
            End If
        Next
        ' No match: builds the class with the full ciclo object fetched by ID and leaves the
        ' establishment unset when the school ID is 0.
        Dim newTurma As New WSTurma
        newTurma.Ciclo = ws.GetCiclo(Ciclo)
        newTurma.ExternalID = ""
        If Not IDEscolaSige = 0 Then
            newTurma.EstablecimentoID = IDEscolaSige
        End If
        newTurma.Ano = Ano
        newTurma.Nome = Turma
        newTurma.Regime = Regime
        ' The cache is reloaded so the next student of the same class finds it instead of creating
        ' it again. The returned object is fetched by the new ID, so it carries the server-side
        ' values.
        Dim IDTurmanova = ws.SalvarTurma(newTurma, True)
        TurmasSige = DaListaTurmasSige(ws)
        Return ws.GetTurma(IDTurmanova.Value)

    End Function
    ''' <summary>
    ''' Asks SIGE to move all users to no class and writes a log entry with class 0 only when the
    ''' service reports success.
    ''' </summary>
    Public Function ColocaAlunosSemTurma(ByVal url As String, ByVal AnoLectivo As Integer, ByVal Utilizador As String, ByVal EnderecoIP As String) As Boolean Implements ISige3Service.ColocaAlunosSemTurma
        Dim utilS As New UtilService
        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        If ws.PassarTodasParaSemTurma Then
            utilS.GravaLOGSige(0, AnoLectivo, "ANULAR TURMAS", Utilizador, EnderecoIP)
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' InStr returns the 1-based position or 0, and a non-zero position counts as True. Text
    ''' comparison makes the search case-insensitive. Example: "Ensino Secundário" contains "SECUND"
    ''' at position 8, so its ID is returned. With no match the function ends without Return and
    ''' yields 0.
    ''' </summary>
    Private Function GetCicloSige(ByVal Ciclos() As WSCiclo, ByVal Ciclo As String) As Integer
        For Each c As WSCiclo In Ciclos
            If InStr(UCase(c.Nome), Ciclo, CompareMethod.Text) Then
                Return c.ID
            End If
        Next
    End Function
    ''' <summary>
    ''' Exports one student of one class and returns 1 when the student was exported, else 0.
    ''' </summary>
    Public Function CreateUser(ByVal url As String, ByVal PKTurma As Integer, ByVal PKALuno As Integer, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal DTOEquivEsc As DTOConfigEscalaoSIGE3, ByVal Utilizador As String, ByVal EnderecoIP As String) As Integer Implements ISige3Service.CreateUser
        Dim ts As New TurmaService
        Dim utilS As New UtilService
        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Dim listaCiclos() As WSCiclo = ws.GetAllCiclo()
        Dim IDCicloS As Integer = GetCicloSige(listaCiclos, "SECUND")
        Dim IDCicloP As Integer = GetCicloSige(listaCiclos, "PROFI")
        AnosSige = DaListaAnosSige(ws)
        TurmasSige = DaListaTurmasSige(ws)
        EscaloesSige = DaListaEscaloesSige(ws)
        Dim ContaAlunosNovos As Integer = 0
        Dim IDGrupoAlunos As Integer = DaIDGrupoAlunosSige(ws)


        Dim IDMatriculaAluno As Integer = (New MatriculaService).DaIDMatriculaAluno(PKALuno, PKTurma)
        Dim RegimeTurmaProfissional As WSRegimeEnsino
        RegimeTurmaProfissional = DaRegimeTurmaProfissional(ws)
        Dim turmaSige As New WSTurma
        Dim anoSige As New WSAno
        ' The professional ciclo is preferred, then the secondary ciclo, and 3 is used only when
        ' neither name is found.
        Dim IDcicloSige As Integer = 3

        If IDCicloP <> 0 Then
            IDcicloSige = IDCicloP
        ElseIf IDCicloS <> 0 Then
            IDcicloSige = IDCicloS
        End If


        'Ir buscar a turma Inovar a que pertence o aluno e a equivalência de escalões
        Dim tB As New DAL.Turma(PKTurma)

        Dim colAlunosTurma As List(Of DTOListaAlunosDirectorTurma) = ts.DaListaAlunosTurma(PKTurma)

        Dim Lista_idAlunos As List(Of Integer)
        Lista_idAlunos = colAlunosTurma.Select(Function(XX) (XX.FK_Aluno)).Distinct.ToList
        Dim ListaAlunos As List(Of DALIDENT.IdentAluno) = DaListaIdentificacoes(Lista_idAlunos)


        ' Only levels 10, 11 and 12 map to a SIGE year; for any other level anoSige stays a new
        ' empty WSAno and is used that way in the class lookup.
        Select Case tB.Fk_Ano
            Case Nivel_IdadeEnum.Nivel_ID_Mais_10 'curso EFA deve ser o mesmo ano...
                anoSige = DaAnoSige(ws, AnosSige, "10")
            Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                anoSige = DaAnoSige(ws, AnosSige, "11")
            Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                anoSige = DaAnoSige(ws, AnosSige, "12")
        End Select

        Dim eAluno As DALIDENT.IdentAluno = Nothing
        ' The student is exported only if it appears among the class's students; a key of 0 or a
        ' student outside the class skips everything below and returns 0.
        If PKALuno <> 0 Then
            eAluno = ListaAlunos.Find(Function(V) V.Pk_IdentAluno = PKALuno)
        End If
        If eAluno IsNot Nothing Then
            SincronizaExternalID(ws, eAluno.Pk_IdentAluno, eAluno.numeroProcesso)

            Dim UmaTurma As New DAL.Turma(PKTurma)
            Dim Turma As String = UmaTurma.Designacao
            Dim IDEscolaSige As Integer = GetIDsEscolasMISI_SIGE(ws, PKTurma)
            ' With an empty designation, turmaSige stays a new empty WSTurma and its ID is what
            ' gets attached to the user below.
            If Not Turma = "" Then
                turmaSige = DaTurmaSige(ws, TurmasSige, anoSige, Turma, IDcicloSige, RegimeTurmaProfissional, IDEscolaSige)
            End If
            Dim IDProcessoSige As Integer = eAluno.numeroProcesso

            Dim utilizadorSige As New WSUtilizador
            If eAluno.NascimentoHasValue Then utilizadorSige.DataNascimento = eAluno.Nascimento
            utilizadorSige.Nome = eAluno.Nome
            utilizadorSige.Processo = IDProcessoSige
            If eAluno.NFiscalHasValue Then utilizadorSige.NContribuinte = eAluno.NFiscal
            ' Sexo is a Boolean: True only when the stored value is exactly "M".
            utilizadorSige.Sexo = eAluno.Sexo = "M"
            ' Line breaks in the address are flattened to spaces, so a two-line address becomes
            ' one line.
            utilizadorSige.Morada = Replace(eAluno.Residencia, Chr(13) & Chr(10), " ")

            Dim dMat As New DAL.Matricula(IDMatriculaAluno)
            ' Exit authorisations are copied only when the enrolment exists and the field has a
            ' value, so unset fields keep the defaults of WSUtilizador.
            If Not dMat.IsNew Then
                If dMat.AutorizaSairLivreHasValue Then utilizadorSige.SaidaLivre = dMat.AutorizaSairLivre
                If dMat.AutorizaSairTempoHasValue Then utilizadorSige.SaidaUltimoTempo = dMat.AutorizaSairTempo
                If dMat.AutorizaSairIntervalosHasValue Then utilizadorSige.SaidaIntervalos = dMat.AutorizaSairIntervalos
                If dMat.AutorizaSairAcompanhadoHasValue Then utilizadorSige.SaidaAcompanhado = dMat.AutorizaSairAcompanhado
                If dMat.AutorizaSairFurosHasValue Then utilizadorSige.SaidaFuros = dMat.AutorizaSairFuros
                If dMat.AutorizaSairAlmocoHasValue Then
                    ' An error while reading or assigning the lunch authorisation is ignored and
                    ' the field is left as it was.
                    Try
                        utilizadorSige.AutorizaSaidaAlmoco = dMat.AutorizaSairAlmoco
                    Catch ex As Exception

                    End Try

                End If
            End If
            utilizadorSige.ExternalID = eAluno.Pk_IdentAluno

            If IDEscolaSige <> 0 Then utilizadorSige.EstablecimentoID = IDEscolaSige

            Dim r As ResultOfInt64
            ' The returned Value is the SIGE user ID used by the group, escalão and class calls
            ' that follow.
            r = ws.SalvarUtilzador2(utilizadorSige)

            ws.AddGroupToUser(r.Value, IDGrupoAlunos)

            'Vamos colocar o escalao
            Dim wsEscalaoID As Integer = 0

            ' A blank ASE escalão maps straight to the default. Otherwise the value goes through
            ' DaEscalaoSige, and a 0 result then also falls back to the default. Example: "A" with
            ' a configured default of 5 gives the ID of SIGE's "Escalão A", or 5 if no such
            ' escalão exists.
            If Not dMat.EscalaoAse Is DBNull.Value Then
                If Trim(dMat.EscalaoAse) = "" Then
                    wsEscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
                Else

                    wsEscalaoID = DaEscalaoSige(ws, dMat.EscalaoAse, DTOEquivEsc).ID
                End If
            End If

            If wsEscalaoID = 0 Then
                wsEscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
            End If
            ' SetEscalao is skipped when neither a match nor a default exists, or when saving the
            ' user returned 0.
            If wsEscalaoID <> 0 And r.Value <> 0 Then
                ws.SetEscalao(r.Value, wsEscalaoID)

            End If

            ws.UtilizadorAdicionarTurma(r.Value, turmaSige.ID)


            ContaAlunosNovos += 1
            utilS.GravaLOGSige(PKTurma, tB.AnoLectivo, "ACTUALIZAR ALUNO", Utilizador, EnderecoIP)
        End If

        ' At most one student is handled here, so the count is 0 or 1.
        Return ContaAlunosNovos

    End Function


    ''' <summary>
    ''' Batch version of CreateUser over a list of classes. The caches and the student group are
    ''' loaded once, and the returned count spans all classes.
    ''' </summary>
    Public Function CreateUsers(ByVal url As String, ByVal ListaT As System.Collections.Generic.List(Of DALDTOs.DTOTurmaNew), ByVal ExportarEscaloesSase As Boolean, ByVal IDEscola As Integer, ByVal AnoLectivo As Integer, ByVal DTOEquivEsc As DTOConfigEscalaoSIGE3, ByVal Utilizador As String, ByVal EnderecoIP As String) As Integer Implements ISige3Service.CreateUsers
        Dim ts As New TurmaService
        Dim utilS As New UtilService
        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Dim listaCiclos() As WSCiclo = ws.GetAllCiclo()
        Dim IDCicloS As Integer = GetCicloSige(listaCiclos, "SECUND")
        Dim IDCicloP As Integer = GetCicloSige(listaCiclos, "PROFI")
        AnosSige = DaListaAnosSige(ws)
        TurmasSige = DaListaTurmasSige(ws)
        EscaloesSige = DaListaEscaloesSige(ws)
        Dim ContaAlunosNovos As Integer = 0
        Dim IDGrupoAlunos As Integer = DaIDGrupoAlunosSige(ws)


        Dim RegimeTurmaProfissional As WSRegimeEnsino
        RegimeTurmaProfissional = DaRegimeTurmaProfissional(ws)
        ' Year, student identities and ciclo are resolved again for each class; the ciclo choice
        ' is the same for every class.
        For Each tu In ListaT

            Dim turmaSige As New WSTurma
            Dim anoSige As New WSAno
            Dim IDcicloSige As Integer = 3
            If IDCicloP <> 0 Then
                IDcicloSige = IDCicloP
            ElseIf IDCicloS <> 0 Then
                IDcicloSige = IDCicloS
            End If


            'Ir buscar a turma Inovar a que pertence o aluno e a equivalência de escalões
            Dim tB As New DAL.Turma(tu.PK_Turma)

            Dim colAlunosTurma As List(Of DTOListaAlunosDirectorTurma) = ts.DaListaAlunosTurma(tu.PK_Turma)

            Dim Lista_idAlunos As List(Of Integer)

            Lista_idAlunos = colAlunosTurma.Select(Function(XX) (XX.FK_Aluno)).Distinct.ToList
            Dim ListaAlunos As List(Of DALIDENT.IdentAluno) = DaListaIdentificacoes(Lista_idAlunos)

            Select Case tB.Fk_Ano
                Case Nivel_IdadeEnum.Nivel_ID_Mais_10 'curso EFA deve ser o mesmo ano...
                    anoSige = DaAnoSige(ws, AnosSige, "10")
                Case Nivel_IdadeEnum.Nivel_ID_Mais_11
                    anoSige = DaAnoSige(ws, AnosSige, "11")
                Case Nivel_IdadeEnum.Nivel_ID_Mais_12
                    anoSige = DaAnoSige(ws, AnosSige, "12")
            End Select
            ' Iterates over the enrolment rows, not the distinct keys, so a student listed twice
            ' is saved and counted twice.
            For Each Aluno In colAlunosTurma


                Dim eAluno As DALIDENT.IdentAluno = Nothing
                If Aluno.FK_Aluno <> 0 Then
                    eAluno = ListaAlunos.Find(Function(V) V.Pk_IdentAluno = Aluno.FK_Aluno)
                End If
                If eAluno IsNot Nothing Then
                    SincronizaExternalID(ws, eAluno.Pk_IdentAluno, eAluno.numeroProcesso)

                    Dim Turma As String = tu.Designacao
                    ' The establishment lookup and class resolution run once per student, not once
                    ' per class.
                    Dim IDEscolaSige As Integer = GetIDsEscolasMISI_SIGE(ws, tu.PK_Turma)
                    If Not Turma = "" Then
                        turmaSige = DaTurmaSige(ws, TurmasSige, anoSige, Turma, IDcicloSige, RegimeTurmaProfissional, IDEscolaSige)
                    End If
                    Dim IDProcessoSige As Integer = eAluno.numeroProcesso

                    Dim utilizadorSige As New WSUtilizador
                    If eAluno.NascimentoHasValue Then utilizadorSige.DataNascimento = eAluno.Nascimento
                    utilizadorSige.Nome = eAluno.Nome
                    utilizadorSige.Processo = IDProcessoSige
                    If eAluno.NFiscalHasValue Then utilizadorSige.NContribuinte = eAluno.NFiscal
                    utilizadorSige.Sexo = eAluno.Sexo = "M"
                    utilizadorSige.Morada = Replace(eAluno.Residencia, Chr(13) & Chr(10), " ")
                    Dim dMat As New DAL.Matricula(Aluno.IDMatricula)
                    ' Only the free, last-period and lunch exit authorisations are copied in this
                    ' batch path.
                    If Not dMat.IsNew Then
                        If dMat.AutorizaSairLivreHasValue Then utilizadorSige.SaidaLivre = dMat.AutorizaSairLivre
                        If dMat.AutorizaSairTempoHasValue Then utilizadorSige.SaidaUltimoTempo = dMat.AutorizaSairTempo

                        If dMat.AutorizaSairAlmocoHasValue Then
                            Try
                                utilizadorSige.AutorizaSaidaAlmoco = dMat.AutorizaSairAlmoco
                            Catch ex As Exception

                            End Try

                        End If
                    End If
                    utilizadorSige.ExternalID = eAluno.Pk_IdentAluno

                    If IDEscolaSige <> 0 Then utilizadorSige.EstablecimentoID = IDEscolaSige

                    Dim r As ResultOfInt64
                    r = ws.SalvarUtilzador2(utilizadorSige)

                    ws.AddGroupToUser(r.Value, IDGrupoAlunos)

                    'Vamos colocar o escalao
                    Dim wsEscalaoID As Integer = 0

                    'Para a creche não vai colocar escalões SASE
                    If ExportarEscaloesSase Then

                        ' Same fallback rules as in CreateUser: a blank or unmatched escalão takes
                        ' the configured default.
                        If Not dMat.EscalaoAse Is DBNull.Value Then
                            If Trim(dMat.EscalaoAse) = "" Then
                                wsEscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal

                            Else
                                wsEscalaoID = DaEscalaoSige(ws, dMat.EscalaoAse, DTOEquivEsc).ID
                            End If
                        End If

                        If wsEscalaoID = 0 Then
                            wsEscalaoID = DTOEquivEsc.PK_EscalaoSIGENormal
                        End If

                        If wsEscalaoID <> 0 And r.Value <> 0 Then
                            ws.SetEscalao(r.Value, wsEscalaoID)

                        End If
                    End If

                    ws.UtilizadorAdicionarTurma(r.Value, turmaSige.ID)


                    ContaAlunosNovos += 1
                End If
            Next
            ' One log entry is written per class, even when none of its students were exported.
            utilS.GravaLOGSige(tu.PK_Turma, tB.AnoLectivo, "ACTUALIZAR ALUNOS E TURMAS", Utilizador, EnderecoIP)

        Next


        Return ContaAlunosNovos

    End Function

    ''' <summary>
    ''' Uses a call that lists the years as a probe; any exception, such as a bad URL or an
    ''' unreachable service, yields False.
    ''' </summary>
    Public Function VerificaLigacaoWebServiceSigeOK(ByVal url As String) As Boolean Implements ISige3Service.VerificaLigacaoWebServiceSigeOK
        Dim ws As New SIGE3WebServiceSoapClient
        ws.Endpoint.Address = New System.ServiceModel.EndpointAddress(url)
        Try
            ws.GetAllAno()

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

End Class
End Namespace
