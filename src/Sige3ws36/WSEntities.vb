' Entity types of the Sige3ws36 web-service proxy that Reference.vb uses but does not hold.
' Every element member carries an Order because WSHorario orders its own, and XmlSerializer takes Order on all
' members of a type hierarchy or on none.
Option Strict On
Option Explicit On

Namespace Sige3ws36
    
    ''' <summary>
    ''' Base of the service's entities: the service's own key and the caller's key (ExternalID).
    ''' Its members come first on the wire, before those of the derived class.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSBase
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private iDField As Long
        
        ''' <summary>
        ''' Stays Nothing until set. While it is Nothing the serializer leaves the ExternalID
        ''' element out of the output, and when the element is missing from incoming XML it stays
        ''' Nothing.
        ''' </summary>
        Private externalIDField As String
        
        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to create WSBase instances.
        ''' Every derived entity reaches it through its own MyBase.New call.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Order 0 and 1 rank only the members declared in WSBase. The serializer writes a type's
        ''' base-class members before its own, so a WSTurma goes out as ID, ExternalID, then Nome,
        ''' Ano and the rest, even though Nome also carries Order 0.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property ID() As Long
            Get
                Return Me.iDField
            End Get
            Set
                Me.iDField = value
                ' Raised on every assignment, even when the new value equals the old one.
                ' Deserialization also fills the object through this setter, but on an instance
                ' the serializer has just created, no handler is attached yet.
                Me.RaisePropertyChanged("ID")
            End Set
        End Property
        
        ''' <summary>
        ''' Reorder with care: changing these two numbers changes the element sequence inside every
        ''' entity that inherits WSBase, not just WSBase itself.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property ExternalID() As String
            Get
                Return Me.externalIDField
            End Get
            Set
                Me.externalIDField = value
                Me.RaisePropertyChanged("ExternalID")
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer ignores this event because it is neither a public field nor a property.
        ''' It is declared only here, and each derived entity raises it through
        ''' RaisePropertyChanged.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected because Visual Basic does not let a derived class raise a base-class event
        ''' directly. Each subclass setter passes its own property name as a string literal, so
        ''' renaming a property means editing that string by hand.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' RaiseEvent does nothing when no handler is attached, so setting a property on an
            ' entity that nobody observes has no effect beyond the field write.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Base of WSHorario. It adds no members of its own.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class UpdatableEntityOfHorario
        Inherits Sige3ws36.WSBase
        
        ''' <summary>
        ''' Present so the serializer can construct the type. With no members of its own, an
        ''' instance serializes to just the ID and ExternalID elements it inherits from WSBase.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' WSAno, WSCiclo, WSRegimeEnsino and WSEscalao share one shape: the WSBase keys plus a single
    ''' Nome string. Each therefore serializes as ID, ExternalID, Nome, in that order.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSAno
        Inherits Sige3ws36.WSBase
        
        Private nomeField As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Order restarts at 0 here because it ranks only the members declared in this class. The
        ''' inherited ID and ExternalID are still written ahead of Nome.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Appears as the Ciclo member of WSTurma, where it travels as a nested element that carries
    ''' its own ID, ExternalID and Nome.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSCiclo
        Inherits Sige3ws36.WSBase
        
        Private nomeField As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Appears as the Regime member of WSTurma. Its Nome is independent of the Nome of the WSTurma
    ''' that contains it.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSRegimeEnsino
        Inherits Sige3ws36.WSBase
        
        Private nomeField As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' No member in this file refers to this type. It carries the same three elements as WSAno.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSEscalao
        Inherits Sige3ws36.WSBase
        
        Private nomeField As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSUtilizadorGrupo
        Inherits Sige3ws36.WSBase
        
        ''' <summary>
        ''' Without a Tipo element in the XML, this keeps the enum's zero value. When the element is
        ''' present, the serializer matches its text against the enum's member names, and text that
        ''' matches none makes deserialization throw.
        ''' </summary>
        Private tipoField As Sige3ws36.UtilizadorGrupoTipos
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Tipo() As Sige3ws36.UtilizadorGrupoTipos
            Get
                Return Me.tipoField
            End Get
            Set
                Me.tipoField = value
                Me.RaisePropertyChanged("Tipo")
            End Set
        End Property
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSEstablecimento
        Inherits Sige3ws36.WSBase
        
        ''' <summary>
        ''' An Integer, unlike the Long keys in WSBase and the Long EstablecimentoID members of
        ''' WSTurma and WSUtilizador. A value above Integer.MaxValue in the incoming XML therefore
        ''' fails to deserialize here.
        ''' </summary>
        Private iDMISIField As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property IDMISI() As Integer
            Get
                Return Me.iDMISIField
            End Get
            Set
                Me.iDMISIField = value
                Me.RaisePropertyChanged("IDMISI")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Holds whole WSAno, WSCiclo and WSRegimeEnsino objects, but refers to its establishment only
    ''' through the Long EstablecimentoID. Reading a WSTurma therefore fills the first three as
    ''' sent, while the establishment arrives as a bare number.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSTurma
        Inherits Sige3ws36.WSBase
        
        Private nomeField As String
        
        ''' <summary>
        ''' Nothing unless the XML holds an Ano element. When set, it is written as a nested Ano
        ''' element with that WSAno's own ID, ExternalID and Nome; when Nothing, the element is left
        ''' out.
        ''' </summary>
        Private anoField As Sige3ws36.WSAno
        
        Private cicloField As Sige3ws36.WSCiclo
        
        Private regimeField As Sige3ws36.WSRegimeEnsino
        
        ''' <summary>
        ''' Defaults to 0 when its element is absent, which cannot be told apart from an explicitly
        ''' sent 0.
        ''' </summary>
        Private establecimentoIDField As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
        
        ''' <summary>
        ''' Order values 0 to 4 fix the element sequence Nome, Ano, Ciclo, Regime, EstablecimentoID
        ''' after the inherited keys. Renumbering them changes the XML the service receives.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Ano() As Sige3ws36.WSAno
            Get
                Return Me.anoField
            End Get
            Set
                Me.anoField = value
                Me.RaisePropertyChanged("Ano")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property Ciclo() As Sige3ws36.WSCiclo
            Get
                Return Me.cicloField
            End Get
            Set
                Me.cicloField = value
                Me.RaisePropertyChanged("Ciclo")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property Regime() As Sige3ws36.WSRegimeEnsino
            Get
                Return Me.regimeField
            End Get
            Set
                Me.regimeField = value
                Me.RaisePropertyChanged("Regime")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property EstablecimentoID() As Long
            Get
                Return Me.establecimentoIDField
            End Get
            Set
                Me.establecimentoIDField = value
                Me.RaisePropertyChanged("EstablecimentoID")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' The largest entity here: the WSBase keys followed by thirteen elements with Order 0 to 12,
    ''' seven of them Booleans.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSUtilizador
        Inherits Sige3ws36.WSBase
        
        Private nomeField As String
        
        ''' <summary>
        ''' A Long kept separately from the inherited ID. Both read as 0 when their elements are
        ''' absent, so a missing Processo looks like process 0.
        ''' </summary>
        Private processoField As Long
        
        ''' <summary>
        ''' A Date is never Nothing, so the DataNascimento element is written on every
        ''' serialization. An unset value goes out as Date.MinValue, and incoming text must be in
        ''' xs:dateTime form or deserialization throws.
        ''' </summary>
        Private dataNascimentoField As Date
        
        ''' <summary>
        ''' Kept as a String rather than a number, so leading zeros and any non-digit characters in
        ''' the incoming text survive unchanged.
        ''' </summary>
        Private nContribuinteField As String
        
        ''' <summary>
        ''' Every Boolean member is written on each serialization as true or false. A missing
        ''' element reads as False, so an omitted flag and an explicit False look the same after
        ''' deserialization.
        ''' </summary>
        Private sexoField As Boolean
        
        Private moradaField As String
        
        ''' <summary>
        ''' The five Saida flags and AutorizaSaidaAlmoco are independent fields. Nothing here keeps
        ''' them consistent with one another, so any combination of values is accepted and sent as
        ''' given.
        ''' </summary>
        Private saidaLivreField As Boolean
        
        Private saidaUltimoTempoField As Boolean
        
        Private saidaIntervalosField As Boolean
        
        Private saidaAcompanhadoField As Boolean
        
        Private saidaFurosField As Boolean
        
        Private autorizaSaidaAlmocoField As Boolean
        
        Private establecimentoIDField As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Nome() As String
            Get
                Return Me.nomeField
            End Get
            Set
                Me.nomeField = value
                Me.RaisePropertyChanged("Nome")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property Processo() As Long
            Get
                Return Me.processoField
            End Get
            Set
                Me.processoField = value
                Me.RaisePropertyChanged("Processo")
            End Set
        End Property
        
        ''' <summary>
        ''' Every entity in this file follows the same setter pattern: store the value, then raise
        ''' PropertyChanged with the property's name.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property DataNascimento() As Date
            Get
                Return Me.dataNascimentoField
            End Get
            Set
                Me.dataNascimentoField = value
                Me.RaisePropertyChanged("DataNascimento")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property NContribuinte() As String
            Get
                Return Me.nContribuinteField
            End Get
            Set
                Me.nContribuinteField = value
                Me.RaisePropertyChanged("NContribuinte")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Sexo() As Boolean
            Get
                Return Me.sexoField
            End Get
            Set
                Me.sexoField = value
                Me.RaisePropertyChanged("Sexo")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property Morada() As String
            Get
                Return Me.moradaField
            End Get
            Set
                Me.moradaField = value
                Me.RaisePropertyChanged("Morada")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property SaidaLivre() As Boolean
            Get
                Return Me.saidaLivreField
            End Get
            Set
                Me.saidaLivreField = value
                Me.RaisePropertyChanged("SaidaLivre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property SaidaUltimoTempo() As Boolean
            Get
                Return Me.saidaUltimoTempoField
            End Get
            Set
                Me.saidaUltimoTempoField = value
                Me.RaisePropertyChanged("SaidaUltimoTempo")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property SaidaIntervalos() As Boolean
            Get
                Return Me.saidaIntervalosField
            End Get
            Set
                Me.saidaIntervalosField = value
                Me.RaisePropertyChanged("SaidaIntervalos")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)>  _
        Public Property SaidaAcompanhado() As Boolean
            Get
                Return Me.saidaAcompanhadoField
            End Get
            Set
                Me.saidaAcompanhadoField = value
                Me.RaisePropertyChanged("SaidaAcompanhado")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=10)>  _
        Public Property SaidaFuros() As Boolean
            Get
                Return Me.saidaFurosField
            End Get
            Set
                Me.saidaFurosField = value
                Me.RaisePropertyChanged("SaidaFuros")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=11)>  _
        Public Property AutorizaSaidaAlmoco() As Boolean
            Get
                Return Me.autorizaSaidaAlmocoField
            End Get
            Set
                Me.autorizaSaidaAlmocoField = value
                Me.RaisePropertyChanged("AutorizaSaidaAlmoco")
            End Set
        End Property
        
        ''' <summary>
        ''' Numbered 12, the last element of WSUtilizador. A member appended to this class needs
        ''' Order 13 or higher to come after it on the wire.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=12)>  _
        Public Property EstablecimentoID() As Long
            Get
                Return Me.establecimentoIDField
            End Get
            Set
                Me.establecimentoIDField = value
                Me.RaisePropertyChanged("EstablecimentoID")
            End Set
        End Property
    End Class
    
    ' Types the contract names but the jobs never fill or read: empty, so that the serializer
    ' of the whole contract can be built.
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSAcessoSala
        
        ''' <summary>
        ''' Derives from Object rather than WSBase, so it has no ID or ExternalID. It serializes as
        ''' an empty element, and when reading, the serializer skips any child elements in the XML
        ''' as unknown instead of storing them.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSArmazem
        
        ''' <summary>
        ''' As with WSAcessoSala, MyBase.New here calls Object's constructor. The class exists only
        ''' so the contract's serializer can find a type with this name.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSCancelarRefeicao
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSCartao
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSDisciplina
        
        ''' <summary>
        ''' A received WSDisciplina keeps no data, so reading one and sending it back would drop
        ''' whatever the service put inside it.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSDocumento
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSEmenta
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSFamilia
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSFechoCaixa
        
        ''' <summary>
        ''' An instance serializes to the same empty element whether it was freshly constructed or
        ''' read from a reply.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSMarcarRefeicao
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSMovimento
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSNotasDisciplinas
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSPeriodo
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSPosto
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSProduto
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSProdutoGrupo
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSProdutoIO
        
        ''' <summary>
        ''' Standing outside the WSBase hierarchy, any members added here need only agree among
        ''' themselves on using Order or not. If the class is made to inherit WSBase, each new
        ''' member needs an Order like the other entities.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSRefeicao
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSRefeitorio
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSSala
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSSectorIRS
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSSimpleUser
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSTotaisExternalID
        
        ''' <summary>
        ''' Being empty, it has nothing for a caller to read. A reply element of this type yields an
        ''' object with no values, whatever the XML contained.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSTotaisRefeicao
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSUtilizadorFiliacao
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSUtilizadorZona
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSZona
        
        ''' <summary>
        ''' Like the other empty types, it is still a distinct XML type in the tempuri.org
        ''' namespace, so element names in the contract that refer to it can be mapped.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
End Namespace
