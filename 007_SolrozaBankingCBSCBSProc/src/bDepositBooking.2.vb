' Holds deposit booking details as plain read-write properties on top of BusinessCommon; each
' getter returns its stored field and each setter overwrites it with no validation, conversion or
' side effect.
Partial Public Class bDepositBooking
    Inherits BusinessCommon
    Public Property NomRelCd5() As Integer
        Get
            Return mvarNomRelCd5
        End Get
        Set(ByVal Value As Integer)
            mvarNomRelCd5 = Value
        End Set
    End Property

    Public Property NomRelNm5() As String
        Get
            Return mvarNomRelNm5
        End Get
        Set(ByVal Value As String)
            mvarNomRelNm5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Date is a value type, so assigning Nothing here stores the default Date rather than marking
    ''' the birth date as absent.
    ''' </summary>
    Public Property NomBirthDate5() As Date
        Get
            Return mvarNomBirthDate5
        End Get
        Set(ByVal Value As Date)
            mvarNomBirthDate5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored exactly as given: this property enforces no 0 to 100 range and no total across
    ''' nominees.
    ''' </summary>
    Public Property NomPerc5() As Decimal
        Get
            Return mvarNomPerc5
        End Get
        Set(ByVal Value As Decimal)
            mvarNomPerc5 = Value
        End Set
    End Property

    Public Property NomCustNo5() As Integer
        Get
            Return mvarNomCustNo5
        End Get
        Set(ByVal Value As Integer)
            mvarNomCustNo5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Remarks1 and RemarksType1 are set independently, so changing one leaves the other as it was.
    ''' </summary>
    Public Property Remarks1() As String
        Get
            Return mvarRemarks1
        End Get
        Set(ByVal Value As String)
            mvarRemarks1 = Value
        End Set
    End Property

    Public Property RemarksType1() As Integer
        Get
            Return mvarRemarksType1
        End Get
        Set(ByVal Value As Integer)
            mvarRemarksType1 = Value
        End Set
    End Property

    Public Property Remarks2() As String
        Get
            Return mvarRemarks2
        End Get
        Set(ByVal Value As String)
            mvarRemarks2 = Value
        End Set
    End Property

    Public Property RemarksType2() As Integer
        Get
            Return mvarRemarksType2
        End Get
        Set(ByVal Value As Integer)
            mvarRemarksType2 = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing, empty or untrimmed text is kept unchanged, with no length limit applied here.
    ''' </summary>
    Public Property TenderDepositName() As String
        Get
            Return mvarTenderDepositName
        End Get
        Set(ByVal Value As String)
            mvarTenderDepositName = Value
        End Set
    End Property

End Class
