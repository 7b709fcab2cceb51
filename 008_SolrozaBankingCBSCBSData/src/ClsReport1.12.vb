' Builds a Crystal Reports register of rows from the occ table, chosen by register kind, program
' id and a set of ranges, and hands it back ready to show. GetOCCRegister checks the ranges and
' passes the type list through BuildTypeList. It then builds one SQL string from three pieces: a
' register condition, a SELECT that depends on the program id, and optional purchase, branch and
' ordering clauses. The rows are read with OpenDataTable, a template is loaded through
' clsCallReport.GetReport, and the table is bound to it. Finally the header texts are set and
' columns or sections are shown or hidden for the register kind.
#Region "Imports"
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Transactions
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
#End Region
Partial Public Class ClsReport1
    Inherits clsCommon

#Region "1. GetOCCRegister"

    ''' <summary>
    ''' blndata is set to True only when a report is returned and to False only when the query finds
    ''' no rows; every other early Return leaves the caller's value as it was. A Nothing result can
    ''' therefore come from bad ranges, an unusable type list, an unknown program id or a template
    ''' that fails to load.
    ''' </summary>
    Public Function GetOCCRegister(ByRef blndata As Boolean, _
    ByVal mOccRegister As Short, _
    ByVal mdataselection As Short, _
    ByVal mOptions As Short, _
    ByVal mStartOCCType As Short, _
    ByVal mEndOCCType As Short, _
    ByVal mStartYear As Short, _
    ByVal mEndYear As Short, _
    ByVal mStartNumber As Double, _
    ByVal mEndNumber As Double, _
    ByVal mStartOccDt As Date, _
    ByVal mEndOccDt As Date, _
    ByVal mStartAcNo As Double, _
    ByVal mEndAcNo As Double, _
    ByVal mStartAmt As Decimal, _
    ByVal mEndAmt As Decimal, _
    ByVal mBankBranch As Short, _
    ByVal mWorkingDate As Date, _
    ByVal mBranchCode As Integer, _
    ByVal mCityCode As Short, _
    ByVal userid As String, _
    ByVal terminalid As Integer, _
    Optional ByVal mStartDesDt As Date = Nothing, _
    Optional ByVal mEndDesDt As Date = Nothing, _
    Optional ByVal mStartDespBank As String = "", _
    Optional ByVal mEndDespBank As String = "", _
    Optional ByVal mProgId As Integer = 0, _
    Optional ByVal mStrTitleNew As String = "", _
    Optional ByVal mFromReturnDt As Date = Nothing, _
    Optional ByVal mToReturnDt As Date = Nothing, _
    Optional ByVal OccType As String = "") As ReportDocument

        ' mOccRegister = 1-Occ Booked Register,2-Occ Despatched Register,3-Occ Received Register,
        '              = 4-Occ Realised Register, 5-Occ Full Details Register, 
        '              = 6-Occ Not Despatched Register, 7-Occ Despatched but not received Register
        '              = 8-Occ Received but not realised Register,9-Occ Realised Not Credited Register,
        '              = 10-Returned Occ Register ,11-Occ Despatched but Not Realised, 12-Cancelled Occ Register.
        ' mdataselection = 1- Order by Acno, occ date, 2-Order by occ Date only,3-Order by Bank and branch, 4-Order by code and number
        ' mOptions = 1-Purchased Occ ,2-Not Purchased Occ, otherwise both
        Dim mSql As String = ""
        Dim mWhereClause As String
        Dim mTitle As String
        Dim objCR As New clsCallReport
        Dim mOcc As DataTable
        Dim mST As String
        ' mOcc holds the query result and is later bound as the report's data source, and
        ' mWhereClause collects the register-specific conditions. Every fragment added to
        ' mWhereClause starts with " and", so it can only be appended after a SELECT that already
        ' has a WHERE.
        mOcc = New DataTable
        mWhereClause = ""
        mTitle = ""
        Dim mTempConn As New clsSqlServer
        Try
            ' Each range is rejected when its end is below its start, and year, number and amount
            ' are also rejected when their end is zero. Account number is only checked for order,
            ' so 0 To 0 passes. The dates are not checked here at all.
            If mEndOCCType < mStartOCCType Then
                Return Nothing
            End If
            If mEndYear = 0 Then
                Return Nothing
            End If
            If mEndYear < mStartYear Then
                Return Nothing
            End If
            If mEndNumber = 0 Then
                Return Nothing
            End If
            If mEndNumber < mStartNumber Then
                Return Nothing
            End If

            If mStartAcNo > mEndAcNo Then
                Return Nothing
            End If
            If mEndAmt = 0 Then
                Return Nothing
            End If
            If mEndAmt < mStartAmt Then
                Return Nothing
            End If
            ' The type list goes into "a.type in (...)" in every SELECT, so it is rebuilt item by
            ' item first, and any item that is neither quoted text nor an integer stops the
            ' report.
            OccType = BuildTypeList(OccType)
            If OccType Is Nothing Then
                Return Nothing
            End If

            ' The first Select picks the title and the status conditions for the register kind. A
            ' register value outside 1 to 12 leaves both the title and the conditions empty.
            Select Case mOccRegister
                Case 1
                    mTitle = "OCC Booked Register"
                    mWhereClause = " and " & GetIsNullForSQL() & "(a.status,0)<>9 "
                Case 2
                    ' This fragment ends with a bare column name, a.despatchdate. The second
                    ' Select below must append " between 'x' and 'y' " to make it a complete
                    ' predicate.
                    mWhereClause = " and " & GetIsNullForSQL() & "(a.status,0)<>9 and a.returned<>1 and a.despatched=1 and a.despatchdate is not null and a.receiveauthorised=0 and a.despatchdate "
                    mTitle = "OCC Despatched Register "
                Case 3
                    ' Like register 2, this ends on a column (a.recdate) that the despatch-date
                    ' range below completes. So for register 3 the despatch-date bounds actually
                    ' limit the receive date.
                    mWhereClause = " and " & GetIsNullForSQL() & "(a.status,0)<>9 and a.returned<>1 and a.received =1 and a.receiveauthorised=1 and a.recdate "
                    mTitle = "OCC Received Register "
                Case 4
                    ' Register 4 requires status 7 and ends on a.realisedate, so the mStartDesDt
                    ' to mEndDesDt range filters by realisation date.
                    mWhereClause = " and " & GetIsNullForSQL() & "(a.status,0)= 7 and a.returned<>1 and a.realised=1 and a.realisedate "
                    mTitle = "OCC Realised Register "
                Case 5
                    ' A single space adds no condition, so the full-details register lists every
                    ' row that matches the common ranges.
                    mWhereClause = " "
                    mTitle = "OCC Full Details Register "
                Case 6
                    mTitle = "OCC not despatched Register "
                    ' The not-despatched register has no date column to complete, so it is not in
                    ' the list that receives the despatch-date range.
                    mWhereClause = " and " & GetIsNullForSQL() & "(a.status,0) <>8 and despatched=0 and a.despatchdate is null "
                Case 7
                    ' mEndOccDt acts as a cutoff here. A row received after the end OCC date still
                    ' counts as not received, for example one with RecDate one day past mEndOccDt.
                    mWhereClause = " and " & GetIsNullForSQL() & "(a.status,0) = 11 and despatched = 1 and  a.returned<>1 " & _
                    " and  (a.received = 0 or (a.received = 1 and a.RecDate > '" & GetDateStringForSQL(mEndOccDt, False) & "')) " & _
                    "  and a.receiveauthorised=0 and a.despatchdate "
                    mTitle = "OCC Despatched but not received Register "
                Case 8
                    ' Status must be 5 or 7 here, and the fragment ends on a.recdate, which the
                    ' despatch-date range below completes.
                    mWhereClause = "  and a.status in (5,7) and a.receiveauthorised = 1 and  a.received =1 and a.returned<>1  and a.realised=0 and a.recdate "
                    mTitle = "OCC Received but not realised Register "
                Case 9
                    mTitle = ""
                    ' Register 9 ends on a complete condition with no trailing column, so it is
                    ' left out of the despatch-date list below.
                    mWhereClause = " and a.realised=0 and a.received =1 "
                    mTitle = "OCC Realised Not Credited Register "
                Case 10
                    mTitle = ""
                    ' The returned register adds no date here. For program 12301 its return-date
                    ' range comes from mFromReturnDt and mToReturnDt inside its own SELECT.
                    mWhereClause = "  and " & GetIsNullForSQL() & "(a.status,0) = 10   and a.returned=1 "
                    mTitle = "OCC Returned(Unpaid) Register "
                Case 11
                    mTitle = ""
                    ' A row still counts as not realised or not returned when its realise or
                    ' return date falls after mEndOccDt, so the register shows the position as of
                    ' the end OCC date.
                    mWhereClause = " and a.despatched =1 and " & GetIsNullForSQL() & "(a.status,0) <> 8 and (a.realised =0 " & _
                                   "or (a.realised=1 and a.realiseDate > '" & GetDateStringForSQL(mEndOccDt, False) & "')) and " & _
                                      "(a.returned = 0 or (a.returned=1 and a.returndate > '" & GetDateStringForSQL(mEndOccDt, False) & "')) and a.despatchdate "
                    mTitle = "OCC Despatched Not Realised Register "
                Case 12
                    ' Only rows with status 8 and a cancel date are listed; registers 6 and 11
                    ' exclude status 8.
                    mWhereClause = " and a.canceldate is not null and " & GetIsNullForSQL() & "(a.status,0) =8 "
                    mTitle = "OCC Cancelled Register "
            End Select
            ' mST becomes the subtitle that follows mTitle in the report heading, for example "
            ' Occ Year 1 To 9, Occ No 1 To 500, ...". The dates and amounts here take the current
            ' culture's default string form.
            mST = " Occ Year " & mStartYear & " To " & mEndYear & ", Occ No " & mStartNumber & " To " & mEndNumber & _
                     ", Occ Date " & mStartOccDt & " To " & mEndOccDt & ", A/c No " & mStartAcNo & " To " & mEndAcNo & _
                     ", Occ Amount " & mStartAmt & " To " & mEndAmt

            ' This list must match the cases above whose fragment ends in a column name. Adding a
            ' register to one list without the other leaves either an incomplete predicate or a
            ' date range that is never applied.
            Select Case mOccRegister
                Case 2, 3, 4, 7, 8, 11
                    mWhereClause = mWhereClause & " between '" & GetDateStringForSQL(mStartDesDt, False) & "' and '" _
                        & GetDateStringForSQL(mEndDesDt, False) & "' "
                    mST = mST & ", Desatched Date " & mStartDesDt & " To " & mEndDesDt
            End Select
            ' mStartDespBank and mEndDespBank carry a branch range when mBankBranch is 1 and a
            ' bank-name range when it is 2. Val turns a branch code such as "5" into 5, and an
            ' empty string into 0. Any other mBankBranch value adds no sender filter.
            If mBankBranch = 1 Then
                mWhereClause = mWhereClause & " and ((a.sendbranchcode between " & Val(mStartDespBank) & _
                                " and " & Val(mEndDespBank) & ") ) "
                mTitle = mTitle & " (Own Branch) "
                mST = mST & ", Sender Branch " & mStartDespBank & " To " & mEndDespBank
            ElseIf mBankBranch = 2 Then
                ' Names are compared as text, with single quotes doubled. A row with a non-null
                ' sendtoselfbranch is kept even when its bank name is outside the range.
                mWhereClause = mWhereClause & " and a.sendbankcode =999999 and ((a.sendbankname between '" & Replace(mStartDespBank, "'", "''") & _
                                "' and '" & Replace(mEndDespBank, "'", "''") & "') or a.sendtoselfbranch is not null) "
                mTitle = mTitle & " (Other Bank List) "
                mST = mST & ", Sender Bank '" & mStartDespBank & "' To '" & mEndDespBank & "' "
            ElseIf mBankBranch = 3 Then
                ' Mode 3 keeps rows whose sendbankcode is set and is neither 999998 nor 999999. It
                ' adds no subtitle text.
                mWhereClause = mWhereClause & " and " & GetIsNullForSQL() & "(a.sendbankcode,0) <> 999998 and  " & _
                               GetIsNullForSQL() & "(a.sendbankcode,0) <> 999999  and  a.sendbankcode is not null "
                mTitle = mTitle & " (Other Bank) "
            End If
            ' Program 12301 uses a wide SELECT joined to occobcreceive and branchmaster. It
            ' exposes the aliases code, onumber, occdate and macno, which the ORDER BY clauses
            ' below depend on.
            If mProgId = 12301 Then

                Select Case mOccRegister
                    Case 10
                        ' The returned register also joins returnreason for English reason text
                        ' and restricts a.returndate to mFromReturnDt To mToReturnDt. Unlike the
                        ' other SELECT, it has no BatchNo column.
                        mSql = "select b.callingcode," & _
                            "b.code as code," & _
                            "a.occno as onumber," & _
                            "a.occdate as occdate," & _
                            "a.occamount," & _
                            "a.purchaseamount," & _
                            "a.purchasedate, " & _
                            " a.commission,a.postage,a.despatchdate,a.chqddno,a.chqdddate, " & _
                            " a.sendbranchcode,f.name as whtosend, " & _
                            " e.creditamount,a.recdate,e.receiveamount,e.commission as recComm, e.postage as recpostage,e.exchange as recexchange, " & _
                            " e.advicedate,d.name,e.schedulenumber,e.scheduletype, " & _
                            " a.draweebank,a.draweebranch,a.interest,a.overedueinterest,a.remark, a.recremark, " & _
                            " c.alphacode,a.acno as macno,  a.realisedate as realdate, " & _
                            " a.sendbankname as sendbankname, a.sendbranchname as sendbranchname,a.status, " & _
                            " a.returned,  a.receiveauthorised , a.despatched, a.recchqddind, a.realised, " & _
                            " e.chequenumber as RecChqNo, e.chequedate as RecChqDt, " & _
                            " (select name from clearingbanks where code =e.clgbankcode and citycode =" & mCityCode & ") as clgBank, " & _
                            " (select name from clearingbranches where bankcode =e.clgbankcode and code =e.clgbranchcode and citycode =" & mCityCode & _
                            ") as clgBranch, " & _
                            " a.canceldate," & _
                            " a.returndate,c.CurrencyCode,a.realiseamount,a.realisedate,r.reasonhead,a.indicator " & _
                            " from occ a " & _
                            " LEFT OUTER JOIN returnreason r on r.code = a.returnreason and UPPER(r.LangId)='EN-US' " & _
                            " LEFT OUTER JOIN occobcreceive e ON a.branchcode=e.branchcode AND a.type=e.billtype AND " & _
                            "a.occno=e.occobcno AND a.year=e.receiveyear AND " & GetIsNullForSQL() & "(e.status,0)<>9  " & _
                            " LEFT OUTER JOIN branchmaster f ON a.sendbranchcode=f.code " & _
                            " , billscontrol b, accounttype c, accounts d  Where c.CurrencyCOde = d.CurrencyCode and a.Type = b.Code And a.acno = d.acno And d.AcType = c.Code " & _
                            " and a.type in(" & OccType & ")" & _
                            " and a.year between " & mStartYear & " and " & mEndYear & _
                            " and a.occno between " & mStartNumber & " and " & mEndNumber & " and a.occdate between '" & _
                            GetDateStringForSQL(mStartOccDt, False) & "' and '" & GetDateStringForSQL(mEndOccDt, False) & _
                            "' " & " and a.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and a.occamount between " & mStartAmt & " and " & mEndAmt & _
                            " and a.returndate between '" & GetDateStringForSQL(mFromReturnDt, False) & _
                            "' and '" & GetDateStringForSQL(mToReturnDt, False) & "'"
                    ' The other registers return an empty reasonhead, so registers 5 and 10 can
                    ' share one template with the same columns. This SELECT also repeats the
                    ' receive-status test already used in its join.
                    Case 1, 2, 3, 4, 5, 6, 7, 8, 9, 11, 12
                        mSql = "select b.callingcode," & _
                        "b.code as code," & _
                        "a.occno as onumber," & _
                        "a.occdate as occdate," & _
                        "a.occamount," & _
                        "a.purchaseamount," & _
                        "a.purchasedate, " & _
                        " a.commission,a.postage,a.despatchdate,a.chqddno,a.chqdddate, " & _
                        " a.sendbranchcode,f.name as whtosend, " & _
                        " e.creditamount,a.recdate,e.receiveamount,e.commission as recComm, e.postage as recpostage,e.exchange as recexchange, " & _
                        " e.advicedate,d.name,e.schedulenumber,e.scheduletype, " & _
                        " a.draweebank,a.draweebranch,a.interest,a.overedueinterest,a.remark, a.recremark, " & _
                        " c.alphacode,a.acno as macno,  a.realisedate as realdate, " & _
                        " a.sendbankname as sendbankname, a.sendbranchname as sendbranchname,a.status, " & _
                        " a.returned,  a.receiveauthorised , a.despatched, a.recchqddind, a.realised, " & _
                        " e.chequenumber as RecChqNo, e.chequedate as RecChqDt, " & _
                        " (select name from clearingbanks where code =e.clgbankcode and citycode =" & mCityCode & ") as clgBank, " & _
                        " (select name from clearingbranches where bankcode =e.clgbankcode and code =e.clgbranchcode and citycode =" & mCityCode & _
                        ") as clgBranch, " & _
                        " a.canceldate," & _
                        " a.returndate,c.CurrencyCode,a.realiseamount,a.realisedate ,'' reasonhead,e.BatchNo,a.indicator " & _
                        " from occ a " & _
                        " LEFT OUTER JOIN occobcreceive e ON a.branchcode=e.branchcode AND a.type=e.billtype AND " & _
                        "a.occno=e.occobcno AND a.year=e.receiveyear and " & GetIsNullForSQL() & "(e.status,0) <> 9 " & _
                        " LEFT OUTER JOIN branchmaster f ON a.sendbranchcode=f.code " & _
                        " , billscontrol b, accounttype c, accounts d  Where c.CurrencyCOde = d.CurrencyCode and a.Type = b.Code And a.acno = d.acno And d.AcType = c.Code   " & _
                        " and a.type in (" & OccType & ")" & _
                        " and a.year between " & mStartYear & " and " & mEndYear & _
                        " and a.occno between " & mStartNumber & " and " & mEndNumber & " and a.occdate between '" & _
                        GetDateStringForSQL(mStartOccDt, False) & "' and '" & GetDateStringForSQL(mEndOccDt, False) & _
                        "' " & " and a.acno between " & mStartAcNo & " and " & mEndAcNo & _
                        " and a.occamount between " & mStartAmt & " and " & mEndAmt & " and " & GetIsNullForSQL() & "(e.status,0) <> 9 "
                End Select

            ElseIf mProgId = 12312 Then
                ' Program 12312 has a narrower SELECT only for registers 2, 3 and 4. Each one
                ' filters out accounts with status 9 instead of joining receive and branch data.
                If mOccRegister = 2 Then

                    mSql = " select a.OCCDate,a.OCCNo,a.Year,a.Acno,Ac.Name,a.Drawername,a.Draweebank,a.DraweeBranch, " & _
                            " a.SendBankName,a.SendBranchName,  " & _
                             "a.OccAmount,a.Commission,a.Postage,a.Remark,'' as DavaPend,Ac.AcType ,at.AlphaCode, a.ChqDDNo ,a.indicator " & _
                            "   from OCC a,Accounts ac,AccountType at  " & _
                            "  where a.acno = ac.acno and  " & _
                            GetIsNullForSQL() & "(ac.Status,0) <> 9  and ac.Actype = at.Code  " & _
                            "      and a.type in (" & OccType & ")" & _
                            " and a.year between " & mStartYear & " and " & mEndYear & _
                            " and a.occno between " & mStartNumber & " and " & mEndNumber & " and a.occdate between '" & _
                            GetDateStringForSQL(mStartOccDt, False) & "' and '" & GetDateStringForSQL(mEndOccDt, False) & _
                            "' " & " and a.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and a.occamount between " & mStartAmt & " and " & mEndAmt

                ElseIf mOccRegister = 3 Then
                    mSql = " select a.Commission, a.postage, a.OCCDate,a.OCCNo,a.Year,a.Acno,Ac.Name,a.Chqddno,a.Chqdddate,a.Drawername,a.Draweebank, " & _
                            " a.SendBankName,a.SendBranchName," & _
                            "a.OccAmount,Ac.AcType ,at.AlphaCode,a.indicator  from OCC a,Accounts ac,AccountType at " & _
                            " where a.acno = ac.acno and  " & _
                            GetIsNullForSQL() & "(ac.Status,0) <> 9  and ac.Actype = at.Code  " & _
                            "  and a.type in ( " & OccType & ")" & _
                            " and a.year between " & mStartYear & " and " & mEndYear & _
                            " and a.occno between " & mStartNumber & " and " & mEndNumber & " and a.occdate between '" & _
                            GetDateStringForSQL(mStartOccDt, False) & "' and '" & GetDateStringForSQL(mEndOccDt, False) & _
                            "' " & " and a.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and a.occamount between " & mStartAmt & " and " & mEndAmt
                ElseIf mOccRegister = 4 Then
                    ' This is an inner join to OCCOBCReceive, so only OCC rows that have a
                    ' matching receive row are listed for register 4.
                    mSql = "  Select a.RealiseDate,a.Chqddno, a.occNo,a.Year,a.occDate,ac.Acno,Ac.Name,  " & _
                            " a.Drawername,a.Draweebank,a.DraweeBranch,a.SendBankName,a.SendBranchName, " & _
                            "a.OccAmount,a.Commission,  " & _
                            " a.ReturnDate,a.RealiseAMount,a.Postage,o.ReceiveBy,o.ScheduleNumber ,at.Alphacode,at.Code,a.indicator  " & _
                            " from Occ a,Accounts ac,OCCOBCReceive O,AccountType at  " & _
                            " where  a.acno = ac.acno and " & GetIsNullForSQL() & "(ac.status,0) <> 9" & _
                            " and at.code = ac.actype and   " & _
                            " a.occNo = o.occobcNo and a.year = receiveyear and a.Type = o.billType" & _
                            " and a.BranchCode = o.BranchCode   " & _
                            " and a.type in (" & OccType & ") and a.year between " & mStartYear & " and " & mEndYear & _
                            " and a.occno between " & mStartNumber & " and " & mEndNumber & " and a.occdate between '" & _
                            GetDateStringForSQL(mStartOccDt, False) & "' and '" & GetDateStringForSQL(mEndOccDt, False) & _
                            "' " & " and a.acno between " & mStartAcNo & " and " & mEndAcNo & _
                            " and a.occamount between " & mStartAmt & " and " & mEndAmt
                End If

            End If
            ' The register conditions are appended after the program's SELECT. Each fragment's
            ' leading " and" continues the SELECT's WHERE.
            mSql = mSql & " " & mWhereClause
            ' mOptions 1 keeps purchased rows and 2 keeps unpurchased rows, and both also add a
            ' word to the title. Any other value keeps both kinds.
            Select Case mOptions
                Case 1
                    mSql = mSql & " and a.ispurchased =1"
                    mTitle = mTitle & " Purchased "
                Case 2
                    mSql = mSql & " and a.ispurchased =0"
                    mTitle = mTitle & " Not-Purchased "
            End Select
            ' Unless mBranchCode equals HOBRANCHCODE, the rows are limited to that branch; for
            ' HOBRANCHCODE every branch is included.
            If mBranchCode <> HOBRANCHCODE Then
                mSql = mSql & " and a.branchcode =" & mBranchCode
            End If
            ' Ordering uses the aliases from the 12301 SELECT. Register 4 also sorts on
            ' realisation date, and an mdataselection outside 1 to 4 adds no ORDER BY.
            If mProgId = 12301 Then
                If mdataselection = 1 Then
                    If mOccRegister = 4 Then
                        mSql = mSql & " order by macno,a.realisedate,occdate,code,onumber"
                    Else
                        mSql = mSql & " order by macno,occdate,code,onumber"
                    End If

                ElseIf mdataselection = 2 Then
                    If mOccRegister = 4 Then
                        mSql = mSql & " order by a.realisedate, occdate,code,onumber"
                    Else
                        mSql = mSql & " order by occdate,code,onumber"
                    End If

                ElseIf mdataselection = 3 Then
                    If mOccRegister = 4 Then
                        mSql = mSql & " order by sendbankname,sendbranchname,a.realisedate,occdate,code,onumber"
                    Else
                        mSql = mSql & " order by sendbankname,sendbranchname,occdate,code,onumber"
                    End If

                ElseIf mdataselection = 4 Then
                    If mOccRegister = 4 Then
                        mSql = mSql & " order by code,onumber,a.realisedate"
                    Else
                        mSql = mSql & " order by code,onumber"
                    End If

                End If
                ' The query is logged only after it runs. A failing query goes to the outer
                ' handler and is rethrown through LANVOVEXError.
                mOcc = OpenDataTable(mSql, "", True)
                AddToLog("GetOCCRegister", mSql)
                ' An empty result is the one case that reports "no data" to the caller through
                ' blndata = False.
                If mOcc.Rows.Count <= 0 Then
                    blndata = False
                    GetOCCRegister = Nothing
                    Exit Function
                End If
                ' The twelve 12301 registers share three templates: 279 for the booking and
                ' despatch lists, 280 for the receive and realise lists, and 90 for full details
                ' and returns. The visibility switches further down assume these groupings.
                If mOccRegister = 1 OrElse mOccRegister = 2 OrElse mOccRegister = 6 OrElse mOccRegister = 7 _
                    OrElse mOccRegister = 11 OrElse mOccRegister = 12 Then

                    If objCR.GetReport(279, RptFileTypeEnum.Crystal, True) = False Then
                        GetOCCRegister = Nothing : Exit Function
                    End If
                ElseIf mOccRegister = 3 OrElse mOccRegister = 4 OrElse mOccRegister = 8 OrElse mOccRegister = 9 Then
                    If objCR.GetReport(280, RptFileTypeEnum.Crystal, True) = False Then
                        GetOCCRegister = Nothing : Exit Function
                    End If
                ElseIf mOccRegister = 5 OrElse mOccRegister = 10 Then
                    If objCR.GetReport(90, RptFileTypeEnum.Crystal, True) = False Then
                        GetOCCRegister = Nothing : Exit Function
                    End If
                End If
            ElseIf mProgId = 12312 Then
                ' Program 12312 always sorts by OCC number and uses a separate template for each
                ' of its three registers.
                mSql = mSql & " Order by a.OCCNo "
                mOcc = OpenDataTable(mSql, "", True)
                AddToLog("GetOCCRegister", mSql)
                If mOcc.Rows.Count <= 0 Then
                    blndata = False
                    GetOCCRegister = Nothing
                    Exit Function
                End If
                If mOccRegister = 2 Then
                    If objCR.GetReport(9181, RptFileTypeEnum.Crystal, True) = False Then
                        GetOCCRegister = Nothing : Exit Function
                    End If
                ElseIf mOccRegister = 3 Then
                    If objCR.GetReport(9180, RptFileTypeEnum.Crystal, True) = False Then
                        GetOCCRegister = Nothing : Exit Function
                    End If
                ElseIf mOccRegister = 4 Then
                    If objCR.GetReport(9182, RptFileTypeEnum.Crystal, True) = False Then
                        GetOCCRegister = Nothing : Exit Function
                    End If
                End If
            Else
                ' Any program id other than 12301 or 12312 ends here, so mSql is never run.
                Return Nothing
            End If

            ' Any exception while binding or formatting is caught by this inner handler and not
            ' rethrown. The report is still returned with blndata = True.
            Try
                With objCR.m_Report
                    ' The query result is bound to the template's first table, so the template's
                    ' fields must match the column names the SELECT produces.
                    .Database.Tables(0).SetDataSource(mOcc)

                    ' The header, user and system-time texts are set on named text objects. A name
                    ' missing from the template throws, which skips the rest of the formatting.
                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbk"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = gStrRepHeader

                    CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "User Id : " & userid & " / " & terminalid

                    ' The print stamp uses the machine clock in fixed dd/MM/yyyy and HH:mm
                    ' formats, not the working date.
                    CType(.ReportDefinition.Areas("PageFooterArea1").Sections(0).ReportObjects("txtSysdate"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = "System Date : " & Today.ToString("dd/MM/yyyy") & " Time : " & Now.ToString("HH:mm")
                    If mProgId = 12312 Then
                        ' Program 12312 takes its whole title from the caller. The other program
                        ' joins the title, the subtitle and the working date, for example "OCC
                        ' Received Register  Purchased  Occ Year ... , As On " followed by the
                        ' date.
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mStrTitleNew
                    Else
                        CType(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), CrystalDecisions.CrystalReports.Engine.TextObject).Text = mTitle & mST & ", As On " & mWorkingDate.ToString("dd/MM/yyyy")
                        ' Registers 3 and 8 share template 280 with 4 and 9, so their receive-date
                        ' and credit-amount columns and totals are hidden. Registers 4 and 9 turn
                        ' those same objects back on.
                        If mOccRegister = 3 Or mOccRegister = 8 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text18").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text17").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("recdate1").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("CreditAmount1").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("ReportFooterArea1").Sections(0).ReportObjects("SumOfCreditAmount1").ObjectFormat.EnableSuppress = True
                            ' Only the 12301 received register shows the group sections and a
                            ' running total instead of the received amount and its sum.
                            If mProgId = 12301 Then
                                If mOccRegister = 3 Then
                                    .ReportDefinition.Areas("GroupHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                                    .ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                                    .ReportDefinition.ReportObjects("receiveamount1").ObjectFormat.EnableSuppress = True
                                    .ReportDefinition.ReportObjects("Sumofreceiveamount1").ObjectFormat.EnableSuppress = True
                                    .ReportDefinition.ReportObjects("RTotal01").ObjectFormat.EnableSuppress = False
                                End If
                            End If
                            .ReportDefinition.Areas("GroupFooterArea1").Sections(0).ReportObjects("SumOfCreditAmount2").ObjectFormat.EnableSuppress = True
                        ElseIf mOccRegister = 4 Or mOccRegister = 9 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text18").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text17").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("recdate1").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("CreditAmount1").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("ReportFooterArea1").Sections(1).ReportObjects("SumOfCreditAmount1").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("GroupFooterArea1").Sections(1).ReportObjects("SumOfCreditAmount2").ObjectFormat.EnableSuppress = False
                        ElseIf mOccRegister = 12 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text8").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("canceldate1").ObjectFormat.EnableSuppress = False
                        End If
                        ' This second chain works on whole sections, after the object-level
                        ' switches above. Register 9 therefore ends with its main sections hidden,
                        ' even though its columns were just made visible.
                        If mOccRegister = 4 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                            .ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = False
                        ElseIf mOccRegister = 8 Or mOccRegister = 9 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("GroupFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                            .ReportDefinition.Areas("ReportFooterArea1").Sections(0).SectionFormat.EnableSuppress = True
                        ElseIf mOccRegister = 5 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("reasonhead1").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text20").ObjectFormat.EnableSuppress = True
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = True
                        ElseIf mOccRegister = 10 Then
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("Text16").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("reasonhead1").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("text20").ObjectFormat.EnableSuppress = False
                            .ReportDefinition.Areas("DetailArea1").Sections(0).ReportObjects("returndate1").ObjectFormat.EnableSuppress = False
                        End If
                    End If
                End With
            Catch ex As Exception
            End Try

            blndata = True
            ' The returned object is the document held by objCR, already bound to the data and
            ' formatted.
            GetOCCRegister = objCR.m_Report
            Exit Function
        Catch ex As Exception
            ' Failures in validation, query building, reading data or loading the template are
            ' wrapped by LANVOVEXError with the method name and g_modName before being rethrown.
            Throw LANVOVEXError(ex, "GetOCCRegister", g_modName, True)

        End Try

    End Function

    ''' <summary>
    ''' The result is used directly inside "in (...)". Each comma-separated item is either kept as a
    ''' quoted string with its inner quotes doubled, or rewritten as an integer. Any other item
    ''' makes the whole result Nothing.
    ''' </summary>
    Private Shared Function BuildTypeList(ByVal list As String) As String
        ' A null, empty or whitespace-only list comes back unchanged, not as Nothing, so the
        ' caller does not reject it.
        If String.IsNullOrWhiteSpace(list) Then Return list
        Dim parts As New System.Collections.Generic.List(Of String)
        ' Splitting is done on every comma, even inside quotes. So "'a,b'" becomes "'a" and "b'",
        ' neither of which is a quoted item, and both fail.
        For Each item As String In list.Split(","c)
            Dim value As String = item.Trim()
            Dim number As Decimal
            ' An item counts as quoted only if it is at least two characters long and starts and
            ' ends with a quote. For example "'A'B'" becomes "'A''B'", and "''" stays "''".
            If value.Length >= 2 AndAlso value.StartsWith("'") AndAlso value.EndsWith("'") Then
                parts.Add("'" & value.Substring(1, value.Length - 2).Replace("'", "''") & "'")
            ElseIf Decimal.TryParse(value, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture, number) Then
                parts.Add(number.ToString(System.Globalization.CultureInfo.InvariantCulture))
            Else
                ' One bad item, including an empty one from "1,,2", rejects the whole list.
                Return Nothing
            End If
        Next
        ' The items are rejoined in their original order with plain commas, for example " 03 , 'X'
        ' " becomes "3,'X'".
        Return String.Join(",", parts)
    End Function
#End Region

End Class
