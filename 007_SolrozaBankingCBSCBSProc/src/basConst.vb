''' <summary>
''' Bank-wide settings that the business classes read by name (basConst.GetBankNature).
''' </summary>
Module basConst
    ''' <summary>
    ''' The bank nature stored in BANKPARAMETERS, read through the data layer on each call.
    ''' </summary>
    Public Function GetBankNature() As Short
        Return New Solroza.Banking.CBS.CBSData.dBankParameters().GetBankNature()
    End Function
End Module
