' Shares add-in-wide values; first use builds InfoInvApp from g_inventorApplication, so that must
' already be set.
Imports RawMatix_Server

Namespace RawMatix
Module VariaveisGeral
    Public Property InfoInvApp As InventorApp = New InventorApp With {.Versao = g_inventorApplication.SoftwareVersion.DisplayName}
    Public Property DiretorioAddin As String = IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location())
    Public Property ServerLicencas As Class_Server
End Module
End Namespace
