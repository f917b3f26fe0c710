''' <summary>
''' Reads this machine's licence when it is created. A machine with no record gets the trial that
''' Servicos.RegistrarUsuario writes; a known machine keeps its record and only has its last
''' access, add-in version and Inventor release refreshed. Expiry and activation are checked by the
''' add-in, not here.
''' </summary>
Public Class Class_Server

    Public Property UsuarioAtivo As Class_LicencaSP
    Public Property Info As Class_Info

    Public Sub New(versao As String, InvApp As InventorApp)
        Dim Server As New Servicos

        UsuarioAtivo = Server.ColetaUsuarioAsync()
        If UsuarioAtivo Is Nothing Then
            UsuarioAtivo = Server.RegistrarUsuario(versao, InvApp)
        Else
            UsuarioAtivo.DataUltimoAcesso = Now
            UsuarioAtivo.Versao = versao
            UsuarioAtivo.InventorApp = InvApp
            Server.AtualizarUsuario(UsuarioAtivo)
        End If

        ' A company user is checked against the company's list of active machines.
        If UsuarioAtivo.Empresa IsNot Nothing Then
            Dim Company As Class_LicencaMP = Server.ColetarEmpresaAsync(UsuarioAtivo.Empresa.NomeEmpresa)
            If Company IsNot Nothing Then UsuarioAtivo.ListaUsuariosFull = Company.ListaUsuariosAtivos
        End If

        Info = Server.ColetarInfo()
    End Sub

End Class
