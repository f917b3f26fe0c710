Imports FireSharp.Config
Imports FireSharp.Response
Imports FireSharp.Interfaces
Imports System.Collections.Generic
Imports Newtonsoft.Json

''' <summary>
''' Every license read and write in this class goes through the FireSharp client on ClasseSP, under
''' three kinds of paths: one user node per machine, one node per company under Config/Empresas, and
''' a single version node under Config/Versao.
''' </summary>
Public Class Servicos

    Private ClasseSP As New Class_ClienteSP
    Private ClasseMP As New Class_ClienteMP
    ''' <summary>
    ''' Computed once, when the instance is created, from the machine's MAC address, so every user
    ''' read or write on this instance targets the same "Usuarios/&lt;mac&gt;" node.
    ''' </summary>
    Private NoPrincipal As String = ($"Usuarios/{(Funcoes.getMacAddress)}")
    Private NoEmpresas As String = "Config/Empresas"
    Private NoInfo As String = "Config/Versao"

    ''' <summary>
    ''' Copies six fields into a fresh object and stores it keyed by NomeEmpresa, so a second
    ''' company with the same name overwrites the first; there is no Try, so a failed write throws
    ''' to the caller.
    ''' </summary>
    Public Sub CriarEmpresa(ClasseEmpresa As Class_LicencaMP)
        Dim Empresa As New Class_LicencaMP With {
            .NomeEmpresa = ClasseEmpresa.NomeEmpresa,
            .DataExpira = ClasseEmpresa.DataExpira,
            .DataInstalacao = ClasseEmpresa.DataInstalacao,
            .KeyAccess = ClasseEmpresa.KeyAccess,
            .LicencaAtiva = ClasseEmpresa.LicencaAtiva,
            .NumeroLicencas = ClasseEmpresa.NumeroLicencas
        }

        ClasseSP.Cliente.Set(Of Class_LicencaMP)($"{NoEmpresas}/{ClasseEmpresa.NomeEmpresa}", Empresa)
    End Sub

    ''' <summary>
    ''' Stores the caller's object unchanged at the same per-name path CriarEmpresa uses, turning
    ''' any exception into False.
    ''' </summary>
    Public Function EditarEmpresa(Empresa As Class_LicencaMP) As Boolean
        Try
            ClasseSP.Cliente.Set(Of Class_LicencaMP)($"{NoEmpresas}/{Empresa.NomeEmpresa}", Empresa)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Runs synchronously despite its name and has no Try, so request or conversion errors reach
    ''' the caller.
    ''' </summary>
    Public Function ColetarEmpresaAsync(NomeEmpresa As String) As Class_LicencaMP
        Dim retorno As FireSharp.Response.FirebaseResponse = Me.ClasseSP.Cliente.Get($"{NoEmpresas}/{NomeEmpresa}")
        Dim RetornoEm As Class_LicencaMP = New Class_LicencaMP
        ' Replaces the instance created on the line above with the deserialized response.
        RetornoEm = retorno.ResultAs(Of Class_LicencaMP)()
        Return RetornoEm
    End Function

    ''' <summary>
    ''' Fetches the whole Config/Empresas node in one request and returns one license per child key,
    ''' or Nothing on any error.
    ''' </summary>
    Public Function GetFirstNode() As List(Of Class_LicencaMP)

        Try
            ' Faz a requisição GET para o Firebase
            Dim response As FirebaseResponse = ClasseSP.Cliente.Get(NoEmpresas)

            ' Verifica se o corpo da resposta está vazio
            If String.IsNullOrEmpty(response.Body) Then
                ' Caught by the handler below, so an empty node also yields Nothing rather than an
                ' exception.
                Throw New Exception("Dados não encontrados ou vazios.")
            End If

            ' Desserializa o corpo da resposta em uma coleção de dicionários
            Dim data As Dictionary(Of String, Object) = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(response.Body)

            ' Cria uma lista para armazenar os objetos Class_LicencaMP
            Dim licencas As New List(Of Class_LicencaMP)

            ' Itera sobre as chaves do dicionário (nome das empresas)
            For Each empresaKey As String In data.Keys
                ' The first pass leaves each company as an untyped object; serializing it back to
                ' JSON allows a second, typed deserialization into Class_LicencaMP.
                Dim empresaJson As String = JsonConvert.SerializeObject(data(empresaKey))

                ' Desserializa o JSON em um objeto Class_LicencaMP
                Dim licenca As Class_LicencaMP = JsonConvert.DeserializeObject(Of Class_LicencaMP)(empresaJson)

                ' Atribui o nome da empresa (chave do dicionário) ao objeto Class_LicencaMP
                licenca.NomeEmpresa = empresaKey  ' Atribui a chave como NomeEmpresa
                ' NomeEmpresa always comes from the node key, so for a body {"A":{...},"B":{...}}
                ' the list holds two licenses named "A" and "B", whatever name is stored inside
                ' each entry.
                licencas.Add(licenca)
            Next

            ' Retorna a lista de licenças desserializadas
            Return licencas

        Catch ex As Exception
            ' Caso ocorra algum erro, captura e exibe a exceção
            Console.WriteLine($"Erro ao acessar o Firebase: {ex.Message}")
            ' Retorna Nothing em caso de erro
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds a Full license that takes dates and the active flag from the company, ID, machine
    ''' user and version from the existing user license, and domain and MAC from the current
    ''' machine; the company's KeyAccess becomes Empresa.ID.
    ''' </summary>
    Public Function AdicionarEmpresaUsuario(LicencaUsuario As Class_LicencaSP, LicencaEmpresa As Class_LicencaMP, EmailUsuario As String) As Boolean
        Try
            Dim licenca As New Class_LicencaSP With {
                .DataExpira = LicencaEmpresa.DataExpira,
                .DataInstalacao = LicencaEmpresa.DataInstalacao,
                .DataUltimoAcesso = Now,
                .Dominio = Environment.UserDomainName,
                .EmailContato = EmailUsuario,
                .Empresa = New Empresa With {.ID = LicencaEmpresa.KeyAccess, .NomeEmpresa = LicencaEmpresa.NomeEmpresa},
                .ID = LicencaUsuario.ID,
                .LicencaAtiva = LicencaEmpresa.LicencaAtiva,
                .NumeroMAC = CStr(Funcoes.getMacAddress),
                .TipoLicenca = TipoLicencaEnum.Full,
                .UsuarioMaquina = LicencaUsuario.UsuarioMaquina,
                .Versao = LicencaUsuario.Versao
            }

            ' Writes to this machine's node, the same path RegistrarUsuario and AtualizarUsuario
            ' write to.
            ClasseSP.Cliente.Set(Of Class_LicencaSP)(NoPrincipal, licenca)

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads back whatever was last written to this machine's node; there is no Try, so failures
    ''' propagate.
    ''' </summary>
    Public Function ColetaUsuarioAsync() As Class_LicencaSP
        Dim retorno As FireSharp.Response.FirebaseResponse = Me.ClasseSP.Cliente.Get(NoPrincipal)
        Dim RetornoEm As Class_LicencaSP = New Class_LicencaSP
        RetornoEm = retorno.ResultAs(Of Class_LicencaSP)()
        Return RetornoEm
    End Function

    Public Function AtualizarUsuario(LicencaUsuario As Class_LicencaSP) As Boolean
        Try
            ClasseSP.Cliente.Set(Of Class_LicencaSP)(NoPrincipal, LicencaUsuario)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates a Trial record that expires 16 days after registration, gets a new Guid as its ID
    ''' and has no company, and returns that record, or Nothing if the write fails.
    ''' </summary>
    Public Function RegistrarUsuario(versao As String, InvApp As InventorApp) As Class_LicencaSP
        Try
            Dim licenca As New Class_LicencaSP With {
                .DataExpira = Now.AddDays(16),
                .DataInstalacao = Now,
                .DataUltimoAcesso = Now,
                .EmailContato = String.Empty,
                .Empresa = Nothing,
                .ID = Guid.NewGuid.ToString,
                .LicencaAtiva = True,
                .TipoLicenca = TipoLicencaEnum.Trial,
                .UsuarioMaquina = Environment.UserName,
                .Dominio = Environment.UserDomainName,
                .NumeroMAC = CStr(Funcoes.getMacAddress),
                .Versao = versao,
                .InventorApp = InvApp
            }

            ClasseSP.Cliente.Set(Of Class_LicencaSP)(NoPrincipal, licenca)

            Return licenca
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike ColetarInfo, there is no Try here, so a failed write throws.
    ''' </summary>
    Public Sub EditarInfo(info As Class_Info)
        ClasseSP.Cliente.Set(Of Class_Info)(NoInfo, info)
    End Sub

    Public Function ColetarInfo() As Class_Info
        Try
            Dim retorno As FireSharp.Response.FirebaseResponse = Me.ClasseSP.Cliente.Get(NoInfo)
            Return retorno.ResultAs(Of Class_Info)()
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Class
