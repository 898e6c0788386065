-- The library's databases on MariaDB (stand-in for the product's SQL Server databases).
-- Each database holds the tables the code reaches through its connection. Plainest form: AUTO_INCREMENT keys,
-- nullable columns, bit columns as BOOLEAN.

CREATE DATABASE Recorrente;
CREATE DATABASE Ident;
CREATE DATABASE Imagens;
CREATE DATABASE UtilizadoresMaisPermissoes;
CREATE DATABASE Estatistica;

USE Recorrente;

CREATE TABLE M_RegistoDisciplinar (
    PK_RegistoDisciplinar INT AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT,
    FK_Aluno INT,
    FK_Turma INT,
    FK_Matricula INT,
    DataOcorrencia DATETIME,
    FK_MotivoDisciplinar INT,
    NumProcessoDisciplinar VARCHAR(50),
    FK_PenaDisciplinar INT,
    DataPena DATETIME,
    Observacoes TEXT
);

CREATE TABLE C_MotivoDisciplinar (
    PK_MotivoDisciplinar INT AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT,
    Codigo VARCHAR(20),
    Descricao VARCHAR(255)
);

CREATE TABLE C_PenaDisciplinar (
    PK_PenaDisciplinar INT AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT,
    Codigo VARCHAR(20),
    Descricao VARCHAR(255)
);

-- Enrolments, classes and their subject offers

CREATE TABLE M_Turma (
    PK_Turma INT AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(50),
    AnoLectivo INT,
    FK_Ano INT,
    FK_ProfessorDirectorTurma INT,
    `Global` BOOLEAN
);

CREATE TABLE M_OfertaCurricular (
    PK_OfertaCurricular INT AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT,
    FK_MatrizCurricular INT,
    CargaHoraria DOUBLE,
    Ordem INT
);

CREATE TABLE M_OfertaTurno (
    PK_OfertaTurno INT AUTO_INCREMENT PRIMARY KEY,
    FK_OfertaCurricular INT,
    Numero INT
);

CREATE TABLE M_Matricula (
    PK_Matricula INT AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT,
    NumeroOrdemTurma INT,
    EncarregadoEducacao INT,
    EscalaoAse VARCHAR(20),
    AutorizaSairLivre BOOLEAN,
    AutorizaSairTempo BOOLEAN,
    AutorizaSairIntervalos BOOLEAN,
    AutorizaSairAcompanhado BOOLEAN,
    AutorizaSairFuros BOOLEAN,
    AutorizaSairAlmoco BOOLEAN
);

CREATE TABLE M_LinhaMatricula (
    PK_LinhaMatricula INT AUTO_INCREMENT PRIMARY KEY,
    FK_Matricula INT,
    FK_OfertaTurno INT,
    FK_SituacaoMatricula INT,
    ClassificacaoFinal DOUBLE,
    DataSituacao DATETIME
);

CREATE TABLE M_LinhaMatriculaModulo (
    PK_LinhaMatriculaModulo INT AUTO_INCREMENT PRIMARY KEY,
    FK_LinhaMatricula INT,
    FK_Modulo INT,
    Nota DOUBLE,
    Data DATETIME,
    CreatedBy VARCHAR(255),
    CreatedOn DATETIME,
    ModifiedBy VARCHAR(255),
    ModifiedOn DATETIME
);

CREATE TABLE M_LinhaMatriculaFalta (
    PK_LinhaMatriculaFalta INT AUTO_INCREMENT PRIMARY KEY,
    FK_LinhaMatricula INT,
    DataFalta DATETIME
);

CREATE TABLE M_TempoTipoFalta (
    PK_TempoTipoFalta INT AUTO_INCREMENT PRIMARY KEY,
    FK_LinhaMatriculaFalta INT,
    FK_TipoFalta INT,
    Tempo INT
);

