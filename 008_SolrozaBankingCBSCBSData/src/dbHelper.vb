' Declares part of a sealed partial class that code outside the class cannot create.
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports SpellNumberToWord

Partial Public NotInheritable Class dbHelper

    ''' <summary>
    ''' Private, so outside code can use the class only through its Shared members.
    ''' </summary>
    Private Sub New()

    End Sub

End Class
