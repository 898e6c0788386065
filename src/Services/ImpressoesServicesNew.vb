' Two report builders turn attendance and class-roster data into flat DataTables for printing.
' ImprimirComunicadoFaltasAluno runs one SQL query over an enrolment's absences in a date range.
' It then groups the rows in memory by subject into a count, a count of 'I' letters and a text
' list of dates. ImprimirMapa039 fetches a class roster through TurmaService, sorts it and packs
' students six per row into fixed positional columns. Each call builds its own table, and the two
' methods share no state.
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL
Imports InovarMais.Core
Imports InovarMais.Core.Interfaces
Imports ServiceStack.Text

Imports System.Web

Namespace Services
    Partial Public Class ImpressoesServicesNew

        Public Function ImprimirComunicadoFaltasAluno(ByVal IDAluno As Int32, ByVal IDMatricula As Integer, ByVal DataInicio As DateTime, ByVal DataFim As DateTime) As System.Data.DataTable

            Dim DataTableFinalFaltas As New System.Data.DataTable
            Dim ListaDisciplinas As New List(Of String)

            Dim Dataset As DataSet


            ' The four columns are filled by position in Rows.Add below, so their order here must
            ' match that call.
            DataTableFinalFaltas.Columns.Add("Disciplina", GetType(String))
            DataTableFinalFaltas.Columns.Add("TotalFaltas", GetType(Int32))
            DataTableFinalFaltas.Columns.Add("FaltasInjustificadas", GetType(Int32))
            DataTableFinalFaltas.Columns.Add("DiasFaltas", GetType(String))

            DataTableFinalFaltas.AcceptChanges()

            Dim SqlString As String = ""

            Dim Campos(4) As String
            ' The aliases Data, Falta and Disciplina are the names the DataView and
            ' DataTable.Select expressions below rely on.
            Campos(0) = DAL.LinhaMatriculaFaltum.Columns.DataFalta & " AS Data"
            Campos(1) = DAL.TipoFaltum.Columns.Letra & " AS Falta"
            Campos(2) = DAL.Disciplina.Columns.NomeExtenso & " AS Disciplina"
            Campos(3) = DAL.TempoTipoFaltum.Columns.Pk_TempoTipoFalta & " AS IDTempo"
            Campos(4) = DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " AS IDGrupoOpcaoDisciplinar"

            SqlString = DAL.DB.Select(Campos) _
                         .From(DAL.LinhaMatriculaFaltum.Schema) _
                                .InnerJoin(DAL.LinhaMatricula.Pk_LinhaMatriculaColumn, DAL.LinhaMatriculaFaltum.Fk_LinhaMatriculaColumn) _
                                .InnerJoin(DAL.TempoTipoFaltum.Fk_LinhaMatriculaFaltaColumn, DAL.LinhaMatriculaFaltum.Pk_LinhaMatriculaFaltaColumn) _
                                .InnerJoin(DAL.TipoFaltum.Pk_TipoFaltaColumn, DAL.TempoTipoFaltum.Fk_TipoFaltaColumn) _
                                .InnerJoin(DAL.OfertaTurno.Pk_OfertaTurnoColumn, DAL.LinhaMatricula.Fk_OfertaTurnoColumn) _
                                .InnerJoin(DAL.OfertaCurricular.Pk_OfertaCurricularColumn, DAL.OfertaTurno.Fk_OfertaCurricularColumn) _
                                .InnerJoin(DAL.MatrizCurricular.Pk_MatrizCurricularColumn, DAL.OfertaCurricular.Fk_MatrizCurricularColumn) _
                                .InnerJoin(DAL.Disciplina.Pk_DisciplinaColumn, DAL.MatrizCurricular.Fk_DisciplinaColumn) _
                                .BuildSqlStatement()

            ' Format dd-MM-yyyy pairs with SQL Server style 105, so the literal parses the same
            ' way whatever the server language is. BETWEEN is inclusive, and the bounds carry no
            ' time part.
            SqlString &= "WHERE (" & DAL.LinhaMatricula.Columns.Fk_Matricula & " = " & IDMatricula & ") AND (" & DAL.LinhaMatricula.Columns.Fk_SituacaoMatricula & " <> 5) AND (" & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " BETWEEN CONVERT(DATETIME,'" & DataInicio.ToString("dd-MM-yyyy") & "',105) AND CONVERT(DATETIME,'" & DataFim.ToString("dd-MM-yyyy") & "',105)) "
            ' Every selected column is grouped with no aggregate, so this removes duplicate rows.
            ' IDTempo stays in the key, so each absence period counts as its own row.
            SqlString &= "GROUP BY " & DAL.LinhaMatriculaFaltum.Columns.DataFalta & ", " & DAL.TipoFaltum.Columns.Letra & ", " & DAL.Disciplina.Columns.NomeExtenso & ", " & DAL.TempoTipoFaltum.Columns.Pk_TempoTipoFalta & ", " & DAL.MatrizCurricular.Columns.Fk_GrupoOpcaoDisciplinar & " "
            SqlString &= "ORDER BY " & DAL.LinhaMatriculaFaltum.Columns.DataFalta & " "

            Dim UtilService As New UtilService
            Dataset = UtilService.GetDataSet(SubSonicHelper.ConnString.SubsonicProviderHelpers.Recorrente, SqlString)

            ' Sorting the view by Disciplina makes ListaDisciplinas, and so the final table, come
            ' out in alphabetical subject order.
            Dim VistaFaltas As DataView = Dataset.Tables(0).DefaultView
            VistaFaltas.Sort = "Disciplina"
            For Each Falta As DataRowView In VistaFaltas
                If Not (ListaDisciplinas.Contains(Falta("Disciplina"))) Then
                    ListaDisciplinas.Add(Falta("Disciplina"))
                End If
            Next


            'preencher a tabela final as faltas
            For c = 0 To ListaDisciplinas.Count - 1
                ' Single quotes are doubled so a subject name that contains an apostrophe stays a
                ' valid DataTable filter literal.
                Dim TotalFaltas As Int32 = Dataset.Tables(0).Select("Disciplina = '" & Replace(ListaDisciplinas(c), "'", "''") & "'").Length
                ' Only rows whose type letter is exactly 'I' count here. For example, three rows
                ' for one subject with letters F, I, F give TotalFaltas 3 and FaltasInjustificadas
                ' 1.
                Dim FaltasInjustificadas As Int32 = Dataset.Tables(0).Select("Disciplina = '" & Replace(ListaDisciplinas(c), "'", "''") & "' AND Falta = 'I'").Length

                Dim FaltasString As String = ""
                For Each faltas_ As DataRow In Dataset.Tables(0).Select("Disciplina = '" & Replace(ListaDisciplinas(c), "'", "''") & "'")
                    ' The first entry gets no separator, so the list reads like "d1[F] ; d2[I] ;
                    ' d3[F]". Each date is turned into text with the current culture's default
                    ' format.
                    If Trim(FaltasString) = "" Then
                        FaltasString = faltas_("Data") & "[" & faltas_("Falta") & "]"
                    Else
                        FaltasString &= " ; " & faltas_("Data") & "[" & faltas_("Falta") & "]"
                    End If
                Next
                DataTableFinalFaltas.Rows.Add(ListaDisciplinas(c), TotalFaltas, FaltasInjustificadas, FaltasString)
                DataTableFinalFaltas.AcceptChanges()
            Next

            Return DataTableFinalFaltas

        End Function

        ''' <summary>
        ''' NumPautaTurmaProcesso picks which number is shown, Processo or NumOrdem.
        ''' OrdemAlfabetica, when true, overrides it for the sort order only.
        ''' </summary>
        Public Function ImprimirMapa039(ByVal IDTurma As Integer, ByVal NumPautaTurmaProcesso As Boolean, ByVal OrdemAlfabetica As Boolean) As System.Data.DataTable
            Dim TurmaService As New TurmaService
            Dim Contador As Integer = 0
            Dim DataTableFinal As New DataTable

            ' These four loops build 24 columns in the order 6 numbers, 6 photos, 6 names and 6
            ' situations. Rows.Add below passes its values in exactly this order.
            For i = 1 To 6 'cabeçalho
                DataTableFinal.Columns.Add("NumAluno_" & i, GetType(Integer)) '--- colunas dos Numeros de Aluno
                DataTableFinal.AcceptChanges()
            Next

            For i = 1 To 6 'cabeçalho
                DataTableFinal.Columns.Add("Foto_" & i, GetType(Byte())) '--- colunas das Fotos de Aluno
                DataTableFinal.AcceptChanges()
            Next

            For i = 1 To 6 'cabeçalho
                DataTableFinal.Columns.Add("NomeAluno_" & i, GetType(String)) '--- colunas dos Nomes dos Aluno
                DataTableFinal.AcceptChanges()
            Next
            For i = 1 To 6 'cabeçalho
                DataTableFinal.Columns.Add("SituacaoAluno_" & i, GetType(String)) '--- colunas das Situações dos Alunos (Matriculados, Transferidos, Anulados, etc...)
                DataTableFinal.AcceptChanges()

            Next

            Dim ListaAlunos As List(Of DTOListaAlunosDirectorTurma) = TurmaService.DaListaAlunosTurma(IDTurma)

            If OrdemAlfabetica Then
                ListaAlunos.Sort(New ComparadorDTOAlunosTurma)
            Else
                If NumPautaTurmaProcesso Then
                    ListaAlunos.Sort(New ComparadorDTOAlunosTurmaProcesso)
                Else
                    ListaAlunos.Sort(New ComparadorDTOAlunosTurmaOrdem)
                End If
            End If

            ' Each pass makes one output row of six students. For example, 14 students give i = 0,
            ' 6 and 12, which makes three rows.
            For i = 0 To ListaAlunos.Count - 1 Step 6 '(cada linha da tabela final de registos)

                Dim ListaNumeros As New List(Of Integer) 'buscar os numeros de cada aluno
                Dim ListaFotos As New List(Of Byte())    'buscar as fotos de cada aluno
                Dim ListaNomes As New List(Of String)    'buscar os nomes de cada aluno

                Dim ListaSituacoes As New List(Of String)

                For k = i To (i + 5) 'buscar cada coluna

                    ' Positions past the end of the roster are padded with 0, Nothing and "". In
                    ' the 14-student case, the last row holds students 12 and 13 and then four
                    ' blanks, so all six list entries always exist.
                    If k <= (ListaAlunos.Count - 1) Then
                        If NumPautaTurmaProcesso Then
                            ListaNumeros.Add(ListaAlunos(k).Processo)
                        Else
                            ListaNumeros.Add(ListaAlunos(k).NumOrdem)
                        End If

                        ' The photo is loaded by matching the image record's Fk_Aluno to the
                        ' student's FK_Aluno.
                        Dim Imagem As New GalmelioRecorrenteDAL.DALIMAGENS.Imagem(GalmelioRecorrenteDAL.DALIMAGENS.Imagem.Columns.Fk_Aluno, ListaAlunos(k).FK_Aluno)
                        ListaFotos.Add(Imagem.ImagemX)

                        ' Only the first and last words of the trimmed name are kept, so "Ana
                        ' Maria Silva" becomes "Ana Silva". A one-word name yields that word
                        ' twice.
                        Dim Nome As String() = Split(Trim(ListaAlunos(k).NomeAluno), " ")
                        ListaNomes.Add(Nome(0) & " " & Nome(UBound(Nome)))
                    Else
                        ListaNumeros.Add(0)
                        ListaFotos.Add(Nothing)
                        ListaNomes.Add("")
                    End If

                Next 'são referentes a cada aluno (6 alunos)

                ' The six situation columns are always written as empty strings here.
                DataTableFinal.Rows.Add(ListaNumeros(0), ListaNumeros(1), ListaNumeros(2), ListaNumeros(3), ListaNumeros(4), ListaNumeros(5), ListaFotos(0), ListaFotos(1), ListaFotos(2), ListaFotos(3), ListaFotos(4), ListaFotos(5), ListaNomes(0), ListaNomes(1), ListaNomes(2), ListaNomes(3), ListaNomes(4), ListaNomes(5), "", "", "", "", "", "")
                DataTableFinal.AcceptChanges()

            Next 'pode corresponder a cada linha do mapa (4 Linhas)

            Return DataTableFinal
        End Function

    End Class
End Namespace
