''' <summary>
''' A company licence, stored under Config/Empresas/{NomeEmpresa}.
''' </summary>
Public Class Class_LicencaMP
    Property NomeEmpresa As String
    Property DataExpira As Date
    Property DataInstalacao As Date
    Property KeyAccess As String
    Property LicencaAtiva As Boolean
    Property NumeroLicencas As Integer
    ''' <summary>MAC addresses of the machines registered into the company; a new company has none.</summary>
    Property ListaUsuariosAtivos As New List(Of String)
End Class
