' Decides whether an advance (base type 4) or loan (base type 5) account has reached an NPA band
' by ageing it from its NPA date, and if so records the NPA status, its provisions and the
' account's NPA marking. The method validates its inputs, loads the account type's NPA parameter
' rows, the account detail and the pending interest, then walks the parameter rows to pick the
' first band whose month range holds the account's age. Only when a band matches does it write, in
' order: the NPA account master records, the provision records, then the NPA mark on the account.
' The class-level flags blnNPADATE and blnStockRenDate are reset on every call because they carry
' over between calls.
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

'-----------------------------------
Partial Public Class bNpaCal
    Inherits BusinessCommon

#Region "Private Vars"

#Region "Bussiness Layer Object"
#End Region

#Region "Common Member"
    ' Status of an NPA account master record: 1 is the current (entered) record, 9 a closed
    ' (deleted) one, as the other NPA runs of this class set them.
    Private Const Record_Entered As Short = 1
    Private Const Record_Deleted As Short = 9

#End Region

#End Region

#Region "Date: 23/Jun/05, Necessary Member Function For NPA Calculation"

#Region "Type Enumeration"

#End Region

#End Region

#Region "Common Property"
#End Region

#Region "Common Method"

#End Region

#Region "Create 12/10/2013 to Submit Segregated NPA report on 10/11/2013"
#Region "Private Var Part, Make Sure no var declared without these markings"

#End Region

#Region "New"

#End Region

