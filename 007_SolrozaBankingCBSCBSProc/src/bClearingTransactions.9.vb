' Business-layer clearing routines on the partial bClearingTransactions class: grouping pending
' clearing records into numbered lots, deciding whether credit posting must go through a city's
' service branch, running post and release over a list of branches, and importing outward clearing
' entries from fixed-width file text. Most methods create a data-access object, delegate to it,
' and rethrow any exception wrapped by LANVOVEXError. Lists exchanged with the client are strings
' whose records end with "|" and whose fields are split by "^". File import takes two steps:
' ProcessingClgThroughFileData validates lines and emits voucher data that
' MarkEntriesThroughFileData later parses and inserts, both using this object's own transaction
' properties as working state.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.ConnectionFactory
Imports Solroza.Banking.CBS.Functions
Imports Solroza.Banking.CBS.DAL
Imports Solroza.Banking.CBS.Interface.TransactionObjects.Transaction
Imports Microsoft.VisualBasic.Compatibility

Partial Public Class bClearingTransactions
    Inherits BusinessCommon

#Region " ** Interface for VB6 ** "

    'Event which will be raised to the client

#End Region

#Region " ** Property statements to encapsulate business functionality ** "
    ''' <summary>
    ''' Cuts each listed date's pending records into lots no larger than the city lot size for this
    ''' clearing type. It inserts one lot master row per lot and stamps the lot number and working
    ''' date back onto that lot's records. Returns the result of the last record save only; with an
    ''' empty date list it does nothing and returns False.
    ''' </summary>
    Public Function GenerateLotEntry(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal strLotDates As String, ByVal iUser As Integer, Optional ByVal blnIsClearingThroughServiceBranch As Boolean = False) As Boolean

        Dim blnOK As Boolean
        Dim VarLotArray As Object, VarTmpAry As Object
        Dim iLotSize As Integer, WkDate As Object, lngTmpTotalRec As Integer, lngTmpTotal As Decimal
        Dim iCityLotSize As Integer
        Dim intTmpLotNo As Short, lngTmpFlag1 As Integer, lngTmpFlag2 As Integer
        Dim dClearingTr As dClearingTransactions
        Dim rcdOK As Boolean, row As DataRow
        Dim NewLotNo As Integer
        Dim LotMaster As bLotMaster
        Dim dBranch As dBranchMaster
        Dim cLotData As DataTable, rowLot As DataRow

        Try

            dClearingTr = New dClearingTransactions
            LotMaster = New bLotMaster
            dBranch = New dBranchMaster
            ' The branch row supplies the city code; if the branch is not found, iLotSize stays 0
            ' and the check below stops the run.
            cLotData = dBranch.GetRecord(lgBranchId, Nothing)
            If cLotData.Rows.Count > 0 Then
                iLotSize = GetLotSize(intClgTp, CShort(cLotData.Rows(0)("CityCode")))
            End If
            ' A zero lot size comes from a missing branch, a missing city or a clearing type
            ' GetLotSize does not map. It would make every lot empty, so the run is refused with
            ' Msg0365.
            If iLotSize = 0 Then
                rcdOK = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0365") & "|"
                Return False
            End If
            cLotData = Nothing

            ' The configured size is kept here so each date starts from it again, because iLotSize
            ' is shrunk for short and final lots.
            iCityLotSize = iLotSize
            WkDate = FetchWorkingDate(lgBranchId)

            'lotdates are seperated by | as delimiter and stored in ascending order from dgLot

            If strLotDates = "" Then
                'nothing to do list empty
            Else
                ' Each entry ends with "|", so the piece after the last delimiter is empty and the
                ' loop stops one short of UBound.
                VarLotArray = Split(strLotDates, "|")

                For intTmpLotNo = 0 To UBound(VarLotArray) - 1

                    ' Fields by position: 0 is the transaction date, 1 is the cursor whose value
                    ' less one is passed to the record query, and 3 is the number of records to
                    ' put into lots.
                    VarTmpAry = Split(VarLotArray(intTmpLotNo), "^")

                    lngTmpTotalRec = Val(VarTmpAry(3)) 'Total_Rec
                    lngTmpFlag1 = Val(VarTmpAry(1)) 'flag1
                    lngTmpFlag2 = Val(VarTmpAry(2)) 'flag2
                    iLotSize = iCityLotSize

                    ' The first lot is capped at the record count; for example, 30 records with a
                    ' city lot size of 50 give a single lot of 30.
                    If lngTmpTotalRec <= iLotSize Then
                        iLotSize = lngTmpTotalRec
                    End If

                    Do While True
                        With LotMaster
                            lngTmpTotal = 0
                            .TrnDate = VarTmpAry(0)
                            .BranchCode = lgBranchId
                            .ClgType = intClgTp

                            ' Asks the data layer for the next iLotSize records of this date past
                            ' the cursor. An empty result ends this date even if the expected
                            ' count has not been reached.
                            cLotData = dClearingTr.GetStart_EndAutoNoForLot(intClgTp, lgBranchId, VarTmpAry(0), iLotSize, lngTmpFlag1 - 1, blnIsClearingThroughServiceBranch)
                            If cLotData.Rows.Count <= 0 Then
                                Exit Do
                            End If

                            .StRecNo = CInt(cLotData.Rows(0)("Auto"))
                            .TotalRcds = iLotSize
                            ' The first row's Auto becomes the lot start and the last row's Auto
                            ' its end. That last Auto also becomes the new cursor, and every
                            ' Amount is added to the lot total.
                            For Each row In cLotData.Rows
                                .EndRecNo = CInt(row("Auto"))
                                lngTmpFlag1 = .EndRecNo
                                lngTmpTotal += row("Amount")
                            Next
                            .Amount = lngTmpTotal
                            ' Advancing the cursor by one means the next query receives this lot's
                            ' last Auto (cursor minus one), so the following lot continues after
                            ' it.
                            lngTmpFlag1 += 1
                            .LotDate = WkDate
                            .Operator_Renamed = iUser
                            blnOK = .InsertUpdateRecord(DataUpdateEnum.Insert)
                            ' The lot number assigned by the insert is read back here and written
                            ' onto every record of the lot below.
                            NewLotNo = .Auto_Renamed
                            NotifyMessage = NotifyMessage & String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0366"), CObj(NewLotNo), CObj(cLotData.Rows.Count)) & "|"

                            For Each rowLot In cLotData.Rows
                                rowLot("LotNo") = NewLotNo
                                rowLot("LotDate") = WkDate
                            Next

                            ' Saves the whole modified table in one call. Its result overwrites
                            ' blnOK, so only the final save decides the return value.
                            blnOK = dClearingTr.InsertUpdateRecord(cLotData)

                            ' Worked example: 120 records with lot size 50 leave 70 after lot one
                            ' and 20 after lot two, which drops the size to 20. After lot three
                            ' the count reaches 0 and the date is finished.
                            lngTmpTotalRec = lngTmpTotalRec - iLotSize
                            If lngTmpTotalRec <= 0 Then
                                Exit Do
                            End If

                            If lngTmpTotalRec <= iLotSize Then
                                iLotSize = lngTmpTotalRec
                            End If

                        End With
                    Loop

                Next intTmpLotNo

                GenerateLotEntry = blnOK

            End If


        Catch ex As Exception
            ' Any failure, including a date entry with fewer than four fields, is rethrown wrapped
            ' with the method and module name.
            Throw LANVOVEXError(ex, "GenerateLotEntry", gModuleName)
        Finally
            dClearingTr = Nothing
            cLotData = Nothing
            LotMaster = Nothing
            dBranch = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Maps a clearing type to the matching lot size column of the city record. Returns 0 when the
    ''' city is not found or the type is none of the six handled, which GenerateLotEntry treats as a
    ''' refusal.
    ''' </summary>
    Public Function GetLotSize(ByVal intClgType As Short, ByVal intCityCode As Short) As Integer
        Dim dCities As bCities
        Try
            dCities = New bCities

            If dCities.GetRecord(intCityCode) Then
                If intClgType = ClearingTypesEnum.Instrument Then
                    GetLotSize = dCities.ClgType1Lotsize
                ElseIf intClgType = ClearingTypesEnum.ACH_Debit Then
                    GetLotSize = dCities.ClgType2Lotsize
                ElseIf intClgType = ClearingTypesEnum.ACH_Credit Then
                    GetLotSize = dCities.ClgType3Lotsize
                ElseIf intClgType = ClearingTypesEnum.Back_Value_Clearing Then
                    GetLotSize = dCities.ClgType4Lotsize
                ElseIf intClgType = ClearingTypesEnum.Emergency_Clearing_Dr Then
                    GetLotSize = dCities.ClgType5Lotsize
                ElseIf intClgType = ClearingTypesEnum.Emergency_Clearing_Or Then
                    GetLotSize = dCities.ClgType6Lotsize
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLotSize", gModuleName)
        Finally
            dCities = Nothing
        End Try
    End Function
	''' <summary>
	''' Pass-through to the data layer that only adds error wrapping.
	''' </summary>
	Public Function CreateView_RtnRcdSet(ByVal strViewName As String, ByVal strCrVwQry As String) As DataTable

        Dim dClearing As New dClearingTransactions
        Try
            CreateView_RtnRcdSet = dClearing.CreateView_RtnRcdSet(strViewName, strCrVwQry)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CreateView_RtnRcdSet", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Decides whether a branch may post clearing for its city and whether it does so through the
    ''' service branch. It returns the city code and the service-branch flag through ByRef
    ''' parameters. Returns False without a message when the branch or city record is missing or
    ''' intPst_Cr is neither posting mode.
    ''' </summary>
    Public Function ProceedForPosting_Cr(ByVal intPst_Cr As ClearingPostCreditEnum, ByVal lgBranchId As Integer, ByRef blnThruServBr As Boolean, ByRef intCityCd As Short, ByRef strErr As String, ByVal pForDate As Date) As Boolean

        Dim blnRtnResult As Boolean, intCityCode As Short, lngNodalBrCode As Integer
        Dim dCities As bCities
        Dim dBranchMaster As bBranchMaster


        Try
            dCities = New bCities
            dBranchMaster = New bBranchMaster
            blnRtnResult = dBranchMaster.GetRecord(lgBranchId)
            If blnRtnResult Then
                intCityCode = dBranchMaster.CityCode
                intCityCd = intCityCode
                blnRtnResult = dCities.GetRecord(intCityCode)
                If blnRtnResult Then
                    lngNodalBrCode = dCities.NodalBranchCode

                    ' Debit-side posting follows the city's PostingByServiceBr setting. When that
                    ' setting is on, only the city's nodal branch may proceed, and any other
                    ' branch gets Msg0367.
                    If intPst_Cr = ClearingPostCreditEnum.Post_by_Dr Then

                        If dCities.PostingByServiceBr = YesNoEnum.Yes Then

                            If lngNodalBrCode <> lgBranchId Then
                                ProceedForPosting_Cr = False
                                strErr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0367") & "|"
                                Return False
                            End If
                            blnThruServBr = True
                            Return True
                        Else
                            blnThruServBr = False
                            Return True
                        End If

                    End If

                    ' Credit-side posting follows CreditByServiceBr instead, with the same
                    ' nodal-branch rule and Msg0368.
                    If intPst_Cr = ClearingPostCreditEnum.Post_by_Cr Then
                        If dCities.CreditByServiceBr = YesNoEnum.Yes Then
                            If lngNodalBrCode <> lgBranchId Then
                                ProceedForPosting_Cr = False
                                strErr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0368") & "|"
                                Return False
                            End If
                            blnThruServBr = True
                            Return True
                        Else
                            blnThruServBr = False
                            Return True
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProceedForPosting_Cr", gModuleName)
        Finally
            dCities = Nothing
            dBranchMaster = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Delegates to the data layer; the optional BranchCode is forwarded as 0 when omitted.
    ''' </summary>
    Public Function GetBranchWiseTotalListForPost_Cr(ByVal iCityCode As Short, ByVal intPst_Cr As ClearingPostCreditEnum, ByVal intClgTp As Short, ByVal vrClgDate As Object, Optional ByVal BranchCode As Long = 0) As DataTable

        Dim dsResult As DataTable
        Dim dClearing As dClearingTransactions

        Try
            dClearing = New dClearingTransactions


            dsResult = dClearing.GetBranchWiseTotalListForPost_Cr(iCityCode, intPst_Cr, intClgTp, vrClgDate, BranchCode)
            Return dsResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchWiseTotalListForPost_Cr", gModuleName)
        Finally
            dClearing = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Runs PostClearing for each branch code in a "|"-terminated list and passes Nothing as the
    ''' clearing type when All_ is chosen. Only the last branch's result decides the return value.
    ''' An empty list leaves Msg0369 in ErrorStr and returns False.
    ''' </summary>
    Public Function PostClearingThruServiceBrGlobally(ByVal strBranchIDs As String, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean
        Dim blnRtnResult As Boolean
        Dim lgBranchId As Integer
        Dim iCnt As Integer
        Dim varBrCode As Object

        Try
            If strBranchIDs <> "" Then
                varBrCode = Split(strBranchIDs, "|")

                ' The upper bound minus one skips the empty piece after the trailing delimiter.
                For iCnt = 0 To UBound(varBrCode) - 1
                    lgBranchId = CInt(varBrCode(iCnt))
                    If intClgTp = ClearingTypesEnum.All_ Then
                        blnRtnResult = PostClearing(lgBranchId, vrClgDate, Nothing, Nothing)
                    Else
                        blnRtnResult = PostClearing(lgBranchId, vrClgDate, intClgTp, Nothing)
                    End If
                Next iCnt
                If blnRtnResult = True Then
                    PostClearingThruServiceBrGlobally = True
                    Return True
                End If
            Else
                PostClearingThruServiceBrGlobally = False
                ErrorStr = "Please select the branch|"
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0369") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostClearingThruServiceBrGlobally", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same loop as PostClearingThruServiceBrGlobally but calls ReleaseClearing for each branch,
    ''' with the same last-result return value and empty-list message.
    ''' </summary>
    Public Function ReleaseClearingThruServiceBrGlobally(ByVal strBranchIDs As String, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean
        Dim blnRtnResult As Boolean
        Dim lgBranchId As Integer
        Dim iCnt As Integer
        Dim varBrCode As Object

        Try
            If strBranchIDs <> "" Then
                varBrCode = Split(strBranchIDs, "|")

                For iCnt = 0 To UBound(varBrCode) - 1
                    lgBranchId = CInt(varBrCode(iCnt))
                    If intClgTp = ClearingTypesEnum.All_ Then
                        blnRtnResult = ReleaseClearing(lgBranchId, vrClgDate, Nothing, Nothing)
                    Else
                        blnRtnResult = ReleaseClearing(lgBranchId, vrClgDate, intClgTp, Nothing)
                    End If
                Next iCnt
                If blnRtnResult = True Then
                    ReleaseClearingThruServiceBrGlobally = True
                    Return True
                End If
            Else
                ReleaseClearingThruServiceBrGlobally = False
                ErrorStr = "Please select the branch|"
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0369") & "|"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseClearingThruServiceBrGlobally", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Lists lock transactions for a city and posting mode, always passing False as the data
    ''' layer's third argument.
    ''' </summary>
    Public Function GetBranchWiseLockTransactionsList(ByVal iCityCode As Short, ByVal EnForPosting_Cr As ClearingPostCreditEnum) As DataTable

        Dim dsResult As DataTable
        Dim dClearing As dClearingTransactions
        Try
            dClearing = New dClearingTransactions
            dsResult = dClearing.GetLockTransactionsList(iCityCode, EnForPosting_Cr, False)
            Return dsResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchWiseLockTransactionsList", gModuleName)
        Finally
            dClearing = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Parses fixed-width outward clearing lines and validates each one through IsValid using this
    ''' object's own properties. Lines are sorted into ByRef strings of valid display rows, invalid
    ''' display rows, and valid voucher data in the layout MarkEntriesThroughFileData reads. Each
    ''' output record ends with "|", and all three outputs are cleared before parsing starts.
    ''' </summary>
    Public Function ProcessingClgThroughFileData(ByVal sToProcessData As String, ByVal intClgTp As Short, ByVal lgBranchId As Integer, ByVal intCityCode As Short, ByVal lgEntryNode As Integer, ByVal iSpr As Integer, ByRef strRtnValidTrns As String, ByRef strRtnInValidTrns As String, ByRef strRtnValidVchrData As String) As Boolean

        Dim i As Integer
        Dim blnRtnOk As Boolean
        Dim errMessage As String
        Dim rowData As String
        Dim VarRowData As Object
        Dim dateWorkingDate As Object

        errMessage = ""
        strRtnValidTrns = ""
        strRtnInValidTrns = ""
        strRtnValidVchrData = ""
        Try
            rowData = sToProcessData

            '/ TO Filter Transactions which right way Data Otherwise send to Error Grid
            VarRowData = Split(rowData, "|")

            dateWorkingDate = FetchWorkingDate(lgBranchId)

            '/ Append Data with Valid|InValid Amt Transactions.
            For i = 0 To UBound(VarRowData)

                ' The loop visits every piece, including the last. Column layout per line: 1-13
                ' account number, 14-21 cheque date, 22-35 amount, 36-42 cheque number, 43-46 bank
                ' code, 47-50 clearing branch, 51-100 drawer name.
                Acno = Val(Mid(VarRowData(i), 1, 13))
                BranchCode = lgBranchId
                TrnDate = dateWorkingDate
                CrDr = (TransactionNatureEnum.Credit)
                ClgType = intClgTp
                Particulars = "O/w Clg Through File"
                TrnType = (ClgTransTypeEnum.Unposted)
                VoucherType = (VoucherTypesEnum.Cash_Credit_Voucher)
                VoucherTakenFrom = ModuleTypesEnum.ClearingModule
                ChequeDate = Mid(VarRowData(i), 14, 8)
                ' The eight date characters are regrouped as two, two and four characters joined
                ' by hyphens, so abcdefgh becomes ab-cd-efgh.
                If ChequeDate <> "" Then ChequeDate = Mid(ChequeDate, 1, 2) & "-" & Mid(ChequeDate, 3, 2) & "-" & Mid(ChequeDate, 5, 4)
                ChequeNumber = CInt(Mid(VarRowData(i), 36, 7))
                Amount = CDec(Mid(VarRowData(i), 22, 14))
                BankCode = CInt(Mid(VarRowData(i), 43, 4))
                ClgBranch = CInt(Mid(VarRowData(i), 47, 4))
                drawername = Mid(VarRowData(i), 51, 50)


                EntryNode = lgEntryNode
                OperatorID = iSpr
                ' IsValid judges the record from the properties just set. The display row built
                ' next also reads AccountName, BankName and ClgBranchName from this object's
                ' state.
                blnRtnOk = IsValid(Nothing)


                '/ Check To avoid Invalid Amt transaations entry into DB.
                errMessage = Acno & "^" & AccountName & "^" & ChequeDate & "^" & Amount & "^" & ChequeNumber & "^" & BankCode & "^" & BankName & "^" & ClgBranch & "^" & ClgBranchName & "^" & drawername

                If blnRtnOk Then
                    strRtnValidTrns = strRtnValidTrns & errMessage & "|"
                    ' Voucher data drops the name fields, leaving seven fields in the order
                    ' MarkEntriesThroughFileData indexes them: account, cheque date, amount,
                    ' cheque number, bank code, clearing branch, drawer name.
                    errMessage = Acno & "^" & ChequeDate & "^" & Amount & "^" & ChequeNumber & "^" & BankCode & "^" & ClgBranch & "^" & drawername
                    strRtnValidVchrData = strRtnValidVchrData & errMessage & "|"
                Else
                    strRtnInValidTrns = strRtnInValidTrns & errMessage & "|"
                End If

            Next i
            ProcessingClgThroughFileData = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProcessingClgThroughFileData", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Inserts one authorised clearing credit for each voucher record produced by
    ''' ProcessingClgThroughFileData and raises PostCreditEvent with the new TrnAuto after each
    ''' successful insert. A failed insert neither stops the loop nor changes the result, and True
    ''' is returned once every record has been tried.
    ''' </summary>
    Public Function MarkEntriesThroughFileData(ByVal intClgTp As Short, ByVal lgBranchId As Integer, ByVal iSpr As Integer, ByVal lgEntryNode As Integer, ByVal sValidData As String) As Boolean

        Dim i As Integer
        Dim blnRtnOk As Boolean
        Dim varValdData As Object
        Dim varVldTran As Object
        Dim dateWorkingDate As Object

        Try
            dateWorkingDate = FetchWorkingDate(lgBranchId)

            MarkEntriesThroughFileData = False
            ' Records end with "|", so the loop stops at UBound minus one.
            varVldTran = Split(sValidData, "|")

            For i = 0 To UBound(varVldTran) - 1

                varValdData = Split(varVldTran(i), "^")
                Acno = Val(varValdData(0))
                BranchCode = lgBranchId
                TrnDate = dateWorkingDate
                ClgType = intClgTp
                CrDr = (TransactionNatureEnum.Credit)
                TrnType = (ClgTransTypeEnum.Unposted)
                Amount = CDec(varValdData(2))
                ChequeDate = varValdData(1)
                ChequeNumber = varValdData(3)
                BankCode = varValdData(4)
                ClgBranch = varValdData(5)
                drawername = varValdData(6)
                ' Stored vouchers use ClearingCredit from the cash module, not the voucher type
                ' and module set during validation.
                VoucherType = (VoucherTypesEnum.ClearingCredit)
                VoucherTakenFrom = ModuleTypesEnum.CashModule
                OperatorID = iSpr
                ' The same user is recorded as operator and supervisor, and the entry node as the
                ' authorising node, so each row is inserted already authorised.
                Supervisor = iSpr
                EntryNode = lgEntryNode
                AuthorisationNode = lgEntryNode
                AuthorisationTime = Now
                Authorised = (YesNoEnum.Yes)

                blnRtnOk = InsertUpdateRecord(DataUpdateEnum.Insert)

                If blnRtnOk Then
                    RaiseEvent PostCreditEvent(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg0370"), CObj(Me.TrnAuto)))
                End If

            Next i

            MarkEntriesThroughFileData = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkEntriesThroughFileData", gModuleName)
        End Try
    End Function

#End Region


End Class
