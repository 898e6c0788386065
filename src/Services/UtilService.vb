Namespace Services
''' <summary>
''' Small helpers shared by the services: dates, SQL text, lists and the databases' connections.
''' </summary>
Public Class UtilService

    ''' <summary>
    ''' Reads a date written day first (dd/MM/yyyy or dd-MM-yyyy, with or without the time), as the
    ''' dates of the records are shown.
    ''' </summary>
    Public Shared Function CDateMinha(ByVal Valor As Object) As Date
        Dim Partes() As String = CStr(Valor).Trim().Split(" "c)
        Dim Dia() As String = Partes(0).Split("/"c, "-"c, "."c)
        Dim Resultado As New Date(CInt(Dia(2)), CInt(Dia(1)), CInt(Dia(0)))
        If Partes.Length > 1 Then
            Resultado = Resultado.Add(TimeSpan.Parse(Partes(1)))
        End If
        Return Resultado
    End Function

End Class
End Namespace