CREATE TABLE M_MatriculaComportamentoAluno (
    PK_MatriculaComportamentoAluno INT AUTO_INCREMENT PRIMARY KEY,
    FK_Matricula INT,
    FK_Turma INT,
    FK_Disciplina INT,
    FK_Professor INT,
    Data DATETIME,
    Comportamento TEXT
);

-- Module grades of the old enrolment model, read once by the qualification import
CREATE TABLE M_LinhaMatriculaModulo_tmp (
    PK_LinhaMatriculaModulo INT AUTO_INCREMENT PRIMARY KEY,
    FK_LinhaMatricula INT,
    FK_DistribuicaoModulo INT,
    Nota DOUBLE,
    DataNota DATETIME,
    NotaPorEquivalencia BOOLEAN,
    ProvaRecuperacao BOOLEAN
);

CREATE TABLE M_DistribuicaoModulo_tmp (
    PK_DistribuicaoModulo INT AUTO_INCREMENT PRIMARY KEY,
    FK_ModuloCurricular INT
);

CREATE TABLE D_EncarregadoEducacao (
    PK_EncarregadoEducacao INT AUTO_INCREMENT PRIMARY KEY,
    Tipo INT,
    Nome VARCHAR(255),
    Residencia VARCHAR(255),
    FK_CodigoPostal INT,
    Telefone VARCHAR(30),
    Telemovel VARCHAR(30),
    Fax VARCHAR(30),
    Email VARCHAR(255),
    NIF INT,
    FK_Nacionalidade INT,
    FK_Naturalidade INT,
    FK_Distrito INT,
    FK_Concelho INT,
    FK_Freguesia INT,
    FK_FormacaoProfissional INT,
    FK_Profissao INT,
    FK_SituacaoEmprego INT
);

-- Catalogues: courses, subjects, curricula, modules, situations, absence types, years, rooms

CREATE TABLE C_Curso (
    PK_Curso INT AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(255),
    CodigoInterno INT,
    CursoOficial BOOLEAN
);

CREATE TABLE C_Disciplina (
    PK_Disciplina INT AUTO_INCREMENT PRIMARY KEY,
    NomeExtenso VARCHAR(255),
    Sigla VARCHAR(20)
);

CREATE TABLE C_MatrizCurricular (
    PK_MatrizCurricular INT AUTO_INCREMENT PRIMARY KEY,
    FK_Curso INT,
    FK_Disciplina INT,
    FK_GrupoOpcaoDisciplinar INT,
    FK_ComponenteFormacao INT,
    Ordem INT
);

CREATE TABLE C_DistribuicaoCurricular (
    PK_DistribuicaoCurricular INT AUTO_INCREMENT PRIMARY KEY,
    FK_MatrizCurricular INT,
    Ano INT
);

CREATE TABLE C_ModuloCurricular (
    PK_ModuloCurricular INT AUTO_INCREMENT PRIMARY KEY,
    Numero INT,
    Codigo VARCHAR(20),
    Designacao VARCHAR(255)
);

CREATE TABLE C_SituacaoMatricula (
    PK_SituacaoMatricula INT AUTO_INCREMENT PRIMARY KEY,
    Abreviatura VARCHAR(10),
    Descricao VARCHAR(100)
);

CREATE TABLE C_TipoFalta (
    PK_TipoFalta INT AUTO_INCREMENT PRIMARY KEY,
    Letra VARCHAR(5)
);

CREATE TABLE C_Alineas (
    PK_Alineas INT AUTO_INCREMENT PRIMARY KEY,
    Sigla VARCHAR(20),
    Descricao VARCHAR(255)
);

CREATE TABLE C_NomeAnoEscolar (
    PK_NomeAnoEscolar INT AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(50)
);

CREATE TABLE C_AnoLectivo (
    PK_AnoLectivo INT AUTO_INCREMENT PRIMARY KEY,
    Ano INT,
    P2DataInicio DATETIME,
    P3DataInicio DATETIME,
    P3DataFim DATETIME
);

