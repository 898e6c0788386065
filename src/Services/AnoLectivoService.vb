Imports InovarRecorrenteDAL.DAL

Namespace Services

    ''' <summary>
    ''' The school year's lesson periods and their times.
    ''' </summary>
    Public Class AnoLectivoService

        ''' <summary>
        ''' Start and end time ("HH:mm") of a lesson period of the school year (AnoLectivo.Ano); two empty texts when
        ''' the year has no such period. The school's database holds one school's years, so idEscola selects nothing.
        ''' </summary>
        Public Function DaHoraInicioFimTempoLectivo(ByVal idEscola As Integer, ByVal ano As Integer, ByVal tempo As Integer) As List(Of String)
            Dim lt As AnoLectivoTempoLectivo = DB.Select().From(AnoLectivoTempoLectivo.Schema) _
                                                 .InnerJoin(AnoLectivo.Pk_AnoLectivoColumn, AnoLectivoTempoLectivo.Fk_AnoLectivoColumn) _
                                                 .Where(AnoLectivo.Columns.Ano).IsEqualTo(ano) _
                                                 .And(AnoLectivoTempoLectivo.Columns.Tempo).IsEqualTo(tempo) _
                                                 .ExecuteAsCollection(Of AnoLectivoTempoLectivoCollection)().FirstOrDefault()
            If lt Is Nothing Then
                Return New List(Of String) From {"", ""}
            End If
            Return New List(Of String) From {UtilService.ListarHora(If(lt.HoraInicio, "")), UtilService.ListarHora(If(lt.HoraTermo, ""))}
        End Function

    End Class

End Namespace
