Imports System.Globalization
Imports System.Threading

''' <summary>
''' The library's example: a school's disciplinary catalogues and one student's record, saved and read back.
''' </summary>
Module Program
    Sub Main()
        ' The pt-PT culture set here controls how Date.Today.ToShortDateString() and the {1:d}
        ' format below render dates, so both use the same day-first form.
        Thread.CurrentThread.CurrentCulture = New CultureInfo("pt-PT")
        Dim disciplina As New RegistoDisciplinarService()
        Dim escola = 1, aluno = 1001

        disciplina.GravaMotivoDisciplinar(New List(Of DTOMotivoDisciplinar) From {New DTOMotivoDisciplinar(0, "EX1", "Uso de telemóvel na aula")}, escola)
        disciplina.GravaPenaDisciplinar(New List(Of DTOPenaDisciplinar) From {New DTOPenaDisciplinar(0, "EX1", "Advertência escrita")}, escola)
        ' Last() takes the final entry of each catalogue list and throws if the school's list
        ' comes back empty.
        Dim motivo = disciplina.DaListaMotivosDisciplinares(escola).Last()
        Dim pena = disciplina.DaListaPenasDisciplinares(escola).Last()
        Console.WriteLine("Motivo {0} {1}, pena {2} {3}", motivo.Codigo, motivo.Designacao, pena.Codigo, pena.Designacao)

        ' The penalty date is passed as text, which matches DTORegistoDisciplinar.DataPena being a
        ' String.
        disciplina.GravaRegistoDisciplinar(0, escola, aluno, 1, 1, Date.Today, motivo.PK_MotivoDisciplinar, "PD-1", pena.PK_PenaDisciplinar, Date.Today.ToShortDateString(), "Registo do exemplo")
        For Each registo In disciplina.DaListaRegistoDisciplinarAluno(aluno)
            Console.WriteLine("Registo {0}: {1:d} motivo {2}, pena {3} em {4}, {5}", registo.PK_RegistoDisciplinar, registo.DataOcorrencia, registo.DescricaoMotivo, registo.DescricaoPena, registo.DataPena, registo.Observacoes)
        Next
        ' This is asked after a record has been saved that refers to this reason through
        ' motivo.PK_MotivoDisciplinar.
        Console.WriteLine("Pode apagar o motivo? {0}", disciplina.VerificaPodeApagarMotivoDisciplinar(motivo.PK_MotivoDisciplinar))
    End Sub
End Module
