' Stores and reads the binary content behind students, lesson summaries, report logos and
' teacher-notification attachments, using the SubSonic data layer. Writes go through the record
' classes: a record is built from its key, its fields are set, and Save is called. Lists and
' single records come back either as DTOs copied from a DataSet, or as record objects and
' collections. The image readers return an open IDataReader whose first column is aliased Content
' and second is an empty ContentType. The two logo methods read the same per-school row and differ
' only in whether the bytes are turned into images first.
Imports System
Imports System.Data
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web

Imports InovarMais.Core
Imports RecorrenteService.DALDTOs
Imports InovarRecorrenteDAL.DALIMAGENS

Namespace Services

    Public Class ImagensService
        ''' <summary>
        ''' Used only by DaLogotiposRelatorios, to turn stored logo bytes into image objects.
        ''' </summary>
        Dim ServicoUtil As UtilService = New UtilService()

#Region "Fotografia Aluno"

        ''' <summary>
        ''' Builds the record from IDImagem, sets the student and the picture, and saves it, so the
        ''' same call serves both a first upload and a replacement.
        ''' </summary>
        Public Function GravaFotoAluno(ByVal IDImagem As Integer, ByVal IDAluno As Integer, ByVal Foto() As Byte) As Integer
            Dim Imagem As Imagem = New Imagem(IDImagem)
            Imagem.Fk_Aluno = IDAluno
            Imagem.ImagemX = Foto
            Imagem.Save()

            ' The key is read after Save, so the caller learns the id of a newly added row.
            Return Imagem.Pk_Imagem
        End Function

#End Region

#Region "Documentos Anexados"

        'Devolver Lista dos Documentos
        Public Function DaListaDocumentosSumario(ByVal IDSumario As Integer) As List(Of DTODocumentosSumario)
            ' Filters the summary documents by summary and sorts them by file name, so a list
            ' shown to the user comes back in alphabetical order.
            Dim ds As DataSet = DB.Select(). _
                                 From(DocumentosSumariosRecorrente.Schema). _
                                 Where(DocumentosSumariosRecorrente.Columns.Fk_Sumario).IsEqualTo(IDSumario).OrderAsc(DocumentosSumariosRecorrente.Columns.NomeFicheiro). _
                                 ExecuteDataSet()

            Dim r As New List(Of DTODocumentosSumario)

            ' Each row becomes one DTO, including the document bytes. The column names used here
            ' must match the table's columns. A summary with no documents gives an empty list, not
            ' Nothing.
            For Each row As DataRow In ds.Tables(0).Rows
                r.Add(New DTODocumentosSumario(row("Pk_DocumentoSumarioProfissional"), row("FK_Sumario"), row("NomeFicheiro"), row("Descricao"), row("Documento")))
            Next
            Return r
        End Function

        'Devolver Documento
        Public Function DaDadosDocumentoSumario(ByVal IDDocumentoSumario As Integer) As DTODocumentosSumario
            ' Filters on the primary key, so at most one row is expected.
            Dim ds As DataSet = DB.Select(). _
                                 From(DocumentosSumariosRecorrente.Schema). _
                                 Where(DocumentosSumariosRecorrente.Columns.Pk_DocumentoSumarioProfissional).IsEqualTo(IDDocumentoSumario). _
                                 ExecuteDataSet()

            Dim r As DTODocumentosSumario = Nothing
            ' If several rows came back, the last one would win. When no row matches, r stays
            ' Nothing and the caller must check for that.
            For Each row As DataRow In ds.Tables(0).Rows
                r = New DTODocumentosSumario(row("Pk_DocumentoSumarioProfissional"), row("FK_Sumario"), row("NomeFicheiro"), row("Descricao"), row("Documento"))
            Next
            Return r
        End Function

        'Gravar Documento
        Public Function GravaDocumentoSumario(ByVal IDDocumentoSumario As Integer,
                                              ByVal IDSumario As Integer,
                                              ByVal NomeFicheiro As String,
                                              ByVal Descricao As String,
                                              ByVal Documento() As Byte) As Integer

            ' All four fields are overwritten, so a caller that only wants to rename or
            ' re-describe a document must still pass its bytes. GravaDescricaoSumario changes the
            ' description alone.
            Dim d As New DocumentosSumariosRecorrente(IDDocumentoSumario)
            d.Fk_Sumario = IDSumario
            d.NomeFicheiro = NomeFicheiro
            d.Descricao = Descricao
            d.Documento = Documento
            d.Save()
            ' Returns the key after saving, as GravaFotoAluno does.
            Return d.Pk_DocumentoSumarioProfissional
        End Function
        'Devolver Foto
        Public Function DaFotoAluno(ByVal IDAluno As Integer) As IDataReader

            ' The reader is returned open, so the caller must read it and close it. Selecting the
            ' image column AS Content with an empty ContentType gives it the same two-column shape
            ' as the logo readers below. A student with several images yields several rows.
            Dim reader As IDataReader = DB.Select(Imagem.Columns.ImagemX & " AS [Content], '' AS ContentType") _
                .From(Imagem.Schema) _
                .Where(Imagem.Columns.Fk_Aluno).IsEqualTo(IDAluno) _
                .ExecuteReader()

            Return reader

        End Function

        'Eliminar
        Public Sub ApagaDocumentoSumario(ByVal IDDocumentoSumario As Integer)
            ' Deletes by key without loading the record first.
            DocumentosSumariosRecorrente.Delete(IDDocumentoSumario)
        End Sub

        'Gravar Só Descrição do Doc
        Public Sub GravaDescricaoSumario(ByVal IDDocumentoSumario As Integer, ByVal Descricao As String)
            ' Loads the existing document and changes only Descricao, leaving the file name and
            ' the bytes as stored.
            Dim ImagemDaDescricao As New DocumentosSumariosRecorrente(IDDocumentoSumario)
            ImagemDaDescricao.Descricao = Descricao
            ImagemDaDescricao.Save()
        End Sub

#End Region

#Region "Relatórios -> Logos"
        'devolver logotipos relatórios sem converter
        Public Function DaLogotiposRelatorios(ByVal IDEscola As Integer) As DTOLogotiposRelatorios
            ' Starts with every logo set to Nothing and the right-side flag set to True. Any
            ' column that is null in the database therefore keeps these defaults.
            Dim dto As DTOLogotiposRelatorios = New DTOLogotiposRelatorios(Nothing, Nothing, Nothing, Nothing, True)

            ' Loads the school's logo row by looking up Fk_Escola rather than the primary key.
            Dim objLogotiposRelatoriosRecorrente As New LogotiposRelatoriosRecorrente(LogotiposRelatoriosRecorrente.Columns.Fk_Escola, IDEscola)

            ' Each logo is checked against DBNull separately, so a school may have any subset of
            ' the four logos. Only the ones present are converted.
            If objLogotiposRelatoriosRecorrente.LogotipoEscola IsNot DBNull.Value Then
                dto.Logotipo_Escola = ServicoUtil.ConvertByteArrayToImage(objLogotiposRelatoriosRecorrente.LogotipoEscola)
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoMinisterio IsNot DBNull.Value Then
                dto.Logotipo_ME = ServicoUtil.ConvertByteArrayToImage(objLogotiposRelatoriosRecorrente.LogotipoMinisterio)
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoMinisterioTrabalho IsNot DBNull.Value Then
                dto.Logotipo_MT = ServicoUtil.ConvertByteArrayToImage(objLogotiposRelatoriosRecorrente.LogotipoMinisterioTrabalho)
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoFundoSocialEuropeu IsNot DBNull.Value Then
                dto.Logotipo_FSE = ServicoUtil.ConvertByteArrayToImage(objLogotiposRelatoriosRecorrente.LogotipoFundoSocialEuropeu)
            End If

            ' The stored flag overrides the default True only when it has a value. A null flag
            ' leaves the logo on the right.
            If objLogotiposRelatoriosRecorrente.LogotipoEscolaDireitaHasValue Then
                dto.LogotipoEscola_Direita = objLogotiposRelatoriosRecorrente.LogotipoEscolaDireita
            End If

            Return dto
        End Function
        'devolver logotipos relatórios em bytes(para obter de um url)
        Public Function DaLogotiposRelatoriosByte(ByVal IDEscola As Integer) As DTOLogotiposRelatoriosByte
            ' Same rules as DaLogotiposRelatorios, but the bytes are passed through unconverted,
            ' for callers that serve them as a URL.
            Dim dto As DTOLogotiposRelatoriosByte = New DTOLogotiposRelatoriosByte(Nothing, Nothing, Nothing, Nothing, True)

            Dim objLogotiposRelatoriosRecorrente As New LogotiposRelatoriosRecorrente(LogotiposRelatoriosRecorrente.Columns.Fk_Escola, IDEscola)

            If objLogotiposRelatoriosRecorrente.LogotipoEscola IsNot DBNull.Value Then
                dto.Logotipo_Escola = objLogotiposRelatoriosRecorrente.LogotipoEscola
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoMinisterio IsNot DBNull.Value Then
                dto.Logotipo_ME = objLogotiposRelatoriosRecorrente.LogotipoMinisterio
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoMinisterioTrabalho IsNot DBNull.Value Then
                dto.Logotipo_MT = objLogotiposRelatoriosRecorrente.LogotipoMinisterioTrabalho
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoFundoSocialEuropeu IsNot DBNull.Value Then
                dto.Logotipo_FSE = objLogotiposRelatoriosRecorrente.LogotipoFundoSocialEuropeu
            End If

            If objLogotiposRelatoriosRecorrente.LogotipoEscolaDireitaHasValue Then
                dto.LogotipoEscola_Direita = objLogotiposRelatoriosRecorrente.LogotipoEscolaDireita
            End If

            Return dto
        End Function
        'devolver logotipo da escola
        Public Function DaFotoLogotipoEscola(ByVal IDEscola As Integer) As IDataReader

            ' This and the next three readers differ only in the selected column. Each returns an
            ' open reader with rows for the school's logo row, and the caller must close it.
            Dim reader As IDataReader = DB.Select(LogotiposRelatoriosRecorrente.Columns.LogotipoEscola & " AS [Content], '' AS ContentType") _
                .From(LogotiposRelatoriosRecorrente.Schema) _
                .Where(LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .ExecuteReader()

            Return reader

        End Function
        'devolver logotipo do ministerio da educacao
        Public Function DaFotoLogotipoMinisterioEducacao(ByVal IDEscola As Integer) As IDataReader

            Dim reader As IDataReader = DB.Select(LogotiposRelatoriosRecorrente.Columns.LogotipoMinisterio & " AS [Content], '' AS ContentType") _
                .From(LogotiposRelatoriosRecorrente.Schema) _
                .Where(LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .ExecuteReader()

            Return reader

        End Function
        'devolver logotipo do ministerio do trabalho
        Public Function DaFotoLogotipoMinisterioTrabalho(ByVal IDEscola As Integer) As IDataReader

            Dim reader As IDataReader = DB.Select(LogotiposRelatoriosRecorrente.Columns.LogotipoMinisterioTrabalho & " AS [Content], '' AS ContentType") _
                .From(LogotiposRelatoriosRecorrente.Schema) _
                .Where(LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .ExecuteReader()

            Return reader

        End Function
        'devolver logotipo do fundo social europeu
        Public Function DaFotoLogotipoFundoSocialEuropeu(ByVal IDEscola As Integer) As IDataReader

            Dim reader As IDataReader = DB.Select(LogotiposRelatoriosRecorrente.Columns.LogotipoFundoSocialEuropeu & " AS [Content], '' AS ContentType") _
                .From(LogotiposRelatoriosRecorrente.Schema) _
                .Where(LogotiposRelatoriosRecorrente.Columns.Fk_Escola).IsEqualTo(IDEscola) _
                .ExecuteReader()

            Return reader

        End Function

#End Region

        Public Sub GravaDocumentosNotificacoes(fkNotificacao As Integer, nomeFicheiro As String, doc() As Byte)
            ' Key 0 builds a fresh record, so every call adds another attachment, even if the same
            ' file name is used again.
            Dim d As New AnexosNotificacoesProfessore(0)
            d.Fk_NotificacaoProfessor = fkNotificacao
            d.NomeAnexo = nomeFicheiro
            d.FicheiroAnexo = doc
            d.Save()
        End Sub

        Public Function DaListaDocumentosNotificacoes(fkNotificacao As Integer) As AnexosNotificacoesProfessoreCollection
            ' Load runs the query and returns every attachment of the notification; the result is
            ' empty when there are none.
            Return New AnexosNotificacoesProfessoreCollection().Where(AnexosNotificacoesProfessore.Columns.Fk_NotificacaoProfessor, fkNotificacao).Load
        End Function

    End Class

End Namespace