CREATE TABLE C_AnoLectivoTempoLectivo (
    PK_AnoLectivoTempoLectivo INT AUTO_INCREMENT PRIMARY KEY,
    FK_AnoLectivo INT,
    Tempo INT,
    HoraInicio VARCHAR(8),
    HoraTermo VARCHAR(8)
);

CREATE TABLE C_Sala (
    PK_Sala INT AUTO_INCREMENT PRIMARY KEY,
    Abreviatura VARCHAR(20),
    Sala VARCHAR(100)
);

-- Qualification records (habilitações)

CREATE TABLE M_Habilitacao (
    PK_Habilitacao INT AUTO_INCREMENT PRIMARY KEY,
    FK_Matricula INT
);

CREATE TABLE M_HabilitacoesRecorrente (
    PK_HabilitacoesRecorrente INT AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT,
    FK_Curso INT,
    NomeCurso VARCHAR(255),
    MediaCurso DOUBLE,
    MediaAcessoES DOUBLE,
    DataCartaCurso DATETIME,
    Data DATETIME,
    TermoLivro VARCHAR(50),
    TermoFolha VARCHAR(50),
    AnoLectivoConclusao VARCHAR(20),
    CreatedBy VARCHAR(255),
    CreatedOn DATETIME,
    ModifiedBy VARCHAR(255),
    ModifiedOn DATETIME
);

CREATE TABLE M_HabilitacoesRecorrenteDisciplinas (
    PK_HabilitacoesRecorrenteDisciplinas INT AUTO_INCREMENT PRIMARY KEY,
    FK_HabilitacoesRecorrente INT,
    FK_Disciplina INT,
    FK_GrupoOpcaoDisciplina INT,
    FK_Componente INT,
    NomeDisciplina VARCHAR(255),
    ClassificacaoFinal DOUBLE,
    CreatedBy VARCHAR(255),
    CreatedOn DATETIME,
    ModifiedBy VARCHAR(255),
    ModifiedOn DATETIME
);

CREATE TABLE M_HabilitacoesRecorrenteDisciplinasModulos (
    PK_HabilitacoesRecorrenteDisciplinasModulos INT AUTO_INCREMENT PRIMARY KEY,
    FK_HabilitacoesRecorrenteDisciplinas INT,
    FK_Modulo INT,
    Nota DOUBLE,
    DataNota DATETIME DEFAULT '1900-01-01',
    FK_Alinea INT,
    NotaEquivalencia BOOLEAN,
    ProvaRecuperacao BOOLEAN,
    AprovacaoAdministrativa BOOLEAN,
    FK_Situacao INT,
    CreatedBy VARCHAR(255),
    CreatedOn DATETIME,
    ModifiedBy VARCHAR(255),
    ModifiedOn DATETIME
);

-- Recovery exams

CREATE TABLE M_EpocaRecuperacao (
    PK_EpocaRecuperacao INT AUTO_INCREMENT PRIMARY KEY
);

CREATE TABLE M_ExameRecuperacao (
    PK_ExameRecuperacao INT AUTO_INCREMENT PRIMARY KEY,
    FK_EpocaRecuperacao INT,
    FK_Disciplina INT,
    FK_GrupoOpcaoDisciplinar INT,
    IDsModulos VARCHAR(100),
    SujeitoExameOral BOOLEAN,
    SalaExOral VARCHAR(100)
);

CREATE TABLE M_InscricaoExame (
    PK_InscricaoExame INT AUTO_INCREMENT PRIMARY KEY,
    FK_ExameRecuperacao INT,
    FK_Aluno INT,
    Nota DOUBLE,
    NotaOral DOUBLE,
    NotaEscrita DOUBLE,
    Faltou BOOLEAN,
    FaltouOral BOOLEAN,
    AdmitidoExameOral BOOLEAN,
    DataAvaliacao DATETIME
);

-- The first text column is the room's designation (the record's ToString).
CREATE TABLE C_SalaParaExame (
    PK_SalaParaExame INT AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(100)
);

CREATE TABLE M_SalaNoExame (
    PK_SalaNoExame INT AUTO_INCREMENT PRIMARY KEY,
    FK_ExameRecuperacao INT,
    FK_SalaParaExame INT,
    Lutacao INT
);

