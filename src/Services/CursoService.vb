Imports InovarRecorrenteDAL
Imports InovarRecorrenteDAL.DAL

Namespace Services
''' <summary>
''' Questions about a course's subjects as they are offered to a class.
''' </summary>
Public Class CursoService

    ''' <summary>
    ''' True when the curricular offering of this shift offering is split into shifts, that is when
    ''' it has more than one shift offering (OfertaTurno).
    ''' </summary>
    Function VerificaDisciplinaTemTurno(idOfertaTurno As Integer) As Boolean
        Dim ot As New OfertaTurno(idOfertaTurno)
        Return (New OfertaTurnoCollection).Where(OfertaTurno.Columns.Fk_OfertaCurricular, ot.Fk_OfertaCurricular).Load.Count > 1
    End Function

End Class
End Namespace