#Region "Property and Function"
    ''' <summary>
    ''' Returns True only when a band matched and all records were written; a validation failure
    ''' returns False with a message key plus "|" in pOutError, and no matching band returns False
    ''' with no message. Every early Exit Function still runs the Finally block.
    ''' </summary>
    Public Function NPAIdentificationForNonNPAWithAcTypeONNPADATE(ByVal pAcno As Double, _
                                      ByVal pBaseType As Integer, ByVal pWorkingDate As Date, ByVal pBranchCode As Long, ByVal pOpr As Long, ByVal pEntryNode As Long, _
                                      ByVal pGenProvisionVch As Boolean, ByVal pFromDayEnd As Boolean, ByRef pOutError As String) As Boolean
        Dim dtrCTemp As Data.DataTable
        Dim dtrCTemp1 As Data.DataTable
        Dim snopriod As Integer, dblBal As Double, dtmdateofopening As Date, intOpp As Integer, intNPACode, intNPASubCode, intResult As Integer
        Dim blnStatus As Boolean, intdrindicator As Integer
        Dim B_Base As Integer, dblInterestPendingSince As Double
        Dim dtmtodacqdate As Date, dtmWorkingDate As Date, dblIntProRate As Double, dblIntProvision As Double, dblInt As Double
        Dim lngEndRangeInst As Long, lngStartRangeInst As Long, lngStartRangeInt As Long, lngEndRangeint As Long
        Dim dtmNPADate As Date, intPrinProvReqd As Integer
        Dim intStdAssets As Integer
        Dim dblAmtProRate As Double, dblPrinProvision As Double, dblProvision As Double
        Dim intNPAReason9 As Integer, dtmStartDateSinceIntPending As Date
        Dim dblUnSecProvision As Double, intPrinProvReqdOn As Short
        Dim bInc As dInterestMaster
        Dim lngBal As Double, dblTotalSecAmt As Double
        Dim dblTotalUnSecurity As Double
        Dim dblUnSecurity As Double

        'Account Master
        Dim dAcMaster As dAccountMaster

        Dim diNPAParam As diNPAParameter
        Dim dNpaCal As dNpaCal
        Dim biacMst As biNPAAcMaster
        Dim biNPAParam As biNPAParameter
        Dim biNPAInd9 As biNPAINTIndicator
        Dim bNPAProv As biNPAProvisionMaster
        Dim biNpaReason9 As biNPAReason

        Try

            ' A base type of 0 means the caller did not know it, so it is looked up from the
            ' account number.
            If pBaseType = 0 Then
                B_Base = gBaseType(pAcno)
            Else
                B_Base = pBaseType
            End If

            ' Only base types 4 and 5 have NPA date ageing here; any other type is rejected before
            ' any data is read.
            If B_Base <> 4 And B_Base <> 5 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1075") & "|"
                blnStatus = False
                Exit Function
            End If
            intOpp = Me.gAccountType(pAcno)

            ' One row per NPA band for the account type; with no rows there is nothing to match
            ' against, hence Msg1076.
            diNPAParam = New diNPAParameter()
            'Extrsecurity and ClearSecurity concept discontinued from .net. dated 6-dec-2011
            dtrCTemp = diNPAParam.GetList(intOpp)

            If dtrCTemp.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1076") & "|"
                blnStatus = False
                Exit Function
            End If

            dNpaCal = New dNpaCal()
            ' The same account number is passed as both ends of the range, so at most the single
            ' account is returned and only row 0 is read below.
            dtrCTemp1 = dNpaCal.GetAccountDetail(intOpp, pAcno, pAcno)
            If dtrCTemp1.Rows.Count = 0 Then
                pOutError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1077") & "|"
                blnStatus = False
                Exit Function
            End If

            biNPAInd9 = New biNPAINTIndicator()
            ' Loads the indicator whose Reason9 value gates the band loop; a failed load ends the
            ' call with False and leaves pOutError untouched.
            blnStatus = biNPAInd9.GetRecord(intOpp, Nothing)
            If blnStatus = False Then Exit Function
            ' Null columns fall back: balance to 0, opening date to the working date, TOD date to
            ' Date.MinValue, so no null reaches the arithmetic below.
            dblBal = CDbl(IIf(IsDBNull(dtrCTemp1.Rows(0)("ClearBalance")), 0, dtrCTemp1.Rows(0)("ClearBalance")))
            dtmdateofopening = CDate(IIf(IsDBNull(dtrCTemp1.Rows(0)("OpeningDate")), pWorkingDate, dtrCTemp1.Rows(0)("OpeningDate")))
            dtmtodacqdate = CDate(IIf(IsDBNull(dtrCTemp1.Rows(0)("TODDate")), Date.MinValue, dtrCTemp1.Rows(0)("TODDate")))
            dtmWorkingDate = pWorkingDate


            bInc = New dInterestMaster()

            ' The start date comes back through a ByRef argument and is then used to total the
            ' pending interest. That total is the base of the interest provision and is taken off
            ' the balance in the principal calculations.
            bInc.GetStartDateSinceIntPending(pAcno, dtmStartDateSinceIntPending)

            'on 29/12/2011 to calculate interest upto last day of March when interest is clled in month of May
            bInc.GetTotInterestPendingSince(pAcno, dtmStartDateSinceIntPending, dblInterestPendingSince)

            ' A MinValue start date means no pending interest date was found, so the working date
            ' stands in.
            If dtmStartDateSinceIntPending = Date.MinValue Then dtmStartDateSinceIntPending = pWorkingDate

            dblIntProvision = 0
            dblProvision = 0
            dblInt = 0
            dblUnSecurity = 0

            ' Both flags live on the class, so a True left by an earlier account would otherwise
            ' make this account write NPA records without matching a band.
            blnStockRenDate = False
            'set to false, else setting pending from previous call may affect the procesing
            blnNPADATE = False

            Dim bSta As Boolean
            bSta = False
            biNpaReason9 = New biNPAReason()
            ' Bands are only checked when the reason record loads and the indicator's Reason9 is
            ' -1; otherwise blnNPADATE stays False and the method returns False.
            If biNpaReason9.GetRecord(NPAReason.EffectiveDateOfAcquiNPAAcSoldOn) And biNPAInd9.Reason9 = -1 Then
                '........Drop Loops......CheckInst
                For intResult = 0 To dtrCTemp.Rows.Count - 1
                    ' Only rows with StdAssets = 0, the non-standard asset bands, take part in
                    ' matching.
                    intStdAssets = CInt(IIf(IsDBNull(dtrCTemp.Rows(intResult)("StdAssets")), 0, dtrCTemp.Rows(intResult)("StdAssets")))
                    ''28/04/2006 Dropped for Non-Std Asset Schedule '-------------
                    If intStdAssets = 0 Then
                        lngStartRangeInst = CLng(IIf(IsDBNull(dtrCTemp.Rows(intResult)("StartRangeInstallment")), 0, dtrCTemp.Rows(intResult)("StartRangeInstallment")))
                        lngEndRangeInst = CLng(IIf(IsDBNull(dtrCTemp.Rows(intResult)("EndRangeInstallment")), 0, dtrCTemp.Rows(intResult)("EndRangeInstallment")))
                        lngStartRangeInt = CLng(IIf(IsDBNull(dtrCTemp.Rows(intResult)("StartRangeInterest")), 0, dtrCTemp.Rows(intResult)("StartRangeInterest")))
                        lngEndRangeint = CLng(IIf(IsDBNull(dtrCTemp.Rows(intResult)("EndRangeInterest")), 0, dtrCTemp.Rows(intResult)("EndRangeInterest")))
                        dblAmtProRate = CDbl(IIf(IsDBNull(dtrCTemp.Rows(intResult)("AmtProRate")), 0, dtrCTemp.Rows(intResult)("AmtProRate")))
                        dblIntProRate = CDbl(IIf(IsDBNull(dtrCTemp.Rows(intResult)("IntProRate")), 0, dtrCTemp.Rows(intResult)("IntProRate")))
                        intPrinProvReqd = CInt(IIf(IsDBNull(dtrCTemp.Rows(intResult)("PrinProvReqd")), 0, dtrCTemp.Rows(intResult)("PrinProvReqd")))

                        ' Age stays 0 and bSta stays False unless the account's base type has its
                        ' apply flag set to CR on the reason record, so such an account can never
                        ' match a band.
                        snopriod = 0
                        ' Age is counted in days from the NPA date, or from the opening date when
                        ' NPADate is null, up to the working date.
                        If B_Base = 4 And biNpaReason9.AdvApply = Boolean_Dr_Cr.CR Then
                            dtmNPADate = CDate(IIf(IsDBNull(dtrCTemp1.Rows(0)("NPADAte")), dtmdateofopening, dtrCTemp1.Rows(0)("NPADAte")))
                            snopriod = DateDiff("d", dtmNPADate, dtmWorkingDate, )

                            bSta = True
                        ElseIf B_Base = 5 And biNpaReason9.LoanApply = Boolean_Dr_Cr.CR Then
                            dtmNPADate = CDate(IIf(IsDBNull(dtrCTemp1.Rows(0)("NPADAte")), dtmdateofopening, dtrCTemp1.Rows(0)("NPADAte")))
                            snopriod = DateDiff("d", dtmNPADate, dtmWorkingDate, )
                            bSta = True
                        End If

                        'Added 06-NOV-2010, provid security indicator for NBFC Accounts
                        intPrinProvReqdOn = CShort(IIf(IsDBNull(dtrCTemp.Rows(intResult)("PrinProvOn")), 0, dtrCTemp.Rows(intResult)("PrinProvOn")))
                        dblUnSecProvision = CDbl(IIf(IsDBNull(dtrCTemp.Rows(intResult)("UnSecAmtProvRate")), 0, dtrCTemp.Rows(intResult)("UnSecAmtProvRate")))
                        'End 06-NOV-2010

                        If Int(snopriod / 30) > 0 Then
                            ' Days become months with any part month rounded up: 61 days gives 2
                            ' whole blocks plus 1 day, so 3; 60 days gives exactly 2; anything
                            ' under 30 days, including a negative span, gives 0.
                            If snopriod Mod 30 > 0 Then
                                snopriod = Int(snopriod / 30) + 1
                            Else
                                snopriod = Int(snopriod / 30)
                            End If
                        Else
                            snopriod = 0
                        End If
                        ' The first band whose installment range holds the age wins, because the
                        ' loop exits as soon as one matches. Its rates and codes are copied out
                        ' for the writing stage.
                        If snopriod >= lngStartRangeInst And snopriod <= lngEndRangeInst And bSta = True Then
                            intNPAReason9 = CInt(IIf(IsDBNull(dtrCTemp.Rows(intResult)("MarkAcAsNPA")), 0, dtrCTemp.Rows(intResult)("MarkAcAsNPA")))
                            intdrindicator = CInt(IIf(IsDBNull(dtrCTemp.Rows(intResult)("DrIntIndicator")), 0, dtrCTemp.Rows(intResult)("DrIntIndicator")))
                            intNPACode = CInt(dtrCTemp.Rows(intResult)("Code"))
                            'End Date : 02-July-2007   Changes to remove discrepany with CRO branch due to unchanged NPA_DATE
                            'for cr appplied accounts and populating dtmdateofopening as NPA date. 
                            blnNPADATE = True
                            'End Date : 02-July-2007   Changes to remove discrepany with CRO branch due to unchanged NPA_DATE
                            dblProvision = dblAmtProRate
                            dblPrinProvision = dblUnSecProvision
                            dblIntProvision = dblIntProRate
                            'Add 06-NOV-2010 by provide security indicator
                            If intPrinProvReqd = 0 Then
                                ' With PrinProvReqd = 0 the band asks for no principal-side
                                ' provision, so both balance-based rates are cleared and only the
                                ' interest rate can produce a record.
                                dblProvision = 0
                                dblPrinProvision = 0

                            End If
                            'End 06-NOV-2010
                            Exit For
                        End If
                    End If
                Next intResult
            End If

            ' Everything below runs only when a band matched in the loop above.
            If blnNPADATE = True Then
                'Added on 26-Feb-2009 to make transaction record when npa Reason is not '09'
                biacMst = New biNPAAcMaster()

                ' Any current NPA master record is closed by rewriting it with status 9 before the
                ' new one is added, so the account keeps a single entered record.
                If biacMst.GetCurrentNPAAcDetails(pAcno) Then
                    With biacMst
                        .Status = Record_Deleted
                        .InsertUpdateRecord(DataUpdateEnum.Update)
                    End With
                End If
                'Added on 26-Feb-2009 to make transaction record when npa Reason is not '00'
                biacMst = New biNPAAcMaster()
                With biacMst
                    .Acno = pAcno
                    ' Branch code comes from the first four characters of the account number as
                    ' text: account 1234000567 gives "1234", so 1234.
                    .BranchCode = Val(Mid(pAcno, 1, 4))
                    .DateofCal = pWorkingDate
                    .EffDate = pWorkingDate
                    .NPACode = intNPACode
                    .NPASubCode = intNPASubCode
                    ' blnNPADATE is always True inside this block, so this field is always written
                    ' as 1.
                    .NpaReasion9 = CShort(IIf(blnNPADATE, 1, 0))
                    .OperatorID = pOpr
                    .Status = Record_Entered
                    .IsReversed = Boolean_Dr_Cr.DR
                    .InsertUpdateRecord(DataUpdateEnum.Insert)
                End With

                bNPAProv = New biNPAProvisionMaster()
                ' Interest provision is pending interest times the band's interest rate percent; a
                ' zero amount or zero rate writes no record.
                If dblInterestPendingSince * dblIntProvision / 100 > 0 Then
                    With bNPAProv
                        .Acno = pAcno
                        .DateofCalculation = pWorkingDate
                        .NPACode = intNPACode
                        .NPASubCode = intNPASubCode
                        .BaseAmount = dblInterestPendingSince
                        .ProvisionRate = dblIntProvision
                        ' Rounded to two decimals, e.g. 10,000 pending at 10 gives 1000.00; the
                        ' same rounded value is read back into dblInt.
                        .Provision = Format((dblInterestPendingSince * dblIntProvision) / 100, "0.00")
                        .NpaNature = ProvisionBase.Interest
                        .NetAmount = .Provision
                        .OperatorID = pOpr
                        .Status = Record_Entered
                        .IsReversed = Boolean_Dr_Cr.DR
                        .ToGenerateVoucher = Boolean_Int.True
                        dblInt = CDbl(.Provision)
                        .InsertUpdateRecord(DataUpdateEnum.Insert)
                    End With
                End If

                'Add 06-NOV-2010 by Provid security indicator
                If intPrinProvReqdOn = Boolean_Dr_Cr.CR Then
                    ' PrinProvOn set to CR splits the balance against the account's total
                    ' security; otherwise the whole balance net of pending interest is used.
                    dblTotalSecAmt = dNpaCal.GetTotalSecurityAmount(pAcno, pWorkingDate)
                    ' The split only applies to a debit (negative) balance larger than the
                    ' security. Otherwise lngBal keeps its value of 0 from declaration, so the
                    ' second part below gets no record.
                    If Math.Abs(dblBal) > Math.Abs(dblTotalSecAmt) And dblBal < 0 Then
                        If (ConfigurationManager.AppSettings("bankshortname") & "").ToUpper() = "MELLETIA" Then
                            ' For the one configured bank short name matched here, pending
                            ' interest is not deducted from the amount above security.
                            lngBal = Math.Abs(dblBal) - (Math.Abs(dblTotalSecAmt))
                        Else
                            lngBal = Math.Abs(dblBal) - (Math.Abs(dblTotalSecAmt)) - dblInterestPendingSince
                        End If
                        ' Clamped so that pending interest larger than the excess over security
                        ' cannot give a negative base.
                        If lngBal < 0 Then lngBal = 0
                    End If
                    ' Example, default bank: balance -100,000, security 60,000, pending 5,000
                    ' gives lngBal 35,000 and this base 100,000 - 35,000 - 5,000 = 60,000,
                    ' provisioned at the AmtProRate percent.
                    dblTotalUnSecurity = Math.Abs(dblBal) - lngBal - dblInterestPendingSince
                    If dblTotalUnSecurity * dblProvision / 100 > 0 Then

                        ' The same provision object is reused for each insert, so every field is
                        ' set again before each InsertUpdateRecord call.
                        With bNPAProv
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = dblTotalUnSecurity
                            .ProvisionRate = dblProvision
                            .Provision = Format((dblTotalUnSecurity * dblProvision) / 100, "0.00")
                            .NpaNature = ProvisionBase.UnSecurity
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = Record_Entered
                            .IsReversed = Boolean_Dr_Cr.DR
                            .ToGenerateVoucher = Boolean_Int.True
                            dblUnSecurity = CDbl(.Provision)
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If

                    ' The lngBal part takes the UnSecAmtProvRate percent, e.g. 35,000 at 25 gives
                    ' 8750.00, recorded as the Principal nature.
                    If lngBal * dblPrinProvision / 100 > 0 Then

                        With bNPAProv
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            .BaseAmount = lngBal
                            .ProvisionRate = dblPrinProvision
                            .Provision = Format((lngBal * dblPrinProvision) / 100, "0.00")
                            .NpaNature = ProvisionBase.Principal
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = Record_Entered
                            .IsReversed = Boolean_Dr_Cr.DR
                            .ToGenerateVoucher = Boolean_Int.True
                            dblUnSecurity = CDbl(.Provision)
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If
                Else
                    ' Without the security split, the provision is the absolute balance less
                    ' pending interest at the AmtProRate percent. For example, -50,000 with 2,000
                    ' pending at 10 gives 4800.00.
                    If (Math.Abs(dblBal) - dblInterestPendingSince) * dblProvision / 100 > 0 Then


                        With bNPAProv
                            .Acno = pAcno
                            .DateofCalculation = pWorkingDate
                            .NPACode = intNPACode
                            .NPASubCode = intNPASubCode
                            ' The recorded base is the signed balance, while the provision itself
                            ' is worked out from the absolute balance less pending interest.
                            .BaseAmount = dblBal
                            .ProvisionRate = dblProvision
                            .Provision = Format(((Math.Abs(dblBal) - dblInterestPendingSince) * dblProvision) / 100, "0.00")
                            .NpaNature = ProvisionBase.UnSecurity
                            .NetAmount = .Provision
                            .OperatorID = pOpr
                            .Status = Record_Entered
                            .IsReversed = Boolean_Dr_Cr.DR
                            .ToGenerateVoucher = Boolean_Int.True
                            dblUnSecurity = CDbl(.Provision)
                            .InsertUpdateRecord(DataUpdateEnum.Insert)
                        End With
                    End If
                End If


                'End 06-NOV-2010 by Provid security indicator
                ' Updating Marking NPA with effect from current date (18-01-2010)
                dAcMaster = New dAccountMaster()
                If intNPAReason9 = Boolean_Dr_Cr.CR Then intdrindicator = NPAReason.DailyBasis
                ' When the band's MarkAcAsNPA value is CR, the debit interest indicator given to
                ' the account becomes the daily basis reason, replacing the band's DrIntIndicator.
                dAcMaster = New dAccountMaster()
                'intNPASubCode, added on 11/1/2012
                dAcMaster.MarkAccountNPA(pAcno, intNPACode, pWorkingDate, 0, intdrindicator, intNPASubCode)
                dAcMaster = Nothing

                ' Reached only after the master, provision and account updates have all been
                ' issued.
                Return True
            End If

        Catch ex As Exception
            ' Any failure in reading or writing is rethrown wrapped with this module's name; no
            ' False is returned in that case.
            Throw LANVOVEXError(ex, "NPAIdentificationForNonNPAWithAcType", g_modName)
        Finally
            ' References are released whether the method returns, exits early or throws.
            biNPAParam = Nothing
            biNpaReason9 = Nothing
            biacMst = Nothing
            bNPAProv = Nothing
            bInc = Nothing
            dNpaCal = Nothing
            diNPAParam = Nothing
            dAcMaster = Nothing
        End Try
        ' Reached when no band matched, so nothing was written for this account.
        Return False
    End Function
#End Region
#End Region
End Class
'-----------------------------------
