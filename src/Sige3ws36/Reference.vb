' Declares the types a SOAP client uses to talk to a web service. WSHorario is an XmlSerializer
' entity whose setters report each change through RaisePropertyChanged on its base class. The
' remaining classes come in request and response pairs of wrapped message contracts, one pair per
' service operation. Each request holds the operation's inputs as public fields, and each response
' holds one result field. Byte arrays travel as base64 text inside the XML.
Option Strict On
Option Explicit On



Namespace Sige3ws36
    
    ''' <summary>
    ''' The XmlType namespace and the Order values 0 through 6 on the properties set which XML
    ''' elements XmlSerializer expects and in what sequence. Renumbering or inserting a property
    ''' changes the element order, so it would no longer match the service's messages.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.34234"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class WSHorario
        Inherits Sige3ws36.UpdatableEntityOfHorario
        
        ''' <summary>
        ''' Each private field backs one public property, and nothing else reads or writes these
        ''' fields.
        ''' </summary>
        Private disciplinaField As Sige3ws36.WSDisciplina
        
        Private diaDaSemandaField As Sige3ws36.DiasSemana
        
        Private horaInicioField As Date
        
        Private horaFimField As Date
        
        Private utilizadorField As Sige3ws36.WSUtilizador
        
        Private turmaField As Sige3ws36.WSTurma
        
        ''' <summary>
        ''' When the Apagado element is missing from incoming XML, this keeps the Boolean default of
        ''' False.
        ''' </summary>
        Private apagadoField As Boolean
        
        ''' <summary>
        ''' XmlSerializer needs this public parameterless constructor to create an instance before
        ''' it fills the properties from the XML.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Disciplina() As Sige3ws36.WSDisciplina
            Get
                Return Me.disciplinaField
            End Get
            Set
                ' The field is assigned before the notification is raised, so a handler that reads
                ' the property already sees the new value. The notification fires on every
                ' assignment, even when the value is unchanged.
                Me.disciplinaField = value
                ' The name string is a literal that must match the property name. Renaming the
                ' property without changing this string would make listeners receive a name that
                ' no longer exists.
                Me.RaisePropertyChanged("Disciplina")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property DiaDaSemanda() As Sige3ws36.DiasSemana
            Get
                Return Me.diaDaSemandaField
            End Get
            Set
                Me.diaDaSemandaField = value
                ' The string keeps the exact spelling DiaDaSemanda, matching both the property and
                ' its XML element.
                Me.RaisePropertyChanged("DiaDaSemanda")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property HoraInicio() As Date
            Get
                Return Me.horaInicioField
            End Get
            Set
                Me.horaInicioField = value
                Me.RaisePropertyChanged("HoraInicio")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property HoraFim() As Date
            Get
                Return Me.horaFimField
            End Get
            Set
                Me.horaFimField = value
                Me.RaisePropertyChanged("HoraFim")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=4)>  _
        Public Property Utilizador() As Sige3ws36.WSUtilizador
            Get
                Return Me.utilizadorField
            End Get
            Set
                Me.utilizadorField = value
                Me.RaisePropertyChanged("Utilizador")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property Turma() As Sige3ws36.WSTurma
            Get
                Return Me.turmaField
            End Get
            Set
                Me.turmaField = value
                Me.RaisePropertyChanged("Turma")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=6)>  _
        Public Property Apagado() As Boolean
            Get
                Return Me.apagadoField
            End Get
            Set
                Me.apagadoField = value
                Me.RaisePropertyChanged("Apagado")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' IsWrapped is True, so the message body is one element named by WrapperName that contains the
    ''' produto element. The wrapper name and namespace must match what the service expects.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemProduto", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class GetImagemProdutoRequest
        
        ''' <summary>
        ''' This is the only body member, so it is the only input sent with this operation.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public produto As Sige3ws36.WSProduto
        
        ''' <summary>
        ''' This constructor leaves produto as Nothing. A caller has to set the field before
        ''' sending.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal produto As Sige3ws36.WSProduto)
            MyBase.New
            Me.produto = produto
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemProdutoResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class GetImagemProdutoResponse
        
        ''' <summary>
        ''' DataType base64Binary serializes the array as base64 text. For example, the three bytes
        ''' 1, 2, 3 become the four characters AQID, so each three bytes grow to four characters.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary"),  _
         System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetImagemProdutoResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Array assignment copies the reference. If the caller changes the array later, the change
        ''' shows through this field.
        ''' </summary>
        Public Sub New(ByVal GetImagemProdutoResult() As Byte)
            MyBase.New
            Me.GetImagemProdutoResult = GetImagemProdutoResult
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFotoUtilizadorByExternalID", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class AlterarFotoUtilizadorByExternalIDRequest
        
        ''' <summary>
        ''' This field identifies the user by a string, while AlterarFotoRequest identifies the user
        ''' by a Long UtilizadorID. The two operations otherwise carry the same photo bytes.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public UtilizadorExternalID As String
        
        ''' <summary>
        ''' Order 1 places the photo element after the identifier inside the wrapper element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public foto() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The constructor parameters follow the same order as the body members, identifier first
        ''' and photo second.
        ''' </summary>
        Public Sub New(ByVal UtilizadorExternalID As String, ByVal foto() As Byte)
            MyBase.New
            Me.UtilizadorExternalID = UtilizadorExternalID
            Me.foto = foto
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFotoUtilizadorByExternalIDResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class AlterarFotoUtilizadorByExternalIDResponse
        
        ''' <summary>
        ''' The response wrapper holds only this result. With the parameterless constructor it stays
        ''' Nothing until deserialization or the caller sets it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AlterarFotoUtilizadorByExternalIDResult As Sige3ws36.ResultOfInt64
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal AlterarFotoUtilizadorByExternalIDResult As Sige3ws36.ResultOfInt64)
            MyBase.New
            Me.AlterarFotoUtilizadorByExternalIDResult = AlterarFotoUtilizadorByExternalIDResult
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFoto", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class AlterarFotoRequest
        
        ''' <summary>
        ''' Order 0 puts the numeric identifier first in the AlterarFoto wrapper element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public UtilizadorID As Long
        
        ''' <summary>
        ''' This uses the same base64Binary encoding as the other byte arrays, so photo size on the
        ''' wire grows by about a third.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")>  _
        Public foto() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal UtilizadorID As Long, ByVal foto() As Byte)
            MyBase.New
            Me.UtilizadorID = UtilizadorID
            Me.foto = foto
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="AlterarFotoResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class AlterarFotoResponse
        
        ''' <summary>
        ''' This field uses the same result type as AlterarFotoUtilizadorByExternalIDResponse, so
        ''' both photo operations return results of one shape.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public AlterarFotoResult As Sige3ws36.ResultOfInt64
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal AlterarFotoResult As Sige3ws36.ResultOfInt64)
            MyBase.New
            Me.AlterarFotoResult = AlterarFotoResult
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemUtilizador", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class GetImagemUtilizadorRequest
        
        ''' <summary>
        ''' The request carries a single string field named Serial as its only input.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public Serial As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal Serial As String)
            MyBase.New
            Me.Serial = Serial
        End Sub
    End Class
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="GetImagemUtilizadorResponse", WrapperNamespace:="http://tempuri.org/", IsWrapped:=True)>  _
    Public Class GetImagemUtilizadorResponse
        
        ''' <summary>
        ''' The image bytes come back as base64 text and XmlSerializer decodes them into this array.
        ''' If the response has no such element, the field stays Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary"),  _
         System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://tempuri.org/", Order:=0)>  _
        Public GetImagemUtilizadorResult() As Byte
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' As with the other constructors here, the array reference is stored directly and not
        ''' copied.
        ''' </summary>
        Public Sub New(ByVal GetImagemUtilizadorResult() As Byte)
            MyBase.New
            Me.GetImagemUtilizadorResult = GetImagemUtilizadorResult
        End Sub
    End Class
    
End Namespace
