''' <summary>
''' Uses the licence library against the database its settings name (the Firebase stand-in on
''' 127.0.0.1:9000 by default): publishes the release info, creates a company, lists the companies.
''' </summary>
Module Program
    Sub Main()
        Dim servicos As New Servicos

        servicos.EditarInfo(New Class_Info With {.Versao = "1.0.0"})
        servicos.CriarEmpresa(New Class_LicencaMP With {
            .NomeEmpresa = "Fabrikam",
            .NumeroLicencas = 5,
            .DataInstalacao = Today,
            .DataExpira = Today.AddYears(1)
        })

        Console.WriteLine($"Published version: {servicos.ColetarInfo().Versao}")
        For Each empresa As Class_LicencaMP In servicos.GetFirstNode()
            Console.WriteLine($"Company: {empresa.NomeEmpresa}, {empresa.NumeroLicencas} licences, expires {empresa.DataExpira:yyyy-MM-dd}")
        Next
    End Sub
End Module
