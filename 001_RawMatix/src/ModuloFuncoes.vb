' Provides the add-in's shared helpers: sheet records and property templates stored as JSON in
' user settings, flat-pattern measurement and iProperty filling for Inventor parts, licence and
' version checks, and small network and date utilities. ReadJSON and WriteJSON pass the sheet list
' to and from the DatabaseChapas setting. EditandoValoresPeca reads that list back, measures the
' part through MedidaChapa and fills properties from the templates LoadModelConfigProps returns.
' VersaoApp feeds both the licence object in AnaliseLicenca and the number HasUpdate compares.
' Several helpers need g_inventorApplication to be set before they are called.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Net
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports Inventor
Imports Newtonsoft.Json
Imports RawMatix_Server

Namespace RawMatix
Module ModuloFuncoes

    Function VersaoApp() As String

        '###############PEGAR AS VERSÕES DO SOFTWARE ##################
        '													############
        Dim thisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly
        Dim AssemblyVersion As FileVersionInfo = FileVersionInfo.GetVersionInfo(thisAssembly.Location)
        Dim AssemblySplit As String() = AssemblyVersion.FileVersion.Split(".")
        Dim VersionAssembly As String = $"{AssemblySplit(0)}.{AssemblySplit(1)}.{AssemblySplit(2)}"
        '######################################################################
        '######################################################################

        Return VersionAssembly
    End Function

    ''' <summary>
    ''' Rebuilds the sheet list from the DatabaseChapas setting. If deserialization yields Nothing,
    ''' an empty collection is returned, so callers can enumerate the result without a null check.
    ''' Malformed JSON raises, because nothing here catches it.
    ''' </summary>
    Function ReadJSON() As ObservableCollection(Of ModelMP)
        'Lê o banco de dados e converte para ObservableCollection de ModelMP

        Dim L_ListaChapas As New ObservableCollection(Of ModelMP)
        Dim DataBase_MP As String = My.Settings.DatabaseChapas
        Dim L_Chapas As ObservableCollection(Of ModelMP) = JsonConvert.DeserializeObject(Of ObservableCollection(Of ModelMP))(DataBase_MP)

        If Not L_Chapas Is Nothing Then
            For Each itm As ModelMP In L_Chapas
                L_ListaChapas.Add(itm)
            Next
        End If

        Return L_ListaChapas

    End Function

    ''' <summary>
    ''' Saves the list as indented JSON in DatabaseChapas and persists user settings so ReadJSON
    ''' sees it later. A Nothing list, or any failure while serializing or saving, is shown in a
    ''' critical message box and nothing is stored.
    ''' </summary>
    Sub WriteJSON(ListaChapas As ObservableCollection(Of ModelMP))
        'Escreve o arquivo JSON com as configurações de atualização

        Try

            If ListaChapas Is Nothing Then
                Throw New Exception("List with zero components!")
            End If

            Dim ObsListMP As New ObservableCollection(Of ModelMP)

            For Each itm As ModelMP In ListaChapas
                ObsListMP.Add(itm)
            Next

            Dim JSonString As String = JsonConvert.SerializeObject(ObsListMP, Formatting.Indented)
            My.Settings.DatabaseChapas = JSonString
            My.Settings.Save()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Fabrikam Sheet Metal Defauts")
        End Try

    End Sub

    ''' <summary>
    ''' Returns the flat pattern extents as unit-formatted strings with the larger one first, each
    ''' rounded to one digit past the document's display precision. For a 30 by 50 pattern, w is 30
    ''' and l is 50, so the Else branch puts the 50 text at index 0 and the 30 text at index 1.
    ''' Without a flat pattern both strings are empty. The part must be sheet metal, because its
    ''' ComponentDefinition is cast to SheetMetalComponentDefinition.
    ''' </summary>
    Function MedidaChapa(PecaAtiva As PartDocument) As String()
        'Retorna as dimensões da peça organizando comprimento x largura

        Dim Width As String = ""
        Dim Length As String = ""

        Dim oCompDef As SheetMetalComponentDefinition = PecaAtiva.ComponentDefinition

        If oCompDef.HasFlatPattern = False Then
            Width = ""
            Length = ""
        Else
            Dim w = Math.Round(oCompDef.FlatPattern.Width, PecaAtiva.InventorDocument.UnitsOfMeasure.LengthDisplayPrecision + 1)
            Dim l = Math.Round(oCompDef.FlatPattern.Length, PecaAtiva.InventorDocument.UnitsOfMeasure.LengthDisplayPrecision + 1)

            If w > l Then
                Width = PecaAtiva.InventorDocument.UnitsOfMeasure.GetStringFromValue(w,
                                                                           PecaAtiva.InventorDocument.UnitsOfMeasure.LengthUnits)
                Length = PecaAtiva.InventorDocument.UnitsOfMeasure.GetStringFromValue(l,
                                                                           PecaAtiva.InventorDocument.UnitsOfMeasure.LengthUnits)
            Else
                Width = PecaAtiva.InventorDocument.UnitsOfMeasure.GetStringFromValue(l,
                                                                           PecaAtiva.InventorDocument.UnitsOfMeasure.LengthUnits)
                Length = PecaAtiva.InventorDocument.UnitsOfMeasure.GetStringFromValue(w,
                                                                           PecaAtiva.InventorDocument.UnitsOfMeasure.LengthUnits)
            End If
        End If

        Return {Width, Length}

    End Function

    ''' <summary>
    ''' Reads an iProperty of the active document by set name and property name. Any failure, such
    ''' as no open document or an unknown name, returns Nothing instead of raising.
    ''' </summary>
    Function ReadIproperties(PropertySet As String, ReadProperty As String) As String
        Dim PropValue As String

        Try
            PropValue = g_inventorApplication.ActiveDocument.PropertySets(PropertySet)(ReadProperty).Value
        Catch ex As Exception
            PropValue = Nothing
        End Try

        Return PropValue
    End Function

    ''' <summary>
    ''' Fills the fourth property set of a sheet metal part from the saved templates. It uses the
    ''' sheet record whose Codigo matches the part's RawMatix ID attribute, and leaves other
    ''' documents unchanged.
    ''' </summary>
    Sub EditandoValoresPeca(DocumentObject As _Document)
        'Editando valores no documento selecionado

        If DocumentObject.DocumentType = DocumentTypeEnum.kPartDocumentObject Then

            ' Only this subtype ID is handled, and the cast to SheetMetalComponentDefinition below
            ' relies on that.
            Select Case DocumentObject.DocumentSubType.DocumentSubTypeID

                Case "{9C464203-9BAE-11D3-8BAD-0060B0CE6BB4}"

                    Dim PecaAtiva As PartDocument = DocumentObject

                    Dim ListaChapas As ObservableCollection(Of ModelMP) = ReadJSON()

                    ' A part never given a sheet, such as a new one, has no attribute set and is
                    ' left untouched.
                    If Not PecaAtiva.AttributeSets.NameIsUsed("RawMatix") Then Exit Sub

                    Dim IDattSet As Object = PecaAtiva.AttributeSets.Item("RawMatix").Item("ID").Value

                    ' When no record matches the stored ID, Chapa is Nothing and the part is left
                    ' as it is.
                    Dim Chapa As ModelMP = ListaChapas.FirstOrDefault(Function(x) x.Codigo.Equals(IDattSet))

                    If Not Chapa Is Nothing Then

                        If PecaAtiva.SketchActive = True Then
                            Exit Sub
                        End If

                        Dim oSheetMetalComponentDef As SheetMetalComponentDefinition = PecaAtiva.ComponentDefinition

                        ' Keeping only the text before the first space drops the unit, e.g.
                        ' "50.000 mm" becomes "50.000". Without a flat pattern both values are
                        ' empty, so <Width> and <Height> are replaced by nothing.
                        Dim width As String = MedidaChapa(PecaAtiva)(0).Split(" ").First
                        Dim length As String = MedidaChapa(PecaAtiva)(1).Split(" ").First

                        Dim ModelConfig_Props As ModelConfigProps = LoadModelConfigProps()

                        If Not ModelConfig_Props Is Nothing Then

                            ' Set 4 is taken by position, and its properties are indexed from 1.
                            For i As Integer = 1 To PecaAtiva.PropertySets.Item(4).Count

                                Dim iPropName As String = PecaAtiva.PropertySets.Item(4).Item(i).Name

                                Dim PropConfig As ModelConfigProps.Prop = ModelConfig_Props.ListProp.Find(Function(x) x.PropSet.Equals(iPropName))

                                If Not PropConfig Is Nothing Then
                                    ' <Width> receives the larger extent and <Height> the smaller,
                                    ' following MedidaChapa's order. Properties with no template
                                    ' of the same name keep their current value.
                                    PecaAtiva.PropertySets.Item(4).Item(i).Value = PropConfig.StringValue.Replace("<ID>", Chapa.Codigo).
                                                                                                          Replace("<Width>", width).
                                                                                                          Replace("<Height>", length).
                                                                                                          Replace("<Material>", Chapa.Material).
                                                                                                          Replace("<Description>", Chapa.Descricao).
                                                                                                          Replace("<Sheet Rule>", Chapa.Espessura).
                                                                                                          Replace("<Units>", Chapa.Unidade)
                                End If

                            Next

                        End If

                    End If

            End Select

        End If

    End Sub

    ''' <summary>
    ''' The result can be Nothing, which EditandoValoresPeca checks before use.
    ''' </summary>
    Function LoadModelConfigProps() As ModelConfigProps
        'Carrega as configurações salvas nas configurações gerais do usuário


        Dim JsonString As String = My.Settings.ModelConfigProps

        Return JsonConvert.DeserializeObject(Of ModelConfigProps)(JsonString)

    End Function

    ''' <summary>
    ''' Returns True only for a Trial or Full licence that is both unexpired and active. An expired
    ''' licence shows a prompt that can open the request page in the browser, and an inactive
    ''' licence shows a warning. Those cases, and any other licence type, return False.
    ''' </summary>
    Function AnaliseLicenca() As Boolean

        Dim InfoInvApp As InventorApp = New InventorApp With {
            .Versao = g_inventorApplication.SoftwareVersion.DisplayName
        }

        Dim ServerLicencas As Class_Server = New Class_Server(VersaoApp, InfoInvApp)

        Select Case ServerLicencas.UsuarioAtivo.TipoLicenca

            Case TipoLicencaEnum.Trial

                If Now > ServerLicencas.UsuarioAtivo.DataExpira Then

                    Dim Retorno As MsgBoxResult =
                        MsgBox(String.Format("Dear user: {0}{1}{2}Your experience with the tool has come to an end! I would like to purchase the full version?",
                                             g_inventorApplication.UserName,
                                             vbNewLine, vbNewLine), vbYesNo + vbCritical, "Export IFC")

                    If Retorno = MsgBoxResult.Yes Then
                        Process.Start("http://www.fabrikam.example/solicitaraplicacao")
                    End If

                Else

                    If ServerLicencas.UsuarioAtivo.LicencaAtiva = True Then
                        Return True
                    Else
                        MsgBox("Your license is deactivated, contact Fabrikam Software", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Export IFC")
                    End If

                End If

            Case TipoLicencaEnum.Full

                If Now > ServerLicencas.UsuarioAtivo.DataExpira Then

                    Dim Retorno As MsgBoxResult =
                        MsgBox(String.Format("Dear user: {0}{1}{2}Your experience with the tool has come to an end! Would you like to renew your license??",
                                             System.Environment.UserName,
                                             vbNewLine, vbNewLine), vbYesNo + vbCritical, "Export IFC")

                    If Retorno = MsgBoxResult.Yes Then
                        Process.Start("http://www.fabrikam.example/solicitaraplicacao")
                    End If

                Else

                    If ServerLicencas.UsuarioAtivo.LicencaAtiva = True Then
                        Return True
                    Else
                        MsgBox("Your license is deactivated, contact Fabrikam Software", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Export IFC")
                    End If

                End If

        End Select

        Return False
    End Function

    ''' <summary>
    ''' Returns True when the given version is greater than one built from VersaoApp. For 2.1.5,
    ''' DecimalBuild gives 0.5, so VersionReg is "21" followed by 0.5 in the culture's format, which
    ''' parses to 210.5. A Version of 211 then returns True, and 210.5 or less returns False.
    ''' </summary>
    Function HasUpdate(Version As Double) As Boolean
        'Verifica se está com o update mais recente instalado, retorn True caso o Update esteja disponível

        'Ré gistro mais recente da versão
        Dim VersionReg As String = $"{VersaoApp.Split(".").First}{VersaoApp.Split(".")(1)}{DecimalBuild(VersaoApp.Split(".")(2))}"

        Dim Current As CultureInfo = CultureInfo.CurrentCulture

        Dim RegVersion As Double = Double.Parse(Version.ToString, Current)
        Dim ReadVersion As Double = Double.Parse(VersionReg, Current)

        If RegVersion > ReadVersion Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Divides the build by ten, e.g. "12" becomes 1.2. Assigning the quotient to the String
    ''' parameter formats it in the current culture. Commas are then swapped for the culture's
    ''' currency decimal separator before CDbl reads the value back.
    ''' </summary>
    Function DecimalBuild(Build As String) As Double
        'Retorna o valor para formar uma versão

        Dim Current As CultureInfo = CultureInfo.CurrentCulture

        Build = CDbl(Build) / 10

        Return CDbl(Build.Replace(",", Current.NumberFormat.CurrencyDecimalSeparator))
    End Function

    ''' <summary>
    ''' Any failure to get a response within 5000 milliseconds, including a timeout or an error
    ''' status, returns False.
    ''' </summary>
    Function VerificarConexaoInternet() As Boolean
        Try

            Dim request As WebRequest = WebRequest.Create("http://www.google.com")
            request.Timeout = 5000
            Dim response As WebResponse = request.GetResponse()
            response.Close()
            Return True

        Catch ex As Exception
            ' Se ocorrer uma exceção, significa que o link não está disponível
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the absolute count of calendar days between two date strings parsed in the current
    ''' culture. Time of day is ignored, so a late evening and the next morning give 1. A parse
    ''' failure on either string returns -1.
    ''' </summary>
    Function CalcularDiferencaDias(data1 As String, data2 As String) As Integer

        ' Converter a string para um objeto DateTime
        Try
            Dim Current As CultureInfo = CultureInfo.CurrentCulture
            Dim dt1 As DateTime = DateTime.Parse(data1, Current)
            Dim dt2o As DateTime = DateTime.Parse(data2, Current)

            ' Calcular a diferença entre as datas
            Dim diferenca As TimeSpan = dt2o.Date - dt1.Date
            Return Math.Abs(diferenca.Days)
        Catch ex As Exception
            Return -1
        End Try


    End Function

End Module
End Namespace
