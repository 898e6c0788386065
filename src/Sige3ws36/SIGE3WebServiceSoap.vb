Imports System.Xml.Serialization

Namespace Sige3ws36
    
    ''' <summary>
    ''' Client-side contract for the SOAP service. An endpoint in the application configuration must
    ''' name this ConfigurationName as its contract, or no channel can be built for this interface.
    ''' Every operation uses XmlSerializer rather than DataContractSerializer. All argument and
    ''' return types must therefore suit XmlSerializer, with public read/write members and a
    ''' parameterless constructor.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute(ConfigurationName:="Sige3ws36.SIGE3WebServiceSoap")>  _
    Public Interface SIGE3WebServiceSoap
        
        ''' <summary>
        ''' These rules apply to every operation in this interface. The Action must match the
        ''' service's SOAP action exactly, including case, or the server will not dispatch the call.
        ''' No Name is set, so the method name and every parameter name become XML element names on
        ''' the wire. Renaming a method or parameter, even only its case, still compiles but breaks
        ''' the call. ReplyAction "*" means the reply is not matched against a specific action.
        ''' SupportFaults sends SOAP faults through XmlSerializer as well. ServiceKnownType
        ''' registers WSBase for every operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllCicloWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllCicloWithoutExternalID() As WSCiclo()
        
        ''' <summary>
        ''' Arguments are sent one by one under these exact names, including mixed casing such as
        ''' dataNascimento and IDMISIEscola. CodigoPostal and CodigoPostalExtensao are Integer, so
        ''' leading zeros cannot be sent: an extension written as 045 travels as 45.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarAluno", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarAluno(ByVal ExternalID As String, ByVal Nome As String, ByVal Processo As Integer, ByVal dataNascimento As Date, ByVal NIF As String, ByVal Sexo As String, ByVal Morada As String, ByVal CodigoPostal As Integer, ByVal CodigoPostalExtensao As Integer, ByVal localidade As String, ByVal SaidaLivre As Boolean, ByVal SaidaUltimoTempo As Boolean, ByVal SaidaAlmoco As Boolean, ByVal IDEscalao As Long, ByVal Ano As Integer, ByVal TipoEnsino As Integer, ByVal NomeTurma As String, ByVal IDMISIEscola As Integer) As Result
        
        ''' <summary>
        ''' Takes no arguments, so the request body holds only the operation's wrapper element. The
        ''' With and Without variants differ only in name and Action. Which disciplines each returns
        ''' is therefore decided entirely by the service. The reply array is deserialized into new
        ''' WSDisciplina objects on every call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDisciplinaWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllDisciplinaWithExternalID() As WSDisciplina()
        
        ''' <summary>
        ''' This is the partner of GetAllDisciplinaWithExternalID. GetAllDisciplina is a third,
        ''' separate Action that returns the same element type. Switching between the three changes
        ''' which operation the service runs, not the shape of what comes back.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDisciplinaWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllDisciplinaWithoutExternalID() As WSDisciplina()
        
        ''' <summary>
        ''' Returns a bare Boolean rather than a Result wrapper, so a normal reply carries only true
        ''' or false and no message. A failure sent as a SOAP fault arrives as an exception instead.
        ''' There is no parameter with which to narrow what the operation applies to.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/PassarTodasParaSemTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function PassarTodasParaSemTurma() As Boolean
        
        ''' <summary>
        ''' The spelling of this name is part of the wire contract, through both the Action and the
        ''' element name, and must stay exactly as the service has it. The same applies to
        ''' SalvarUtilzadorByExternID, SalvarUtilzador, SalvarUtilzadorFiliacao,
        ''' SelectCartoesActibuidosAfterDate and GetAllEstablecimento.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzador2", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilzador2(ByVal utilizador As WSUtilizador) As ResultOfInt64
        
        ''' <summary>
        ''' Sends the same WSUtilizador type as SalvarUtilzador2 and SalvarUtilzador, but under its
        ''' own Action. The outcome comes back inside a ResultOfInt64 rather than as a plain Long,
        ''' so it is read from that object's members.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzadorByExternID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilzadorByExternID(ByVal utilizador As WSUtilizador) As ResultOfInt64
        
        ''' <summary>
        ''' Takes no arguments and returns WSEscalao elements. GetAllEscalao and GetListaEscaloes
        ''' return the same type under other Actions, so code that consumes the array can serve all
        ''' of them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEscalaoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllEscalaoWithExternalID() As WSEscalao()
        
        ''' <summary>
        ''' Counterpart of GetAllEscalaoWithExternalID, with an identical empty request. Only the
        ''' Action and element name tell the service which of the two result sets is wanted.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEscalaoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllEscalaoWithoutExternalID() As WSEscalao()
        
        ''' <summary>
        ''' Returns WSTurma elements with no filter sent. Each call deserializes the whole reply, so
        ''' the cost grows with however many classes the service returns.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllTurmaWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllTurmaWithExternalID() As WSTurma()
        
        ''' <summary>
        ''' Mirror of GetAllTurmaWithExternalID. Because both have the same signature, swapping one
        ''' call for the other still compiles and only changes which operation the service runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllTurmaWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllTurmaWithoutExternalID() As WSTurma()
        
        ''' <summary>
        ''' Returns full WSUtilizador objects. GetAllUtilizadorInfo returns WSSimpleUser instead, so
        ''' results from the two calls are not the same type and cannot be mixed in one typed list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizadorWithExternalID() As WSUtilizador()
        
        ''' <summary>
        ''' Same empty request and WSUtilizador array reply as GetAllUtilizadorWithExternalID. The
        ''' two differ only in the Action sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizadorWithoutExternalID() As WSUtilizador()
        
        ''' <summary>
        ''' Returns WSUtilizadorGrupo elements. GetAllGrupo and GetAllUtilizadorGrupo return the
        ''' same type under their own Actions, so the element type alone does not show which
        ''' operation produced a list.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorGrupoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizadorGrupoWithExternalID() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Counterpart of GetAllUtilizadorGrupoWithExternalID. It sends no arguments, and its reply
        ''' is the same WSUtilizadorGrupo array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorGrupoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizadorGrupoWithoutExternalID() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Returns WSHorario elements without arguments. GetHorarioByUtilizadorID and
        ''' GetHorarioByExternalID return the same array type, which has a parameter to narrow it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllHorarioWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllHorarioWithExternalID() As WSHorario()
        
        ''' <summary>
        ''' Mirror of GetAllHorarioWithExternalID with the same empty request. A mix-up between the
        ''' two compiles silently because their signatures match.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllHorarioWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllHorarioWithoutExternalID() As WSHorario()
        
        ''' <summary>
        ''' The parameter element is named utilizadorID, starting in lower case, while SetEscalao
        ''' and others use UtilizadorID. XML names are case-sensitive, so each keeps its own casing.
        ''' Long reaches 9,223,372,036,854,775,807.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHorarioByUtilizadorID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetHorarioByUtilizadorID(ByVal utilizadorID As Long) As WSHorario()
        
        ''' <summary>
        ''' The element name here is externalID, whereas GetUtilizadorByExternalID uses ExternalID.
        ''' The reply is an array, so the caller should be ready for several entries, an empty array
        ''' or Nothing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHorarioByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetHorarioByExternalID(ByVal externalID As String) As WSHorario()
        
        ''' <summary>
        ''' Returns an unstructured String. The contract defines no format for it, so any comparison
        ''' with GetCodeVersion is the caller's own parsing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDatabaseVersion", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetDatabaseVersion() As String
        
        ''' <summary>
        ''' Same shape as GetDatabaseVersion, with no arguments and a plain String reply, but under
        ''' a separate Action. Getting both values therefore takes two round trips.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetCodeVersion", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetCodeVersion() As String
        
        ''' <summary>
        ''' XmlSerializer writes Date values as xs:dateTime, and each value's Kind decides the
        ''' time-zone part. Local adds the machine's offset, Utc adds Z and Unspecified adds
        ''' nothing, so the same clock time can mean a different instant to the server. This applies
        ''' to every Date parameter in this interface, including range pairs such as dataInicio and
        ''' dataFim.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDocumentosNotExported", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllDocumentosNotExported(ByVal dataInicio As Date, ByVal dataFim As Date, ByVal UtilizadorID As Long, ByVal TerceiroID As Long) As WSDocumento()
        
        ''' <summary>
        ''' Although declared as a Sub, this operation is not marked one-way, so the call still
        ''' waits for the reply. A server fault is raised here as an exception rather than being
        ''' lost.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MarkDocumentosAsExported", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Sub MarkDocumentosAsExported(ByVal ExportedIDs() As Long)
        
        ''' <summary>
        ''' Request and reply are each a single wrapper object instead of separate arguments and a
        ''' return value, so results are read from members of the response object.
        ''' AlterarFotoUtilizadorByExternalID, AlterarFoto and GetImagemUtilizador follow the same
        ''' pattern.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetImagemProduto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetImagemProduto(ByVal request As GetImagemProdutoRequest) As GetImagemProdutoResponse
        
        ''' <summary>
        ''' The filter is a whole WSProdutoGrupo serialized into the request, not just its key, so
        ''' every field it carries is sent. The sibling methods taking WSProduto, WSSectorIRS and
        ''' WSFamilia work the same way.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOByGrupoDatas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProdutoIOByGrupoDatas(ByVal grupo As WSProdutoGrupo, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' dataInicio and dataFim go as two separate xs:dateTime elements. Nothing on the client
        ''' checks that dataInicio comes first, so a reversed pair is sent unchanged.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOByProdutoDatas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProdutoIOByProdutoDatas(ByVal produto As WSProduto, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' The first element is named sector and typed WSSectorIRS. The reply is the same
        ''' WSProdutoIO array as in the grupo, produto and familia filters, so results from the four
        ''' can be merged without conversion.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOBySectorDatas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProdutoIOBySectorDatas(ByVal sector As WSSectorIRS, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' All four GetProdutoIOBy operations name their range dataInicio and dataFim. Only the
        ''' first parameter's element name and type differ, so one helper that builds the range can
        ''' feed any of them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoIOByFamiliaDatas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProdutoIOByFamiliaDatas(ByVal familia As WSFamilia, ByVal dataInicio As Date, ByVal dataFim As Date) As WSProdutoIO()
        
        ''' <summary>
        ''' The stock figure comes back as a Double, a binary floating-point value. Comparing it for
        ''' exact equality with a Decimal or Single quantity can fail even when the amounts look the
        ''' same.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetStockAData", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetStockAData(ByVal produto As WSProduto, ByVal data As Date) As Double
        
        ''' <summary>
        ''' valor is Double here and in SetStockProdutoByData, while MovimentarStock takes its
        ''' quantity as Single. The same quantity can therefore reach the server with different
        ''' rounding depending on which operation is used.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetStockProduto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetStockProduto(ByVal produtoID As Long, ByVal armazemID As Long, ByVal descricao As String, ByVal valor As Double) As ResultOfBoolean
        
        ''' <summary>
        ''' Same as SetStockProduto, with data added as a fifth element. Parameter order fixes the
        ''' element sequence of the wrapped request, so data has to stay after valor. Double keeps
        ''' about 15 to 17 significant digits.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetStockProdutoByData", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetStockProdutoByData(ByVal produtoID As Long, ByVal armazemID As Long, ByVal descricao As String, ByVal valor As Double, ByVal data As Date) As ResultOfBoolean
        
        ''' <summary>
        ''' Takes no arguments and returns WSTotaisExternalID elements. All six GetTotais operations
        ''' share this signature, so one routine can read any of their replies.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisAno", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisAno() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Identical in shape to GetTotaisAno, under its own Action. Calling the wrong one of the
        ''' six compiles and returns the same type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisCiclo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisCiclo() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Same empty request and WSTotaisExternalID array as the other GetTotais operations. Only
        ''' the operation name selects what the totals are grouped by.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisGrupo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisGrupo() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Another GetTotais operation with no parameters. The whole result set is transferred on
        ''' each call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisHorario", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisHorario() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Shares the GetTotais signature. Any code that switches between these operations by name
        ''' must keep the exact casing, for example GetTotaisTurma.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisTurma() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Last of the six GetTotais operations, with the same empty request and WSTotaisExternalID
        ''' array reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisUtilizador() As WSTotaisExternalID()
        
        ''' <summary>
        ''' Processo is Integer here, as it is in SalvarAluno and Venda. ActualizarChaveUtilizador
        ''' takes it as Long. Values above 2,147,483,647 fit only that Long overload and cannot be
        ''' passed here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorByProcesso", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetUtilizadorByProcesso(ByVal Processo As Integer) As WSUtilizador
        
        ''' <summary>
        ''' Returns one WSUtilizador with no status wrapper. The caller has to inspect the returned
        ''' object itself, including for Nothing, rather than a success flag.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetUtilizadorByExternalID(ByVal ExternalID As String) As WSUtilizador
        
        ''' <summary>
        ''' Same pattern as GetUtilizadorByExternalID: a String key named ExternalID and one WSTurma
        ''' back, with no Result around it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTurmaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTurmaByExternalID(ByVal ExternalID As String) As WSTurma
        
        ''' <summary>
        ''' Looks up one WSCiclo by its ExternalID string. The key is sent exactly as given, with no
        ''' trimming or case change on the client.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetCicloByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetCicloByExternalID(ByVal ExternalID As String) As WSCiclo
        
        ''' <summary>
        ''' Single-object lookup returning WSDisciplina. GetDisciplina takes a Long id instead, and
        ''' the two are separate Actions.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDisciplinaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetDisciplinaByExternalID(ByVal ExternalID As String) As WSDisciplina
        
        ''' <summary>
        ''' Returns one WSEscalao for an ExternalID string. GetEscalao is the Long-id form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetEscalaoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetEscalaoByExternalID(ByVal ExternalID As String) As WSEscalao
        
        ''' <summary>
        ''' Returns one WSAno by ExternalID. GetAno takes a Long id for the same type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAnoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAnoByExternalID(ByVal ExternalID As String) As WSAno
        
        ''' <summary>
        ''' Both keys are external String identifiers, in the order UtilizadorExternalID then
        ''' TurmaExternalID. UtilizadorAdicionarTurma does the same with Long IDs under another
        ''' Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorAdicionarTurmaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function UtilizadorAdicionarTurmaByExternalID(ByVal UtilizadorExternalID As String, ByVal TurmaExternalID As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Removal counterpart of UtilizadorAdicionarTurmaByExternalID, with identical parameter
        ''' names and order. Swapping the two strings still compiles.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorRemoverTurmaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function UtilizadorRemoverTurmaByExternalID(ByVal UtilizadorExternalID As String, ByVal TurmaExternalID As String) As ResultOfBoolean
        
        ''' <summary>
        ''' The whole notas array is serialized into one message, so its size grows with the array's
        ''' length. A single ResultOfBoolean answers for the whole batch, unlike the per-item Result
        ''' arrays of SetRefeicaoExportada.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarNotasFaltas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarNotasFaltas(ByVal UtilizadorExternalID As String, ByVal notas() As WSNotasDisciplinas) As ResultOfBoolean
        
        ''' <summary>
        ''' Takes only the WSEscalao, without the Novo flag that SalvarEscalao sends. The outcome
        ''' comes back in a ResultOfInt64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarEscalaoExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarEscalaoExternalID(ByVal escalao As WSEscalao) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSTurma with no Novo element. SalvarTurma is the variant that adds Novo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarTurmaExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarTurmaExternalID(ByVal turma As WSTurma) As ResultOfInt64
        
        ''' <summary>
        ''' Object-only save of a WSAno. SalvarAno sends the same type plus a Novo Boolean.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarAnoExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarAnoExternalID(ByVal ano As WSAno) As ResultOfInt64
        
        ''' <summary>
        ''' Sends a WSDisciplina alone and gets a ResultOfInt64. SalvarDisciplina adds Novo and is
        ''' dispatched separately.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarDisciplinaExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarDisciplinaExternalID(ByVal disciplina As WSDisciplina) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSHorario without Novo. SalvarHorario, SalvarHorarioSalaProfessor and
        ''' SalvarHorarioMultiUtilizador are the other horario saves, each with its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorarioExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarHorarioExternalID(ByVal horario As WSHorario) As ResultOfInt64
        
        ''' <summary>
        ''' Returns WSProduto elements without arguments. GetAllProduto and
        ''' GetAllProdutoWithoutExternalID share the return type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllProdutoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllProdutoWithExternalID() As WSProduto()
        
        ''' <summary>
        ''' Mirror of GetAllProdutoWithExternalID. The two signatures match, so only the name chosen
        ''' decides the operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllProdutoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllProdutoWithoutExternalID() As WSProduto()
        
        ''' <summary>
        ''' The parameter element is lowercase externalID here. It returns a single
        ''' WSUtilizadorGrupo with no status wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorGrupoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetUtilizadorGrupoByExternalID(ByVal externalID As String) As WSUtilizadorGrupo
        
        ''' <summary>
        ''' The name is spelled SalvarUtilizador here, unlike SalvarUtilzador2, and each spelling
        ''' has to stay as it is. The whole WSUtilizadorGrupo is sent and a ResultOfInt64 returns.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilizadorGrupoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilizadorGrupoByExternalID(ByVal grupo As WSUtilizadorGrupo) As ResultOfInt64
        
        ''' <summary>
        ''' Links a user and an escalao by external String IDs, user first. SetEscalao is the
        ''' Long-ID form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetEscalaoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetEscalaoByExternalID(ByVal UtilizadorExternalID As String, ByVal EscalaoExternalID As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Uses the request and response wrapper pattern with its own types. Its request object is
        ''' not interchangeable with AlterarFoto's.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AlterarFotoUtilizadorByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function AlterarFotoUtilizadorByExternalID(ByVal request As AlterarFotoUtilizadorByExternalIDRequest) As AlterarFotoUtilizadorByExternalIDResponse
        
        ''' <summary>
        ''' processo is Long here, so a value such as 3,000,000,000 can be sent, which the Integer
        ''' Processo elsewhere cannot carry. The reply is a bare Boolean with no message.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ActualizarChaveUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function ActualizarChaveUtilizador(ByVal processo As Long, ByVal ExternalID As String) As Boolean
        
        ''' <summary>
        ''' corBack and corText are signed 32-bit Integers, so a colour value with the top bit set,
        ''' such as &amp;HFF000000, is sent as -16,777,216. The ID element is upper case.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MudarCoresDaDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function MudarCoresDaDisciplina(ByVal ID As Long, ByVal corBack As Integer, ByVal corText As Integer) As Result
        
        ''' <summary>
        ''' quant is Single, which holds about 7 significant digits, so 0.1 travels as 0.100000001
        ''' and large quantities lose their last digits. precounitario is Decimal and stays exact.
        ''' XmlSerializer writes tipo by its enum member name and throws when a value is not a
        ''' defined member of ProdutoIOTipo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MovimentarStock", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function MovimentarStock(ByVal produtoExternalID As String, ByVal tipo As ProdutoIOTipo, ByVal quant As Single, ByVal armazemExternalID As String, ByVal descricao As String, ByVal precounitario As Decimal) As Result
        
        ''' <summary>
        ''' Same as MovimentarStock but identified by Long IDs, and the warehouse element is named
        ''' idArmazem, not armazemID as in SetStockProduto. As a Single, quant 16,777,217 is sent as
        ''' 16,777,216.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MovimentarStockByID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function MovimentarStockByID(ByVal produtoID As Long, ByVal tipo As ProdutoIOTipo, ByVal quant As Single, ByVal idArmazem As Long, ByVal descricao As String, ByVal precounitario As Decimal) As Result
        
        ''' <summary>
        ''' Takes no arguments and returns WSPeriodo elements. The whole list is transferred on each
        ''' call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllPeriodo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllPeriodo() As WSPeriodo()
        
        ''' <summary>
        ''' Each Date carries a time of day, and one built from a calendar date alone holds
        ''' 00:00:00. Whether the last day of dataFim is included depends on how the service
        ''' compares the two.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetEmentasByDatas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetEmentasByDatas(ByVal dataInicio As Date, ByVal dataFim As Date) As WSEmenta()
        
        ''' <summary>
        ''' Returns every WSArmazem without a filter. The stock operations identify a warehouse
        ''' either by Long ID or by external String, depending on which one is called.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllArmazem", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllArmazem() As WSArmazem()
        
        ''' <summary>
        ''' The reply is an array of Result, so a normal return does not by itself show how each
        ''' submitted item fared. The returned array has to be inspected. MarcarRefeicaoCustoZero,
        ''' SalvarUtilizadorZona and CancelarRefeicaoCustoZero reply the same way.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetRefeicaoExportada", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetRefeicaoExportada(ByVal userid As Long, ByVal refeicoes() As WSMarcarRefeicao) As Result()
        
        ''' <summary>
        ''' The range elements are named datai and dataf, not dataInicio and dataFim. The reply's
        ''' WSMarcarRefeicao elements have the type that SetRefeicaoExportada and
        ''' MarcarRefeicaoCustoZero accept.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicaoNaoExportada", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetRefeicaoNaoExportada(ByVal datai As Date, ByVal dataf As Date) As WSMarcarRefeicao()
        
        ''' <summary>
        ''' Has exactly the same signature as SetRefeicaoExportada and differs only by Action.
        ''' Calling one in place of the other compiles and returns the same Result array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/MarcarRefeicaoCustoZero", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function MarcarRefeicaoCustoZero(ByVal userid As Long, ByVal refeicoes() As WSMarcarRefeicao) As Result()
        
        ''' <summary>
        ''' Unlike the meal operations, no userid is sent, only the zonas array. Each item's outcome
        ''' has to be read from the returned Result array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilizadorZona", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilizadorZona(ByVal zonas() As WSUtilizadorZona) As Result()
        
        ''' <summary>
        ''' Takes WSCancelarRefeicao rather than WSMarcarRefeicao, so items read from
        ''' GetRefeicaoNaoExportada cannot be passed in directly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CancelarRefeicaoCustoZero", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function CancelarRefeicaoCustoZero(ByVal userid As Long, ByVal refeicoes() As WSCancelarRefeicao) As Result()
        
        ''' <summary>
        ''' The password travels as an ordinary parameter in the message body. Whether it is
        ''' protected in transit depends only on the binding configured for this contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/CheckLogin", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function CheckLogin(ByVal user As String, ByVal Pass As String, ByVal aluno As Boolean) As Result
        
        ''' <summary>
        ''' Novo travels as a separate xs:boolean element after the WSAno. SalvarAnoExternalID is
        ''' the variant without it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarAno", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarAno(ByVal ano As WSAno, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Sends the WSDisciplina followed by the Novo flag, in that element order. A ResultOfInt64
        ''' holds the outcome.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarDisciplina(ByVal disciplina As WSDisciplina, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Wrapper-pattern operation like AlterarFotoUtilizadorByExternalID, but with its own
        ''' AlterarFotoRequest and AlterarFotoResponse types.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AlterarFoto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function AlterarFoto(ByVal request As AlterarFotoRequest) As AlterarFotoResponse
        
        ''' <summary>
        ''' WSEscalao plus Novo. SalvarEscalaoExternalID takes the object alone under a different
        ''' Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarEscalao", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarEscalao(ByVal escalao As WSEscalao, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSHorario with Novo. The other horario saves differ in what they send alongside
        ''' the object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorario", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarHorario(ByVal horario As WSHorario, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Sends a whole WSSala and the professor's external String ID next to the horario, with no
        ''' Novo flag. The element order is horario, sala, ProfessorExternalID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorarioSalaProfessor", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarHorarioSalaProfessor(ByVal horario As WSHorario, ByVal sala As WSSala, ByVal ProfessorExternalID As String) As ResultOfInt64
        
        ''' <summary>
        ''' utilizadores is a Long array serialized whole. The reply is ResultOfBoolean, not
        ''' ResultOfInt64, so this save does not return the Int64-typed result the other horario
        ''' saves do.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarHorarioMultiUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarHorarioMultiUtilizador(ByVal horario As WSHorario, ByVal utilizadores() As Long, ByVal Novo As Boolean) As ResultOfBoolean
        
        ''' <summary>
        ''' WSTurma plus Novo, returning ResultOfInt64. SalvarTurmaExternalID omits Novo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarTurma(ByVal turma As WSTurma, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Saves a WSProduto with the Novo flag. It is the only product save in this interface.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarProduto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarProduto(ByVal produto As WSProduto, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Spelled Utilzador like SalvarUtilzador2, but this variant also sends Novo after the
        ''' WSUtilizador.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilzador(ByVal utilizador As WSUtilizador, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' The element is named ut and typed WSUtilizadorFiliacao. No Novo flag is sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilzadorFiliacao", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilzadorFiliacao(ByVal ut As WSUtilizadorFiliacao) As ResultOfInt64
        
        ''' <summary>
        ''' Same signature as SalvarUtilizadorGrupo, with a WSUtilizadorGrupo and Novo, but a
        ''' different Action. Using the wrong one compiles.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarGrupo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarGrupo(ByVal grupo As WSUtilizadorGrupo, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' Twin of SalvarGrupo in every argument and in the return type. Only the operation name
        ''' separates them on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SalvarUtilizadorGrupo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SalvarUtilizadorGrupo(ByVal grupo As WSUtilizadorGrupo, ByVal Novo As Boolean) As ResultOfInt64
        
        ''' <summary>
        ''' One Date, data, is sent with its time part and Kind offset. The reply is a WSCartao
        ''' array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SelectCartoesActibuidosAfterDate", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SelectCartoesActibuidosAfterDate(ByVal data As Date) As WSCartao()
        
        ''' <summary>
        ''' Returns every WSAno with no argument. The With and Without ExternalID variants sit near
        ''' the end of the interface.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllAno", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllAno() As WSAno()
        
        ''' <summary>
        ''' Unfiltered WSProduto list, the third operation beside the With and Without ExternalID
        ''' pair.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllProduto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllProduto() As WSProduto()
        
        ''' <summary>
        ''' The serial is sent as a String, so leading zeros and letters are kept exactly as given.
        ''' It returns one WSUtilizador with no status wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorBySerial", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetUtilizadorBySerial(ByVal serial As String) As WSUtilizador
        
        ''' <summary>
        ''' Follows the request and response wrapper pattern. The image is read from the response
        ''' object, not returned directly.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetImagemUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetImagemUtilizador(ByVal request As GetImagemUtilizadorRequest) As GetImagemUtilizadorResponse
        
        ''' <summary>
        ''' Returns all WSCiclo elements. GetAllCicloWithoutExternalID and GetAllCicloWithExternalID
        ''' are the related operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllCiclo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllCiclo() As WSCiclo()
        
        ''' <summary>
        ''' Takes no arguments and returns WSZona elements. SalvarUtilizadorZona works with
        ''' WSUtilizadorZona, a different type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllZonas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllZonas() As WSZona()
        
        ''' <summary>
        ''' Returns WSRegimeEnsino elements without a filter. The reply is deserialized in full on
        ''' each call.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllRegimeEnsino", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllRegimeEnsino() As WSRegimeEnsino()
        
        ''' <summary>
        ''' Unfiltered WSDisciplina list. The With and Without ExternalID variants share its return
        ''' type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllDisciplina() As WSDisciplina()
        
        ''' <summary>
        ''' Returns WSEscalao elements, the same type as GetListaEscaloes and the ExternalID pair.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEscalao", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllEscalao() As WSEscalao()
        
        ''' <summary>
        ''' Returns WSFamilia elements. Any of them can be passed whole to
        ''' GetProdutoIOByFamiliaDatas.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllFamilia", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllFamilia() As WSFamilia()
        
        ''' <summary>
        ''' Returns WSPosto elements. The posto-based sales queries take a Long PostoID instead of
        ''' the object.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllPosto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllPosto() As WSPosto()
        
        ''' <summary>
        ''' Returns every WSHorario with no arguments. GetHorario fetches a single one by Long id.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllHorario", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllHorario() As WSHorario()
        
        ''' <summary>
        ''' Returns WSSala elements. A WSSala from this list can be passed whole to
        ''' SalvarHorarioSalaProfessor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllSala", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllSala() As WSSala()
        
        ''' <summary>
        ''' Unfiltered WSTurma list, alongside the With and Without ExternalID variants.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllTurma() As WSTurma()
        
        ''' <summary>
        ''' Returns full WSUtilizador objects for all users, so the reply is as large as the service
        ''' makes it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizador() As WSUtilizador()
        
        ''' <summary>
        ''' Returns WSSimpleUser, not WSUtilizador, so these objects cannot be passed to the save
        ''' operations that take WSUtilizador.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorInfo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizadorInfo() As WSSimpleUser()
        
        ''' <summary>
        ''' Same return type as GetAllUtilizadorGrupo, but a separate Action and possibly a
        ''' different result set.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllGrupo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllGrupo() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Twin of GetAllGrupo in signature. Only the name selects which operation the service
        ''' runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllUtilizadorGrupo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllUtilizadorGrupo() As WSUtilizadorGrupo()
        
        ''' <summary>
        ''' Takes no arguments and returns WSRefeitorio elements.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllRefeitorio", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllRefeitorio() As WSRefeitorio()
        
        ''' <summary>
        ''' Takes a Long id, in lower case, and returns one WSAno with no status wrapper, so check
        ''' for Nothing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAno", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAno(ByVal id As Long) As WSAno
        
        ''' <summary>
        ''' Single WSCiclo by Long id. GetCicloByExternalID is the String-key form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetCiclo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetCiclo(ByVal id As Long) As WSCiclo
        
        ''' <summary>
        ''' One WSDisciplina by Long id. The element name id is lower case here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDisciplina", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetDisciplina(ByVal id As Long) As WSDisciplina
        
        ''' <summary>
        ''' One WSEscalao by Long id. GetEscalaoByExternalID takes a String key.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetEscalao", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetEscalao(ByVal id As Long) As WSEscalao
        
        ''' <summary>
        ''' Returns a single WSHorario for a Long id. The by-user lookups return arrays instead.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetHorario", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetHorario(ByVal id As Long) As WSHorario
        
        ''' <summary>
        ''' One WSSala by Long id. GetSalaByExternalID is the String form.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetSala", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetSala(ByVal id As Long) As WSSala
        
        ''' <summary>
        ''' The element name is externalid, all lower case, unlike the ExternalID or externalID used
        ''' elsewhere.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetSalaByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetSalaByExternalID(ByVal externalid As String) As WSSala
        
        ''' <summary>
        ''' One WSUtilizadorGrupo by Long id. GetUtilizadorGrupoByExternalID takes a String.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizadorGrupo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetUtilizadorGrupo(ByVal id As Long) As WSUtilizadorGrupo
        
        ''' <summary>
        ''' One WSTurma by Long id, returned without a Result wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTurma(ByVal id As Long) As WSTurma
        
        ''' <summary>
        ''' One WSProduto by Long id. The codigo and external lookups follow as separate operations.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProduto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProduto(ByVal id As Long) As WSProduto
        
        ''' <summary>
        ''' GetByCodigo and GetProdutoByCodigo have separate Actions and are dispatched as separate
        ''' operations. GetByExternalID and GetProdutoByExternalID are also distinct from each
        ''' other.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetByCodigo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetByCodigo(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Same signature as GetByCodigo but a different Action. Both send the key under the
        ''' element name codigo.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoByCodigo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProdutoByCodigo(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Although this looks up by external ID, the parameter element is still named codigo. It
        ''' has to stay codigo on the wire.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetByExternalID(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' Also names its String parameter codigo. It differs from GetByExternalID only in Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetProdutoByExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetProdutoByExternalID(ByVal codigo As String) As WSProduto
        
        ''' <summary>
        ''' One WSUtilizador by Long id. GetUtilizadorByProcesso and GetUtilizadorBySerial use other
        ''' keys.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetUtilizador(ByVal id As Long) As WSUtilizador
        
        ''' <summary>
        ''' Both IDs are Long, user first and escalao second. Swapping them compiles because the
        ''' types match.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetEscalao", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetEscalao(ByVal UtilizadorID As Long, ByVal EscalaoID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Two Long IDs in the order UtilizadorID then TurmaID. Reversing them still compiles.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorAdicionarTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function UtilizadorAdicionarTurma(ByVal UtilizadorID As Long, ByVal TurmaID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Removal counterpart of UtilizadorAdicionarTurma, with the same parameter names and
        ''' order.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/UtilizadorRemoverTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function UtilizadorRemoverTurma(ByVal UtilizadorID As Long, ByVal TurmaID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Returns the same WSEscalao array type as GetAllEscalao, under a separate Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetListaEscaloes", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetListaEscaloes() As WSEscalao()
        
        ''' <summary>
        ''' Takes no arguments and returns nothing. Like MarkDocumentosAsExported, it is still
        ''' request-reply, so a fault surfaces as an exception.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ApagarHorarios", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Sub ApagarHorarios()
        
        ''' <summary>
        ''' Same as GetAssiduidadeSalas with externalturma added as a fourth element after the
        ''' range. datahorai and datahoraf are sent with their full time of day.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAssiduidadeSalasFiltroTurma", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAssiduidadeSalasFiltroTurma(ByVal externalprofessor As String, ByVal datahorai As Date, ByVal datahoraf As Date, ByVal externalturma As String) As WSAcessoSala()
        
        ''' <summary>
        ''' Takes the professor's external String ID and a Date range. The reply is a WSAcessoSala
        ''' array.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAssiduidadeSalas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAssiduidadeSalas(ByVal externalprofessor As String, ByVal datahorai As Date, ByVal datahoraf As Date) As WSAcessoSala()
        
        ''' <summary>
        ''' Takes a Long ID and returns ResultOfBoolean. DesapagarHorario takes the same ID type
        ''' with the reverse name.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ApagarHorario", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function ApagarHorario(ByVal ID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Identifies the user by an external String named externalid, in lower case, not by a
        ''' Long.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/ApagarHorarioByUtilizador", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function ApagarHorarioByUtilizador(ByVal externalid As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Same signature as ApagarHorario, so passing the same ID to the wrong one of the pair
        ''' compiles.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/DesapagarHorario", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function DesapagarHorario(ByVal ID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' The range elements are named inicio and fim. The reply uses the same WSDocumento type as
        ''' GetAllDocumentosNotExported.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetDocumentosSubsidiadosByDatas", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetDocumentosSubsidiadosByDatas(ByVal inicio As Date, ByVal fim As Date) As WSDocumento()
        
        ''' <summary>
        ''' Sends the range as inicio and fim, then a Long PostoID. It returns WSFechoCaixa
        ''' elements.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetFechoCaixaByDatasPosto", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetFechoCaixaByDatasPosto(ByVal inicio As Date, ByVal fim As Date, ByVal PostoID As Long) As WSFechoCaixa()
        
        ''' <summary>
        ''' XmlSerializer writes tipoConta by its ContaTipos member name and throws when a value is
        ''' not a defined member, before anything is sent.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetMovimentos", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetMovimentos(ByVal UtilizadorID As Long, ByVal tipoConta As ContaTipos, ByVal DataInicio As Date, ByVal DataFim As Date) As WSMovimento()
        
        ''' <summary>
        ''' UtilizadorID is a Long followed by the DataInicio and DataFim range. Note the capital D,
        ''' unlike dataInicio elsewhere.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicoes", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetRefeicoes(ByVal UtilizadorID As Long, ByVal DataInicio As Date, ByVal DataFim As Date) As WSRefeicao()
        
        ''' <summary>
        ''' Takes a single Date named Data and returns WSRefeicao elements. GetRefeicoesByDias has
        ''' the identical signature.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicoes2", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetRefeicoes2(ByVal Data As Date) As WSRefeicao()
        
        ''' <summary>
        ''' Same signature as GetRefeicoes2 under its own Action. Only the name decides which runs.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetRefeicoesByDias", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetRefeicoesByDias(ByVal Data As Date) As WSRefeicao()
        
        ''' <summary>
        ''' Sends one Data value and returns WSTotaisRefeicao, a different type from the GetTotais
        ''' operations' WSTotaisExternalID.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetTotaisRefeicoesByDia", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetTotaisRefeicoesByDia(ByVal Data As Date) As WSTotaisRefeicao()
        
        ''' <summary>
        ''' Sends Data, then idEscalao and idCiclo as Long. The two IDs share a type, so swapping
        ''' them compiles.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetByDatesEscalaoCiclo", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetByDatesEscalaoCiclo(ByVal Data As Date, ByVal idEscalao As Long, ByVal idCiclo As Long) As WSRefeicao()
        
        ''' <summary>
        ''' valor is Decimal, so an amount such as 0.10 is sent exactly, unlike the Single and
        ''' Double quantities in the stock operations. SetSaldoManuais, Multa and Venda also take
        ''' Decimal amounts.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetSaldoSubsidio", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetSaldoSubsidio(ByVal UtilizadorID As Long, ByVal valor As Decimal) As ResultOfBoolean
        
        ''' <summary>
        ''' Sends only UtilizadorID with no amount. It returns ResultOfBoolean like
        ''' SetSaldoSubsidio.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RetornarSaldoSubsidio", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function RetornarSaldoSubsidio(ByVal UtilizadorID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Decimal valor keeps 0.10 exact. It is paired with RetornarSaldoManuais as the subsidy
        ''' pair is.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/SetSaldoManuais", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function SetSaldoManuais(ByVal UtilizadorID As Long, ByVal valor As Decimal) As ResultOfBoolean
        
        ''' <summary>
        ''' Takes just the Long UtilizadorID, like RetornarSaldoSubsidio, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RetornarSaldoManuais", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function RetornarSaldoManuais(ByVal UtilizadorID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Returns bare Long values rather than objects, so no names or other fields travel with
        ''' them.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/QuemEstaNaEscola", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function QuemEstaNaEscola(ByVal TurmaID As Long) As Long()
        
        ''' <summary>
        ''' Returns one Decimal for a posto and date. Summing this with the other three Vendas and
        ''' Multas figures stays exact, for example 0.1 + 0.2 = 0.3.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetVendasNormaisByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetVendasNormaisByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Same arguments and Decimal reply as GetVendasNormaisByPostoData, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetVendasSubsidiadasByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetVendasSubsidiadasByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Posto and date in, Decimal out. It follows the three related posto queries in shape.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetVendasRefeicoesByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetVendasRefeicoesByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' Decimal reply for the same PostoID and data pair. The element names match the Vendas
        ''' queries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetMultasRefeicoesByPostoData", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetMultasRefeicoesByPostoData(ByVal PostoID As Long, ByVal data As Date) As Decimal
        
        ''' <summary>
        ''' The elements are named UtilizadorID, Valor with a capital V, and descricao in lower
        ''' case. These must keep exactly this casing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Multa", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function Multa(ByVal UtilizadorID As Long, ByVal Valor As Decimal, ByVal descricao As String) As ResultOfBoolean
        
        ''' <summary>
        ''' The person is identified by Processo as an Integer, whereas Multa takes an UtilizadorID
        ''' as a Long. The values above the Integer limit that Multa accepts cannot be expressed
        ''' here.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/Venda", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function Venda(ByVal Processo As Integer, ByVal Valor As Decimal, ByVal descricao As String) As ResultOfBoolean
        
        ''' <summary>
        ''' Adds a group to a user by two Long IDs, user first. Swapping them compiles because the
        ''' types match.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/AddGroupToUser", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function AddGroupToUser(ByVal UtilizadorID As Long, ByVal GrupoID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Inverse of AddGroupToUser, with the same parameter names and order.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/RemoveGroupFromUser", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function RemoveGroupFromUser(ByVal UtilizadorID As Long, ByVal GrupoID As Long) As ResultOfBoolean
        
        ''' <summary>
        ''' Returns WSAno elements with no arguments, under its own Action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllAnoWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllAnoWithExternalID() As WSAno()
        
        ''' <summary>
        ''' Counterpart of GetAllAnoWithExternalID with the same signature.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllAnoWithoutExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllAnoWithoutExternalID() As WSAno()
        
        ''' <summary>
        ''' Takes no arguments and returns WSEstablecimento elements. The type name keeps the same
        ''' spelling as the operation.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllEstablecimento", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllEstablecimento() As WSEstablecimento()
        
        ''' <summary>
        ''' Counterpart of GetAllCicloWithoutExternalID, declared first in the interface, with an
        ''' identical signature.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="http://tempuri.org/GetAllCicloWithExternalID", ReplyAction:="*"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true),  _
         System.ServiceModel.ServiceKnownTypeAttribute(GetType(WSBase))>  _
        Function GetAllCicloWithExternalID() As WSCiclo()
        
    End Interface
    
End Namespace
