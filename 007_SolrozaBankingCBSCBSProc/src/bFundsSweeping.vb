' Manages one sweep instruction between a source account and a destination account: it loads the
' instruction, checks it, saves it, and records an approver's pass or reject decision. Every
' record moves through row 0 of rsMain. FillProperties copies that row into the private fields and
' FillRs copies the fields back before the row goes to CBSData.dFundsSweeping. GetRecord must load
' rsMain before an update or PassReject can save it. IsValid and the account checks collect
' messages in ErrorStr, each followed by "|", and bAccounts supplies the account names, alpha
' codes and currencies.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient

Public Class bFundsSweeping
    Inherits Global.Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, so a rethrown error carries both this class
    ''' and the method that failed.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bFundsSweeping"

    ''' <summary>
    ''' Backing fields for the public properties below. FillProperties fills them from row 0 of
    ''' rsMain and FillRs writes them back to it.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' Account numbers are held as Double, and GetValidListForTrf converts them with CLng before
    ''' calling the data layer.
    ''' </summary>
    Private mvarSourceAcno As Double
    Private mvarDestinationAcno As Double
    Private mvarDestMinBal As Decimal
    Private mvarMaxAmtForTrf As Decimal
    Private mvarInMultipleOf As Decimal
    ''' <summary>
    ''' Typed Object rather than Date so they can hold DBNull straight from the row. FillRs and
    ''' IsValid test them with IsDateNull.
    ''' </summary>
    Private mvarEffectiveFrom As Object 'Date
    Private mvarValidUpTo As Object 'Date
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Set by GetRecord through GetAcAlpha_Name_Currency, and also as a side effect of IsValidSAcno
    ''' and IsValidDAcno.
    ''' </summary>
    Public SourceAcnoName As String
    Public DestinationAcnoName As String
    ''' <summary>
    ''' Holds validation messages, each ending in "|". IsValid clears it at the start, and
    ''' PassReject overwrites it when the record is not found.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Set by PassReject when a record is passed or rejected.
    ''' </summary>
    Private blnPass As Boolean
    Private blnReject As Boolean
    Public SourceAcAlpha As String
    Public SourceAcCurrency As String
    Public DestAcAlpha As String
    Public DestAcCurrency As String

    ''' <summary>
    ''' Holds one instruction row. Every read and write in this class uses Rows(0) only.
    ''' </summary>
    Private rsMain As New DataTable

    Public Property SourceAcno() As Double
        Get
            SourceAcno = mvarSourceAcno
        End Get
        Set(ByVal Value As Double)
            mvarSourceAcno = Value
        End Set
    End Property

    Public Property DestinationAcno() As Double
        Get
            DestinationAcno = mvarDestinationAcno
        End Get
        Set(ByVal Value As Double)
            mvarDestinationAcno = Value
        End Set
    End Property

    Public Property DestMinBal() As Decimal
        Get
            DestMinBal = mvarDestMinBal
        End Get
        Set(ByVal Value As Decimal)
            mvarDestMinBal = Value
        End Set
    End Property

    Public Property MaxAmtForTrf() As Decimal
        Get
            MaxAmtForTrf = mvarMaxAmtForTrf
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxAmtForTrf = Value
        End Set
    End Property

    Public Property InMultipleOf() As Decimal
        Get
            InMultipleOf = mvarInMultipleOf
        End Get
        Set(ByVal Value As Decimal)
            mvarInMultipleOf = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Auto" column. FillProperties reads it, but FillRs never writes it back.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property EffectiveFrom() As Object 'Date
        Get
            EffectiveFrom = mvarEffectiveFrom
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveFrom = Value
        End Set
    End Property

    Public Property ValidUpto() As Object 'Date
        Get
            ValidUpto = mvarValidUpTo
        End Get
        Set(ByVal Value As Object)
            mvarValidUpTo = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the "Operator" column. PassReject compares it with the approver's code.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs at least one row in rsMain, which GetRecord checks before calling this. A DBNull
    ''' numeric column becomes 0. The two date columns are copied as they stand, so DBNull stays
    ''' DBNull in EffectiveFrom and ValidUpto.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto_Renamed = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto")))
                BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
                SourceAcno = CDbl(IIf(IsDBNull(.Rows(0).Item("SourceAcno")), 0, .Rows(0).Item("SourceAcno")))
                DestinationAcno = CDbl(IIf(IsDBNull(.Rows(0).Item("DestinationAcno")), 0, .Rows(0).Item("DestinationAcno")))
                DestMinBal = CDec(IIf(IsDBNull(.Rows(0).Item("DestMinBal")), 0, .Rows(0).Item("DestMinBal")))
                MaxAmtForTrf = CDec(IIf(IsDBNull(.Rows(0).Item("MaxAmtForTrf")), 0, .Rows(0).Item("MaxAmtForTrf")))
                InMultipleOf = CDec(IIf(IsDBNull(.Rows(0).Item("InMultipleOf")), 0, .Rows(0).Item("InMultipleOf")))
                EffectiveFrom = .Rows(0).Item("EffectiveFrom")
                ValidUpto = .Rows(0).Item("ValidUpto")
                Operator_Renamed = CInt(IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator")))
                Supervisor = CInt(IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor")))
                Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))
                Authorised = CShort(IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised")))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties. Zero amounts, operator and supervisor are stored as
    ''' DBNull, so the round trip DBNull to 0 to DBNull is stable; for example, MaxAmtForTrf of 0 is
    ''' saved as DBNull and reloads as 0. Status and Authorised are always written, even when they
    ''' are 0, and Auto is never written.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("SourceAcno") = SourceAcno
                .Rows(0).Item("DestinationAcno") = DestinationAcno
                .Rows(0).Item("DestMinBal") = IIf(DestMinBal = 0, System.DBNull.Value, DestMinBal)
                .Rows(0).Item("MaxAmtForTrf") = IIf(MaxAmtForTrf = 0, System.DBNull.Value, MaxAmtForTrf)
                .Rows(0).Item("InMultipleOf") = IIf(InMultipleOf = 0, System.DBNull.Value, InMultipleOf)
                .Rows(0).Item("EffectiveFrom") = IIf(IsDateNull(EffectiveFrom), System.DBNull.Value, EffectiveFrom)
                .Rows(0).Item("ValidUpto") = IIf(IsDateNull(ValidUpto), System.DBNull.Value, ValidUpto)
                .Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, System.DBNull.Value, Operator_Renamed)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Authorised") = Authorised
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row. If no row comes back, the
    ''' result stays False and the properties keep their earlier values. Account names and
    ''' currencies are looked up only after a successful load.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objFundsSwp As New CBSData.dFundsSweeping
        Dim objAccount As New bAccounts
        Try
            objFundsSwp = New CBSData.dFundsSweeping
            ' Replaces rsMain with whatever the data layer returns for this key, so any row loaded
            ' before is dropped.
            rsMain = objFundsSwp.GetRecord(lgAuto, "", Nothing)
            If Not (rsMain Is Nothing) AndAlso Not (rsMain.Rows.Count = 0) Then
                FillProperties()
                GetRecord = True
                'must fetch the names of accounts here
                objAccount = New bAccounts
                objAccount.GetAcAlpha_Name_Currency(SourceAcno, SourceAcAlpha, SourceAcnoName, SourceAcCurrency)
                objAccount.GetAcAlpha_Name_Currency(DestinationAcno, DestAcAlpha, DestinationAcnoName, DestAcCurrency)
            End If
            objFundsSwp = Nothing
            objAccount = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' On Insert, or when no table is loaded, rsMain is rebuilt from the data layer's result for
    ''' key 0 and a new row is added to it. In any other mode the row already loaded by GetRecord is
    ''' reused, so GetRecord must run first. The result is whatever the data layer's
    ''' InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objDeno As New CBSData.dFundsSweeping
        Try
            objDeno = New CBSData.dFundsSweeping
            ' VB "Or" evaluates both sides, which is harmless here because neither side has a side
            ' effect.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            InsertUpdateRecord = objDeno.InsertUpdateRecord(rsMain)
            objDeno = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Hands the source account number straight to the data layer and returns its table unchanged.
    ''' </summary>
    Public Function GetList(ByVal vSourceAcno As Double) As DataTable
        Dim dt As New DataTable
        Dim mFundsSweeping As New CBSData.dFundsSweeping
        Try
            mFundsSweeping = New CBSData.dFundsSweeping
            dt = mFundsSweeping.GetList(vSourceAcno)
            mFundsSweeping = Nothing
            Return dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' CLng rounds the Double account number to a whole number. CDate throws when vWorkingDate
    ''' cannot be read as a date, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Public Function GetValidListForTrf(ByVal dblDestAcno As Double, ByVal vWorkingDate As Object) As DataTable
        Dim objFundSwp As New CBSData.dFundsSweeping
        Dim DtResults As New DataTable
        Try
            objFundSwp = New CBSData.dFundsSweeping
            DtResults = objFundSwp.GetValidListForTrf(CLng(dblDestAcno), CDate(vWorkingDate))
            objFundSwp = Nothing
            Return DtResults
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidListForTrf", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Runs in a fixed order: source, destination, same-account test, existing pair, then maximum
    ''' amount. Each of these returns False at the first failure. The date checks after them do not
    ''' return early, so their messages accumulate. For example, with EffectiveFrom on the 10th,
    ''' ValidUpto on the 5th and a working date of the 8th, the call appends Msg0698 and Msg0699 and
    ''' returns False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            IsValid = True
            ErrorStr = ""
            Dim vworkingdate
            ' Fetched before any check, so a failure in FetchWorkingDate throws even for a record
            ' that would fail the account checks.
            vworkingdate = FetchWorkingDate(BranchCode)
            'A few compulsory fields ...
            If SourceAcno = 0 Then
                ' Only this message assigns ErrorStr. Every other check appends, and ErrorStr is
                ' cleared at the start of each call.
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0690") & "|"
                Return False
            Else
                ' The account check appends its own message to ErrorStr and fills the source name
                ' fields as a side effect.
                If Not IsValidSAcno(SourceAcno) Then
                    Return False
                End If
            End If

            If DestinationAcno = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0691") & "|"
                Return False
            Else
                If Not IsValidDAcno(DestinationAcno) Then
                    Return False
                End If
            End If

            ' A negative account number passes the zero tests above but skips both this test and
            ' the pair test below.
            If SourceAcno > 0 And DestinationAcno > 0 Then
                If SourceAcno = DestinationAcno Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0692") & "|"
                    Return False
                End If
            End If
            If SourceAcno > 0 And DestinationAcno > 0 Then
                ' Rejects any source and destination pair for which the data layer already reports
                ' an instruction.
                If SweepInstrExists(SourceAcno, DestinationAcno) = True Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0693") & "|"
                    Return False
                End If
            End If

            ' Only the maximum amount is required here; DestMinBal and InMultipleOf may be zero
            ' and are stored as DBNull.
            If MaxAmtForTrf = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0694") & "|"
                Return False
            End If

            ' From this point IsValid is set to False instead of returned, so every missing or
            ' out-of-range date adds its own message.
            If IsDateNull(EffectiveFrom) Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0695") & "|"
            End If
            If IsDateNull(ValidUpto) Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0696") & "|"
            End If

            If Not IsDateNull(EffectiveFrom) Then
                If Not IsDateNull(ValidUpto) Then

                    ' The comparison is strict, so an EffectiveFrom or ValidUpto equal to the
                    ' working date passes.
                    If CDate(EffectiveFrom) < CDate(vworkingdate) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0697") & "|"
                    End If
                    If CDate(ValidUpto) < CDate(vworkingdate) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0698") & "|"
                    End If
                    If CDate(EffectiveFrom) > CDate(ValidUpto) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0699") & "|"
                    End If
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The name, alpha code and currency are copied before the validity checks, so they stay set
    ''' even when the account is rejected. Loan, Passbook and ODSecured base types are refused with
    ''' Msg0700, and an account that is not found gives Msg0701.
    ''' </summary>
    Private Function IsValidSAcno(ByVal dblSAcno As Double) As Boolean
        Dim objAcnt As New bAccounts
        Try
            IsValidSAcno = True
            objAcnt = New bAccounts
            If objAcnt.GetRecord(dblSAcno, Nothing, 0, 0.0F, True, True) Then
                SourceAcnoName = objAcnt.Name
                SourceAcAlpha = objAcnt.AccountType.AlphaCode
                SourceAcCurrency = objAcnt.CurrencyCode
                If Not objAcnt.IsValidAccount() Then
                    ErrorStr = ErrorStr & objAcnt.ErrorStr & "|"
                    Return False
                End If
                If (objAcnt.BaseType = Enums.EnumClass.BaseTypeEnum.LoanAccounts) Or (objAcnt.BaseType = Enums.EnumClass.BaseTypeEnum.Passbook) Or (objAcnt.BaseType = Enums.EnumClass.BaseTypeEnum.ODSecured) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0700") & "|"
                    Return False
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0701") & "|"
                Return False
            End If
            ' On success the method falls through and returns the True that was set at the start.
            objAcnt = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidSAcno", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors IsValidSAcno for the destination account, using Msg0702 for a refused base type and
    ''' Msg0703 for an account that is not found, and filling the destination name fields.
    ''' </summary>
    Private Function IsValidDAcno(ByVal dblDAcno As Double) As Boolean
        Dim objAcnt As New bAccounts
        Try
            IsValidDAcno = True
            objAcnt = New bAccounts
            If objAcnt.GetRecord(dblDAcno, Nothing, 0, 0.0F, True, True) Then
                DestinationAcnoName = objAcnt.Name
                DestAcAlpha = objAcnt.AccountType.AlphaCode
                DestAcCurrency = objAcnt.CurrencyCode
                If Not objAcnt.IsValidAccount() Then
                    ErrorStr = ErrorStr & objAcnt.ErrorStr & "|"
                    Return False
                End If
                'Destination AC for transfer cannot be Loan, OD Secured or Passbook
                If (objAcnt.BaseType = Enums.EnumClass.BaseTypeEnum.LoanAccounts) Or (objAcnt.BaseType = Enums.EnumClass.BaseTypeEnum.Passbook) Or (objAcnt.BaseType = Enums.EnumClass.BaseTypeEnum.ODSecured) Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0702") & "|"
                    Return False
                End If
            Else
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0703") & "|"
                Return False
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "isValidDAcno", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the record first, and an unknown key replaces ErrorStr with Msg0243. Both branches set
    ''' the supervisor and Authorised to 1, then save through InsertUpdateRecord(2) using the row
    ''' GetRecord just loaded. Only Reject changes Status. Any other enum value returns False
    ''' without a message.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As Enums.EnumClass.TransactionPassRejectEnum, ByVal lgAuto As Integer, ByVal lgSpr As Integer) As Boolean
        Try
            If GetRecord(lgAuto) Then
                If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                    Supervisor = lgSpr
                    Status = EnumClass.EcsStatus.ecsRejectedByApprover
                    Authorised = 1
                    blnReject = True
                    Return (InsertUpdateRecord(2))
                End If
                If intPassRej = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                    ' The approver must differ from the operator who entered the record; for
                    ' example, Operator 15 with lgSpr 15 gives Msg0704, returns False and saves
                    ' nothing.
                    If Operator_Renamed = lgSpr Then
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0704") & "|"
                        Return False
                    Else
                        Supervisor = lgSpr
                        Authorised = 1
                        blnPass = True
                        Return (InsertUpdateRecord(2))
                    End If
                End If
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0243") & "|"
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the pair straight to the data layer. IsValid uses this to refuse a duplicate source
    ''' and destination pair.
    ''' </summary>
    Public Function SweepInstrExists(ByVal dblSourceAcno As Double, ByVal dblDestAcno As Double) As Boolean
        Dim objFundSwp As New CBSData.dFundsSweeping
        Try
            objFundSwp = New CBSData.dFundsSweeping
            SweepInstrExists = objFundSwp.SweepInstrExists(dblSourceAcno, dblDestAcno)
            objFundSwp = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SweepInstrExists", g_modName)
        End Try
    End Function

End Class