-- Teachers' lessons and timetable

CREATE TABLE M_ProfessorTurno (
    PK_ProfessorTurno INT AUTO_INCREMENT PRIMARY KEY,
    FK_OfertaTurno INT,
    FK_Professor INT,
    Activo BOOLEAN
);

CREATE TABLE M_ProfessorSumario (
    PK_ProfessorSumario INT AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT,
    FK_Disciplina INT,
    FK_OfertaTurno INT,
    FK_Professor INT,
    FK_TempoLectivo INT,
    FK_DistribuicaoModulo INT,
    NumeroSumario INT,
    DataSumario DATETIME,
    DataGravacao DATETIME,
    DescricaoSumario TEXT,
    HoraInicio VARCHAR(8),
    HoraFim VARCHAR(8),
    SumarioAulasConjuntas BOOLEAN
);

CREATE TABLE M_HorarioDatas (
    PK_HorarioDatas INT AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT,
    Data DATETIME,
    TempoLectivo INT,
    FK_OfertaTurno INT,
    FK_OfertaCurricular INT,
    FK_Sala INT
);

-- Meeting minutes

CREATE TABLE M_ActasDireccaoCurso (
    PK_ActaDireccaoCurso INT AUTO_INCREMENT PRIMARY KEY,
    Acta TEXT
);

CREATE TABLE M_ActasDireccaoCursoOrdemTrabalhos (
    PK_ActaDireccaoCursoOrdemTrabalhos INT AUTO_INCREMENT PRIMARY KEY,
    FK_ActaDireccaoCurso INT,
    OrdemTrabalhos TEXT
);

CREATE TABLE M_ActasDireccaoCursoOutrosElementos (
    PK_ActaDireccaoCursoOutrosElementos INT AUTO_INCREMENT PRIMARY KEY,
    FK_ActaDireccaoCurso INT,
    Disciplina VARCHAR(255),
    Professor VARCHAR(255)
);

CREATE TABLE M_EquipaPedagogicaActas (
    PK_EquipaPedagogicaActas INT AUTO_INCREMENT PRIMARY KEY,
    Acta TEXT
);

CREATE TABLE M_EquipaPedagogicaActasOrdemTrabalhos (
    PK_EquipaPedagogicaActasOrdemTrabalhos INT AUTO_INCREMENT PRIMARY KEY,
    FK_EquipaPedagogicaActas INT,
    OrdemTrabalhos TEXT
);

CREATE TABLE M_EquipaPedagogicaActasOutrosElementos (
    PK_EquipaPedagogicaActasOutrosElementos INT AUTO_INCREMENT PRIMARY KEY,
    FK_EquipaPedagogicaActas INT,
    Disciplina VARCHAR(255),
    Professor VARCHAR(255)
);

-- Logs

CREATE TABLE M_Log (
    PK_Log INT AUTO_INCREMENT PRIMARY KEY,
    Assuntos VARCHAR(255),
    Descricao TEXT,
    CreatedBy VARCHAR(255),
    Data DATETIME,
    ProgressKey VARCHAR(50)
);

CREATE TABLE M_LogSige (
    PK_LogSige INT AUTO_INCREMENT PRIMARY KEY,
    FK_Turma INT,
    AnoLectivo INT,
    Accao VARCHAR(100),
    Utilizador VARCHAR(255),
    EnderecoIP VARCHAR(50),
    Data DATETIME
);

-- The program's own users, profiles and teachers

CREATE TABLE P_Professor (
    PK_Professor INT AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(255),
    NomeReduzido VARCHAR(100),
    NumeroContribuinte VARCHAR(20),
    Email VARCHAR(255),
    Telefone VARCHAR(30),
    NumBI VARCHAR(30),
    Apagado BOOLEAN,
    ProfessorExterno BOOLEAN,
    FK_Escola INT,
    CreatedOn DATETIME,
    CreatedBy VARCHAR(255),
    ModifiedOn DATETIME,
    ModifiedBy VARCHAR(255)
);

