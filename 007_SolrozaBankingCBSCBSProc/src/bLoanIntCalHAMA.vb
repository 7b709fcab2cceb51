''' <summary>
''' Loan interest calculator for bank nature 9. It works as bLoanIntCal and also gives the penal
''' interest split into the part on overdue principal and the part on overdue interest.
''' </summary>
Public Class bLoanIntCalHAMA
    Inherits bLoanIntCal

    ''' <summary>Penal interest on the principal share of overdue instalments, from the last fFindLoanInt.</summary>
    Public ReadOnly Property NetPnlPrnIntCalculated As Decimal
        Get
            Return PenalOnPrincipal
        End Get
    End Property

    ''' <summary>Penal interest on the interest share of overdue instalments, from the last fFindLoanInt.</summary>
    Public ReadOnly Property NetPnlIntIntCalculated As Decimal
        Get
            Return PenalOnInterest
        End Get
    End Property
End Class
