' Reads and writes letter-of-credit rows in LCMaster and LCAmendment, and carries out the
' authorise and reject steps for each LC action. An LC number has an opening row stored with
' ModuleId 0 and pending rows for later actions such as amendment or payment, while retirement is
' kept on the opening row itself. Most queries find the right row by mapping Retirement to
' ModuleId 0 and filtering on Authorised, RetireAuthorised and Status. PassRecord and PassRecord1
' work on one connection and transaction from cnOpenSP: they mark the pending row authorised and
' copy its terms onto the opening row, and PassRecord1 also adjusts the credit limit through
' UpdateCBSLimit before committing. CheckLCLimit works out how much limit is still free before an
' entry is saved, and every method wraps failures with LANVOVEXError and rethrows them.
Option Explicit On

Imports System.Data.Common
Imports Solroza.Banking.CBS.Enums.EnumClass

''' <summary>
''' All database work goes through the inherited DataCommon helpers (OpenDataTable, ExecuteScalar,
''' ExecuteQuery, UpdateDataTable, cnOpenSP, GetIsNullForSQL); this class builds the SQL text and
''' edits DataTable rows.
''' </summary>
Public Class dLCMaster
    Inherits DataCommon

    ' Data Members
    Dim strSql As String = ""

    ''' <summary>
    ''' Used as the name of the DataTables returned for LCMaster queries, including
    ''' GetAcAlpha_Name_Currency_WithBalance, which does not read LCMaster.
    ''' </summary>
    Private Const TableName As String = "LCMaster"
    Private Const AmendTableName As String = "LCAmendment"

    ''' <summary>
    ''' Passed to LANVOVEXError as the module name; CheckLCLimit and UpdateCBSLimit pass
    ''' "DataCommon" instead.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLCMaster"

    ''' <summary>
    ''' Returns the live (Status 0 or null) LCMaster row for one LC and module, with its account's
    ''' currency, name, type, ledger and clear balance attached. sQuery is ByRef: when the caller
    ''' passes it blank, the built SQL is written back into it; when it is not blank, it runs
    ''' unchanged and bOnlyAuthorisedRecord has no effect.
    ''' </summary>
    Function GetRecord(ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type, Optional ByRef sQuery As String = "", Optional ByVal bOnlyAuthorisedRecord As Boolean = False) As DataTable
        Try
            If sQuery.Trim = "" Then
                ' GetIsNullForSQL() supplies the database's null-replacing function name, so
                ' "(l.status,0)" reads a null status as 0. The inner join keeps only accounts
                ' whose basetype is in the listed set, so an LC on any other account gives no row.
                ' The left join leaves Balance null when accountmaster has no row. Retirement is
                ' mapped to ModuleId 0 because retirement fields sit on the opening row.
                sQuery = "select l.*,a.CurrencyCode," & _
                            "am.ClearBalance as Balance ," & _
                            "a.Name  as AccountName,a.AcType,a.Ledger " & _
                            " from lcmaster l inner join accounts a " & _
                            " on l.acno = a.acno and a.basetype in (3,4,6) " & _
                            " left outer join accountmaster am " & _
                            " on am.acno = a.acno " & _
                            "  WHERE " & GetIsNullForSQL() & _
                            "(l.status,0) = 0 and L.LcNo = " & pLcNo & _
                            " " & _
                            " and " & GetIsNullForSQL() & _
                            "(L.ModuleId,0) = " & IIf(pModuleId = LC_Module_Type.Retirement, 0, pModuleId) & _
                            ""

                ' For Retirement the check is on RetireAuthorised, because the Authorised flag on
                ' the opening row was already set when the LC was opened.
                If bOnlyAuthorisedRecord Then
                    If pModuleId = LC_Module_Type.Retirement Then
                        sQuery = sQuery & _
                              " and RetireAuthorised = 1"
                    Else
                        sQuery = sQuery & _
                              " and authorised = 1"
                    End If
                End If
            End If
            Return OpenDataTable(sQuery, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Saves the added or changed rows of dt, such as a table from GetRecord or GetAmendTable,
    ''' through UpdateDataTable, and returns its result.
    ''' </summary>
    Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Proposes the next LC number as the highest existing LcNo plus one. For example, with a
    ''' maximum of 41 the result is 42, and an empty table gives 0 + 1 = 1.
    ''' </summary>
    Function GexMaxLCNo() As Double
        Try
            strSql = "Select " & GetIsNullForSQL() & "(max(LcNo),0) +1 as LcNo from LCMaster"
            Return ExecuteScalar(strSql, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GexMaxLCNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the account's alpha code, name, currency and a balance, and returns them through
    ''' the ByRef parameters. It returns True when a row is found; it returns False when none is
    ''' found, and the out parameters are then left as the caller passed them.
    ''' </summary>
    Function GetAcAlpha_Name_Currency_WithBalance(ByVal pAcno As Double, ByRef poutAcAlpha As String, ByRef poutName As String, ByRef poutCurrency As String, ByRef pClearBalance As Double, Optional ByVal depositNo As Integer = 0) As Boolean
        Dim dt As New DataTable
        Try
            Dim sSql As String
            ' With no deposit number, the balance is accountmaster.ClearBalance. Otherwise it is
            ' the DepositAmount of that one deposit, aliased as ClearBalance so that the reading
            ' code below serves both cases. The account type is matched on both code and currency,
            ' compared case-insensitively.
            If depositNo = 0 Then
                sSql = "select at.alphacode,a.name,a.currencycode,am.ClearBalance  " & _
                       " from accounts a,accounttype at,accountmaster am " & _
                       " where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode) " & _
                       " and a.acno = am.acno  and a.acno=" & pAcno
            Else
                sSql = "select at.alphacode,a.name,a.currencycode,dm.DepositAmount ClearBalance  " & _
                       " from accounts a,accounttype at,depositmaster dm  " & _
                       " where a.actype=at.code and UPPER(a.currencycode)=UPPER(at.currencycode)  " & _
                       " and a.acno = dm.acno " & _
                       " and a.acno=" & pAcno & " and depositnumber=" & depositNo
            End If

            dt = OpenDataTable(sSql, TableName, True)
            If dt.Rows.Count <> 0 Then
                ' Null text columns become empty strings, and a non-numeric or null balance
                ' becomes 0, so callers never receive DBNull.
                poutAcAlpha = IIf(IsDBNull(dt.Rows(0).Item("AlphaCode")), "", dt.Rows(0).Item("AlphaCode")).ToString()
                poutName = IIf(IsDBNull(dt.Rows(0).Item("Name")), "", dt.Rows(0).Item("Name")).ToString()
                poutCurrency = IIf(IsDBNull(dt.Rows(0).Item("CurrencyCode")), "", dt.Rows(0).Item("CurrencyCode")).ToString()
                pClearBalance = IIf(Not IsNumeric(dt.Rows(0).Item("ClearBalance")), 0, dt.Rows(0).Item("ClearBalance"))
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcAlpha_Name_Currency_WithBalance", gModuleName, True)
        Finally
            dt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the next amendment number for one LC, which is the highest AmendNo in LCAmendment
    ''' for that LcNo plus one. For example, amendments 1 and 2 give 3, and an LC with no amendments
    ''' gives 1.
    ''' </summary>
    Function GetAmendNo(ByVal pLcNo As Double) As Double
        Dim lngAmendNo As Double
        Try

            Dim pStrSql As String
            pStrSql = "SELECT  " & _
                      GetIsNullForSQL() & _
                      "(MAX(AmendNo),0) +1  AS AutoNo" & _
                      " FROM  LCAmendment" & _
                      " WHERE LcNo = " & pLcNo & ""

            ' A non-numeric scalar result becomes 0.
            lngAmendNo = IIf(Not IsNumeric(ExecuteScalar(pStrSql, True)), 0, ExecuteScalar(pStrSql, True))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAmendNo", gModuleName, True)
        End Try

        Return lngAmendNo
    End Function


    ''' <summary>
    ''' The condition 1 = 2 matches no row, so the result is an empty table that still has
    ''' LCAmendment's columns, ready for the caller to add a row and save it.
    ''' </summary>
    Function GetAmendTable() As DataTable
        Try
            Dim sSql As String
            sSql = "select *  from LCAmendment WHERE 1 = 2"

            Return OpenDataTable(sSql, AmendTableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAmendTable", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the live LCs waiting for authorisation in one module, returning only the summary
    ''' columns.
    ''' </summary>
    Function GetUnAuthoriseRecordList(ByVal pModuleId As LC_Module_Type) As DataTable
        Try
            strSql = "Select LcNo,LcDate,AcNo,Amount,LcExpiryDate " & _
                     " from  LCMaster where " & _
                     GetIsNullForSQL() & _
                     "(status,0) = 0 and " & _
                     GetIsNullForSQL() & _
                     "(ModuleId,0) = " & IIf(pModuleId = LC_Module_Type.Retirement, 0, pModuleId) & _
                     " "
            ' Retirement waits on the opening row (ModuleId 0): RetireDate not null marks a
            ' retirement that has been entered, and RetireAuthorised 0 marks it as not yet
            ' authorised. Other modules wait on their own row while Authorised is 0 or null.
            If pModuleId = LC_Module_Type.Retirement Then
                strSql = strSql & _
                         " and " & GetIsNullForSQL() & "(RetireAuthorised,0) = 0 and RetireDate is not null"
            Else
                strSql = strSql & _
                         " and " & GetIsNullForSQL() & "(Authorised,0) = 0 "
            End If
            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Same joined row as GetRecord, but limited to a record still awaiting authorisation. For
    ''' Retirement that is the opening row with RetireAuthorised 0, and for other modules it is the
    ''' module's own row with Authorised 0.
    ''' </summary>
    Function GetLcOpenTable(ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type) As DataTable
        Try
            strSql = "select l.*,a.CurrencyCode," & _
                                           "am.ClearBalance as Balance , " & _
                                           " a.Name  as AccountName,a.AcType,a.Ledger " & _
                                           " from lcmaster l inner join accounts a " & _
                                           " on l.acno = a.acno and a.basetype in (3,4,6) " & _
                                           " left outer join accountmaster am " & _
                                           " on am.acno = a.acno " & _
                                           "  WHERE " & GetIsNullForSQL() & _
                                           "(l.status,0) = 0 and L.LcNo = " & pLcNo & _
                                           " "
            If pModuleId = LC_Module_Type.Retirement Then
                strSql = strSql & _
                        " and " & GetIsNullForSQL() & _
                        "(L.ModuleId,0) = " & 0 & _
                        "  and " & GetIsNullForSQL() & _
                        "(L.RetireAuthorised,0)  = 0  and " & GetIsNullForSQL() & _
                        "(L.Status,0)  = 0 "
            Else
                strSql = strSql & _
                        " and " & GetIsNullForSQL() & _
                        "(L.ModuleId,0) = " & pModuleId & _
                        "  and " & GetIsNullForSQL() & _
                        "(L.Authorised,0)  = 0  and " & GetIsNullForSQL() & _
                        "(L.Status,0)  = 0 "
            End If
            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthoriseRecordList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the authorised, live opening row (ModuleId 0, Authorised 1) with account details.
    ''' The filter stays the same whatever pModuleId is, so PassRecord1 uses it to load the row that
    ''' an amendment or payment updates.
    ''' </summary>
    Function GetLcOtherTable(ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type) As DataTable
        Try
            strSql = "select l.*,a.CurrencyCode," & _
                                           "am.ClearBalance as Balance , " & _
                                           " a.Name  as AccountName,a.AcType,a.Ledger " & _
                                           " from lcmaster l inner join accounts a " & _
                                           " on l.acno = a.acno and a.basetype in (3,4,6) " & _
                                           " left outer join accountmaster am " & _
                                           " on am.acno = a.acno " & _
                                           "  WHERE " & GetIsNullForSQL() & _
                                           "(l.status,0) = 0 and L.LcNo = " & pLcNo & _
                                           " " & _
                                           " and " & GetIsNullForSQL() & _
                                           "(L.ModuleId,0) = " & 0 & _
                                           "  and " & GetIsNullForSQL() & _
                                           "(L.Authorised,0)  = 1  and " & GetIsNullForSQL() & _
                                           "(L.Status,0)  = 0 "

            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLcOtherTable", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorises a pending LC entry inside one transaction. It marks the pending row authorised
    ''' and, for modules other than opening, copies the pending terms onto the authorised opening
    ''' row. It returns True after a commit and False after a rollback when an update reports
    ''' failure, and it rethrows after a rollback on any exception.
    ''' </summary>
    Function PassRecord(ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type, _
                        ByVal pSupervisor As Integer, ByVal pAuthoDate As Object, _
                        ByVal pAuthoNode As Integer) As Boolean
        Dim trans As DbTransaction
        Dim cn As DbConnection
        Dim dtOther As New DataTable
        Dim dtOpen As New DataTable
        Dim curAmount As Double = 0
        Dim diffAmount As Double = 0
        Try
            Try
                cn = cnOpenSP()
                trans = cn.BeginTransaction
                ' dtOther is the pending row of the given module. Later code reads dtOther.Rows(0)
                ' without checking, so an empty result raises an exception, which rolls back and
                ' rethrows.
                strSql = "Select * from LCMaster " & _
                         " where LcNo = " & pLcNo & _
                         "  and " & GetIsNullForSQL() & _
                         "(ModuleId,0) = " & pModuleId & _
                         "  and " & GetIsNullForSQL() & _
                         "(Authorised,0)  = 0  and " & GetIsNullForSQL() & _
                         "(Status,0)  = 0 "

                dtOther = OpenDataTable(strSql, cn, trans, TableName)
                ' Opening an LC has no earlier row to update. Every other module loads the
                ' authorised opening row into dtOpen so the approved changes can be applied to it.
                If Not pModuleId = LC_Module_Type.LC_Account_Open Then
                    strSql = "Select * from LCMaster " & _
                             " where LcNo = " & pLcNo & _
                             "  and " & GetIsNullForSQL() & _
                             "(ModuleId,0) = " & 0 & _
                             "  and " & GetIsNullForSQL() & _
                             "(Authorised,0)  = 1  and " & GetIsNullForSQL() & _
                             "(Status,0)  = 0 "

                    dtOpen = OpenDataTable(strSql, cn, trans, TableName)

                    If Not dtOpen Is Nothing AndAlso dtOpen.Rows.Count > 0 Then
                        dtOpen.Rows(0).BeginEdit()
                        ' Amendment copies the new terms onto the opening row. Any module other
                        ' than Amendment, Retirement included, takes the cancellation branch
                        ' below.
                        If pModuleId = LC_Module_Type.Amendment Then
                            dtOpen.Rows(0).Item("TenorType") = dtOther.Rows(0).Item("TenorType")
                            dtOpen.Rows(0).Item("TenorDays") = dtOther.Rows(0).Item("TenorDays")
                            dtOpen.Rows(0).Item("UsanceFrom") = dtOther.Rows(0).Item("UsanceFrom")
                            ' The new amount is the pending row's Amount plus its DiffAmount, with
                            ' non-numeric values read as 0. For example, Amount 50000 and
                            ' DiffAmount 10000 store 60000. RemAmount is worked out the same way
                            ' from the pending RemAmount.
                            dtOpen.Rows(0).Item("Amount") = IIf(Not IsNumeric(dtOther.Rows(0).Item("Amount")), 0, dtOther.Rows(0).Item("Amount")) + IIf(Not IsNumeric(dtOther.Rows(0).Item("DiffAmount")), 0, dtOther.Rows(0).Item("DiffAmount"))
                            dtOpen.Rows(0).Item("RemAmount") = IIf(Not IsNumeric(dtOther.Rows(0).Item("RemAmount")), 0, dtOther.Rows(0).Item("RemAmount")) + IIf(Not IsNumeric(dtOther.Rows(0).Item("DiffAmount")), 0, dtOther.Rows(0).Item("DiffAmount"))
                            diffAmount = Val(dtOther.Rows(0).Item("DiffAmount").ToString)
                            dtOpen.Rows(0).Item("Tolerance") = dtOther.Rows(0).Item("Tolerance")
                            dtOpen.Rows(0).Item("LCExpiryDate") = dtOther.Rows(0).Item("LCExpiryDate")
                            dtOpen.Rows(0).Item("LastShipmentDate") = dtOther.Rows(0).Item("LastShipmentDate")
                            dtOpen.Rows(0).Item("PlaceofExpiry") = dtOther.Rows(0).Item("PlaceofExpiry")
                            dtOpen.Rows(0).Item("LcStatus") = dtOther.Rows(0).Item("LcStatus")
                            curAmount = IIf(Not IsNumeric(dtOther.Rows(0).Item("MarginPer")), 0, dtOther.Rows(0).Item("MarginPer")) - _
                                        IIf(Not IsNumeric(dtOpen.Rows(0).Item("MarginPer")), 0, dtOpen.Rows(0).Item("MarginPer"))
                            dtOpen.Rows(0).Item("MarginPer") = dtOther.Rows(0).Item("MarginPer")
                            dtOpen.Rows(0).Item("AmdDate") = dtOther.Rows(0).Item("AmdDate")
                            dtOpen.Rows(0).Item("AmdCharges") = dtOther.Rows(0).Item("AmdCharges")
                            dtOpen.Rows(0).Item("InsuranceCompany") = dtOther.Rows(0).Item("InsuranceCompany")
                            dtOpen.Rows(0).Item("PolicyNo") = dtOther.Rows(0).Item("PolicyNo")
                            dtOpen.Rows(0).Item("InsuranceAmount") = dtOther.Rows(0).Item("InsuranceAmount")
                            dtOpen.Rows(0).Item("InsuranceExpDate") = dtOther.Rows(0).Item("InsuranceExpDate")
                            dtOpen.Rows(0).Item("BeneficiaryName") = dtOther.Rows(0).Item("BeneficiaryName")
                            dtOpen.Rows(0).Item("BeneficiaryAddress") = dtOther.Rows(0).Item("BeneficiaryAddress")
                            dtOpen.Rows(0).Item("CommodityName") = dtOther.Rows(0).Item("CommodityName")
                            dtOpen.Rows(0).Item("PartShipment") = dtOther.Rows(0).Item("PartShipment")
                            dtOpen.Rows(0).Item("TranShipment") = dtOther.Rows(0).Item("TranShipment")
                            dtOpen.Rows(0).Item("DockShipment") = dtOther.Rows(0).Item("DockShipment")
                            dtOpen.Rows(0).Item("TransportMode") = dtOther.Rows(0).Item("TransportMode")
                            dtOpen.Rows(0).Item("ShipmentFrom") = dtOther.Rows(0).Item("ShipmentFrom")
                            dtOpen.Rows(0).Item("ShipmentTo") = dtOther.Rows(0).Item("ShipmentTo")
                            dtOpen.Rows(0).Item("Remarks") = dtOther.Rows(0).Item("Remarks")
                            dtOpen.Rows(0).Item("GoodDescription") = dtOther.Rows(0).Item("GoodDescription")
                            dtOpen.Rows(0).Item("DocumentRequired") = dtOther.Rows(0).Item("DocumentRequired")
                            dtOpen.Rows(0).Item("AdditionalCondition") = dtOther.Rows(0).Item("AdditionalCondition")
                            dtOpen.Rows(0).Item("InstructionToBank") = dtOther.Rows(0).Item("InstructionToBank")
                            dtOpen.Rows(0).Item("ChargesDetailsInstruction") = dtOther.Rows(0).Item("ChargesDetailsInstruction")
                            dtOpen.Rows(0).Item("SenderToReceiverInformation") = dtOther.Rows(0).Item("SenderToReceiverInformation")

                            ' Operator and entry date come from the pending row, while the
                            ' supervisor and authorisation date come from the caller, so the
                            ' opening row records who entered the amendment and who approved it.
                            dtOpen.Rows(0).Item("AmdOperator") = dtOther.Rows(0).Item("Operator")
                            dtOpen.Rows(0).Item("AmdSupervisor") = pSupervisor
                            dtOpen.Rows(0).Item("AmdEntryDate") = dtOther.Rows(0).Item("EntryDate")
                            dtOpen.Rows(0).Item("AmdAuthoDate") = pAuthoDate
                            dtOpen.Rows(0).Item("AmdRemarks") = dtOther.Rows(0).Item("AmdRemarks")
                        Else
                            ' Cancellation details are copied the same way, again taking the
                            ' operator and entry date from the pending row and the approver from
                            ' the parameters.
                            dtOpen.Rows(0).Item("CanCharges") = dtOther.Rows(0).Item("CanCharges")
                            dtOpen.Rows(0).Item("CanDate") = dtOther.Rows(0).Item("CanDate")
                            dtOpen.Rows(0).Item("CanRemarks") = dtOther.Rows(0).Item("CanRemarks")
                            dtOpen.Rows(0).Item("CanOperator") = dtOther.Rows(0).Item("Operator")
                            dtOpen.Rows(0).Item("CanSupervisor") = pSupervisor
                            dtOpen.Rows(0).Item("CanEntryDate") = dtOther.Rows(0).Item("EntryDate")
                            dtOpen.Rows(0).Item("CanAuthoDate") = pAuthoDate
                        End If
                        dtOpen.Rows(0).EndEdit()
                    End If
                End If

                dtOther.Rows(0).BeginEdit()

                ' Retirement sets the Retire* authorisation fields and clears RemAmount to 0.
                ' Other modules set the ordinary authorisation fields, and opening also starts
                ' RemAmount equal to Amount; for example, an LC opened for 75000 has 75000
                ' remaining.
                If pModuleId = LC_Module_Type.Retirement Then
                    dtOther.Rows(0).Item("RetireAuthorised") = 1
                    dtOther.Rows(0).Item("RetireSupervisor") = pSupervisor
                    dtOther.Rows(0).Item("RetireAuthoDate") = pAuthoDate
                    dtOther.Rows(0).Item("RetireAuthoNode") = pAuthoNode
                    dtOther.Rows(0).Item("RemAmount") = 0
                Else
                    If pModuleId = LC_Module_Type.LC_Account_Open Then
                        dtOther.Rows(0).Item("RemAmount") = dtOther.Rows(0).Item("Amount")
                    End If
                    dtOther.Rows(0).Item("Authorised") = 1
                    dtOther.Rows(0).Item("Supervisor") = pSupervisor
                    dtOther.Rows(0).Item("AuthoDate") = pAuthoDate
                    dtOther.Rows(0).Item("AuthoNode") = pAuthoNode

                End If

                dtOther.Rows(0).EndEdit()

                ' The pending row is saved first on the shared connection and transaction. Opening
                ' and Retirement have no separate opening row to save, so they commit straight
                ' away.
                Dim x As Boolean = UpdateDataTable(dtOther, False, cn, trans)
                If x Then
                    Select Case pModuleId
                        Case LC_Module_Type.LC_Account_Open
                            GoTo LBL_COMMIT
                        Case LC_Module_Type.Retirement
                            GoTo LBL_COMMIT
                    End Select

                    ' For amendment and other modules, the opening row is then saved in the same
                    ' transaction, so both rows change together or neither does.
                    Dim y As Boolean = UpdateDataTable(dtOpen, False, cn, trans)
                    If y Then
                        GoTo LBL_COMMIT
                    Else
                        trans.Rollback()
                        Return False

                    End If
                Else
                    trans.Rollback()
                    Return False
                End If

LBL_COMMIT:
                ' Reached only through the GoTo jumps above, after every required update has
                ' succeeded.
                trans.Commit()
                Return True
            Catch ex As Exception
                ' Any exception undoes the whole transaction before it is wrapped and rethrown.
                trans.Rollback()
                Throw LANVOVEXError(ex, "PassRecord", gModuleName, True)
            End Try
        Finally
            ' The connection opened by cnOpenSP is closed on every exit path, including the Return
            ' statements inside the inner Try.
            cn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Turns down a pending LC entry with one SQL statement, and returns True whenever that
    ''' statement raises no exception.
    ''' </summary>
    Function RejectRecord(ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type, _
                        ByVal pSupervisor As Integer, ByVal pAuthoDate As Object, _
                        ByVal pAuthoNode As Integer) As Boolean
        Try
            ' A rejected opening stays in the table with Status 9 and the rejecting supervisor
            ' recorded. Status 9 is excluded from CheckLCLimit's sums, and the Status 0 filters of
            ' the other queries skip it.
            If pModuleId = LC_Module_Type.LC_Account_Open Then
                strSql = "update LCMaster" & _
                         " Set Authorised = 0,Status = 9, " & _
                         " Supervisor = " & pSupervisor & ", " & _
                         "AuthoDate = '" & GetDateStringForSQL(pAuthoDate, False) & "', " & _
                         "AuthoNode = " & pAuthoNode & _
                         " where LcNo = " & pLcNo & _
                         " and  ModuleId = " & pModuleId & _
                         ""
            ElseIf pModuleId = LC_Module_Type.Retirement Then
                ' A rejected retirement clears RetireDate and RetireRemarks on the opening row, so
                ' it drops out of GetUnAuthoriseRecordList and the LC is live again.
                strSql = "update LCMaster" & _
                         " Set RetireAuthorised = 0, " & _
                         " RetireDate = null, " & _
                         "RetireRemarks = null " & _
                         " where LcNo = " & pLcNo & _
                         " and  ModuleId = " & 0 & _
                         ""

            Else
                ' Rejected amendments and other module rows are deleted outright, which leaves the
                ' opening row as it was.
                strSql = "Delete From LCMaster" & _
                         " where LcNo = " & pLcNo & _
                         " and  ModuleId = " & pModuleId & _
                         ""
            End If

            ExecuteQuery(strSql, True, 180)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RejectRecord", gModuleName, True)

        End Try

        Return True
    End Function

    ''' <summary>
    ''' Writes dtTable inside the caller's connection and transaction, so committing or rolling back
    ''' is left to the caller.
    ''' </summary>
    Function UpdateLcMasterTable(ByVal dtTable As DataTable, ByVal UseFieldNames As Boolean, ByVal pConnObj As Common.DbConnection, ByVal pTransObj As Common.DbTransaction)
        Try
            UpdateDataTable(dtTable, False, pConnObj, pTransObj)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateLcMasterTable", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the LC control settings for one currency, together with the name, account type and
    ''' ledger of each of its five configured accounts. Left outer joins keep the control row even
    ''' when an account number matches nothing, and the columns for that account are then null.
    ''' </summary>
    Function GetLcControl(ByVal pCurrency As String) As DataTable
        Try
            strSql = "select L.*, " & _
                     " asset.Name as AssetName, asset.AcType as AssetType,Asset.Ledger as AssetLedger, " & _
                     "liability.Name as LiabilityName,liability.AcType as LiabilityType,liability.Ledger as LiabilityLedger, " & _
                     "Margin.Name as MarginName,Margin.Actype as MarginType,Margin.Ledger as MarginLedger, " & _
                     "Commission.Name as CommissionName,Commission.Actype as CommissionType,Commission.Ledger as CommissionLedger, " & _
                     "charges.Name as ChargesName,charges.AcType as ChargesType,Charges.Ledger as ChargesLedger from lccontrol L " & _
                     " left outer join Accounts asset " & _
                     " on l.ContralAssetGLAcNo = asset.Acno " & _
                     " left outer join Accounts liability " & _
                     " on l.ContraLiabilityGLAcNo = liability.Acno	 " & _
                     " left outer join Accounts Margin " & _
                     " on l.MarginGLAcNo = Margin.Acno	 " & _
                     " left outer join Accounts Commission " & _
                     " on l.CommissionPLAcNo = Commission.Acno	 " & _
                     "left outer join Accounts charges " & _
                     " on l.ChargesPLAcNo = charges.Acno	 " & _
                     "where Upper(L.currency)  = '" & pCurrency.ToUpper.Replace("'", "''") & _
                     "' and " & GetIsNullForSQL() & _
                     "(l.status,0)  = 0 "

            Return OpenDataTable(strSql, "", True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLcControl", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Authorises the caller's pending row dtMain, updates the opening row for amendment and
    ''' payment, and for separate limits outside co-operative banks adjusts the LC limit, all within
    ''' one transaction. It returns True after a commit, returns False after a rollback when an
    ''' update or limit change fails, and rethrows after a rollback on an exception.
    ''' </summary>
    Function PassRecord1(ByVal pBranchId As Integer, ByVal pLcNo As Double, ByVal pModuleId As LC_Module_Type, _
                    ByVal pSupervisor As Integer, ByVal pAuthoDate As Object, _
                    ByVal pAuthoNode As Integer, ByVal dtMain As DataTable) As Boolean
        Dim trans As DbTransaction
        Dim cn As DbConnection
        Dim dtOther As New DataTable
        Dim objDepositMaster As dLCMaster
        Dim curAmount As Double = 0
        Dim diffAmount As Double = 0
        Try
            cn = cnOpenSP()
            trans = cn.BeginTransaction
            ' Opening and Retirement need no opening-row changes. Every other module loads the
            ' authorised opening row through GetLcOtherTable so the changes can be applied to it.
            Select Case pModuleId
                Case LC_Module_Type.LC_Account_Open
                Case LC_Module_Type.Retirement
                Case Else
                    dtOther = GetLcOtherTable(pLcNo, IIf(pModuleId = LC_Module_Type.Retirement, LC_Module_Type.LC_Account_Open, pModuleId))

                    If Not dtOther Is Nothing AndAlso dtOther.Rows.Count > 0 Then
                        dtOther.Rows(0).BeginEdit()
                        ' Unlike PassRecord, an amendment here copies the terms from dtMain but
                        ' leaves the opening row's Amount and RemAmount unchanged. The amount
                        ' change reaches the limit through DiffAmount further down.
                        If pModuleId = LC_Module_Type.Amendment Then
                            dtOther.Rows(0).Item("TenorType") = dtMain.Rows(0).Item("TenorType")
                            dtOther.Rows(0).Item("TenorDays") = dtMain.Rows(0).Item("TenorDays")
                            dtOther.Rows(0).Item("UsanceFrom") = dtMain.Rows(0).Item("UsanceFrom")
                            dtOther.Rows(0).Item("Tolerance") = dtMain.Rows(0).Item("Tolerance")
                            dtOther.Rows(0).Item("LCExpiryDate") = dtMain.Rows(0).Item("LCExpiryDate")
                            dtOther.Rows(0).Item("LastShipmentDate") = dtMain.Rows(0).Item("LastShipmentDate")
                            dtOther.Rows(0).Item("PlaceofExpiry") = dtMain.Rows(0).Item("PlaceofExpiry")
                            dtOther.Rows(0).Item("LcStatus") = dtMain.Rows(0).Item("LcStatus")
                            dtOther.Rows(0).Item("MarginPer") = dtMain.Rows(0).Item("MarginPer")
                            dtOther.Rows(0).Item("AmdDate") = dtMain.Rows(0).Item("AmdDate")
                            dtOther.Rows(0).Item("AmdCharges") = dtMain.Rows(0).Item("AmdCharges")
                            dtOther.Rows(0).Item("InsuranceCompany") = dtMain.Rows(0).Item("InsuranceCompany")
                            dtOther.Rows(0).Item("PolicyNo") = dtMain.Rows(0).Item("PolicyNo")
                            dtOther.Rows(0).Item("InsuranceAmount") = dtMain.Rows(0).Item("InsuranceAmount")
                            dtOther.Rows(0).Item("InsuranceExpDate") = dtMain.Rows(0).Item("InsuranceExpDate")
                            dtOther.Rows(0).Item("BeneficiaryName") = dtMain.Rows(0).Item("BeneficiaryName")
                            dtOther.Rows(0).Item("BeneficiaryAddress") = dtMain.Rows(0).Item("BeneficiaryAddress")
                            dtOther.Rows(0).Item("CommodityName") = dtMain.Rows(0).Item("CommodityName")
                            dtOther.Rows(0).Item("PartShipment") = dtMain.Rows(0).Item("PartShipment")
                            dtOther.Rows(0).Item("TranShipment") = dtMain.Rows(0).Item("TranShipment")
                            dtOther.Rows(0).Item("DockShipment") = dtMain.Rows(0).Item("DockShipment")
                            dtOther.Rows(0).Item("TransportMode") = dtMain.Rows(0).Item("TransportMode")
                            dtOther.Rows(0).Item("ShipmentFrom") = dtMain.Rows(0).Item("ShipmentFrom")
                            dtOther.Rows(0).Item("ShipmentTo") = dtMain.Rows(0).Item("ShipmentTo")
                            dtOther.Rows(0).Item("Remarks") = dtMain.Rows(0).Item("Remarks")
                            dtOther.Rows(0).Item("GoodDescription") = dtMain.Rows(0).Item("GoodDescription")
                            dtOther.Rows(0).Item("DocumentRequired") = dtMain.Rows(0).Item("DocumentRequired")
                            dtOther.Rows(0).Item("AdditionalCondition") = dtMain.Rows(0).Item("AdditionalCondition")
                            dtOther.Rows(0).Item("InstructionToBank") = dtMain.Rows(0).Item("InstructionToBank")
                            dtOther.Rows(0).Item("ChargesDetailsInstruction") = dtMain.Rows(0).Item("ChargesDetailsInstruction")
                            dtOther.Rows(0).Item("SenderToReceiverInformation") = dtMain.Rows(0).Item("SenderToReceiverInformation")
                            dtOther.Rows(0).Item("AmdOperator") = dtMain.Rows(0).Item("Operator")
                            dtOther.Rows(0).Item("AmdSupervisor") = pSupervisor
                            dtOther.Rows(0).Item("AmdEntryDate") = dtMain.Rows(0).Item("EntryDate")
                            dtOther.Rows(0).Item("AmdAuthoDate") = pAuthoDate
                            dtOther.Rows(0).Item("AmdRemarks") = dtMain.Rows(0).Item("AmdRemarks")
                        ElseIf pModuleId = LC_Module_Type.Payment Then
                            dtOther.Rows(0).Item("CanCharges") = dtMain.Rows(0).Item("CanCharges")
                            dtOther.Rows(0).Item("CanDate") = dtMain.Rows(0).Item("CanDate")
                            dtOther.Rows(0).Item("CanRemarks") = dtMain.Rows(0).Item("CanRemarks")
                            dtOther.Rows(0).Item("CanOperator") = dtMain.Rows(0).Item("Operator")
                            dtOther.Rows(0).Item("CanSupervisor") = pSupervisor
                            dtOther.Rows(0).Item("CanEntryDate") = dtMain.Rows(0).Item("EntryDate")
                            dtOther.Rows(0).Item("CanAuthoDate") = pAuthoDate
                            If pModuleId = LC_Module_Type.Payment Then
                                dtOther.Rows(0).Item("CanAmount") = dtOther.Rows(0).Item("RemAmount")
                            End If
                            dtOther.Rows(0).Item("RemAmount") = 0
                        End If
                        dtOther.Rows(0).EndEdit()
                    End If
            End Select

            dtMain.Rows(0).BeginEdit()

            ' For Retirement, dtMain's remaining amount likewise moves into CanAmount and
            ' RemAmount becomes 0.
            If pModuleId = LC_Module_Type.Retirement Then
                dtMain.Rows(0).Item("RetireAuthorised") = 1
                dtMain.Rows(0).Item("RetireSupervisor") = pSupervisor
                dtMain.Rows(0).Item("RetireAuthoDate") = pAuthoDate
                dtMain.Rows(0).Item("RetireAuthoNode") = pAuthoNode
                dtMain.Rows(0).Item("CanAmount") = dtMain.Rows(0).Item("RemAmount")
                dtMain.Rows(0).Item("RemAmount") = 0
            Else
                ' A newly opened LC starts with its full Amount remaining.
                If pModuleId = LC_Module_Type.LC_Account_Open Then
                    dtMain.Rows(0).Item("RemAmount") = dtMain.Rows(0).Item("Amount")
                    If getBankNature() = BankNatureEnum.InternetBanking Then
                        dtMain.Rows(0).Item("FDACno") = dtMain.Rows(0).Item("FDAcno")
                    End If
                End If
                dtMain.Rows(0).Item("Authorised") = 1
                dtMain.Rows(0).Item("Supervisor") = pSupervisor
                dtMain.Rows(0).Item("AuthoDate") = pAuthoDate
                dtMain.Rows(0).Item("AuthoNode") = pAuthoNode
                ' The payment row takes the amount just moved off the opening row. In the example
                ' above, dtMain's RemAmount becomes 25000.
                If pModuleId = LC_Module_Type.Payment AndAlso Not IsNothing(dtOther) AndAlso dtOther.Rows.Count > 0 Then
                    dtMain.Rows(0).Item("RemAmount") = dtOther.Rows(0).Item("CanAmount")
                End If

            End If


            dtMain.Rows(0).EndEdit()

            ' dtMain is saved first. If that fails, the else branch rolls back and the limit is
            ' left untouched.
            Dim isMainUpdate As Boolean = UpdateDataTable(dtMain, False, cn, trans)
            If isMainUpdate Then
                ' The limit is adjusted only when LimitType equals Separate and the bank is not
                ' co-operative. Opening adds Amount, amendment adds DiffAmount (which may be
                ' negative), and payment subtracts Amount. For example, a payment with Amount
                ' 40000 sends -40000.
                If Val(dtMain.Rows(0).Item("LimitType").ToString) = LimitTypeEnum.Separate AndAlso Not getBankNature() = BankNatureEnum.CoOperativeBank Then
                    If Not pModuleId = LC_Module_Type.Retirement Then
                        If pModuleId = LC_Module_Type.LC_Account_Open Then
                            If Not UpdateCBSLimit(pLcNo, dtMain.Rows(0).Item("LimitAc"), dtMain.Rows(0).Item("LIMITNO"), Val(dtMain.Rows(0).Item("Amount").ToString), 1, LC_Module_Type.LC_Account_Open) Then GoTo cmdRollback
                        ElseIf pModuleId = LC_Module_Type.Amendment Then
                            If Not UpdateCBSLimit(pLcNo, dtMain.Rows(0).Item("LimitAc"), dtMain.Rows(0).Item("LIMITNO"), Val(dtMain.Rows(0).Item("DiffAmount").ToString), 1, LC_Module_Type.Amendment) Then GoTo cmdRollback
                        ElseIf pModuleId = LC_Module_Type.Payment Then
                            If Not UpdateCBSLimit(pLcNo, dtMain.Rows(0).Item("LimitAc"), dtMain.Rows(0).Item("LIMITNO"), -Val(dtMain.Rows(0).Item("Amount").ToString), 1, LC_Module_Type.LC_Account_Open) Then GoTo cmdRollback
                        End If
                    Else
                        ' Retirement passes 0 for both limit identifiers, so UpdateCBSLimit looks
                        ' them up from the LC's ModuleId 0 row before releasing Amount.
                        If Not UpdateCBSLimit(pLcNo, 0, 0, -Val(dtMain.Rows(0).Item("Amount").ToString), 1, LC_Module_Type.LC_Account_Open) Then GoTo cmdRollback
                    End If
                End If
cmdCommit:
                ' For every module except opening, dtOther is saved in the same transaction. A
                ' failed save jumps to the rollback.
                If Not pModuleId = LC_Module_Type.LC_Account_Open Then
                    If Not UpdateDataTable(dtOther, False, cn, trans) Then GoTo cmdRollback
                End If

                trans.Commit()
                Return True
' Reached only through GoTo when a limit update or the dtOther save reports failure; the commit
' path above returns before this point.
cmdRollback:
                trans.Rollback()
                Return False

            Else
                trans.Rollback()
                Return False
            End If
        Catch ex As Exception
            ' Rolls back the whole transaction on any exception before rethrowing.
            trans.Rollback()
            Throw LANVOVEXError(ex, "PassRecord", gModuleName, True)
        Finally
            cn.Close()
            objDepositMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns how much of a limit would still be free if pAmount were added. The result is the
    ''' limit from dLimitAccount (co-operative banks) or dGuaranteeLimit, minus the amounts already
    ''' committed on that limit by other LCs, adjusted by this LC's stored amount. A negative result
    ''' means pAmount exceeds the free limit.
    ''' </summary>
    Function CheckLCLimit(ByVal pLcNo As Double, ByVal pLimitAcNo As Long, ByVal pLimitNo As Integer, ByVal pAmount As Double, ByVal pModuleId As LC_Module_Type, ByVal pTrnType As Integer) As Double
        Dim objLimit As Object
        Dim lngLimit As Double = 0
        Dim lngAmt As Double = 0
        Dim lngAuthoAmt As Double = 0
        Dim lngAmend As Double = 0

        Try
            ' Sums Amount over opening rows (ModuleId 0) of other LCs on the same limit account
            ' and number that are not authorised (Authorised other than 1) and not rejected
            ' (Status other than 9). pTrnType 1 and 2 differ only in applying upper() to LCNo.
            If pTrnType = 1 Then
                strSql = "select " & GetIsNullForSQL() & _
                        "(sum(Amount),0) as Amount " & _
                             " FROM lcmaster " & _
                             " where " & GetIsNullForSQL() & _
                             "(Authorised ,0) <> 1 and " & GetIsNullForSQL() & _
                             "(Status,0) <> 9 " & _
                             " and Limitac = " & pLimitAcNo & _
                             " and LIMITNO = '" & pLimitNo & "' " & _
                             " and LCNo <> '" & pLcNo & "' " & _
                             " and ModuleId  = " & 0 & ""
            ElseIf pTrnType = 2 Then
                strSql = "SELECT " & GetIsNullForSQL() & _
                        "(sum(Amount),0) as Amount " & _
                             " FROM lcmaster " & _
                             " where " & GetIsNullForSQL() & _
                             "(Authorised ,0) <> 1 and " & GetIsNullForSQL() & _
                             "(Status,0) <> 9 " & _
                             " and Limitac = " & pLimitAcNo & _
                             " and LIMITNO = '" & pLimitNo & "' " & _
                             " and upper(LCNo) <> '" & pLcNo & "' " & _
                             " and ModuleId  = " & 0 & ""

            End If

            lngAmt = ExecuteScalar(strSql, True)

            ' Sums DiffAmount, under the same conditions, over ModuleId 1 rows, which are the rows
            ' the Amendment branch below reads DiffAmount from.
            If pTrnType = 1 Then
                strSql = "Select " & GetIsNullForSQL() & _
                        "(sum(DiffAmount),0) " & _
                             " from lcmaster " & _
                             " where " & GetIsNullForSQL() & _
                             "(Authorised ,0) <> 1 and " & GetIsNullForSQL() & _
                             "(Status,0) <> 9 " & _
                             " and Limitac = " & pLimitAcNo & _
                             " and LIMITNO = '" & pLimitNo & "' " & _
                             " and LCNo <> '" & pLcNo & "' " & _
                             " and ModuleId  = " & 1 & ""
            ElseIf pTrnType = 2 Then
                strSql = "Select " & GetIsNullForSQL() & _
                        "(sum(DiffAmount),0)" & _
                             " from lcmaster " & _
                             " where " & GetIsNullForSQL() & _
                             "(Authorised ,0) <> 1 and " & GetIsNullForSQL() & _
                             "(Status,0) <> 9 " & _
                             " and Limitac = " & pLimitAcNo & _
                             " and LIMITNO = '" & pLimitNo & "' " & _
                             " and LCNo <> '" & pLcNo & "' " & _
                             " and ModuleId  = " & 1 & ""
            End If

            lngAuthoAmt = ExecuteScalar(strSql, True)
            ' Reads this LC's own figure: Amount from its opening row, or DiffAmount from its
            ' ModuleId 1 row for an amendment.
            If pModuleId = LC_Module_Type.LC_Account_Open Then
                If pTrnType = 1 Then
                    strSql = "select " & GetIsNullForSQL() & _
                             "(Amount,0) as Amount " & _
                             " FROM lcmaster " & _
                             " where LcNo = " & pLcNo & _
                             "  AND ModuleId  = " & 0 & ""
                ElseIf pTrnType = 2 Then
                    strSql = "Select " & GetIsNullForSQL() & _
                             "(Amount,0) as Amount " & _
                             " From lcmaster " & _
                             " where LcNo = " & pLcNo & _
                             "  AND ModuleId  = " & 0 & ""
                End If
            ElseIf pModuleId = LC_Module_Type.Amendment Then
                If pTrnType = 1 Then
                    strSql = "Select " & GetIsNullForSQL() & _
                             "(DiffAmount,0) as Amount " & _
                             "  From lcmaster " & _
                             " where LcNo = " & pLcNo & _
                             "  and ModuleId  = " & 1 & ""
                ElseIf pTrnType = 2 Then
                    strSql = "Select " & GetIsNullForSQL() & _
                             "(DiffAmount,0) as Amount " & _
                             " From lcmaster " & _
                             " where LcNo = " & pLcNo & _
                             "  and ModuleId  = " & 1 & ""
                End If
            End If

            lngAmend = ExecuteScalar(strSql, True)


            ' The limit source depends on the bank type: co-operative banks read the limit amount,
            ' and other banks read the LC limit still available.
            If getBankNature() = BankNatureEnum.CoOperativeBank Then
                objLimit = New dLimitAccount
                lngLimit = objLimit.GetLimitAmount(pLimitAcNo, pLimitNo)
            Else
                objLimit = New dGuaranteeLimit
                lngLimit = objLimit.GetLCAvailableLimit(pLimitAcNo.ToString(), pLimitNo.ToString())
            End If

            ' For example, with a limit of 100000, 30000 pending on other openings, 5000 in other
            ' pending amendments, an own stored amount of 20000 and pAmount 20000, the result is
            ' 100000 - (30000 + 5000 - 20000 + 20000) = 65000.
            Return lngLimit - (lngAmt + lngAuthoAmt - lngAmend + pAmount)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckLCLimit", "DataCommon", True)
        Finally
            objLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Applies a signed amount to an LC limit through dGuaranteeLimit.UpdateLCLimit and returns its
    ''' result. pTrnType has no effect on the amount passed.
    ''' </summary>
    Function UpdateCBSLimit(ByVal pLcNo As String, ByVal pLimitAcNo As Long, ByVal pLimitNo As Integer, ByVal pAmount As Double, _
                            ByVal pTrnType As Integer, ByVal pModuleId As LC_Module_Type) As Boolean
        Dim objLimit As dGuaranteeLimit
        Dim dt As New DataTable
        Dim strSql As String
        Try
            ' When either identifier is 0, both are read from the LC's row for pModuleId, matching
            ' LcNo trimmed and compared in upper case, with nulls read as 0.
            If pLimitAcNo = 0 Or pLimitNo = 0 Then
                strSql = "SELECT " & _
                        GetIsNullForSQL() & _
                        "(Limitac,0) as LIMITACNO,  " & _
                        GetIsNullForSQL() & _
                        "(LIMITNO,0) as LIMITNO  " & _
                        " FROM lcmaster where upper(LcNo) = '" & _
                        pLcNo.Trim.ToUpper().Replace("'", "''") & "' " & _
                        " and ModuleId = " & pModuleId & " "
                dt = OpenDataTable(strSql, "lcmaster", True)
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then
                    pLimitAcNo = dt.Rows(0).Item("LIMITACNO")
                    pLimitNo = dt.Rows(0).Item("LIMITNO")
                End If
                dt.Rows.Clear()
                dt.Dispose()
                dt = Nothing
            End If

            ' An LC with no limit attached counts as success, so the caller's transaction goes
            ' ahead without any limit change.
            If pLimitAcNo = 0 Or pLimitNo = 0 Then
                Return True
            End If

            objLimit = New dGuaranteeLimit()

            If pTrnType = 1 Then
                pAmount = pAmount
            End If

            Return objLimit.UpdateLCLimit(pLimitAcNo, pLimitNo, pAmount)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCBSLimit", "DataCommon", True)
        Finally
            objLimit = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the next FD account number among LCs whose account number starts with the same seven
    ''' digits as acNo. For example, for acNo 123456789 it looks at the prefix 1234567; an existing
    ''' maximum of 5 gives 6, and no match gives fdAcNo + 1.
    ''' </summary>
    Function GetNextFDAcNo(ByVal acNo As Long, ByVal fdAcNo As Long) As Long
        Dim strSql As String = ""
        Dim pNextFdAcno As Long
        Try
            ' The prefix is compared with each database's own string functions. Substring(0, 7)
            ' requires acNo to have at least seven digits, and a shorter number raises an
            ' exception that is wrapped and rethrown.
            Select Case DBType
                Case DataBaseTypeEnum.SQLSERVER
                    strSql = "select isnull(max(fdacno),0) from LCMaster where substring(cast(acno as varchar),1,7)=" & acNo.ToString().Substring(0, 7)
                Case DataBaseTypeEnum.Oracle
                    strSql = "select max(nvl(fdacno,0)) from LCMaster where substr(acno,1,7)=" & acNo.ToString().Substring(0, 7)
            End Select

            ' Appending "" turns a null scalar into an empty string, which Val reads as 0, so "no
            ' existing FD number" falls back to fdAcNo + 1.
            pNextFdAcno = Val(ExecuteScalar(strSql, True) & "")
            If (pNextFdAcno = 0) Then
                pNextFdAcno = fdAcNo + 1
            Else
                pNextFdAcno = pNextFdAcno + 1
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextFDAcNo", gModuleName, True)
        End Try
        Return pNextFdAcno
    End Function

End Class
