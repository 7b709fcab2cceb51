' Handles clearing lots. One lot record can be loaded into properties, edited and saved through
' dLotMaster, and batches of lots can be listed and flagged as despatched, received, merged or
' reversed. GetRecord fills the properties from row 0 of rsMain through FillProperties, and
' InsertUpdateRecord writes them back through FillRs before passing the table to the data layer,
' so rsMain must hold a row before either helper runs. The list and mark methods open their own
' data objects and read their keys from '|'-terminated strings of '^'-separated fields rather than
' from the properties; MarkLotAsReversed is the exception and takes its clearing type from
' ClgType. The despatch, receive and merge marks then post equal debit and credit daily
' transactions through bDailyTransactions and commit them with SaveAll, and every caught exception
' is wrapped by LANVOVEXError with the method and module name and rethrown.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Keeps one lot's fields in properties that mirror row 0 of rsMain, and also offers batch list and
''' mark methods that work on tables fetched from dLotMaster rather than on those properties.
''' </summary>
Public Class bLotMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError, together with the method name, in each Catch block of
    ''' this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLotMaster"

    ''' <summary>
    ''' Value of the Auto column read by FillProperties; FillRs never writes it back, so a save
    ''' keeps whatever Auto the row already has.
    ''' </summary>
    Dim mvarAuto As Integer
    Dim mvarBranchCode As Integer
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value: FillProperties stores DBNull here for a null
    ''' column, and FillRs writes the value back unchanged.
    ''' </summary>
    Dim mvarLotDate As Object
    Dim mvarClgType As Short
    ''' <summary>
    ''' Declared as Object for the same reason as the lot date, so a null transaction date survives
    ''' a read and write round trip as DBNull.
    ''' </summary>
    Dim mvarTrnDate As Object
    ''' <summary>
    ''' The StRecNo to EndRecNo range of a lot is what MarkLotAsMerged and MarkLotAsReversed pass to
    ''' the clearing-transaction updates, read from the lot row.
    ''' </summary>
    Dim mvarStRecNo As Integer
    Dim mvarEndRecNo As Integer
    Dim mvarTotalRcds As Integer
    ''' <summary>
    ''' Unlike the integer fields, FillRs writes the amount even when it is 0, so a zero amount is
    ''' stored as 0 rather than null.
    ''' </summary>
    Dim mvarAmount As Decimal
    Dim mvarOperator As Integer
    ''' <summary>
    ''' Status and the Received, Merged and Reversed flags read back as 0 when null, and FillRs
    ''' writes them as they are; the mark methods set the matching columns on their own tables, not
    ''' through these fields.
    ''' </summary>
    Dim mvarStatus As Short
    Dim mvarReceived As Short
    Dim mvarMerged As Short
    Dim mvarReversed As Short

    ''' <summary>
    ''' Written to the Despatch column by FillRs; MarkLotsAsDespatched sets that column to 1
    ''' directly on the table it fetches.
    ''' </summary>
    Dim mvarDespatch As Short


    ''' <summary>
    ''' Table from the most recent GetRecord call. FillProperties and FillRs both work on its row 0,
    ''' so it must hold at least one row before either of them runs.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Row that FillRs writes into; InsertUpdateRecord also uses it to hold the new row it appends.
    ''' </summary>
    Dim dr As DataRow

    ''' <summary>
    ''' Raised by MarkLotsAsDespatched after each posted debit and credit leg, carrying the Msg1071
    ''' or Msg1072 text filled with clearing type, amount and TrnAuto.
    ''' </summary>
    Public Event NotifyEventMsg(ByVal strEventMsg As String)

    ''' <summary>
    ''' One branch and the running sum of merged lot amounts for it; MarkLotAsMerged posts one debit
    ''' and one credit per element.
    ''' </summary>
    Private Structure Branch_AmtColl
        Dim cBranchId As Integer
        Dim cAmt As Decimal
    End Structure
    ''' <summary>
    ''' Per-branch totals built and posted by MarkLotAsMerged. As a class field it outlives a call,
    ''' so that method sets it to Nothing at the start of each batch.
    ''' </summary>
    Dim MyBranch_AmtColl() As Branch_AmtColl
