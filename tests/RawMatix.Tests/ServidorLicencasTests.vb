Imports RawMatix_Server

''' <summary>
''' The licence library as the add-in calls it: Class_Server on start, Servicos on registration.
''' </summary>
Public Class ServidorLicencasTests
    Inherits BancoTeste

    Private ReadOnly Mac As String = Funcoes.getMacAddress()
    Private ReadOnly Inventor2025 As New InventorApp With {.Versao = "2025"}

    <Fact>
    Public Sub NovaMaquinaRecebeTrialDe16DiasGravadoSobSeuMac()
        Dim antes As Date = Now

        ' The database starts empty for each case, so this constructor finds no user and writes a
        ' trial one.
        Dim server As New Class_Server("1.2.3", Inventor2025)

        Dim usuario As Class_LicencaSP = server.UsuarioAtivo
        Assert.Equal(TipoLicencaEnum.Trial, usuario.TipoLicenca)
        Assert.True(usuario.LicencaAtiva)
        ' The bounds are taken before and after the constructor, so the clock moving between them
        ' cannot fail the check.
        Assert.InRange(usuario.DataExpira, antes.AddDays(16), Now.AddDays(16))
        Dim gravado = Cliente.Get($"Usuarios/{Mac}").ResultAs(Of Class_LicencaSP)()
        Assert.Equal(usuario.ID, gravado.ID)
        Assert.Equal(Mac, gravado.NumeroMAC)
        Assert.Equal("2025", gravado.InventorApp.Versao)
    End Sub

    <Fact>
    Public Sub MaquinaConhecidaMantemRegistroEAtualizaUltimoAcesso()
        Dim expira As New Date(2030, 1, 2, 3, 4, 5)
        Dim servicos As New Servicos
        ' The seeded user has a stale last access, an older Versao and an inactive licence.
        servicos.AtualizarUsuario(New Class_LicencaSP With {
            .ID = "id-conhecido", .DataExpira = expira, .DataUltimoAcesso = New Date(2020, 1, 1),
            .TipoLicenca = TipoLicencaEnum.Full, .LicencaAtiva = False, .Versao = "0.9.0"})
        servicos.EditarInfo(New Class_Info With {.Versao = "2.0.1"})

        Dim server As New Class_Server("1.2.3", Inventor2025)

        Dim gravado = servicos.ColetaUsuarioAsync()
        ' Both the in-memory user and the stored record must keep ID, expiry, type and the
        ' inactive flag. Versao must become the running 1.2.3 and the last access must be fresh,
        ' which proves the update was written back.
        For Each usuario In {server.UsuarioAtivo, gravado}
            Assert.Equal("id-conhecido", usuario.ID)
            Assert.Equal(expira, usuario.DataExpira)
            Assert.Equal(TipoLicencaEnum.Full, usuario.TipoLicenca)
            Assert.False(usuario.LicencaAtiva)
            Assert.Equal("1.2.3", usuario.Versao)
            Assert.True(usuario.DataUltimoAcesso > Now.AddMinutes(-1))
        Next
        ' Info comes from the record EditarInfo stored.
        Assert.Equal("2.0.1", server.Info.Versao)
    End Sub

    <Fact>
    Public Sub UsuarioDeEmpresaRecebeListaDeMaquinasAtivas()
        Dim servicos As New Servicos
        servicos.EditarEmpresa(New Class_LicencaMP With {
            .NomeEmpresa = "ACME", .ListaUsuariosAtivos = New List(Of String) From {"AAA", Mac}})
        ' The user names company ACME only by Empresa.NomeEmpresa, and that name must be enough
        ' for the server to copy ACME's active-machine list.
        servicos.AtualizarUsuario(New Class_LicencaSP With {
            .ID = "id", .Empresa = New Empresa With {.NomeEmpresa = "ACME"}, .TipoLicenca = TipoLicencaEnum.Full})

        Dim server As New Class_Server("1.2.3", Inventor2025)

        Assert.Equal({"AAA", Mac}, server.UsuarioAtivo.ListaUsuariosFull)
    End Sub

    ''' <summary>The steps PainelRegistro takes when a trial user joins a company.</summary>
    <Fact>
    Public Sub RegistroGravaUsuarioFullNaEmpresaENovaLista()
        Dim servicos As New Servicos
        servicos.CriarEmpresa(New Class_LicencaMP With {
            .NomeEmpresa = "ACME", .KeyAccess = "K-1", .NumeroLicencas = 2, .LicencaAtiva = True,
            .DataExpira = New Date(2031, 5, 6)})
        ' The first Class_Server writes a trial user for this machine, which gives local its ID
        ' and MAC.
        Dim local As Class_LicencaSP = New Class_Server("1.2.3", Inventor2025).UsuarioAtivo

        Dim company As Class_LicencaMP = servicos.ColetarEmpresaAsync("ACME")
        ' The user joins the company first; only then is the MAC added to the company's list and
        ' the company saved.
        Assert.True(servicos.AdicionarEmpresaUsuario(local, company, "ana@acme.example"))
        company.ListaUsuariosAtivos.Add(local.NumeroMAC)
        Assert.True(servicos.EditarEmpresa(company))

        Dim usuario = servicos.ColetaUsuarioAsync()
        Assert.Equal(TipoLicencaEnum.Full, usuario.TipoLicenca)
        Assert.Equal(local.ID, usuario.ID)
        ' Empresa.ID takes the company's KeyAccess, and DataExpira takes the company's expiry.
        Assert.Equal("K-1", usuario.Empresa.ID)
        Assert.Equal(New Date(2031, 5, 6), usuario.DataExpira)
        Assert.Equal("ana@acme.example", usuario.EmailContato)
        Assert.Equal({Mac}, servicos.ColetarEmpresaAsync("ACME").ListaUsuariosAtivos)
        ' A new Class_Server must read the updated list, which holds the MAC that Class_Funcoes
        ' reports for this machine.
        Assert.Contains(New Class_Funcoes().NumeroMAC, New Class_Server("1.2.3", Inventor2025).UsuarioAtivo.ListaUsuariosFull)
    End Sub

    <Fact>
    Public Sub GetFirstNodeNomeiaCadaEmpresaPelaChave()
        Dim servicos As New Servicos
        servicos.CriarEmpresa(New Class_LicencaMP With {.NomeEmpresa = "ACME", .NumeroLicencas = 3})
        ' Globex is written with no NomeEmpresa field, so its name can come only from its key.
        Cliente.Set("Config/Empresas/Globex", New With {.NumeroLicencas = 5})

        Dim empresas = servicos.GetFirstNode()

        Assert.Equal({"ACME", "Globex"}, empresas.Select(Function(e) e.NomeEmpresa).OrderBy(Function(n) n))
        Assert.Equal(5, empresas.Single(Function(e) e.NomeEmpresa = "Globex").NumeroLicencas)
    End Sub

    <Fact>
    Public Sub EmpresaOuInfoAusenteLeNothing()
        Dim servicos As New Servicos

        Assert.Null(servicos.ColetarEmpresaAsync("Inexistente"))
        Assert.Null(servicos.ColetarInfo())
        ' On an empty database each read gives Nothing rather than throwing or returning an empty
        ' list.
        Assert.Null(servicos.GetFirstNode())
    End Sub
End Class
