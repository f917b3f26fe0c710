Public Enum TipoLicencaEnum As Integer
    Trial = 0
    Full = 1
End Enum
