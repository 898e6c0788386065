Namespace DALDTOs
''' <summary>
''' One document attached to a lesson summary.
''' </summary>
Public Class DTODocumentosSumario
    Public Property PK_DocumentoSumarioProfissional As Integer
    Public Property FK_Sumario As Integer
    Public Property NomeFicheiro As String
    Public Property Descricao As String
    Public Property Documento As Byte()

    Public Sub New(ByVal PKDocumentoSumarioProfissional As Integer, ByVal FKSumario As Integer, ByVal NomeFicheiro As String, ByVal Descricao As String, ByVal Documento As Byte())
        Me.PK_DocumentoSumarioProfissional = PKDocumentoSumarioProfissional
        Me.FK_Sumario = FKSumario
        Me.NomeFicheiro = NomeFicheiro
        Me.Descricao = Descricao
        Me.Documento = Documento
    End Sub
End Class

''' <summary>
''' The four report logos of a school as images, and whether the school's logo goes on the
''' right.
''' </summary>
Public Class DTOLogotiposRelatorios
    Public Property Logotipo_Escola As System.Drawing.Image
    Public Property Logotipo_ME As System.Drawing.Image
    Public Property Logotipo_MT As System.Drawing.Image
    Public Property Logotipo_FSE As System.Drawing.Image
    Public Property LogotipoEscola_Direita As Boolean

    Public Sub New(ByVal LogotipoEscola As System.Drawing.Image, ByVal LogotipoME As System.Drawing.Image, ByVal LogotipoMT As System.Drawing.Image, ByVal LogotipoFSE As System.Drawing.Image, ByVal LogotipoEscolaDireita As Boolean)
        Me.Logotipo_Escola = LogotipoEscola
        Me.Logotipo_ME = LogotipoME
        Me.Logotipo_MT = LogotipoMT
        Me.Logotipo_FSE = LogotipoFSE
        Me.LogotipoEscola_Direita = LogotipoEscolaDireita
    End Sub
End Class

''' <summary>
''' The four report logos of a school as stored bytes, and whether the school's logo goes on
''' the right.
''' </summary>
Public Class DTOLogotiposRelatoriosByte
    Public Property Logotipo_Escola As Byte()
    Public Property Logotipo_ME As Byte()
    Public Property Logotipo_MT As Byte()
    Public Property Logotipo_FSE As Byte()
    Public Property LogotipoEscola_Direita As Boolean

    Public Sub New(ByVal LogotipoEscola As Byte(), ByVal LogotipoME As Byte(), ByVal LogotipoMT As Byte(), ByVal LogotipoFSE As Byte(), ByVal LogotipoEscolaDireita As Boolean)
        Me.Logotipo_Escola = LogotipoEscola
        Me.Logotipo_ME = LogotipoME
        Me.Logotipo_MT = LogotipoMT
        Me.Logotipo_FSE = LogotipoFSE
        Me.LogotipoEscola_Direita = LogotipoEscolaDireita
    End Sub
End Class
End Namespace
