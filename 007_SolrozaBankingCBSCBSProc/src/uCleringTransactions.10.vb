' Business-layer wrappers for cheque clearing: most methods pass their arguments to
' dClearingTransactions and turn an empty DataTable into Nothing, so callers must test for Nothing
' rather than for zero rows. GenerateLotEntry splits pending clearing records into numbered lots
' sized by the branch's city through GetLotSize, writing a lot header through bLotMaster and
' stamping each record with the lot number. ProceedForPosting_Cr uses branch and city settings to
' decide whether a branch may post or credit clearing itself. The two Globally methods apply
' PostClearing or ReleaseClearing to each branch in a pipe-separated list. Every public method
' except PostClearing rethrows failures wrapped by LANVOVEXError with its own name.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Partial Public Class uCleringTransactions
    Inherits BusinessCommon

    ''' <summary>
    ''' Returns Nothing when the data layer finds no rows. IsSlips is only tested for Nothing, so
    ''' any other value, even False, selects the call that adds True as a fourth argument.
    ''' </summary>
    Public Function GetListForSchdSlip(ByVal lgBranchId As Integer, ByVal OnlyAuthoRcds As Boolean, ByVal pCityCode As Short, Optional ByRef IsSlips As Object = Nothing) As DataTable
        Dim dClg As New dClearingTransactions
        Dim dtList As New DataTable
        Try
            dClg = New dClearingTransactions
            If IsNothing(IsSlips) Then
                dtList = dClg.GetListForSchdSlip(lgBranchId, OnlyAuthoRcds, pCityCode)
            Else
                dtList = dClg.GetListForSchdSlip(lgBranchId, OnlyAuthoRcds, pCityCode, True)
            End If
            If dtList.Rows.Count = 0 Then
                GetListForSchdSlip = Nothing
            Else
                GetListForSchdSlip = dtList
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSchdSlip", g_modName)
        End Try
    End Function

    Public Function GetBank_BranchListForSlipSchd(ByVal lgBranchId As Integer, ByVal vrBkDateClgTpLst As Object, ByVal vrClgHsLst As Object, ByVal strLots As String, ByVal pCityCode As Short) As Object
        Dim dClgTrans As New dClearingTransactions
        Dim dtList As New DataTable
        Try
            dClgTrans = New dClearingTransactions
            dtList = dClgTrans.GetBank_BranchListForSlipSchd(lgBranchId, vrBkDateClgTpLst, vrClgHsLst, strLots, pCityCode, False)
            If dtList.Rows.Count <> 0 Then
                ' GetStrings flattens the table into one string using "^" and "|" as separators;
                ' the Object result is that string, or Nothing when no rows came back.
                GetBank_BranchListForSlipSchd = GetStrings(dtList, "^", "|")
            Else
                GetBank_BranchListForSlipSchd = Nothing
            End If
            dtList = Nothing
            dClgTrans = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBank_BranchListForSlipSchd", g_modName)
        End Try
    End Function

    Public Function BuildSqlStringForSchd(ByVal lgBranchId As Integer, ByVal vrBkDateClgTpLst As Object, ByVal vrClgHsLst As Object, ByVal vrClgType As String, ByVal blnInclBanksWith0Chqs As Boolean, ByVal vrBkApprStr As String, ByVal vrBrApprStr As String, ByVal pCityCode As Short) As String
        Dim dClgTrans As New dClearingTransactions
        Dim vRet As String
        Try
            dClgTrans = New dClearingTransactions
            ' The trailing arguments are fixed here (an empty string, two False flags and 0), so
            ' callers of this wrapper cannot vary them.
            vRet = dClgTrans.BuildSqlStringForSchd(lgBranchId, vrBkDateClgTpLst, vrClgHsLst, vrClgType, blnInclBanksWith0Chqs, vrBkApprStr, vrBrApprStr, pCityCode, "", False, False, 0)
            Return (vRet)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BuildSqlStringForSchd", g_modName)
        End Try
    End Function

    Public Function GetListToPrepareLots(ByVal rsType As DataSelectEnum, ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal lgEndAuto As Integer) As DataTable
        Dim dClg As New dClearingTransactions
        Dim dtList As New DataTable
        Try
            dClg = New dClearingTransactions
            dtList = dClg.GetListToPrepareLots(lgBranchId, intClgTp, lgEndAuto, False)
            ' Returns Nothing rather than an empty table when no records are found.
            If dtList.Rows.Count = 0 Then
                GetListToPrepareLots = Nothing
            Else
                GetListToPrepareLots = dtList
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToPrepareLots", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Builds lots for each entry in strLotDates, which holds "|"-separated entries of
    ''' "^"-separated fields: field 0 is the transaction date, 1 the starting Auto number, 2 a
    ''' record count and 3 the number of records still to be lotted. Returns False with ErrorStr set
    ''' when no lot size is configured, and otherwise the result of the last record save; an empty
    ''' strLotDates leaves the default False.
    ''' </summary>
    Public Function GenerateLotEntry(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal strLotDates As String, ByVal iUser As Integer) As Boolean
        Dim blnRet As Boolean
        Dim decAmount As Decimal
        Dim drRow As DataRow
        Dim ctr As Short
        Dim iRcds, iLotNo, iLotSize, iStAuto, iBalRcds, iCityLotSize As Integer
        Dim dClg As New dClearingTransactions
        Dim bLot As New bLotMaster
        Dim dBr As New dBranchMaster
        Dim dtList As New DataTable
        Dim vrLotDet, vrLotDates, vrWorkDate As Object
        Try
            dClg = New dClearingTransactions
            bLot = New bLotMaster
            dBr = New dBranchMaster
            ' The branch record supplies the city code; if no branch row is found, iLotSize stays
            ' 0 and the Msg0300 error path is taken.
            dtList = dBr.GetRecord(lgBranchId, Nothing)
            If dtList.Rows.Count <> 0 Then
                iLotSize = GetLotSize(intClgTp, CShort(dtList.Rows(0)("CityCode")))
            End If
            If iLotSize = 0 Then
                GenerateLotEntry = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0300") & "|"
            Else
                dtList = Nothing
                ' iCityLotSize keeps the configured size so that each date entry starts from it,
                ' since iLotSize is shrunk for a final partial lot.
                iCityLotSize = iLotSize
                vrWorkDate = FetchWorkingDate(lgBranchId)
                If strLotDates <> "" Then
                    vrLotDates = Split(strLotDates, "|")
                    For ctr = 0 To UBound(vrLotDates)
                        vrLotDet = Split(CStr(vrLotDates(ctr)), "^")
                        ' Val yields 0 for blank or non-numeric fields, so a missing balance gives
                        ' a lot size of 0 and the loop still runs once before the balance check
                        ' ends it.
                        iBalRcds = CInt(Val(vrLotDet(3)))
                        iStAuto = CInt(Val(vrLotDet(1)))
                        iRcds = CInt(Val(vrLotDet(2)))
                        iLotSize = iCityLotSize
                        ' Example: a city size of 50 and a balance of 120 give lots of 50, 50 and
                        ' then 20. After the second lot the balance of 20 is at or below the size
                        ' and becomes the last lot's size; after the third, the balance reaches 0
                        ' and the loop ends.
                        If iBalRcds <= iLotSize Then
                            iLotSize = iBalRcds
                        End If
                        Do
                            With bLot
                                decAmount = 0
                                .TrnDate = vrLotDet(0)
                                .BranchCode = lgBranchId
                                .ClgType = intClgTp
                                ' The fifth argument is iStAuto - 1. After each lot, iStAuto is
                                ' set to the last Auto plus one, so later calls pass the previous
                                ' lot's EndRecNo. An empty result ends work on this date even if a
                                ' balance remains.
                                dtList = dClg.GetStart_EndAutoNoForLot(intClgTp, lgBranchId, vrLotDet(0), iLotSize, iStAuto - 1, False)
                                If dtList.Rows.Count = 0 Then
                                    Exit Do
                                End If
                                .StRecNo = CInt(dtList.Rows(0)("Auto"))
                                ' TotalRcds records the requested size, while the notification
                                ' below reports the number of rows actually returned.
                                .TotalRcds = iLotSize
                                For Each drRow In dtList.Rows
                                    .EndRecNo = CInt(drRow("Auto"))
                                    iStAuto = .EndRecNo
                                    ' Amount is the sum of the Amount column over the fetched
                                    ' rows; EndRecNo and iStAuto end up holding the Auto of the
                                    ' last row in table order.
                                    decAmount = CDec(decAmount + drRow("Amount"))
                                Next
                                .Amount = decAmount
                                iStAuto = iStAuto + 1
                                .LotDate = vrWorkDate
                                .Operator_Renamed = iUser
                                ' The header is inserted first because its generated Auto_Renamed
                                ' becomes the lot number written into every record below.
                                blnRet = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                iLotNo = .Auto_Renamed
                                ' NotifyMessage accumulates one "|"-terminated line per lot across
                                ' all dates.
                                NotifyMessage = NotifyMessage & String.Format(GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0301"), iLotNo, dtList.Rows.Count) & "|"
                                drRow = Nothing
                                For Each drRow In dtList.Rows
                                    drRow("LotNo") = iLotNo
                                    drRow("LotDate") = vrWorkDate
                                Next
                                ' Saves the stamped rows back through the data layer. blnRet is
                                ' overwritten for each lot, so only the last save's result is
                                ' returned.
                                blnRet = dClg.InsertUpdateRecord(dtList)
                                iBalRcds = iBalRcds - iLotSize
                                If iBalRcds <= 0 Then
                                    Exit Do
                                End If
                                If iBalRcds <= iLotSize Then
                                    iLotSize = iBalRcds
                                End If
                            End With
                        Loop
                    Next ctr
                    GenerateLotEntry = blnRet
                End If
            End If
            dClg = Nothing
            dtList = Nothing
            bLot = Nothing
            dBr = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateLotEntry", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Picks the per-type lot size from the city record for clearing types 1 to 6. An unknown city
    ''' or any other type leaves the Integer default of 0, which GenerateLotEntry treats as no lot
    ''' size configured.
    ''' </summary>
    Public Function GetLotSize(ByVal intClgType As Short, ByVal intCityCode As Short) As Integer
        Dim mCities As New bCities

        Try
            mCities = New bCities
            If mCities.GetRecord(intCityCode) Then
                If intClgType = 1 Then
                    GetLotSize = mCities.ClgType1Lotsize
                ElseIf intClgType = 2 Then
                    GetLotSize = mCities.ClgType2Lotsize
                ElseIf intClgType = 3 Then
                    GetLotSize = mCities.ClgType3Lotsize
                ElseIf intClgType = 4 Then
                    GetLotSize = mCities.ClgType4Lotsize
                ElseIf intClgType = 5 Then
                    GetLotSize = mCities.ClgType5Lotsize
                ElseIf intClgType = 6 Then
                    GetLotSize = mCities.ClgType6Lotsize
                End If
            End If
            mCities = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLotSize", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Decides whether lgBranchId may perform the posting (Post_by_Dr) or crediting (Post_by_Cr)
    ''' step. When the city's matching ServiceBr flag is true, only the city's nodal branch may
    ''' proceed, with blnThruServBr True. When the flag is false, the nodal branch is refused and
    ''' any other branch proceeds with blnThruServBr False. If the branch or city is not found, the
    ''' result is False and strErr is not set; intCityCd is set whenever the branch is found.
    ''' </summary>
    Public Function ProceedForPosting_Cr(ByVal intPst_Cr As ClearingPostCreditEnum, ByVal lgBranchId As Integer, ByRef blnThruServBr As Boolean, ByRef intCityCd As Short, ByRef strErr As String) As Boolean
        Dim bBr As bBranchMaster
        Dim mCities As bCities
        Dim vBrRet, vRet As Boolean
        Dim iNodalBrCode As Integer
        Dim iCityCode As Short
        Try
            bBr = New bBranchMaster
            mCities = New bCities
            mCities = New bCities
            bBr = New bBranchMaster
            vBrRet = bBr.GetRecord(lgBranchId)
            If vBrRet Then
                iCityCode = bBr.CityCode
                intCityCd = iCityCode
                With mCities
                    vRet = .GetRecord(iCityCode)
                    If vRet Then
                        iNodalBrCode = .NodalBranchCode
                        ' Example: branch 12 in a city whose nodal branch is 5, with
                        ' PostingByServiceBr true, is refused with Msg0302, while branch 5
                        ' proceeds through the service branch.
                        If intPst_Cr = ClearingPostCreditEnum.Post_by_Dr Then
                            If .PostingByServiceBr = BooleanEnum.BoolTrue Then
                                If iNodalBrCode <> lgBranchId Then
                                    ProceedForPosting_Cr = False
                                    strErr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0302") & "|"
                                Else
                                    blnThruServBr = True
                                    ProceedForPosting_Cr = True
                                End If
                            ElseIf iNodalBrCode = lgBranchId Then
                                ProceedForPosting_Cr = False
                                strErr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0303") & "|"
                            Else
                                blnThruServBr = False
                                ProceedForPosting_Cr = True
                            End If
                        End If 'Posting
                        If intPst_Cr = ClearingPostCreditEnum.Post_by_Cr Then
                            If .CreditByServiceBr = BooleanEnum.BoolTrue Then
                                If iNodalBrCode <> lgBranchId Then
                                    ProceedForPosting_Cr = False
                                    strErr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0304") & "|"
                                Else
                                    blnThruServBr = True
                                    ProceedForPosting_Cr = True
                                End If
                            ElseIf iNodalBrCode = lgBranchId Then
                                ProceedForPosting_Cr = False
                                strErr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0305") & "|"
                            Else
                                blnThruServBr = False
                                ProceedForPosting_Cr = True
                            End If
                        End If 'Cr
                    End If 'ret
                End With 'mcities
            End If 'br found
            mCities = Nothing
            bBr = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ProceedForPosting_Cr", g_modName)
        End Try
    End Function

    Public Function GetBranchWiseTotalListForPost_Cr(ByVal iCityCode As Short, ByVal intPst_Cr As ClearingPostCreditEnum, ByVal intClgTp As Short, ByVal vrClgDate As Object) As DataTable
        Dim dtDetail As New DataTable
        Dim dClg As New dClearingTransactions
        Try
            dClg = New dClearingTransactions
            ' The final argument is fixed at 0. Returns Nothing when no branch totals exist for
            ' that city, type and date.
            dtDetail = dClg.GetBranchWiseTotalListForPost_Cr(iCityCode, intPst_Cr, intClgTp, vrClgDate, 0)
            If dtDetail.Rows.Count <> 0 Then
                GetBranchWiseTotalListForPost_Cr = dtDetail
            Else
                GetBranchWiseTotalListForPost_Cr = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchWiseTotalListForPost_Cr", g_modName)
        End Try
    End Function

    ' This class has no posting routine of its own, so posting runs through bClearingTransactions.PostClearing.
    Public Function PostClearing(ByVal BranchID As Integer, ByVal vrClgDate As Object, Optional ByRef iClgType As Object = Nothing, Optional ByRef vrlgRecNo As Object = Nothing) As Boolean
        ' Operator, supervisor and entry node are copied from this object so the posting carries
        ' the same user context. With no Try block here, exceptions reach the caller unwrapped;
        ' objClg's ErrorStr is appended to this object's ErrorStr.
        Dim objClg As New bClearingTransactions
        objClg.OperatorID = Operator_Renamed
        objClg.Supervisor = Supervisor
        objClg.EntryNode = EntryNode
        PostClearing = objClg.PostClearing(BranchID, vrClgDate, iClgType, vrlgRecNo)
        ErrorStr = ErrorStr & objClg.ErrorStr
    End Function

    Public Function PostClearingThruServiceBrGlobally(ByVal strBranchIDs As String, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean
        Dim iBrCode As Integer
        Dim vPost As Boolean
        Dim ctr As Integer
        Dim vrBranchIDs As Object
        Try
            ' strBranchIDs is expected to end with "|" because the loop stops before the last
            ' split element. For example, "12|15|" posts branches 12 and 15, while "12" with no
            ' trailing separator posts nothing and returns False.
            If strBranchIDs <> "" Then
                vrBranchIDs = Split(strBranchIDs, "|")
                For ctr = 0 To UBound(vrBranchIDs) - 1
                    iBrCode = CInt(vrBranchIDs(ctr))
                    ' A clearing type of 99 passes Nothing as the type instead of the value.
                    If intClgTp = 99 Then
                        vPost = PostClearing(iBrCode, vrClgDate, Nothing, Nothing)
                    Else
                        vPost = PostClearing(iBrCode, vrClgDate, intClgTp, Nothing)
                    End If
                Next ctr
                ' Only the last branch's result is checked, since vPost is overwritten on each
                ' pass; Exit Function leaves the return at its default of False.
                If vPost = True Then
                    PostClearingThruServiceBrGlobally = True
                Else
                    Exit Function 'post failed
                End If
            Else
                PostClearingThruServiceBrGlobally = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0306") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PostClearingThruServiceBrGlobally", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Mirrors PostClearingThruServiceBrGlobally but calls ReleaseClearing for each branch. It
    ''' keeps the same trailing "|" expectation, the same handling of type 99 and the same reliance
    ''' on only the last branch's result.
    ''' </summary>
    Public Function ReleaseClearingThruServiceBrGlobally(ByVal strBranchIDs As String, ByVal intClgTp As Short, ByVal vrClgDate As Object) As Boolean
        Dim iBrCode As Integer
        Dim Poststatus As Boolean
        Dim ctr As Integer
        Dim vrBranchIDs As Object
        Try
            If strBranchIDs <> "" Then
                vrBranchIDs = Split(strBranchIDs, "|")
                For ctr = 0 To UBound(vrBranchIDs) - 1
                    iBrCode = CInt(vrBranchIDs(ctr))
                    If intClgTp = 99 Then
                        Poststatus = ReleaseClearing(iBrCode, vrClgDate, Nothing, Nothing)
                    Else
                        Poststatus = ReleaseClearing(iBrCode, vrClgDate, intClgTp, Nothing)
                    End If
                Next ctr
                If Poststatus = True Then
                    ReleaseClearingThruServiceBrGlobally = True
                Else
                    Exit Function
                End If
            Else
                ' An empty branch list reports the same Msg0306 error as the posting variant.
                ReleaseClearingThruServiceBrGlobally = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource2, "Msg0306") & "|"
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReleaseClearingThruServiceBrGlobally", g_modName)
        End Try
    End Function


    ''' <summary>
    ''' Returns Nothing when no locked transactions are listed for the city and mode.
    ''' </summary>
    Public Function GetBranchWiseLockTransactionsList(ByVal iCityCode As Short, ByVal EnForPosting_Cr As ClearingPostCreditEnum) As DataTable
        Dim dClg As New dClearingTransactions
        Dim dt As New DataTable
        Try
            dClg = New dClearingTransactions
            dt = dClg.GetLockTransactionsList(iCityCode, EnForPosting_Cr, False)
            If dt.Rows.Count <> 0 Then
                GetBranchWiseLockTransactionsList = dt
            Else
                GetBranchWiseLockTransactionsList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchWiseLockTransactionsList", g_modName)
        End Try
    End Function

End Class
