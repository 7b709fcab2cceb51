' Declares a delegate type for handlers that take an event message by reference.
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bStandingInstruction
    Inherits BusinessCommon

    Public Delegate Sub StandingInstructionsEventEventHandler(ByRef strEventMsg As String)

End Class
