' Applies stored Ind7 interest to accounts across a range of branches, account types and account
' numbers, with the range, dates, operator and apply flags set through this object's properties
' before a call. ApplyIntForAcNo narrows the range to one account and its own branch, then hands
' off to fBrAcTypeWise. fBrAcTypeWiseIntInd7Appl walks branch-level account type parameter rows
' and loads the accounts with a positive InterestInd7. It then calls the party and aggregate
' posting routines, lowers the stored amounts and may record an acknowledgement. Tables and
' current rows are held in fields rather than locals, and each is set before the posting routines
' are called.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports System.Windows.Forms


Partial Public Class bIntApply
	Inherits BusinessCommon
	
    ''' <summary>
    ''' Result tables, reloaded for each branch and account type row; the matching dr fields below
    ''' hold the row currently being worked on.
    ''' </summary>
    Private rsAcType As DataTable
    Private rsAcTypeBr As DataTable
    Private rsAc As DataTable
    Private rsAcMst As DataTable
    Private rsIntAppDtl As DataTable


    Private drAcType As DataRow
    Private dr As DataRow
    Private drAc As DataRow
    Private drAcMst As DataRow
    Private drIntAppDtl As DataRow

    ''' <summary>
    ''' SQL text built by string concatenation and reused for every query in turn.
    ''' </summary>
    Private vSql As String
	
	''' <summary>
	''' Data-layer object that runs every query here and writes the master and acknowledgement
	''' updates; it is created anew at the start of fBrAcTypeWiseIntInd7Appl.
	''' </summary>
	Private objDInt As Solroza.Banking.CBS.CBSData.dIntCalc
	Private mvarApplyDate As Object
	''' <summary>
	''' Apply flags for Cr, Dr, AgCl and penal interest, passed as they stand into the
	''' acknowledgement record.
	''' </summary>
	Private mvarApplCrInt As Byte
	Private mvarApplDrInt As Byte
	Private mvarApplAgClInt As Byte
	Private mvarApplPnlInt As Byte
	Private mvarEntryNode As Short
	Private mvarOperator As Short
	''' <summary>
	''' When above zero, fBrAcTypeWiseIntInd7Appl may record an acknowledgement for each branch and
	''' type row, passing this value and SingleIntAppBranch into it.
	''' </summary>
	Public IntAppFrom As Short
	Public SingleIntAppBranch As Integer
	Private mvarTxtToBr As Integer
	Private mvarTxtFromBr As Integer
	''' <summary>
	''' Account range used only when ConsiderRange is True; equal ends mean a single account, which
	''' also turns on the amount checks in fBrAcTypeWiseIntInd7Appl.
	''' </summary>
	Private mvarTxtToAcNo As Double
	Private mvarTxtFromAcNo As Double
	Private mvarConsiderRange As Boolean

	Private mvarProvForFwdInt As Byte
	Private mvarApplyFwdInt As Byte
	Private Const vcYes As Byte = 1
	Private vnBrNormalDr As Decimal
	Private vnBrNormalAgCl As Decimal
	Private vnBrNormalCr As Decimal
	Private vnBrTaxAmount As Decimal
	Private vnBrPenal As Decimal
	Private vnBrFLDSI As Decimal
	Private vnBrAccum As Decimal
	''' <summary>
	''' The three Ind7 totals are zeroed at the start of each branch and type row; vnBrInd7 and
	''' vnBrInd7Penal are passed into that row's acknowledgement.
	''' </summary>
	Private vnBrInd7 As Decimal
	Private vnBrInd7NPA As Decimal
	Private vnBrInd7Penal As Decimal
	Private vnBrAccumCr As Decimal
	Private vnBrInd7Cr As Decimal
	Private vnBrTaxOnDrInt As Decimal
	Private vnBrTaxOnCrInt As Decimal

	Private vnDTAmount As Decimal
	Private vnDTCrDr As Byte
	Private vsDTParticular As String
	Private vnDTAcNo As Double
	Private vnDTTrnType As Short
	Private vnDTBrCode As Integer
	Private vnDTVchType As Short
	Private blnIsActypeAgainstBorrow As Boolean 'for setting AcType as Agst Borrow in Intertransfer table
	Private lngDailyAuto As Long
    Public ErrorStr As String
	Public blnApplyAtTimeTrn As Boolean
	Private decTodAmount As Decimal
	Public dblTDBatchNumber As Double
	Public dblscrollId As Double
    Public decDrIntAmount As Double
    Public bytCRDR As Byte
    Public blnFromDayEnd As Boolean
    Public mVarWorkingDate As Date
    Public mvarBasetype As Short
    Public mtmpEMItable As String
	Private mPendingIntforInd7 As Decimal
    Public blnSysGenNotMark As Boolean
    Public mvarIsForEMIInt As Boolean 'Change For EMI Int This variable used to differentiate Normal Int and EMI Int
    Private mVarCurrencyCode As String
    Private mvarBankingMethod As Short

    Public Event InfoMsg As InfoMsgEventHandler

    Public blnFromIntAppyDtCenter As Boolean
	Private blnTotalPrinfromSch As Boolean
	Public blnIntAppyFromTrans As Boolean
	Public mTransCode As Integer
	
	''' <summary>
	''' When True, the account queries are limited to txtFromAcNo through txtToAcNo, and the account
	''' type query to the current row's code.
	''' </summary>
	Public Property ConsiderRange() As Boolean
		Get
			ConsiderRange = mvarConsiderRange
		End Get
		Set(ByVal Value As Boolean)
			mvarConsiderRange = Value
		End Set
	End Property
	
	Public WriteOnly Property EntryNode() As Short
		Set(ByVal Value As Short)
			mvarEntryNode = Value
		End Set
	End Property
	
	Public Property OperatorID() As Short
		Get
			OperatorID = mvarOperator
		End Get
		Set(ByVal Value As Short)
			mvarOperator = Value
		End Set
	End Property
	
	''' <summary>
	''' Held as Object and converted with CDate where it is used, so by then it must hold a value
	''' that CDate accepts.
	''' </summary>
	Public Property ApplyDate() As Object
		Get
			ApplyDate = mvarApplyDate
		End Get
		Set(ByVal Value As Object)
			mvarApplyDate = Value
		End Set
	End Property

	Public Property ChkApplyCrInt() As Byte
		Get
			ChkApplyCrInt = mvarApplCrInt
		End Get
		Set(ByVal Value As Byte)
			mvarApplCrInt = Value
		End Set
	End Property
	
	Public Property ChkApplyDrInt() As Byte
		Get
			ChkApplyDrInt = mvarApplDrInt
		End Get
		Set(ByVal Value As Byte)
			mvarApplDrInt = Value
		End Set
	End Property
	
	Public Property ChkApplyPnlInt() As Byte
		Get
			ChkApplyPnlInt = mvarApplPnlInt
		End Get
		Set(ByVal Value As Byte)
			mvarApplPnlInt = Value
		End Set
	End Property

	Public Property ChkApplyAgClInt() As Byte
		Get
			ChkApplyAgClInt = mvarApplAgClInt
		End Get
		Set(ByVal Value As Byte)
			mvarApplAgClInt = Value
		End Set
	End Property

	Public Property ApplyFwdInt() As Byte
		Get
			ApplyFwdInt = mvarApplyFwdInt
		End Get
		Set(ByVal Value As Byte)
			mvarApplyFwdInt = Value
		End Set
	End Property

	Public Property ProvForFwdInt() As Byte
		Get
			ProvForFwdInt = mvarProvForFwdInt
		End Get
		Set(ByVal Value As Byte)
			mvarProvForFwdInt = Value
		End Set
	End Property

	Public Property txtToBr() As Integer
		Get
			txtToBr = mvarTxtToBr
		End Get
		Set(ByVal Value As Integer)
			mvarTxtToBr = Value
		End Set
	End Property

	Public Property txtFromBr() As Integer
		Get
			txtFromBr = mvarTxtFromBr
		End Get
		Set(ByVal Value As Integer)
			mvarTxtFromBr = Value
		End Set
	End Property

	Public Property txtToAcNo() As Double
		Get
			txtToAcNo = mvarTxtToAcNo
		End Get
		Set(ByVal Value As Double)
			mvarTxtToAcNo = Value
		End Set
	End Property

	Public Property txtFromAcNo() As Double
		Get
			txtFromAcNo = mvarTxtFromAcNo
		End Get
		Set(ByVal Value As Double)
			mvarTxtFromAcNo = Value
		End Set
	End Property
	Public Property PendingIntforInd7() As Decimal
		Get
			PendingIntforInd7 = mPendingIntforInd7
		End Get
		Set(ByVal value As Decimal)
			mPendingIntforInd7 = value
		End Set
	End Property

	''' <summary>
	''' Applies the interest that the calculation with party effect stored on one account's master,
	''' as on pApplyDate, with the options, operator and node set on this object: the account's
	''' branch, type and number are the range fBrAcTypeWise posts (as the day begin does for a lien
	''' account), its vouchers dated on the branch's working date. Returns Nothing.
	''' </summary>
	Public Function ApplyIntForAcNo(ByVal pAcNo As Double, ByVal pApplyDate As Object) As Object
		Try
			' Collapse the range to the one account, and both branch ends to its branch, so the
			' branch and type walk reaches only that account.
			ConsiderRange = True
			txtFromAcNo = pAcNo
			txtToAcNo = pAcNo
			txtFromBr = gBranchCode(pAcNo)
			txtToBr = txtFromBr
			' The base type and the branch's working date are kept in fields; mVarWorkingDate
			' later becomes the acknowledgement's date.
			mvarBasetype = gBaseType(pAcNo)
			mVarWorkingDate = FetchWorkingDate(txtFromBr)
			ApplyDate = pApplyDate
			fBrAcTypeWise(Me(pAcNo), Me(pAcNo))
		Catch ex As Exception
			' Any failure is rethrown, wrapped with this method's name.
			Throw LANVOVEXError(ex, "ApplyIntForAcNo", g_modName)

		Finally

		End Try
		Return Nothing
	
	End Function

	''' <summary>
	''' Applies pending Ind7 interest for types pFromAcType through pToAcType in branches txtFromBr
	''' through txtToBr. A nonzero pIntInd7 or pIntInd7Penal is the amount to apply in place of the
	''' whole stored amount. pIntOption goes to the party routine and to the master update. Returns
	''' Nothing.
	''' </summary>
	Public Function fBrAcTypeWiseIntInd7Appl(ByVal pFromAcType As Integer, ByVal pToAcType As Integer, ByVal pWorkingDate As Object, Optional ByVal pIntInd7 As Decimal = 0, Optional ByVal pIntInd7Penal As Decimal = 0, Optional ByVal pIntOption As Short = 0) As Object
		Dim llngTDBatchNumber As Integer
		Dim lWorkingDate As Object

        Try

            objDInt = New Solroza.Banking.CBS.CBSData.dIntCalc

            lWorkingDate = pWorkingDate

            ' One row per branch and account type inside both ranges, ordered by branch and then
            ' type, so each branch's types are processed together.
            vSql = " Select " & dbHelper.GetFieldNames("AccountTypeBranchParameters", "a") & " from AccountTypeBranchParameters a, BranchMaster b where a.branchCode = b.code and a.code between " & pFromAcType & " and " & pToAcType & " and b.code between " & txtFromBr & " and " & txtToBr & " order by a.BranchCode,a.Code "
            rsAcTypeBr = objDInt.GetRecordSet(vSql)

            ' The always-false filter returns the table's columns and no rows, giving an empty
            ' IntAppliedDetails table.
            vSql = dbHelper.GetSelectQuery("IntAppliedDetails") & " where 1= 2 "
            rsIntAppDtl = objDInt.GetRecordSet(vSql)

            For Each dr In rsAcTypeBr.Rows

                ' Cleared so that values left from the previous row do not carry into this row's
                ' acknowledgement.
                vnBrInd7 = 0
                vnBrInd7NPA = 0
                vnBrInd7Penal = 0
                ' Only accounts with a positive InterestInd7 and a status other than 9 are loaded,
                ' joined to accounts to bring in their BaseType.
                vSql = " Select " & dbHelper.GetFieldNames("accountmaster", "a") & _
                 ",b.basetype from accountmaster a, accounts b where b.branchcode =  " & dr("BranchCode") & " and b.AcType = " & dr("code") & " and interestInd7 > 0 "
                vSql = vSql & " and a.acno = b.acno and b.status<>9 "
                If ConsiderRange Then
                    vSql = vSql & " and a.acno between " & txtFromAcNo & " and " & txtToAcNo
                End If
                vSql = vSql & " order by a.acno "

                rsAcMst = objDInt.GetRecordSet(vSql)

                ' When there are no such accounts for this branch and type, skip to the next row,
                ' with no posting and no acknowledgement.
                If rsAcMst Is Nothing OrElse rsAcMst.Rows.Count <= 0 Then
                    GoTo NextOne
                End If

                vSql = dbHelper.GetSelectQuery("accounts") & " where branchcode =  " & dr("BranchCode") & " and status<>9 and AcType = " & dr("code")
                If ConsiderRange Then vSql = vSql & " and acno between " & txtFromAcNo & " and " & txtToAcNo
                vSql = vSql & " order by acno "

                rsAc = objDInt.GetRecordSet(vSql)

                ' Without a range, every type in the parameter range is read, ordered by code;
                ' with a range, only the current row's type is read.
                vSql = " Select " & dbHelper.GetFieldNames("accounttype", "a") & " from accounttype a where a.code between " & pFromAcType & " and " & pToAcType
                If ConsiderRange Then
                    vSql = " Select " & dbHelper.GetFieldNames("accounttype", "a") & " from accounttype a  "
                    vSql = vSql & " where a.code = " & dr("Code")
                End If
                vSql = vSql & " order by a.Code  "

                rsAcType = objDInt.GetRecordSet(vSql)

                '''Data Field Assignment

                drAcMst = rsAcMst.Rows(0)
                ' Point the current-row fields at the first row of each table before the posting
                ' routines run.
                drAc = rsAc.Rows(0)
                drAcType = rsAcType.Rows(0)
                ' Lets pending window messages be processed during a long run.
                Windows.Forms.Application.DoEvents()
                Windows.Forms.Application.DoEvents()
                Windows.Forms.Application.DoEvents()
                ' For a single account, an amount larger than the stored one is dropped to zero,
                ' which means the whole stored amount is applied. Example: pIntInd7 500 against
                ' InterestInd7 300 becomes 0, so 300 is used; 200 stays 200. Over a range, the
                ' amounts are not checked against each account.
                If txtFromAcNo = txtToAcNo Then
                    If pIntInd7 <> 0 And pIntInd7 > drAcMst("InterestInd7") Then
                        pIntInd7 = 0
                    End If
                    If txtFromAcNo = txtToAcNo Then
                        If pIntInd7Penal <> 0 And pIntInd7Penal > drAcMst("penalinterestind7") Then
                            pIntInd7Penal = 0
                        End If
                    End If
                End If
                ' The currency is taken from the first account row of this branch and type.
                mVarCurrencyCode = CStr(drAc("currencycode"))
                ' Party-level application, then the aggregate entry; both run before the stored
                ' amounts are reduced below.
                Call fPartyInterestInd7Appl(pIntInd7, pIntInd7Penal, pIntOption)
                Call sPostAggIntInd7Entry()
                ' Resets to the first row; the loop that follows then moves drAcMst through every
                ' account.
                If rsAcMst.Rows.Count > 0 Then
                    drAcMst = rsAcMst.Rows(0)
                End If
                For Each drAcMst In rsAcMst.Rows
                    ' Loan accounts get their loan details updated with the amount applied:
                    ' pIntInd7 when given, otherwise the full stored InterestInd7.
                    If drAcMst("BaseType") = Enums.EnumClass.BaseTypeEnum.LoanAccounts Then
                        If pIntInd7 <> 0 Then
                            Call UpdateLoanDetails(CInt(drAcMst("BranchCode")), CDbl(drAcMst("AcNo")), pIntInd7, 0, Nothing)
                        Else
                            Call UpdateLoanDetails(CInt(drAcMst("BranchCode")), CDbl(drAcMst("AcNo")), CDec(drAcMst("InterestInd7")), 0, Nothing)
                        End If
                    End If
                    If objDInt Is Nothing Then objDInt = New Solroza.Banking.CBS.CBSData.dIntCalc
                    ' The stored Ind7 is lowered to what remains. With InterestInd7 300 and
                    ' pIntInd7 200, it becomes 100; with no partial amount, it becomes 0. For
                    ' penal, stored 80 less 50 gives 30, and it is set to 0 when no penal amount
                    ' is given.
                    If pIntInd7 <> 0 Then
                        objDInt.gUpdateAcMstIntInd7Details(CDbl(drAcMst("Acno")), CDate(ApplyDate), CDec(Val(drAcMst("InterestInd7")) - System.Convert.ToDouble(pIntInd7)), CDec(IIf(pIntInd7Penal <> 0, Val(drAcMst("penalinterestind7")) - System.Convert.ToDouble(pIntInd7Penal), 0)), pIntOption)
                    Else
                        objDInt.gUpdateAcMstIntInd7Details(CDbl(drAcMst("Acno")), CDate(ApplyDate), 0, CDec(IIf(pIntInd7Penal <> 0, Val(drAcMst("penalinterestind7")) - System.Convert.ToDouble(pIntInd7Penal), 0)), pIntOption)
                    End If
                Next drAcMst
                ' An acknowledgement is recorded only when IntAppFrom is above zero and
                ' objDailyTrans carries a positive TDBatchNumber. The account number goes in only
                ' when exactly one account was applied; otherwise 0 is passed.
                If IntAppFrom > 0 Then
                    llngTDBatchNumber = 0
                    If Not (objDailyTrans Is Nothing) Then llngTDBatchNumber = objDailyTrans.TDBatchNumber
                    If llngTDBatchNumber > 0 Then
                        If rsAcMst.Rows.Count = 1 Then
                            objDInt.IntertForIntApplAcknowledgement(CInt(dr("BranchCode")), CShort(dr("Code")), CStr(dr("currencycode")), CDate(ApplyDate), ChkApplyCrInt, ChkApplyDrInt, ChkApplyAgClInt, ChkApplyPnlInt, 1, 0, rsAcMst.Rows.Count, 0, 0, 0, 0, 0, vnBrInd7, vnBrInd7Penal, 0, 0, 0, 0, llngTDBatchNumber, OperatorID, CDate(mVarWorkingDate), mvarEntryNode, IntAppFrom, SingleIntAppBranch, rsAcMst.Rows(0)("AcNo"))
                        Else
                            objDInt.IntertForIntApplAcknowledgement(CInt(dr("BranchCode")), CShort(dr("Code")), CStr(dr("currencycode")), CDate(ApplyDate), ChkApplyCrInt, ChkApplyDrInt, ChkApplyAgClInt, ChkApplyPnlInt, 1, 0, rsAcMst.Rows.Count, 0, 0, 0, 0, 0, vnBrInd7, vnBrInd7Penal, 0, 0, 0, 0, llngTDBatchNumber, OperatorID, CDate(mVarWorkingDate), mvarEntryNode, IntAppFrom, SingleIntAppBranch, 0)
                        End If
                    End If
                End If
                ' Cleared after every row that was applied, so a later row gets an acknowledgement
                ' only if objDailyTrans is set again before that point.
                objDailyTrans = Nothing
                Windows.Forms.Application.DoEvents()
                Windows.Forms.Application.DoEvents()
                Windows.Forms.Application.DoEvents()
NextOne:         'change due to at working date when we are trying to calculate interest
                '                     for unmarked customer then will get error because we are cheking
                '                     whether acno is blank or not.
            Next dr
            fBrAcTypeWiseIntInd7Appl = Nothing

        Catch ex As Exception
            ' Errors are rethrown, wrapped with this method's name.
            Throw LANVOVEXError(ex, "fBrAcTypeWiseIntInd7Appl", g_modName)
		Finally
			
		End Try
		
	End Function
	
End Class
