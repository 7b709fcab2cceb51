' Business-layer branch logic that delegates queries to dBranchMaster and rethrows every failure
' through LANVOVEXError with the method name. Several list methods turn an empty result into
' Nothing, so callers must test for Nothing rather than for zero rows. The per-branch checks
' (GetName, GetWorkingDate, CanPostVoucher, IsDayEndOver) load one branch into the shared rsMain
' through GetRecord and then read the class's properties, so each call replaces whatever record
' was held before. InsertUpdateRecord writes rsMain back and, on insert, also creates the branch
' admin user, the running numbers and a change-history entry. Dispose empties and releases rsMain.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Partial Public Class bBranchMaster
    Inherits BusinessCommon
    Implements IDisposable
    'local variable used to hold values of properties


    Public Function GetList(ByVal intListOpt As myListOptions, Optional ByVal NamePattern As String = "", Optional ByVal pHoCode As Integer = 0) As DataTable
        ' Passes the list option, name pattern and pHoCode unchanged to the data layer; a result
        ' with no rows is returned as Nothing, not as an empty table.
        Try
            Dim rsInfo As New DataTable
            Dim rsTemp As New DataTable
            Dim objData As New dBranchMaster
            rsTemp = objData.GetList(intListOpt, NamePattern, pHoCode)
            objData = Nothing
            If rsTemp.Rows.Count > 0 Then
                GetList = rsTemp
            Else
                GetList = Nothing
            End If
        Catch excep As Exception
            ' Callers receive what LANVOVEXError builds from the original exception, this method's
            ' name and g_modName, not the raw exception.
            Throw LANVOVEXError(excep, "GetList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same empty-to-Nothing rule as GetList; mIsForExportRep defaults to False when omitted.
    ''' </summary>
    Public Function GetListForExport(ByVal intListOpt As myListOptions, Optional ByVal mIsForExportRep As Boolean = False) As DataTable
        Try
            Dim rsInfo As New DataTable
            Dim rsTemp As New DataTable
            Dim objData As New dBranchMaster
            rsTemp = objData.GetListForExport(intListOpt, mIsForExportRep)
            objData = Nothing
            If rsTemp.Rows.Count > 0 Then
                GetListForExport = rsTemp
            Else
                GetListForExport = Nothing
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetListForExport", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Unlike GetList, the table is returned as is, even when it has no rows.
    ''' </summary>
    Public Function GetLastBranch(ByVal intListOpt As myListOptions, Optional ByVal NamePattern As String = "") As DataTable
        Try
            Dim rsInfo As New DataTable
            Dim rsTemp As New DataTable
            Dim objData As New dBranchMaster
            rsTemp = objData.GetLastBranch(intListOpt, NamePattern)
            objData = Nothing
            GetLastBranch = rsTemp
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Runs the same data query as GetList with a blank pattern and code 0, then flattens the rows
    ''' into one string with GetStrings using "^" and "|" as separators; no rows gives Nothing, not
    ''' an empty string.
    ''' </summary>
    Public Function GetBranchList(ByVal intListOpt As myListOptions) As String
        Try
            Dim rsInfo As New DataTable
            Dim rsTemp As New DataTable
            Dim objData As New dBranchMaster
            Dim strReturn As String = String.Empty
            rsTemp = objData.GetList(intListOpt, "", 0)
            objData = Nothing
            If rsTemp.Rows.Count > 0 Then
                GetBranchList = GetStrings(rsTemp, "^", "|")
            Else
                GetBranchList = Nothing
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through; an empty table is returned as is.
    ''' </summary>
    Public Function GetAlphaCodes() As DataTable
        Try
            Dim objData As New dBranchMaster
            GetAlphaCodes = objData.GetAlphaCodes
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetAlphaCodes", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' No rows yields Nothing, so callers can test the result directly.
    ''' </summary>
    Public Function GetListForBills() As DataTable
        Try
            Dim objData As New dBranchMaster
            Dim rsTemp As New DataTable
            rsTemp = objData.GetListForBills()
            If rsTemp.Rows.Count > 0 Then
                GetListForBills = rsTemp
            Else
                GetListForBills = Nothing
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetListForBills", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Save order: prepare rsMain, record changes when modifying, copy properties into rsMain,
    ''' save, reload properties, then run the insert-only follow-ups. A False from the data layer is
    ''' returned without raising an exception.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim rsUsers As DataTable
        Dim objData As New dBranchMaster
        Dim objUsers As New bUsers
        Try

            ' On Insert, or when no record is loaded, rsMain is replaced with a fresh table
            ' prepared by GetRecordNew(0) and one blank row is added before FillRs runs, so an
            ' insert never writes into a previously loaded record.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Call GetRecordNew(0)
                rsMain.Rows.Add()
            End If

            ' RecordChanges is called only when AddEdit is Modify, and it runs before FillRs
            ' copies the properties into rsMain.
            If AddEdit = AcAddEditEnum.Modify Then
                RecordChanges()
            End If
            FillRs()
            ' The data layer's result becomes this method's return value, and every later step
            ' that writes data depends on it except the change history.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord Then
                ' FillProperties runs before the admin user is generated, so mvarCode,
                ' mvarAlphaCode and mvarWorkingDate are read after the reload from rsMain.
                FillProperties()
                If UpdateMode = DataUpdateEnum.Insert Then
                    objUsers.GenerateBranchAdminUser(mvarCode, mvarAlphaCode, mvarWorkingDate)
                End If
            End If

            If InsertUpdateRecord Then

                If UpdateMode = DataUpdateEnum.Insert Then


                    Dim objCommon As New DataCommon

                    ' After a successful insert, five running-number keys are registered for the
                    ' new branch code, one call per key.
                    objCommon.AddNextBranchRunningNo(Me.Code, "BRPOPROTNO")
                    objCommon.AddNextBranchRunningNo(Me.Code, "BRDDPROTNO")
                    objCommon.AddNextBranchRunningNo(Me.Code, "BRMTPROTNO")
                    objCommon.AddNextBranchRunningNo(Me.Code, "BRTTPROTNO")
                    objCommon.AddNextBranchRunningNo(Me.Code, "PTRREFNO")
                    objCommon = Nothing

                End If
            End If

            ' This step depends only on UpdateMode, not on the save result. The description joins
            ' code and currency, so branch 12 with currency "INR" is logged as "New Branch
            ' 12-INR".
            If UpdateMode = DataUpdateEnum.Insert Then
                ADDChangeHistory(9999, "BranchMaster", "Code", CStr(Me.Code), "New Branch " & CStr(Me.Code) & "-" & Me.CurrencyCode, Me.Code, 0, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, Me.Code, 0, Nothing, Nothing, 0)

            End If

        Catch excep As Exception
            Throw LANVOVEXError(excep, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the branch into the shared rsMain and returns its Name; an unknown code gives "".
    ''' </summary>
    Public Function GetName(ByVal lngBranchcode As Integer) As String
        Dim objData As New dBranchMaster
        Try
            ' rsMain is made non-Nothing before GetRecord is called; the same guard appears in the
            ' other per-branch checks.
            If rsMain Is Nothing Then rsMain = New DataTable
            If GetRecord(lngBranchcode) Then
                GetName = Name
            Else
                GetName = ""
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetName", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns Object so that a missing branch can yield Nothing instead of a date.
    ''' </summary>
    Public Function GetWorkingDate(ByVal lngBranchcode As Integer) As Object
        Dim lngCode As Integer
        Dim objData As New dBranchMaster
        Dim objBankPar As bBankParameters

        Try
            If rsMain Is Nothing Then rsMain = New DataTable
            lngCode = lngBranchcode
            ' Code 0 is mapped to 9999, so GetWorkingDate(0) looks up branch 9999.
            If lngCode = 0 Then
                lngCode = 9999
            End If
            If GetRecord(lngCode) Then
                GetWorkingDate = WorkingDate
                ' When the branch's mvarSystemLock is 1, the bank parameters' WorkingDate replaces
                ' the branch date, but only if that record loads; otherwise the branch date stays.
                If mvarSystemLock = 1 Then
                    objBankPar = New bBankParameters
                    If objBankPar.GetRecord Then
                        GetWorkingDate = objBankPar.WorkingDate
                    End If
                    objBankPar = Nothing
                End If

            Else
                GetWorkingDate = Nothing
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetWorkingDate", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' True only when the branch exists and both SystemLock and MaintainanceMode are 0; for
    ''' example, SystemLock 0 with MaintainanceMode 1 gives False.
    ''' </summary>
    Public Function CanPostVoucher(ByVal lngBranchcode As Integer) As Boolean
        Dim objData As New dBranchMaster
        Try
            If rsMain Is Nothing Then rsMain = New DataTable
            If GetRecord(lngBranchcode) Then
                If SystemLock = 0 And MaintainanceMode = 0 Then
                    CanPostVoucher = True
                Else
                    CanPostVoucher = False
                End If
            Else
                CanPostVoucher = False
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "CanPostVoucher", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Only SystemLock exactly 1 counts as over: a value of 2 gives False, as does a missing
    ''' branch.
    ''' </summary>
    Public Function IsDayEndOver(ByVal lngBranchcode As Integer) As Boolean
        Dim objData As New dBranchMaster
        Try
            If rsMain Is Nothing Then rsMain = New DataTable
            If GetRecord(lngBranchcode) Then
                If SystemLock = 1 Then
                    IsDayEndOver = True
                Else
                    IsDayEndOver = False
                End If
            Else
                IsDayEndOver = False
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "IsDayEndOver", g_modName)
        End Try
    End Function
    Public Function SaveAll()
    End Function
    Public Function MarkSetCompleteAfterInsert()

    End Function
    ''' <summary>
    ''' Pass-through with no empty check.
    ''' </summary>
    Public Function GetDistinctCityList() As DataTable
        Dim objData As New dBranchMaster
        Try
            GetDistinctCityList = objData.GetDistinctCityList
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetDistinctCityList", g_modName)
        End Try
    End Function
    Public Function GetListByOptions(ByVal strCityName As String, ByVal lngFromBranch As Integer, ByVal lngToBranch As Integer) As DataTable
        ' This local rsMain hides the class field, so the query leaves the loaded branch record
        ' untouched.
        Dim rsMain As New DataTable
        Dim objData As New dBranchMaster
        Try
            rsMain = objData.GetListByOptions(strCityName, lngFromBranch, lngToBranch)
            GetListByOptions = rsMain
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetListByOptions", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Rows come back as a table, or as Nothing when there are none. The local references are
    ''' cleared on both the success path and the error path.
    ''' </summary>
    Public Function GetBranchListByNodalBranchCities(ByVal pNodalBranch As Long, Optional ByVal pIsForSerBr As Boolean = False) As DataTable
        Dim objData As New dBranchMaster
        Dim rsMain As DataTable
        Try
            rsMain = objData.GetBranchListByNodalBranchCities(pNodalBranch, pIsForSerBr)
            If rsMain.Rows.Count > 0 Then
                GetBranchListByNodalBranchCities = rsMain
            Else
                GetBranchListByNodalBranchCities = Nothing
            End If
            rsMain = Nothing
            objData = Nothing
        Catch excep As Exception
            rsMain = Nothing
            objData = Nothing
            Throw LANVOVEXError(excep, "GetBranchListByNodalBranchCities", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through; an empty table is returned as is.
    ''' </summary>
    Public Function GetBranchesNotCompletedDayEnd() As DataTable
        Dim objData As New dBranchMaster
        Try
            GetBranchesNotCompletedDayEnd = objData.GetBranchesNotCompletedDayEnd
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchesNotCompletedDayEnd", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through; an empty table is returned as is.
    ''' </summary>
    Public Function GetBranchesCompletedDayEnd() As DataTable
        Dim objData As New dBranchMaster
        Try
            GetBranchesCompletedDayEnd = objData.GetBranchesCompletedDayEnd
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchesCompletedDayEnd", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Pass-through of both city codes with no empty check.
    ''' </summary>
    Public Function GetBranchListByFrom_ToCityCode(ByVal pFromCityCode As Short, ByVal pToCityCode As Short) As DataTable
        Dim objData As New dBranchMaster
        Try
            GetBranchListByFrom_ToCityCode = objData.GetBranchListByFrom_ToCityCode(pFromCityCode, pToCityCode)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchesCompletedDayEnd", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Always passes False as the second argument to the data layer; no rows gives Nothing.
    ''' </summary>
    Public Function GetBranchListByCityCode(ByVal intCityCode As Short) As DataTable
        Dim objData As New dBranchMaster
        Dim rsTemp As New DataTable
        Try
            rsTemp = objData.GetBranchListByCityCode(intCityCode, False)
            If rsTemp.Rows.Count > 0 Then
                GetBranchListByCityCode = rsTemp
            Else
                GetBranchListByCityCode = Nothing
            End If

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchListByCityCode", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Replaces the shared rsMain with the query result and fills the properties only when a row
    ''' came back. With no rows the function returns the Boolean default False and rsMain is left
    ''' holding the empty table.
    ''' </summary>
    Public Function GetRecordBySelfBranchCode(ByVal intSelfBrCode As Short, Optional ByVal pCityCode As Integer = 0) As Boolean
        Dim objData As New dBranchMaster
        Try
            rsMain = objData.GetRecordBySelfBranchCode(intSelfBrCode, pCityCode)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecordBySelfBranchCode", g_modName)
        End Try
    End Function

    Public Function GetListForBranchesInCoreBanking() As DataTable
        Dim objData As New dBranchMaster
        Try
            GetListForBranchesInCoreBanking = objData.GetListForBranchesInCoreBanking
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetListForBranchesInCoreBanking", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' True only when the city record loads and its NodalBranchCode equals pBranchId; in every
    ''' other case the function falls through and returns False.
    ''' </summary>
    Public Function IsServiceBranch(ByVal pBranchId As Integer, ByVal pCityCode As Short) As Boolean
        Dim objcity As New bCities
        Try
            If objcity.GetRecord(pCityCode) Then
                If objcity.NodalBranchCode = pBranchId Then
                    Return True
                End If
            End If
        Catch excep As Exception
            Throw LANVOVEXError(excep, "IsServiceBranch", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The four status arguments are passed ByRef straight through, so any values the data layer
    ''' assigns reach the caller. The Boolean result comes from the data layer unchanged.
    ''' </summary>
    Public Function GetBranchConnectionStatus(ByVal pBranchId As Integer, ByRef pBranchStatus As BranchStatusEnum, ByRef pWanStatus As WanConnectionEnum, ByRef pAllowPostingAtHO As PostingStatusEnum, ByRef pAllowPostingAtBranch As PostingStatusEnum) As Boolean
        Dim objData As New dBranchMaster
        Try
            GetBranchConnectionStatus = objData.GetBranchConnectionStatus(pBranchId, pBranchStatus, pWanStatus, pAllowPostingAtHO, pAllowPostingAtBranch)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchConnectionStatus", g_modName)
        End Try
    End Function

    Public Property TokenInputReqd() As Short
        Get
            TokenInputReqd = mvarTokenInputReqd
        End Get
        Set(ByVal Value As Short)
            mvarTokenInputReqd = Value
        End Set
    End Property
    Public Property BaseCCyForOthCCy() As String
        Get
            BaseCCyForOthCCy = mvarBaseCCyForOthCCy
        End Get
        Set(ByVal Value As String)
            mvarBaseCCyForOthCCy = Value
        End Set
    End Property
    Public Property BaseCCyGLAcnoForOthCCy() As Double
        Get
            BaseCCyGLAcnoForOthCCy = mvarBaseCCyGLAcnoForOthCCy
        End Get
        Set(ByVal Value As Double)
            mvarBaseCCyGLAcnoForOthCCy = Value
        End Set
    End Property


    ''' <summary>
    ''' Delegates straight to the data layer with the branch, indicator and currency unchanged; an
    ''' empty table is returned as is.
    ''' </summary>
    Public Function GetBranchCurrencyWiseTellerBalances(ByVal BranchCode As Integer, ByVal Indicator As Integer, ByVal CurrencyCode As String) As DataTable
        Try
            Dim moCGA As New dBranchMaster
            GetBranchCurrencyWiseTellerBalances = moCGA.GetBranchCurrencyWiseTellerBalances(BranchCode, Indicator, CurrencyCode)
        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetBranchCurrencyWiseTellerBalances", "bUsers")
        End Try
    End Function
#Region "IDisposable Support"
    ''' <summary>
    ''' The public Dispose runs the cleanup and then suppresses finalization for this instance.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag is set first, so later calls do nothing. Rows are cleared before the table
    ''' is disposed, and the field is set to Nothing. Methods that recreate rsMain when it is
    ''' Nothing, such as GetName, can still run after disposal.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing

        End If
    End Sub

#End Region

End Class