#Region "Property Section"
    'All Propeties are rw
    Public Property Auto_Renamed() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Object so DBNull.Value can pass through; InsertUpdateRecord passes this value to GetRecord
    ''' as a lookup key when it needs a table to append to.
    ''' </summary>
    Public Property LotDate() As Object
        Get
            Return mvarLotDate
        End Get
        Set(ByVal Value As Object)
            mvarLotDate = Value
        End Set
    End Property
    Public Property ClgType() As Short
        Get
            Return mvarClgType
        End Get
        Set(ByVal Value As Short)
            mvarClgType = Value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property
    Public Property StRecNo() As Integer
        Get
            Return mvarStRecNo
        End Get
        Set(ByVal Value As Integer)
            mvarStRecNo = Value
        End Set
    End Property
    Public Property EndRecNo() As Integer
        Get
            Return mvarEndRecNo
        End Get
        Set(ByVal Value As Integer)
            mvarEndRecNo = Value
        End Set
    End Property
    Public Property TotalRcds() As Integer
        Get
            Return mvarTotalRcds
        End Get
        Set(ByVal Value As Integer)
            mvarTotalRcds = Value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Return mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
    Public Property Operator_Renamed() As Integer
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Public Property Received() As Short
        Get
            Return mvarReceived
        End Get
        Set(ByVal Value As Short)
            mvarReceived = Value
        End Set
    End Property
    Public Property Merged() As Short
        Get
            Return mvarMerged
        End Get
        Set(ByVal Value As Short)
            mvarMerged = Value
        End Set
    End Property
    Public Property Reversed() As Short
        Get
            Return mvarReversed
        End Get
        Set(ByVal Value As Short)
            mvarReversed = Value
        End Set
    End Property
    Public Property Despatch() As Short
        Get
            Return mvarDespatch
        End Get
        Set(ByVal Value As Short)
            mvarDespatch = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. Null numeric columns become 0 and null dates
    ''' stay DBNull.Value. IIf evaluates both branches, which causes no trouble here because each
    ''' branch only reads the same column. An empty table makes Rows(0) throw, and that error is
    ''' wrapped and rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")), 0, rsMain.Rows(0).Item("BranchCode"))
            LotDate = IIf(IsDBNull(rsMain.Rows(0).Item("LotDate")), System.DBNull.Value, rsMain.Rows(0).Item("LotDate"))
            ClgType = IIf(IsDBNull(rsMain.Rows(0).Item("ClgType")), 0, rsMain.Rows(0).Item("ClgType"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), System.DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            StRecNo = IIf(IsDBNull(rsMain.Rows(0).Item("StRecNo")), 0, rsMain.Rows(0).Item("StRecNo"))
            EndRecNo = IIf(IsDBNull(rsMain.Rows(0).Item("EndRecNo")), 0, rsMain.Rows(0).Item("EndRecNo"))
            TotalRcds = IIf(IsDBNull(rsMain.Rows(0).Item("TotalRcds")), 0, rsMain.Rows(0).Item("TotalRcds"))
            Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
            Operator_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Operator")), 0, rsMain.Rows(0).Item("Operator"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
            Merged = IIf(IsDBNull(rsMain.Rows(0).Item("Merged")), 0, rsMain.Rows(0).Item("Merged"))
            Received = IIf(IsDBNull(rsMain.Rows(0).Item("Received")), 0, rsMain.Rows(0).Item("Received"))
            Reversed = IIf(IsDBNull(rsMain.Rows(0).Item("Reversed")), 0, rsMain.Rows(0).Item("Reversed"))

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillProperties", g_modName))
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of rsMain. A zero in BranchCode,
    ''' ClgType, StRecNo, EndRecNo, TotalRcds or Operator_Renamed becomes DBNull, so a TotalRcds of
    ''' 0 is stored as null and reads back as 0 again. Amount, Status and the four flags are written
    ''' as they are.
    ''' </summary>
    Private Sub FillRs()
        Try

            dr = rsMain.Rows(0)
            dr.Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr.Item("LotDate") = LotDate
            dr.Item("ClgType") = IIf(ClgType = 0, DBNull.Value, ClgType)
            dr.Item("TrnDate") = TrnDate
            dr.Item("StRecNo") = IIf(StRecNo = 0, DBNull.Value, StRecNo)
            dr.Item("EndRecNo") = IIf(EndRecNo = 0, DBNull.Value, EndRecNo)
            dr.Item("TotalRcds") = IIf(TotalRcds = 0, DBNull.Value, TotalRcds)
            dr.Item("Amount") = Amount
            dr.Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            dr.Item("Status") = Status
            dr.Item("Merged") = Merged
            dr.Item("Received") = Received
            dr.Item("Reversed") = Reversed
            dr.Item("Despatch") = Despatch

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "FillRs", g_modName))
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when a row is found. No row gives False, and the properties then keep
    ''' their previous values; an error from the data layer is raised to the caller. When no row
    ''' is found, rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchId As Integer, ByVal pLotDate As Object, ByVal pClgType As Short, ByVal pAuto As Integer, Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim objTD As dLotMaster

        Try
            objTD = New dLotMaster
            rsMain = objTD.GetRecord(pBranchId, pLotDate, pClgType, pAuto)
            ' Only row 0 is read, so if the data layer returns several rows the others are
            ' ignored.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetRecord", g_modName))
        Finally
            objTD = Nothing
        End Try

    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objTD As dLotMaster
        Dim lgResult As Boolean
        Try
            objTD = New dLotMaster
            ' An update requested before any GetRecord call still takes this branch because rsMain
            ' is Nothing, and is then handled like an insert with a newly appended row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain with an Auto of 0 to get a table of the lot layout to append to.
                ' When that lookup returns no rows, the appended row becomes row 0, which is the
                ' row FillRs fills.
                GetRecord(BranchCode, LotDate, ClgType, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            ' The data layer receives the whole table, and the boolean it returns becomes this
            ' method's result.
            lgResult = objTD.InsertUpdateRecord(rsMain)
            ' Rereads row 0 after the save so the properties match the stored row; zeros that
            ' FillRs turned into DBNull come back as 0.
            FillProperties()
            InsertUpdateRecord = lgResult

        Catch ex As Exception
            Throw (LANVOVEXError(ex, "InsertUpdateRecord", g_modName))
        Finally
            objTD = Nothing
        End Try

    End Function
    ''' <summary>
    ''' Lists the lots of one branch, optionally for one lot date. It returns Nothing rather than an
    ''' empty table when there are no rows, so callers must test for Nothing.
    ''' </summary>
    Public Function GetListByBranchId(ByVal lgBranchId As Integer, Optional ByRef vrLotDate As Object = Nothing) As DataTable
        Dim objLotData As dLotMaster
        Dim rsLots As DataTable
        Try
            objLotData = New dLotMaster
            ' IsNothing is true only when the date is omitted or Nothing; a DBNull date is passed
            ' on through the two-argument call.
            If IsNothing(vrLotDate) Then
                rsLots = objLotData.GetListByBranchCode(lgBranchId)
            Else
                rsLots = objLotData.GetListByBranchCode(lgBranchId, vrLotDate)
            End If

            If rsLots.Rows.Count > 0 Then
                GetListByBranchId = rsLots
            Else
                GetListByBranchId = Nothing
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListByBranchId", g_modName))
        Finally
            objLotData = Nothing
            ' Clearing the local in Finally does not affect the table already assigned as the
            ' result.
            rsLots = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Before listing lots to mark received, checks that the login service branch is the nodal
    ''' branch of its own city (Msg1069) and is in the same city as lot branch lgBranchId (Msg1070).
    ''' On either failure strErr receives the message and Nothing is returned. An empty list also
    ''' returns Nothing, so callers tell the two cases apart by strErr.
    ''' </summary>
    Public Function GetListToMarkReceived(ByVal lgBranchId As Integer, ByVal intClgTp As Short, ByVal vrLotDate As Object, ByVal lgLoginServiceBr As Integer, ByRef strErr As String) As DataTable
        Dim objLotData As dLotMaster
        Dim objBrMstr As dBranchMaster
        Dim objCityMstr As dCities
        Dim rsLots, rsBrMaster, rsCityMstr As DataTable
        Dim intSrviceBrCityCode As Short
        Dim intSrviceBrCityNodalBr As Integer
        Dim mintLotBrCity As Short
        Try
            objLotData = New dLotMaster
            objBrMstr = New dBranchMaster
            objCityMstr = New dCities

            rsBrMaster = objBrMstr.GetRecord(lgBranchId)
            ' If lgBranchId has no master row, mintLotBrCity stays 0, and the city comparison
            ' below then gives Msg1070 for any service branch whose city code is not 0.
            If rsBrMaster.Rows.Count > 0 Then
                mintLotBrCity = rsBrMaster.Rows(0).Item("CityCode")
            End If
            rsBrMaster = objBrMstr.GetRecord(lgLoginServiceBr)
            ' When the service branch or its city has no record, both checks are skipped and the
            ' list is fetched anyway.
            If rsBrMaster.Rows.Count > 0 Then
                intSrviceBrCityCode = rsBrMaster.Rows(0).Item("CityCode")
                rsCityMstr = objCityMstr.GetRecord(intSrviceBrCityCode)
                If rsCityMstr.Rows.Count > 0 Then
                    ' A null nodal branch reads as 0, so the check fails for every nonzero login
                    ' branch. Example: for city 3 with nodal branch 40, login branch 40 passes and
                    ' login branch 41 gets Msg1069.
                    intSrviceBrCityNodalBr = IIf(IsDBNull(rsCityMstr.Rows(0).Item("NodalBranchCode")), 0, rsCityMstr.Rows(0).Item("NodalBranchCode"))
                    If lgLoginServiceBr <> intSrviceBrCityNodalBr Then
                        strErr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1069")
                        Return Nothing
                    ElseIf rsBrMaster.Rows(0).Item("CityCode") <> mintLotBrCity Then
                        strErr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1070")
                        Return Nothing
                    End If
                End If
            End If

            rsLots = objLotData.GetListToMarkReceived(lgBranchId, intClgTp, vrLotDate)
            ' The data layer's result is checked for Nothing as well as for having no rows.
            If Not IsNothing(rsLots) AndAlso rsLots.Rows.Count > 0 Then
                Return rsLots
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListToMarkReceived", g_modName))
        Finally
            objLotData = Nothing
            objBrMstr = Nothing
            objCityMstr = Nothing
            rsLots = Nothing
            rsBrMaster = Nothing
            rsCityMstr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Flags each listed lot as received and saves it, then posts the totals per clearing type as
    ''' debit/credit pairs at the login service branch. strAutoNos holds entries of the form
    ''' 'key^lotDate', each followed by '|', and pSendBranchId and pIntClgTp apply to every entry.
    ''' An empty strAutoNos returns False and does nothing.
    ''' </summary>
    Public Function MarkLotReceived(ByVal strAutoNos As String, ByVal iUser As Integer, ByVal lgEntryNode As Integer, ByVal lgLoginServiceBr As Integer, ByVal pSendBranchId As Integer, ByVal pIntClgTp As Short) As Boolean
        Dim strT As Object
        Dim strTLot() As String
        Dim i As Short
        Dim PKVAl As Object
        Dim objLotData As dLotMaster
        Dim objBr As dBranchMaster
        Dim objCities As bCities
        Dim objDTN As bDailyTransactions
        Dim strLotTransferedToBranch As Integer
        Dim lgBrAmts(6) As Object
        Dim lgBranchId As Integer
        Dim rsLotMstr As DataTable
        Dim vrLotDate, LotSendFromBrWkngDate As Object
        Dim lgResult As Boolean
        Dim rsBranchMstr As DataTable
        Dim intBranchcityCode As Short
        Dim LotBranchCityClgGlAc, LotBranchCityIndBrClgGlAc As Double
        Dim blnIsAmtPosted As Boolean
        Dim intTrnAuto As Integer
        Try
            objLotData = New dLotMaster
            If strAutoNos <> "" Then
                ' Splitting a '|'-terminated list leaves an empty last element, which the UBound -
                ' 1 bound skips. For '11^d1|12^d2|' the array has three elements and only entries
                ' 0 and 1 are processed, so an entry without a trailing '|' is dropped.
                strT = Split(strAutoNos, "|")
                For i = 0 To UBound(strT) - 1
                    PKVAl = Split(strT(i), "^")
                    ' The first field is passed as the fourth key of dLotMaster.GetRecord, the
                    ' position bLotMaster.GetRecord fills from pAuto, and pSendBranchId is passed
                    ' as the first key.
                    lgBranchId = PKVAl(0)
                    vrLotDate = PKVAl(1)
                    rsLotMstr = objLotData.GetRecord(pSendBranchId, vrLotDate, pIntClgTp, lgBranchId)
                    ' A key with no lot row is skipped without notice; it adds nothing to the
                    ' totals and leaves lgResult unchanged.
                    If rsLotMstr.Rows.Count > 0 Then
                        rsLotMstr.Rows(0).Item("Received") = 1
                        ' Overwritten by each lot, so the working date and city used for posting
                        ' come from the BranchCode of the last lot found; if no lot is found it
                        ' stays 0.
                        strLotTransferedToBranch = rsLotMstr.Rows(0).Item("BranchCode")
                        'Merging Amounts For posting
                        lgBrAmts(rsLotMstr.Rows(0).Item("ClgType")) += rsLotMstr.Rows(0).Item("Amount")
                        ' Each lot is saved before the next one is read. A failed save returns
                        ' False at once, leaving earlier lots saved as received and nothing
                        ' posted.
                        lgResult = objLotData.InsertUpdateRecord(rsLotMstr)
                        If Not lgResult Then
                            MarkLotReceived = False
                            Exit Function
                        End If
                    End If
                Next i
                ' At this point lgResult is the result of the last lot save, or False when no
                ' listed lot was found; the postings below can overwrite it.
                MarkLotReceived = lgResult
                LotSendFromBrWkngDate = FetchWorkingDate(strLotTransferedToBranch)
                objBr = New dBranchMaster
                rsBranchMstr = objBr.GetRecord(strLotTransferedToBranch) 'Getting Lot's sender branch details
                If rsBranchMstr.Rows.Count > 0 Then
                    intBranchcityCode = rsBranchMstr.Rows(0).Item("CityCode")
                    objCities = New bCities
                    If objCities.GetRecord(intBranchcityCode) Then
                        LotBranchCityClgGlAc = objCities.BrClgGLAcForServBr
                        LotBranchCityIndBrClgGlAc = objCities.IndBrClgGLAcForServBr
                        objDTN = New bDailyTransactions
                        ' Posting needs both city accounts to be greater than 0; otherwise the
                        ' lots stay marked received with no entries, and the lot-save result is
                        ' returned.
                        If LotBranchCityClgGlAc > 0 And LotBranchCityIndBrClgGlAc > 0 Then
                            'making cr entry in Rbi clg Gl ac for servicebr in Lotbranch city 
                            'to adjust its parent cr Bal
                            For i = 1 To 6
                                'Dr Amt will be CLG GL Ac
                                If lgBrAmts(i) > 0 Then
                                    'Dr entry in OF BRANCH CITY CLG GL AC
                                    With objDTN
                                        ' Debit leg on the city's BrClgGLAcForServBr, booked at
                                        ' the login service branch but dated with the working date
                                        ' of the lot's branch. The loop covers types 1 to 6 only,
                                        ' so a type 0 total is never posted; in the example above,
                                        ' types 2 and 5 each get one debit and one credit.
                                        .AcNo = LotBranchCityClgGlAc
                                        .BranchCode = lgLoginServiceBr
                                        .TrnDate = LotSendFromBrWkngDate
                                        ' Val turns the late-bound sum into a Double for Amount.
                                        .Amount = Val(lgBrAmts(i))
                                        .CrDr = TransactionNatureEnum.Debit
                                        .TrnType = DETransactionTypeEnum.getTrnTypeTransfer
                                        .Authorised = DETransactionAuthorisationEnum.getTrnAuthorisationAllowed
                                        .OperatorID = iUser
                                        .Supervisor = iUser
                                        .EntryNode = lgEntryNode
                                        .SystemGenerated = 1
                                        .VoucherType = VoucherTypesEnum.Lot_Received
                                        .Particulars = "Lots Received"
                                        .VoucherTakenFrom = ModuleTypesEnum.modLotMaster
                                        lgResult = .InsertUpdateRecord(DataUpdateEnum.Insert)

                                        ' The debit's TrnAuto is read and then cleared before the
                                        ' same object is refilled for the credit leg.
                                        intTrnAuto = .TrnAuto
                                        .TrnAuto = 0
                                        'Cr entry IN BRANCH LOT CITY RBI CLG GL AC FOR SERVICE BRANCH

                                        .AcNo = LotBranchCityIndBrClgGlAc
                                        ' Credit leg on IndBrClgGLAcForServBr for the same amount,
                                        ' branch and date, so each pair balances.
                                        .BranchCode = lgLoginServiceBr
                                        .TrnDate = LotSendFromBrWkngDate
                                        .Amount = Val(lgBrAmts(i))
                                        .CrDr = TransactionNatureEnum.Credit
                                        .TrnType = DETransactionTypeEnum.getTrnTypeTransfer
                                        .Authorised = DETransactionAuthorisationEnum.getTrnAuthorisationAllowed
                                        .OperatorID = iUser
                                        .Supervisor = iUser
                                        .EntryNode = lgEntryNode
                                        .SystemGenerated = 1
                                        .VoucherType = VoucherTypesEnum.Lot_Received
                                        .Particulars = "Lots Received"
                                        .VoucherTakenFrom = ModuleTypesEnum.modLotMaster
                                        ' lgResult takes each insert's result, so after the loop
                                        ' the method reports the outcome of the last credit leg
                                        ' inserted.
                                        lgResult = .InsertUpdateRecord(DataUpdateEnum.Insert)

                                    End With
                                    blnIsAmtPosted = True
                                End If
                            Next i
                            ' Called once, after the debit and credit legs for all clearing types
                            ' have been added to objDTN.
                            objDTN.SaveAll()
                            MarkLotReceived = lgResult
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkLotReceived", g_modName))
        Finally
            objLotData = Nothing
            objBr = Nothing
            objCities = Nothing
            objDTN = Nothing
            rsLotMstr = Nothing
            strT = Nothing
            LotSendFromBrWkngDate = Nothing
            vrLotDate = Nothing
            lgBrAmts = Nothing
            PKVAl = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists lots to merge in the login service branch's city. Only the nodal-branch check of
    ''' GetListToMarkReceived is made, and its message is returned with '|' appended. If the branch
    ''' has no master row, the city code stays 0 and is passed on as 0.
    ''' </summary>
    Public Function GetListToMarkAsMerged(ByVal intClgTp As Short, ByVal lgLoginServiceBr As Integer, ByRef strErr As String) As DataTable
        Dim objLotData As dLotMaster
        Dim objBrMstr As dBranchMaster
        Dim objCityMstr As dCities
        Dim rsLots, rsBrMaster, rsCityMstr As DataTable
        Dim intSrviceBrCityCode As Short
        Try
            objLotData = New dLotMaster
            objBrMstr = New dBranchMaster
            objCityMstr = New dCities


            rsBrMaster = objBrMstr.GetRecord(lgLoginServiceBr)
            If rsBrMaster.Rows.Count > 0 Then
                intSrviceBrCityCode = rsBrMaster.Rows(0).Item("CityCode")
                rsCityMstr = objCityMstr.GetRecord(intSrviceBrCityCode)
                If rsCityMstr.Rows.Count > 0 Then
                    If lgLoginServiceBr <> IIf(IsDBNull(rsCityMstr.Rows(0).Item("NodalBranchCode")), 0, rsCityMstr.Rows(0).Item("NodalBranchCode")) Then
                        strErr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1069") & "|"
                        Return Nothing
                    End If
                End If
            End If

            ' Filters by city code rather than by branch; an empty result returns Nothing and
            ' leaves strErr unchanged.
            rsLots = objLotData.GetListToMarkAsMerged(intClgTp, intSrviceBrCityCode)
            If rsLots.Rows.Count > 0 Then
                Return rsLots
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListToMarkAsMerged", g_modName))
        Finally
            objLotData = Nothing
            objBrMstr = Nothing
            objCityMstr = Nothing
            rsLots = Nothing
            rsBrMaster = Nothing
            rsCityMstr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same checks and flow as GetListToMarkAsMerged, but lists lots for reversal.
    ''' </summary>
    Public Function GetListToMarkAsReversed(ByVal intClgTp As Short, ByVal lgLoginServiceBr As Integer, ByRef strErr As String) As DataTable
        Dim objLotData As dLotMaster
        Dim objBrMstr As dBranchMaster
        Dim objCityMstr As dCities
        Dim rsLots, rsBrMaster, rsCityMstr As DataTable
        Dim intSrviceBrCityCode As Short
        Try
            objLotData = New dLotMaster
            objBrMstr = New dBranchMaster
            objCityMstr = New dCities


            rsBrMaster = objBrMstr.GetRecord(lgLoginServiceBr) 'Service branch city in which loging br exists
            If rsBrMaster.Rows.Count > 0 Then
                intSrviceBrCityCode = rsBrMaster.Rows(0).Item("CityCode")
                rsCityMstr = objCityMstr.GetRecord(intSrviceBrCityCode)
                If rsCityMstr.Rows.Count > 0 Then
                    If lgLoginServiceBr <> IIf(IsDBNull(rsCityMstr.Rows(0).Item("NodalBranchCode")), 0, rsCityMstr.Rows(0).Item("NodalBranchCode")) Then
                        strErr = GetBusinessMessage(BusinessResource.CommonResource, "Msg1069") & "|"
                        Return Nothing
                    End If
                End If
            End If

            rsLots = objLotData.GetListToMarkAsReversed(intClgTp, intSrviceBrCityCode)
            If rsLots.Rows.Count > 0 Then
                Return rsLots
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListToMarkAsReversed", g_modName))
        Finally
            objLotData = Nothing
            objBrMstr = Nothing
            objCityMstr = Nothing
            rsLots = Nothing
            rsBrMaster = Nothing
            rsCityMstr = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists lots for reversal without the nodal-branch check, and strErr is never set. A head
    ''' office login lists with 0 in place of a branch, while any other branch passes its own id; an
    ''' unknown branch gives city code 0 and is not treated as head office.
    ''' </summary>
    Public Function GetListToMarkAsReversedNew(ByVal intClgTp As Short, ByVal lgLoginServiceBr As Integer, ByRef strErr As String) As DataTable
        Dim objLotData As dLotMaster
        Dim objBrMstr As dBranchMaster
        Dim rsBrMaster As DataTable
        Dim intSrviceBrCityCode As Short
        Dim blnIsHo As Boolean
        Try
            objLotData = New dLotMaster
            objBrMstr = New dBranchMaster


            rsBrMaster = objBrMstr.GetRecord(lgLoginServiceBr) 'Service branch city in which loging br exists
            If rsBrMaster.Rows.Count > 0 Then
                intSrviceBrCityCode = rsBrMaster.Rows(0).Item("CityCode")
                ' A null BrType becomes '' through the & '' concatenation and Val gives 0, so such
                ' a branch does not count as head office.
                If Val(rsBrMaster.Rows(0).Item("BrType") & "") = BranchTypeEnum.HeadOffice Then
                    blnIsHo = True
                End If
            End If
            If blnIsHo = True Then
                Return objLotData.GetListToMarkAsReversedNew(intClgTp, intSrviceBrCityCode, 0)
            Else
                Return objLotData.GetListToMarkAsReversedNew(intClgTp, intSrviceBrCityCode, lgLoginServiceBr)
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListToMarkAsReversedNew", g_modName))
        Finally
            objLotData = Nothing
            objBrMstr = Nothing
            rsBrMaster = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Flags each listed lot as merged, updates the merge status of its clearing transactions and
    ''' totals amounts per branch, then posts one debit/credit pair per branch at the login service
    ''' branch. Entries take the form 'sendingBranch^branch^lotDate', each ended by '|', and the
    ''' single clearing type pIntClgType applies to all of them. Empty input returns False.
    ''' </summary>
    Public Function MarkLotAsMerged(ByVal strAutoNos As String, ByVal lgLoginServiceBr As Integer, ByVal iUser As Integer, ByVal lgEntryNode As Integer, ByVal pIntClgType As Short) As Boolean
        Dim strT As Object
        Dim strTLot As Object
        Dim pdblTransactionId As Double
        Dim lgResult As Boolean
        Dim i As Short
        Dim j As Short
        Dim PKVAl As Object
        Dim objLotData As dLotMaster
        Dim objBr As dBranchMaster
        Dim objCities As bCities
        Dim objDTN As bDailyTransactions
        Dim strLotTransferredToBranch As String
        Dim lgBranchId As Integer
        Dim rsLotMstr As DataTable
        Dim vrLotDate As Object
        Dim objClgTrans As dClearingTransactions
        Dim blnIsBrAmtPresent As Boolean
        Dim lgsendingBranchId As Integer
        Dim lgTotalMerged As Decimal
        Dim rsBranchMstr As DataTable
        Dim intBranchcityCode As Short
        Dim LotBranchCityClgGlAc, LotBranchCityIndBrClgGlAc As Double
        Dim LotWorkingDate As Object
        Dim blnIsAmtPosted As Boolean
        Try
            objClgTrans = New dClearingTransactions
            objLotData = New dLotMaster
            ' Clears totals left over from an earlier call; without this, a previous batch's
            ' amounts would be posted again.
            MyBranch_AmtColl = Nothing
            If strAutoNos <> "" Then
                strT = Split(strAutoNos, "|")
                ' Same '|'-terminated parsing as MarkLotReceived; the empty last element is
                ' skipped.
                For i = 0 To UBound(strT) - 1
                    PKVAl = Split(strT(i), "^")
                    lgsendingBranchId = PKVAl(0)
                    lgBranchId = PKVAl(1)
                    vrLotDate = PKVAl(2)
                    ' The branch is passed as the first key and the sending branch as the fourth,
                    ' the reverse of their order in the entry.
                    rsLotMstr = objLotData.GetRecord(lgBranchId, vrLotDate, pIntClgType, lgsendingBranchId)
                    If rsLotMstr.Rows.Count > 0 Then
                        rsLotMstr.Rows(0).Item("Merged") = 1
                        lgTotalMerged = lgTotalMerged + rsLotMstr.Rows(0).Item("Amount")
                        ' The lot row is saved before its clearing transactions are updated. If
                        ' UpdateMergeStatus then fails, the lot stays saved as merged and False is
                        ' returned.
                        lgResult = objLotData.InsertUpdateRecord(rsLotMstr)
                        If Not lgResult Then
                            MarkLotAsMerged = False
                            Exit Function
                        End If

                        ' The clearing transactions are chosen by the saved row's BranchCode,
                        ' TrnDate, Auto, ClgType and its StRecNo to EndRecNo range.
                        lgResult = objClgTrans.UpdateMergeStatus(rsLotMstr.Rows(0).Item("BranchCode"), rsLotMstr.Rows(0).Item("TrnDate"), rsLotMstr.Rows(0).Item("Auto"), rsLotMstr.Rows(0).Item("ClgType"), rsLotMstr.Rows(0).Item("StRecNo"), rsLotMstr.Rows(0).Item("EndRecNo"))
                        If Not lgResult Then
                            MarkLotAsMerged = False
                            Exit Function
                        End If
                        blnIsBrAmtPresent = False 'initialising it false to check the presence of Amt for specified branchId in MyBranch_AmtColl
                        ' MyBranch_AmtColl is a class field, so it is cleared before the loop and made
                        ' one empty slot on the first lot found. Later lots add to the slot of a matching branch
                        ' or append a new slot. For lots of branch 5, 5 and 8 with amounts 100, 50
                        ' and 20 it ends as (5, 150) and (8, 20).
                        If MyBranch_AmtColl Is Nothing Then
                            ReDim MyBranch_AmtColl(0)
                        Else
                            ' On a match, Exit For leaves j at the matching slot, and the addition
                            ' below then uses that slot.
                            For j = 0 To UBound(MyBranch_AmtColl)
                                If lgBranchId = MyBranch_AmtColl(j).cBranchId Then
                                    blnIsBrAmtPresent = True
                                    Exit For
                                End If
                            Next j
                            If blnIsBrAmtPresent = False Then
                                ReDim Preserve MyBranch_AmtColl(UBound(MyBranch_AmtColl, 1) + 1)
                            End If
                        End If

                        If blnIsBrAmtPresent = False Then
                            ' For a new branch, j points at the last slot, which is either the one
                            ' made by ReDim or the one just appended.
                            j = UBound(MyBranch_AmtColl)
                            MyBranch_AmtColl(j).cBranchId = lgBranchId
                        End If
                        MyBranch_AmtColl(j).cAmt = MyBranch_AmtColl(j).cAmt + rsLotMstr.Rows(0).Item("Amount")
                        If blnIsBrAmtPresent = True Then
                            lgTotalMerged = 0
                        End If
                    End If
                Next i
                ' lgResult is the last lot's UpdateMergeStatus result, or False when no lot was
                ' found; the postings below can overwrite it.
                MarkLotAsMerged = lgResult
                'Posting amount 
                LotWorkingDate = FetchWorkingDate(lgLoginServiceBr) 'Getting working Date of Lot branch i.e Loged branch
                objBr = New dBranchMaster
                ' The city that supplies both posting accounts is the login service branch's city,
                ' not the city of any lot branch.
                rsBranchMstr = objBr.GetRecord(lgLoginServiceBr) 'Getting Lot's sender branch details
                If rsBranchMstr.Rows.Count > 0 Then
                    intBranchcityCode = rsBranchMstr.Rows(0).Item("CityCode")
                    objCities = New bCities
                    If objCities.GetRecord(intBranchcityCode) Then
                        LotBranchCityClgGlAc = objCities.RBIClgGLAc
                        LotBranchCityIndBrClgGlAc = objCities.BrClgGLAcForServBr
                        objDTN = New bDailyTransactions
                        ' Posting needs both accounts to be greater than 0 and at least one lot
                        ' found; otherwise the merge flags stay saved with no entries.
                        If LotBranchCityClgGlAc > 0 And LotBranchCityIndBrClgGlAc > 0 And Not MyBranch_AmtColl Is Nothing Then
                            'making cr entry in Rbi clg Gl ac for servicebr in Lotbranch city 
                            'to adjust its parent cr Bal
                            For i = 0 To UBound(MyBranch_AmtColl)
                                'Dr Amt will be CLG GL Ac
                                With objDTN
                                    ' For each branch total, debit RBIClgGLAc and credit
                                    ' BrClgGLAcForServBr, both at the login service branch on its
                                    ' working date. With totals (5, 150) and (8, 20) this makes
                                    ' two pairs, for 150 and for 20.
                                    .AcNo = LotBranchCityClgGlAc
                                    .BranchCode = lgLoginServiceBr
                                    .TrnDate = LotWorkingDate
                                    .Amount = MyBranch_AmtColl(i).cAmt
                                    .CrDr = TransactionNatureEnum.Debit
                                    .TrnType = DETransactionTypeEnum.getTrnTypeTransfer
                                    .Authorised = DETransactionAuthorisationEnum.getTrnAuthorisationAllowed
                                    .OperatorID = iUser
                                    .Supervisor = iUser
                                    .EntryNode = lgEntryNode
                                    .SystemGenerated = 1
                                    .VoucherType = VoucherTypesEnum.Lot_Merged
                                    .VoucherTakenFrom = ModuleTypesEnum.modLotMaster
                                    .TrnProcessType = TransProcessEnum.INWARDS
                                    ' Particulars names the branch and the clearing type, for
                                    ' example 'Lots Merged Against Branch:5,Clearging Type:2'.
                                    .Particulars = "Lots Merged Against Branch:" & MyBranch_AmtColl(i).cBranchId & ",Clearging Type:" & pIntClgType
                                    lgResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                    ' ScrollID is reset to 0 after the debit insert and before the
                                    ' same object is refilled for the credit leg.
                                    .ScrollID = 0
                                    .AcNo = LotBranchCityIndBrClgGlAc
                                    .BranchCode = lgLoginServiceBr
                                    .TrnDate = LotWorkingDate
                                    .Amount = MyBranch_AmtColl(i).cAmt
                                    .CrDr = TransactionNatureEnum.Credit
                                    .TrnType = DETransactionTypeEnum.getTrnTypeTransfer
                                    .Authorised = DETransactionAuthorisationEnum.getTrnAuthorisationAllowed
                                    .OperatorID = iUser
                                    .Supervisor = iUser
                                    .EntryNode = lgEntryNode
                                    .SystemGenerated = 1
                                    .VoucherType = VoucherTypesEnum.Lot_Merged
                                    .VoucherTakenFrom = ModuleTypesEnum.modLotMaster
                                    .TrnProcessType = TransProcessEnum.INWARDS
                                    .Particulars = "Lots Merged Against Branch:" & MyBranch_AmtColl(i).cBranchId & ",Clearging Type:" & pIntClgType
                                    lgResult = .InsertUpdateRecord(DataUpdateEnum.Insert)

                                End With
                            Next i
                            ' Called once, after the pairs for all branches have been added to
                            ' objDTN; the returned flag is the last credit insert's result.
                            objDTN.SaveAll()
                            MarkLotAsMerged = lgResult
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkLotAsMerged", g_modName))
        Finally
            rsLotMstr = Nothing
            objLotData = Nothing
            objBr = Nothing
            objCities = Nothing
            objDTN = Nothing
            LotWorkingDate = Nothing
            strT = Nothing
            PKVAl = Nothing
            vrLotDate = Nothing
            strTLot = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Lists lots awaiting despatch for one branch; with no rows it returns Nothing rather than an
    ''' empty table.
    ''' </summary>
    Public Function GetListForDespatch(ByVal lgBranchId As Integer) As DataTable
        Dim objLotData As dLotMaster
        Dim rsLots As DataTable
        Try
            objLotData = New dLotMaster
            rsLots = objLotData.GetListForDespatch(lgBranchId)
            If rsLots.Rows.Count > 0 Then
                Return rsLots
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "GetListForDespatch", g_modName))
        Finally
            rsLots = Nothing
            objLotData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Flags each listed lot of branch pBranchId as despatched and totals amounts by clearing type.
    ''' For each type it then posts a debit on the city's HO clearing account and a credit on its
    ''' clearing account at pBranchId, raising NotifyEventMsg after each leg. Entries take the form
    ''' 'key^clgType^lotDate', each ended by '|', so unlike MarkLotReceived every entry carries its
    ''' own clearing type. Empty input returns False.
    ''' </summary>
    Public Function MarkLotsAsDespatched(ByVal strAutoNos As String, ByVal iUser As Integer, ByVal lgEntryNode As Integer, ByVal pBranchId As Integer) As Boolean
        Dim strT As Object
        Dim strTLot() As String
        Dim pdblTransactionId As Double
        Dim lgResult As Boolean
        Dim i As Short
        Dim PKVAl As Object
        Dim objLotData As dLotMaster
        Dim objCities As bCities
        Dim objDTN As bDailyTransactions
        Dim strLotTransferedToBranch As String
        Dim lgBrAmts(6) As Object
        Dim lgTotalAmount As Decimal
        Dim rsLotMstr As DataTable
        Dim vrLotDate As Object
        Dim lgBranchId As Integer
        Dim lgClgType As Short
        Dim LotSendFromBrWkngDate As Object
        Dim lgSendBranchCityCode As Short
        Dim LotSendBranchthCityClgGlAc As Double
        Dim LotSendBranchthCityHOClgGlAc As Double
        Dim intTrnAuto As Integer
        Try
            objLotData = New dLotMaster
            If strAutoNos <> "" Then
                strT = Split(strAutoNos, "|")
                For i = 0 To UBound(strT) - 1
                    PKVAl = Split(strT(i), "^")
                    lgBranchId = PKVAl(0)
                    lgClgType = PKVAl(1)
                    vrLotDate = PKVAl(2)
                    ' pBranchId is the first key and the entry's first field is the fourth.
                    rsLotMstr = objLotData.GetRecord(pBranchId, vrLotDate, lgClgType, lgBranchId)
                    If rsLotMstr.Rows.Count > 0 Then
                        rsLotMstr.Rows(0).Item("Despatch") = 1
                        'Merging Amounts For posting
                        lgBrAmts(rsLotMstr.Rows(0).Item("ClgType")) += rsLotMstr.Rows(0).Item("Amount")
                        lgTotalAmount = lgTotalAmount + rsLotMstr.Rows(0).Item("Amount")
                        ' A failed save returns False at once; lots saved earlier stay marked
                        ' despatched and nothing is posted.
                        lgResult = objLotData.InsertUpdateRecord(rsLotMstr)
                        If Not lgResult Then
                            MarkLotsAsDespatched = False
                            Exit Function
                        End If
                    End If
                Next i
                MarkLotsAsDespatched = lgResult
                ' The working date and city both come from pBranchId itself; a city code of 0 or
                ' less skips all posting.
                LotSendFromBrWkngDate = FetchWorkingDate(pBranchId)
                lgSendBranchCityCode = getBranchCityId(pBranchId)

                If lgSendBranchCityCode > 0 Then
                    objCities = New bCities

                    If objCities.GetRecord(lgSendBranchCityCode) Then
                        LotSendBranchthCityHOClgGlAc = objCities.HOClearingGLAc
                        LotSendBranchthCityClgGlAc = objCities.ClearingGLAc
                        objDTN = New bDailyTransactions
                        ' Both city accounts must be greater than 0, or the despatch flags stay
                        ' saved with no entries.
                        If LotSendBranchthCityHOClgGlAc > 0 And LotSendBranchthCityClgGlAc > 0 Then
                            For i = 1 To 6
                                If Val(lgBrAmts(i)) > 0 Then
                                    With objDTN
                                        ' Debit leg on HOClearingGLAc at pBranchId, dated with
                                        ' that branch's working date; types 1 to 6 with a positive
                                        ' total each get one pair.
                                        .AcNo = LotSendBranchthCityHOClgGlAc
                                        .BranchCode = pBranchId
                                        .TrnDate = LotSendFromBrWkngDate
                                        .Amount = Val(lgBrAmts(i))
                                        .CrDr = TransactionNatureEnum.Debit
                                        .TrnType = DETransactionTypeEnum.getTrnTypeTransfer
                                        ' Particulars carries the clearing type number, for
                                        ' example 'Lots Send To Service Branch,Clg Type# 3'.
                                        .Particulars = "Lots Send To Service Branch,Clg Type# " & i
                                        .Authorised = DETransactionAuthorisationEnum.getTrnAuthorisationAllowed
                                        .OperatorID = iUser
                                        .Supervisor = iUser
                                        .EntryNode = lgEntryNode
                                        .SystemGenerated = 1
                                        .VoucherType = VoucherTypesEnum.LotSend
                                        .VoucherTakenFrom = ModuleTypesEnum.modLotMaster
                                        .TrnProcessType = TransProcessEnum.INWARDS
                                        lgResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ' Msg1071 is formatted with the clearing type, the amount
                                        ' and the TrnAuto of the inserted debit, as format
                                        ' arguments 0, 1 and 2.
                                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1071"), i, .Amount, .TrnAuto))
                                        intTrnAuto = .TrnAuto
                                        ' The TrnAuto is cleared before the same object is
                                        ' refilled for the credit leg.
                                        .TrnAuto = 0
                                        'Cr entry IN BRANCH CITY CLG GL AC FOR SERVICE BRANCH

                                        .AcNo = LotSendBranchthCityClgGlAc
                                        ' Credit leg on ClearingGLAc for the same amount, branch
                                        ' and date, so each pair balances.
                                        .BranchCode = pBranchId
                                        .TrnDate = LotSendFromBrWkngDate
                                        .Amount = Val(lgBrAmts(i))
                                        .CrDr = TransactionNatureEnum.Credit
                                        .TrnType = DETransactionTypeEnum.getTrnTypeTransfer
                                        .Particulars = "Lots Send To Service Branch,Clg Type# " & i
                                        .Authorised = DETransactionAuthorisationEnum.getTrnAuthorisationAllowed
                                        .OperatorID = iUser
                                        .Supervisor = iUser
                                        .EntryNode = lgEntryNode
                                        .SystemGenerated = 1
                                        .VoucherType = VoucherTypesEnum.LotSend
                                        .VoucherTakenFrom = ModuleTypesEnum.modLotMaster
                                        .TrnProcessType = TransProcessEnum.INWARDS
                                        lgResult = .InsertUpdateRecord(DataUpdateEnum.Insert)
                                        ' Msg1072 reports the credit leg with the same three
                                        ' arguments.
                                        RaiseEvent NotifyEventMsg(String.Format(GetBusinessMessage(BusinessResource.CommonResource, "Msg1072"), i, .Amount, .TrnAuto))
                                    End With
                                End If
                            Next
                            ' Called once, after all pairs are added; the returned flag is the
                            ' last credit insert's result.
                            objDTN.SaveAll()
                            MarkLotsAsDespatched = lgResult
                        End If
                    End If
                End If
            End If


            ' Exit Function still runs the Finally block.
            Exit Function
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkLotsAsDespatchedvv", g_modName))
        Finally
            rsLotMstr = Nothing
            objLotData = Nothing
            objCities = Nothing
            objDTN = Nothing
            strT = Nothing
            PKVAl = Nothing
            LotSendFromBrWkngDate = Nothing
            lgBrAmts(6) = Nothing
            vrLotDate = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Flags each listed lot as reversed with status LotReversed and has dClearingTransactions
    ''' reverse the merge status of its clearing transactions; no daily transactions are posted. The
    ''' clearing type comes from this object's ClgType property, so it must be set before the call.
    ''' Entries take the form 'key^sendingBranch^lotDate', each ended by '|'. Empty input returns
    ''' False.
    ''' </summary>
    Public Function MarkLotAsReversed(ByVal strAutoNos As String, ByVal lgLoginServiceBr As Integer, ByVal iUser As Integer, ByVal lgEntryNode As Integer) As Boolean
        Dim strT As Object
        Dim PKVAl As Object
        Dim strTLot() As String
        Dim pdblTransactionId As Double
        Dim lgResult As Boolean
        Dim i As Short
        Dim strLotTransferredToBranch As String
        Dim objLotData As dLotMaster
        Dim objBr As dBranchMaster
        Dim objCities As bCities
        Dim objDTN As bDailyTransactions
        Dim objClgTrans As dClearingTransactions
        Dim lgTotalReversed As Decimal
        Dim rsLotMstr As DataTable
        Dim lgBranchId As Integer
        Dim vrLotDate As Object
        Dim lgsendingbranchId As Integer
        Dim LotBranchCityClgGlAc, LotBranchCityIndBrClgGlAc As Double
        Dim LotWorkingDate As Object
        Try
            objLotData = New dLotMaster
            objClgTrans = New dClearingTransactions


            If strAutoNos <> "" Then
                strT = Split(strAutoNos, "|")
                For i = 0 To UBound(strT) - 1
                    PKVAl = Split(strT(i), "^")
                    lgBranchId = PKVAl(0)
                    lgsendingbranchId = PKVAl(1)
                    vrLotDate = PKVAl(2)
                    ' The sending branch is the first key and the entry's first field is the
                    ' fourth; ClgType is the same for every entry.
                    rsLotMstr = objLotData.GetRecord(lgsendingbranchId, vrLotDate, ClgType, lgBranchId)
                    If rsLotMstr.Rows.Count > 0 Then
                        rsLotMstr.Rows(0).Item("Reversed") = 1
                        rsLotMstr.Rows(0).Item("Status") = LotStatusEnum.LotReversed
                        lgTotalReversed = lgTotalReversed + rsLotMstr.Rows(0).Item("Amount")
                        ' A failed save returns False at once; lots handled earlier stay reversed,
                        ' and their clearing transactions have already been reversed.
                        lgResult = objLotData.InsertUpdateRecord(rsLotMstr)
                        If Not lgResult Then
                            MarkLotAsReversed = False
                            Exit Function
                        End If

                        'Transfering clearing transactions to Backup Tables

                        objClgTrans.ReverseMergeStatus(lgsendingbranchId, rsLotMstr.Rows(0).Item("TrnDate"), lgBranchId, rsLotMstr.Rows(0).Item("ClgType"), rsLotMstr.Rows(0).Item("StRecNo"), rsLotMstr.Rows(0).Item("EndRecNo"))
                    End If
                Next i
                ' The result is the last lot save's result, or False when no listed lot was found.
                MarkLotAsReversed = lgResult
            End If
            Exit Function
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkLotAsReversed", g_modName))
        Finally
            rsLotMstr = Nothing
            objBr = Nothing
            objClgTrans = Nothing
            objLotData = Nothing
            objCities = Nothing
            objDTN = Nothing
            strT = Nothing
            PKVAl = Nothing
            vrLotDate = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Works like MarkLotAsReversed, but each entry carries its own clearing type, as in
    ''' 'key^sendingBranch^lotDate^clgType|', and the clearing-transaction side is passed to
    ''' dLotMaster.MarkLotAsReversedNew. Empty input returns False.
    ''' </summary>
    Public Function MarkLotAsReversedNew(ByVal strAutoNos As String, ByVal lgLoginServiceBr As Integer, ByVal iUser As Integer, ByVal lgEntryNode As Integer) As Boolean
        Dim strT As Object
        Dim PKVAl As Object
        Dim i As Short
        Dim objLotData As dLotMaster

        Dim rsLotMstr As DataTable
        Dim lgBranchId, lgClgType As Integer
        Dim vrLotDate, vrClgType As Object
        Dim lgsendingbranchId As Integer
        Dim lgResult As Boolean
        Try
            objLotData = New dLotMaster


            If strAutoNos <> "" Then
                strT = Split(strAutoNos, "|")
                For i = 0 To UBound(strT) - 1
                    PKVAl = Split(strT(i), "^")
                    lgBranchId = PKVAl(0)
                    lgsendingbranchId = PKVAl(1)
                    vrLotDate = PKVAl(2)
                    ' The clearing type stays the string taken from the split and is passed as
                    ' read to both GetRecord and the reversal call.
                    vrClgType = PKVAl(3)
                    rsLotMstr = objLotData.GetRecord(lgsendingbranchId, vrLotDate, vrClgType, lgBranchId)
                    If rsLotMstr.Rows.Count > 0 Then
                        rsLotMstr.Rows(0).Item("Reversed") = 1
                        rsLotMstr.Rows(0).Item("Status") = LotStatusEnum.LotReversed
                        lgResult = objLotData.InsertUpdateRecord(rsLotMstr)
                        ' A failed save returns False at once, before the data-layer reversal for
                        ' that lot. Lots saved earlier in the loop stay marked reversed.
                        If Not lgResult Then
                            MarkLotAsReversedNew = False
                            Exit Function
                        End If

                        'Transfering clearing transactions to Backup Tables
                        objLotData.MarkLotAsReversedNew(lgsendingbranchId, vrLotDate, lgBranchId, vrClgType)
                    End If
                Next i
                ' The result is the last lot save's result, or False when no listed lot was found.
                MarkLotAsReversedNew = lgResult
            End If
            Exit Function
        Catch ex As Exception
            Throw (LANVOVEXError(ex, "MarkLotAsReversed", g_modName))
        Finally
            rsLotMstr = Nothing
            objLotData = Nothing
            strT = Nothing
            PKVAl = Nothing
            vrLotDate = Nothing
        End Try
    End Function
End Class
