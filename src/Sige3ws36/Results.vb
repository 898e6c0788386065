' Reply types of the Sige3ws36 web-service proxy that Reference.vb uses but does not hold.
Option Strict On
Option Explicit On

Namespace Sige3ws36
    
    ''' <summary>
    ''' Reply of operations whose outcome the jobs never read.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class Result
        
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ResultOfBoolean
        
        Private valueField As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Value() As Boolean
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Value holds the key the service gave to what was saved.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Class ResultOfInt64
        
        Private valueField As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property Value() As Long
            Get
                Return Me.valueField
            End Get
            Set
                Me.valueField = value
            End Set
        End Property
    End Class
    
End Namespace
