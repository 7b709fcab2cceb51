''' <summary>
''' Codes of the cheque-book and PIN-mailer print history.
''' </summary>
Public Class ChequeBook

    ''' <summary>Pin type written to the internet-banking PIN history when a PIN mailer is printed.</summary>
    Public Enum IBPINPrinted
        PIN_PRINTED
    End Enum

End Class
