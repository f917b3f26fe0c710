Imports System.Diagnostics
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Namespace RawMatix
Class PainelRegistro
    Dim usuarioAtivo As RawMatix_Server.Class_LicencaSP
    Dim win As Window
    ''' <summary>
    ''' Makes this panel the content of the given window and puts the app version in its title.
    ''' </summary>
    Public Sub New(SourceWindow As Window, usuarioAtivo As RawMatix_Server.Class_LicencaSP)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        win = SourceWindow
        win.Content = Me
        win.Title = $"Register App - Version: {VersaoApp()}"
        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Me.usuarioAtivo = usuarioAtivo
    End Sub

    ''' <summary>
    ''' Runs on every edit, so OK is enabled only while the current text passes ValidarEmail.
    ''' </summary>
    Private Sub txtEmail_TextChanged(sender As Object, e As TextChangedEventArgs)
        If (ValidarEmail(txtEmail.Text)) Then
            btnOk.IsEnabled = True
        Else
            btnOk.IsEnabled = False
        End If
    End Sub

    Public Function ValidarEmail(Email As String) As Boolean
        Dim Email_OK As Boolean
        Dim I As Byte
        Dim A As Byte
        Email_OK = True
        If Len(Email) < 5 Then
            Email_OK = False
        ElseIf InStr(Email, "@") = 1 Or InStr(Email, ".") = 1 Then
            Email_OK = False
        ElseIf InStr(Email, "@") = Len(Email) Or InStr(Email, ".") = Len(Email) Then
            Email_OK = False
        ElseIf InStr(Email, ".") = 0 Then
            Email_OK = False
        ElseIf InStr(Email, "..") > 0 Then
            Email_OK = False
        Else
            ' Counts every @ in the text; exactly one must be present.
            A = 0
            For I = 1 To Len(Email)
                If Mid(Email, I, 1) = "@" Then
                    A = A + 1
                End If
            Next I
            If A <> 1 Then Email_OK = False
        End If

        If Email_OK Then
            A = 0
            For I = InStr(Email, "@") To Len(Email)
                If Mid(Email, I, 1) = "." Then
                    A = A + 1
                End If
            Next I
            If A > 2 Then Email_OK = False
        End If
        If Email_OK Then
            Dim Car As String
            ' Every character must be a letter after lowercasing, a digit, or one of @ . - _; the
            ' first other character ends the scan with a rejection.
            For I = 1 To Len(Email)
                Car = Mid(Email, I, 1)
                If Not ((LCase(Car) Like "[a-z]") Or (Car = "@") Or (Car = ".") Or (Car = "-") Or (Car = "_") Or IsNumeric(Car)) Then
                    Email_OK = False
                    Exit For
                End If
            Next I
        End If
        Return Email_OK
    End Function

    ''' <summary>
    ''' Checks the fields and the e-mail, then looks up the local user and the company by name,
    ''' checks the access key and free seats, registers the user, saves the company with the user's
    ''' MAC added, rebuilds the licence server and closes the window.
    ''' </summary>
    Private Sub btnOk_Click(sender As Object, e As RoutedEventArgs)
        Dim Titulo As String = "RawMatix - Register App"
        ' All three boxes must be non-empty before any server call is made.
        If txtNomeEmpresa.Text <> "" And txtIDEmpresa.Text <> "" And txtEmail.Text <> "" Then
            If Not ValidarEmail(txtEmail.Text) Then
                MsgBox("Invalid e-mail!", vbCritical, Titulo)
                Exit Sub
            End If
            ' Disabled while the server work runs; each failure path below turns it back on so the
            ' user can retry.
            btnOk.IsEnabled = False
            Dim Server As New RawMatix_Server.Servicos
            Dim UsuarioLocal As RawMatix_Server.Class_LicencaSP = Server.ColetaUsuarioAsync()
            ' A result of Nothing means no company matched the entered name.
            Dim Company As RawMatix_Server.Class_LicencaMP = Server.ColetarEmpresaAsync(txtNomeEmpresa.Text)
            If Not Company Is Nothing Then
                ' The entered ID must equal the company's stored access key.
                If Company.KeyAccess <> txtIDEmpresa.Text Then
                    MsgBox("Access key not supported", vbCritical, Titulo)
                    btnOk.IsEnabled = True
                    Exit Sub
                End If
                ' A seat is free only while active users number fewer than licences: with 5
                ' licences and 5 active entries registration is refused.
                If Company.ListaUsuariosAtivos.Count < Company.NumeroLicencas Then
                    Dim Adicionar As Boolean = Server.AdicionarEmpresaUsuario(UsuarioLocal, Company, txtEmail.Text)
                    If Adicionar Then
                        ' Adds the local MAC only when it is not already listed, so repeating a
                        ' registration does not duplicate it.
                        Dim ListaMacsUsers As New List(Of String)
                        If Company.ListaUsuariosAtivos Is Nothing Then
                            ListaMacsUsers.Add(UsuarioLocal.NumeroMAC)
                        Else
                            If Not Company.ListaUsuariosAtivos.Contains(UsuarioLocal.NumeroMAC) Then
                                Company.ListaUsuariosAtivos.Add(UsuarioLocal.NumeroMAC)
                            End If
                            ListaMacsUsers = Company.ListaUsuariosAtivos
                        End If
                        'atualiza informações
                        Dim NovaConfig As New RawMatix_Server.Class_LicencaMP
                        ' Copies every company field unchanged except the active user list, which
                        ' becomes the updated MAC list, and saves it through EditarEmpresa.
                        With NovaConfig
                            .DataExpira = Company.DataExpira
                            .DataInstalacao = Company.DataInstalacao
                            .KeyAccess = Company.KeyAccess
                            .LicencaAtiva = Company.LicencaAtiva
                            .ListaUsuariosAtivos = ListaMacsUsers
                            .NomeEmpresa = Company.NomeEmpresa
                            .NumeroLicencas = Company.NumeroLicencas
                        End With
                        Server.EditarEmpresa(NovaConfig)
                        ' Replaces the shared licence server object so that the rest of the app
                        ' works with the new registration.
                        ServerLicencas = New RawMatix_Server.Class_Server(VersaoApp(), InfoInvApp)
                        MsgBox("User registered successfully!", vbInformation, Titulo)
                        win.Close()
                    Else
                        MsgBox("Error registering user!", vbCritical, Titulo)
                        btnOk.IsEnabled = True
                    End If
                Else
                    MsgBox("Insufficient number of licenses, contact your administrator", vbCritical, Titulo)
                    btnOk.IsEnabled = True
                End If
            Else
                MsgBox("Company not found!", vbCritical, Titulo)
                btnOk.IsEnabled = True
            End If
        Else
            MsgBox("Fill in all the fields!", vbExclamation, Titulo)
            btnOk.IsEnabled = True
        End If
    End Sub

    Private Sub ImgGALRIVO_MouseDown(sender As Object, e As MouseButtonEventArgs)
        Process.Start("http://www.vendor-site.example/home")
    End Sub
End Class
End Namespace
