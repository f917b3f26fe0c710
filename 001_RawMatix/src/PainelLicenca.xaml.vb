Namespace RawMatix
Class PainelLicenca
    Private _Mensagem As String
    Public Sub New()

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().

    End Sub

    Public Property mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            _Mensagem = value
            txtAvisoLicenca.Text = _Mensagem
        End Set
    End Property
End Class
End Namespace