CREATE TABLE RM_Utilizador (
    PK_Utilizador INT AUTO_INCREMENT PRIMARY KEY,
    FK_Professor INT,
    NomeUtilizador VARCHAR(255),
    Login VARCHAR(100),
    Password VARCHAR(255),
    Email VARCHAR(255),
    Escola INT
);

CREATE TABLE RM_Perfil (
    PK_Perfil INT AUTO_INCREMENT PRIMARY KEY,
    Designacao VARCHAR(100)
);

CREATE TABLE RM_UtilizadorEmPerfil (
    PK_UtilizadorEmPerfil INT AUTO_INCREMENT PRIMARY KEY,
    FK_Utilizador INT,
    FK_Perfil INT
);

CREATE TABLE RM_ControloAcesso (
    PK_ControloAcesso INT AUTO_INCREMENT PRIMARY KEY,
    FK_Utilizador INT,
    TipoUtilizador VARCHAR(50),
    EnderecoIP VARCHAR(50),
    DataEntrada DATETIME,
    DataSaida DATETIME
);

USE Ident;

CREATE TABLE I_IdentAluno (
    PK_IdentAluno INT AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(255),
    NumeroProcesso INT,
    Nascimento DATETIME,
    Sexo VARCHAR(1),
    NFiscal INT,
    Residencia VARCHAR(255),
    ID_Codigo_Postal INT,
    ID_Freguesia_Residencia INT,
    TELEFONE1 VARCHAR(30),
    Telemovel VARCHAR(30),
    Email VARCHAR(255),
    ID_Nacionalidade INT,
    ID_NaturalidadePais INT,
    PAI VARCHAR(255),
    MAE VARCHAR(255),
    Codigo_Socio_Pai INT,
    Codigo_Socio_Mae INT,
    NFiscalPAI INT,
    NFiscalMAE INT,
    ID_Nacionalidade_Pai INT,
    ID_Nacionalidade_Mae INT,
    ID_Naturalidade_Pai INT,
    ID_Naturalidade_Mae INT,
    ID_SituacaoEmp_Pai INT,
    ID_SituacaoEmp_Mae INT,
    EMAIL_Pai VARCHAR(255),
    EMAIL_Mae VARCHAR(255),
    Telemovel_Pai VARCHAR(30),
    Telemovel_Mae VARCHAR(30)
);

CREATE TABLE I_HabilitacoesSecundario (
    PK_HabilitacoesSecundario INT AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT
);

CREATE TABLE I_HabilitacoesSecundarioNota (
    PK_HabilitacoesSecundarioNota INT AUTO_INCREMENT PRIMARY KEY,
    FK_HabilitacoesSecundario INT
);

CREATE TABLE D_Professor (
    PK_Professor INT AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(255),
    NomeReduzido VARCHAR(100),
    NumeroContribuinte VARCHAR(20),
    Email VARCHAR(255),
    Telefone VARCHAR(30),
    NumID VARCHAR(30),
    Apagado BOOLEAN
);

CREATE TABLE D_LigacaoUtilizadorProfessor (
    PK_LigacaoUtilizadorProfessor INT AUTO_INCREMENT PRIMARY KEY,
    FK_Professor INT,
    FK_Utilizador INT,
    CreatedBy VARCHAR(255),
    CreatedOn DATETIME,
    ModifiedBy VARCHAR(255),
    ModifiedOn DATETIME
);

CREATE TABLE D_NotificacaoProfessor (
    PK_NotificacaoProfessor INT AUTO_INCREMENT PRIMARY KEY,
    FK_ProfessorAlunos INT,
    FK_ProfessorProfissional INT,
    FK_ProfessorDestinatarioAlunos INT,
    FK_ProfessorDestinatarioProfissional INT,
    NIFProfessor VARCHAR(20),
    NIFProfessorDestinatario VARCHAR(20),
    Assunto VARCHAR(255),
    Notificacao TEXT,
    Data DATETIME,
    Hora VARCHAR(10),
    Apagado BOOLEAN,
    ApagadoDestinatario BOOLEAN
);

