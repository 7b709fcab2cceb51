''' <summary>
''' Business object for the day book contra entry of a miscellaneous payment. Its only caller,
''' bTrnOthPayment.InsertUpdateRecord, creates it when a day book account is set and calls no
''' member of it, so the class holds none.
''' </summary>
Public Class bTrnDCContra
    Inherits BusinessCommon
End Class
