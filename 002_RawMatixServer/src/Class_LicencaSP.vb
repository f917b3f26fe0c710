''' <summary>
''' The licence of one machine's user, stored under Usuarios/{MAC address}.
''' </summary>
Public Class Class_LicencaSP
    Property DataExpira As Date
    Property DataInstalacao As Date
    Property DataUltimoAcesso As Date
    Property Dominio As String
    Property EmailContato As String
    ''' <summary>Nothing for a user outside any company licence.</summary>
    Property Empresa As Empresa
    Property ID As String
    Property LicencaAtiva As Boolean
    Property NumeroMAC As String
    Property TipoLicenca As TipoLicencaEnum
    Property UsuarioMaquina As String
    Property Versao As String
    Property InventorApp As InventorApp
    ''' <summary>MAC addresses of the active machines of the user's company.</summary>
    Property ListaUsuariosFull As List(Of String)
End Class

''' <summary>The company a user is registered into.</summary>
Public Class Empresa
    Property ID As String
    Property NomeEmpresa As String
End Class

''' <summary>The Inventor release the add-in runs in.</summary>
Public Class InventorApp
    Property Versao As String
End Class