CREATE TABLE D_NotificacaoApagadaProfessorLog (
    PK_NotificacaoApagadaProfessorLog INT AUTO_INCREMENT PRIMARY KEY,
    FK_NotificacaoProfessor INT,
    FK_ProfessorAlunos INT,
    FK_ProfessorProfissional INT,
    FK_ProfessorDestinatarioAlunos INT,
    FK_ProfessorDestinatarioProfissional INT,
    NIFProfessor VARCHAR(20),
    NIFProfessorDestinatario VARCHAR(20),
    Assunto VARCHAR(255),
    Notificacao TEXT,
    Hora VARCHAR(10),
    Ip VARCHAR(50),
    Utilizador VARCHAR(255),
    CreatedOn DATETIME
);

CREATE TABLE C_EscolasAgrupamento (
    PK_EscolasAgrupamento INT AUTO_INCREMENT PRIMARY KEY,
    FK_EscolaSede INT,
    CodigoEscola VARCHAR(20)
);

USE Imagens;

CREATE TABLE I_Imagem (
    PK_Imagem INT AUTO_INCREMENT PRIMARY KEY,
    FK_Aluno INT,
    Imagem LONGBLOB
);

CREATE TABLE M_DocumentosSumariosRecorrente (
    PK_DocumentoSumarioProfissional INT AUTO_INCREMENT PRIMARY KEY,
    FK_Sumario INT,
    NomeFicheiro VARCHAR(255),
    Descricao TEXT,
    Documento LONGBLOB
);

CREATE TABLE C_LogotiposRelatoriosRecorrente (
    PK_LogotiposRelatoriosRecorrente INT AUTO_INCREMENT PRIMARY KEY,
    FK_Escola INT,
    LogotipoEscola LONGBLOB,
    LogotipoMinisterio LONGBLOB,
    LogotipoMinisterioTrabalho LONGBLOB,
    LogotipoFundoSocialEuropeu LONGBLOB,
    LogotipoEscolaDireita BOOLEAN
);

CREATE TABLE D_AnexosNotificacoesProfessores (
    PK_AnexosNotificacoesProfessores INT AUTO_INCREMENT PRIMARY KEY,
    FK_NotificacaoProfessor INT,
    NomeAnexo VARCHAR(255),
    FicheiroAnexo LONGBLOB
);

USE UtilizadoresMaisPermissoes;

CREATE TABLE Utilizador (
    PK_Utilizador INT AUTO_INCREMENT PRIMARY KEY,
    Login VARCHAR(100),
    Password VARCHAR(255),
    Email VARCHAR(255)
);

CREATE TABLE Perfil (
    PK_Perfil INT AUTO_INCREMENT PRIMARY KEY,
    Nome VARCHAR(100)
);

CREATE TABLE UtilizadorNoPerfil (
    PK_UtilizadorNoPerfil INT AUTO_INCREMENT PRIMARY KEY,
    FK_Utilizador INT,
    FK_Perfil INT
);

CREATE TABLE NomesUtilizadores (
    PK_NomeUtilizador INT AUTO_INCREMENT PRIMARY KEY,
    FK_Utilizador INT,
    Nome VARCHAR(255),
    CreatedOn DATETIME
);

USE Estatistica;

CREATE TABLE Distritos_MISI (
    PK_DistritosMISI INT AUTO_INCREMENT PRIMARY KEY,
    CodDist VARCHAR(10)
);

CREATE TABLE Concelhos_MISI (
    PK_ConcelhosMISI INT AUTO_INCREMENT PRIMARY KEY,
    CodConc VARCHAR(10)
);

CREATE TABLE Freguesias_MISI (
    PK_FreguesiasMISI INT AUTO_INCREMENT PRIMARY KEY,
    CodFreg VARCHAR(10)
);
