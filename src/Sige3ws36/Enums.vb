' Enumerations of the Sige3ws36 web-service proxy. On the wire each value travels as its member
' name, case included, so member names must stay as the service spells them.
Option Strict On
Option Explicit On

Namespace Sige3ws36
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum UtilizadorGrupoTipos
        
        nenhum = 0
        
        aluno = 1
    End Enum
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum DiasSemana
        
        Domingo = 0
    End Enum
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum ContaTipos
        
        Normal = 0
    End Enum
    
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://tempuri.org/")>  _
    Public Enum ProdutoIOTipo
        
        Entrada = 0
    End Enum
    
End Namespace
