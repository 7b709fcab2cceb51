' Declares an empty class that has no members, fields or behaviour of its own.
Imports System.Transactions
Imports Solroza.Banking.CBS.CBSData

Public Class bFIUserTransaction

End Class
