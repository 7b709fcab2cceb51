Public Class iEnumClass
    ''' <summary>
    ''' Every member carries an explicit value, so reordering or inserting lines changes no code,
    ''' but editing a value does.
    ''' </summary>
    Public Enum spStatictics
        AccountStatus = 1
        Occupation = 2
        Classification = 3
        Category = 4
        Country = 5
        Constitution = 6
        Segment = 7
        IncomeTax = 8
        PassingIndicator = 9
        AgentCode = 10
        Location = 11
        Authority = 12
        MRTP = 13
        SSI = 14
        Industry = 15
        Refinance = 16
        Health = 17
        Purpose = 18
        TwentyPoint = 19
        SCC = 20
        SccClassification = 21
        PrioritySector = 22
        GovernmentGuarantee = 23
        FreezingIndicator = 24
        DisHonour = 25
        RatePattern = 26
        DepositSource = 27
        NPACode = 28
        OperationMode = 29
        AccountType = 30
        Branch = 31
        RemarkTypes = 32
        ''' <summary>
        ''' 33 has no member; converting 33 to this enum gives an undefined value, and
        ''' Enum.IsDefined returns False for it.
        ''' </summary>
        CrIntIndicator = 34
        DrIntIndicator = 35
        PenalIntIndicator = 36
        NRICode = 37
        SecurityNature = 38
        LimitNature = 39
        Relation = 40
        InsuranceCompanyMst = 41
        DocumentTypeMst = 42
        RiskFactor = 43
        ActivityCode = 44
        GradeMst = 45
        AdequacyCapitalMst = 46
        InspectionStatus = 47
        UtilityServiceTypes = 48
        CounterGuarantee = 49
        RejectCode = 50
        Area = 51
        Scheme = 52
        FDRatePattern = 53
        CardTypeMaster = 54
        StockExchange = 55
        Religion = 56
        Caste = 57

    End Enum

End Class
