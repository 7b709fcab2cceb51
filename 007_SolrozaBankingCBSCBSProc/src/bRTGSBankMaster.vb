' Holds one bank master record in private fields exposed as properties, with rsMain as the table
' the properties mirror. GetRecord and GetRecordBankBrName fetch a table through dRTGSBankMaster,
' keep it in rsMain and copy its first row into the properties with FillProperties.
' InsertUpdateRecord runs the other way. It validates, then either appends a new row (insert) or
' logs each changed field through RecordChanges (update). FillRs then writes the properties into
' that first row, and the table goes to the data layer. Update mode depends on an earlier load
' having filled rsMain. GetList and the two bulk methods pass straight through to the data layer.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Business object for one bank master row, keyed by BankCode. Load methods read the first row of
''' the returned table into the properties. InsertUpdateRecord writes them back through
''' dRTGSBankMaster. Validation failures return False with ErrorStr set; any other exception is
''' rethrown wrapped by LANVOVEXError.
''' </summary>
Public Class bRTGSBankMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so wrapped exceptions name this class.
    ''' </summary>
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bRTGSBankMaster"

    ''' <summary>
    ''' Backing fields start as Nothing (strings) or 0 (shorts) until a load or a caller sets them;
    ''' a failed load leaves them unchanged.
    ''' </summary>
    Private mvarBankCode As String
    Private mvarBankName As String
    Private mvarBranchName As String
    Private mvarBankAddress As String
    Private mvarAllowRTGS As Short
    Private mvarAllowNEFT As Short
    Private mvarcentre As String
    Private mvardistrict As String
    Private mvarstate As String
    Private mvarcontact1 As String
    Private mvarcontact2 As String
    Private mvarcontact3 As String
    ''' <summary>
    ''' Passed as an argument to every change-history entry RecordChanges writes, so callers should
    ''' set it before an update save.
    ''' </summary>
    Public Operator_Renamed As Int32
    ''' <summary>
    ''' Cleared at the start of most public methods. It is set when validation fails, a duplicate
    ''' code is found or a lookup finds no row.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Table from the last load; row 0 is the record the properties mirror and the row FillRs
    ''' writes back. It is shared by the load, fill and save methods, so a new load replaces what a
    ''' pending update would save.
    ''' </summary>
    Private rsMain As DataTable

    Public Property BankCode() As String
        Get
            Return mvarBankCode
        End Get
        Set(ByVal Value As String)
            mvarBankCode = Value
        End Set

    End Property

    Public Property BankName() As String
        Get
            Return mvarBankName
        End Get
        Set(ByVal Value As String)
            mvarBankName = Value
        End Set
    End Property
    Public Property BranchName() As String
        Get
            Return mvarBranchName
        End Get
        Set(ByVal Value As String)
            mvarBranchName = Value
        End Set
    End Property
    Public Property BankAddress() As String
        Get
            Return mvarBankAddress
        End Get
        Set(ByVal Value As String)
            mvarBankAddress = Value
        End Set
    End Property

    Public Property AllowRTGS() As Short
        Get
            Return mvarAllowRTGS
        End Get
        Set(ByVal Value As Short)
            mvarAllowRTGS = Value
        End Set
    End Property

    Public Property AllowNEFT() As Short
        Get
            Return mvarAllowNEFT
        End Get
        Set(ByVal Value As Short)
            mvarAllowNEFT = Value
        End Set
    End Property

    Public Property centre() As String
        Get
            Return mvarcentre
        End Get
        Set(ByVal Value As String)
            mvarcentre = Value
        End Set
    End Property
    Public Property district() As String
        Get
            Return mvardistrict
        End Get
        Set(ByVal Value As String)
            mvardistrict = Value
        End Set
    End Property
    Public Property state() As String
        Get
            Return mvarstate
        End Get
        Set(ByVal Value As String)
            mvarstate = Value
        End Set
    End Property
    Public Property contact1() As String
        Get
            Return mvarcontact1
        End Get
        Set(ByVal Value As String)
            mvarcontact1 = Value
        End Set
    End Property
    Public Property contact2() As String
        Get
            Return mvarcontact2
        End Get
        Set(ByVal Value As String)
            mvarcontact2 = Value
        End Set
    End Property
    Public Property contact3() As String
        Get
            Return mvarcontact3
        End Get
        Set(ByVal Value As String)
            mvarcontact3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties, mapping DBNull to "" for text columns and 0 for the two
    ''' Short flags. IIf evaluates both branches, but both are plain reads, so that is harmless
    ''' here. It leaves the properties untouched when no table or no row is loaded.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub

            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                BankCode = CStr(IIf(IsDBNull(.Item("BankCode")) = True, "", .Item("BankCode")))
                BankName = CStr(IIf(IsDBNull(.Item("BankName")) = True, "", .Item("BankName")))
                BranchName = CStr(IIf(IsDBNull(.Item("branchname")) = True, "", .Item("branchname")))
                BankAddress = CStr(IIf(IsDBNull(.Item("bankaddr")) = True, "", .Item("bankaddr")))
                AllowRTGS = CShort(IIf(IsDBNull(.Item("allowrtgs")) = True, 0, .Item("allowrtgs")))
                AllowNEFT = CShort(IIf(IsDBNull(.Item("allowneft")) = True, 0, .Item("allowneft")))
                centre = CStr(IIf(IsDBNull(.Item("centre")) = True, "", .Item("centre")))
                district = CStr(IIf(IsDBNull(.Item("district")) = True, "", .Item("district")))
                state = CStr(IIf(IsDBNull(.Item("state")) = True, "", .Item("state")))
                contact1 = CStr(IIf(IsDBNull(.Item("contact1")) = True, "", .Item("contact1")))
                contact2 = CStr(IIf(IsDBNull(.Item("contact2")) = True, "", .Item("contact2")))
                contact3 = CStr(IIf(IsDBNull(.Item("contact3")) = True, "", .Item("contact3")))
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: writes every property into row 0 only. It does nothing on a
    ''' missing or empty table, so the insert path adds its row before calling this.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub

            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                .Item("BankCode") = BankCode
                .Item("BankName") = BankName
                ' Column lookup by name on a DataRow ignores case when there is no ambiguity, so
                ' "Branchname" here reaches the same column FillProperties reads as "branchname".
                .Item("Branchname") = BranchName
                .Item("Bankaddr") = BankAddress
                .Item("allowrtgs") = AllowRTGS
                .Item("allowneft") = AllowNEFT
                .Item("centre") = centre
                .Item("district") = district
                .Item("state") = state
                .Item("contact1") = contact1
                .Item("contact2") = contact2
                .Item("contact3") = contact3
            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The parameter shadows the BankCode property, so inside this method BankCode means the
    ''' argument. rsMain is replaced even when nothing is found, but the properties change only on a
    ''' hit.
    ''' </summary>
    Public Function GetRecord(ByVal BankCode As String) As Boolean
        Try
            ErrorStr = ""

            Dim DB As New dRTGSBankMaster
            rsMain = DB.GetRecord(BankCode, "")

            ' Row count converts to Boolean: 0 rows gives False and the not-found message, any
            ' positive count gives True. With several rows, only the first is copied.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0032")
                GetRecord = False
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False with ErrorStr set for a missing code or name, or for a duplicate code on
    ''' insert. Other failures are rethrown wrapped. Update mode needs a prior GetRecord or
    ''' GetRecordBankBrName so row 0 holds the stored values.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim drMain As DataRow
        Dim RetVal As Boolean
        ErrorStr = ""
        Try
            ' OrElse stops Trim from running on Nothing; a whitespace-only code such as "   "
            ' trims to "" and is rejected.
            If String.IsNullOrEmpty(BankCode) OrElse (BankCode.Trim = "") Then
                ErrorStr = "Bank Code is required."
                InsertUpdateRecord = False
                Exit Function
            End If
            If String.IsNullOrEmpty(BankName) OrElse (BankName.Trim = "") Then
                ErrorStr = "Bank Name is required."
                InsertUpdateRecord = False
                Exit Function
            End If
            Dim DBMain As New dRTGSBankMaster
            ' In update mode an empty table has no Rows(0), so RecordChanges would throw and the
            ' error would come back wrapped rather than as False.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' A separate instance does the duplicate lookup so this object's rsMain and
                ' properties are not overwritten. The check uses the trimmed code, so "ABC " is
                ' found when "ABC" is stored.
                Dim BusinessDB As New bRTGSBankMaster
                If BusinessDB.GetRecord(BankCode.Trim) Then
                    ErrorStr = "Bank Code '" & BankCode.Trim & "' already exists."
                    BusinessDB = Nothing
                    InsertUpdateRecord = False
                    Exit Function
                End If
                BusinessDB = Nothing

                ' Reloads rsMain from the data layer with an empty code, so NewRow builds its row
                ' from the table the data layer returns rather than from the column-less table
                ' created above.
                GetRecord("")

                drMain = rsMain.NewRow()
                rsMain.Rows.Add(drMain)
            Else
                ' Must run before FillRs: row 0 still holds the loaded values here, and once
                ' FillRs copies the properties in, old and new would be equal and nothing would be
                ' logged.
                RecordChanges()
            End If
            FillRs()
            RetVal = DBMain.InsertUpdateRecord(rsMain)
            ' Re-reads row 0 after the data layer returns, so the properties reflect whatever the
            ' table holds after the save.
            FillProperties()
            DBMain = Nothing
            InsertUpdateRecord = True
        Catch excp As Exception
            Throw LANVOVEXError(excp, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each value in row 0 (as loaded) against the matching property and adds one
    ''' change-history entry per differing field. Every entry from one save shares batch number lNo
    ''' and the working date lDate. Example: loaded BankName "ABC" and property "ABD" give one entry
    ''' on field BankName with old "ABC", new "ABD" and text "&lt;code&gt; Old BankName: ABC".
    ''' </summary>
    Private Sub RecordChanges()
        Try
            With rsMain
                Dim Recchange As Boolean
                Dim lDate As Object = FetchWorkingDate(9999)
                Dim objRN As New bRunningNumbers
                ' A batch number is drawn on every call, even when no field turns out to differ.
                Dim lNo As Integer = CInt(objRN.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))

                ' DBNull is read as "" or 0, the same way FillProperties does, so a null column
                ' against an empty property does not count as a change.
                Dim OldBankName As String = CStr(IIf(IsDBNull(.Rows(0).Item("BankName")) = True, "", .Rows(0).Item("BankName")))
                Dim OldBankBranchName As String = CStr(IIf(IsDBNull(.Rows(0).Item("branchname")) = True, "", .Rows(0).Item("branchname")))
                Dim Oldbankaddr As String = CStr(IIf(IsDBNull(.Rows(0).Item("bankaddr")) = True, "", .Rows(0).Item("bankaddr")))
                Dim Oldallowrtgs As Short = CShort(IIf(IsDBNull(.Rows(0).Item("allowrtgs")) = True, 0, .Rows(0).Item("allowrtgs")))
                Dim Oldallowneft As Short = CShort(IIf(IsDBNull(.Rows(0).Item("allowneft")) = True, 0, .Rows(0).Item("allowneft")))
                Dim Oldcentre As String = CStr(IIf(IsDBNull(.Rows(0).Item("centre")) = True, "", .Rows(0).Item("centre")))
                Dim Olddistrict As String = CStr(IIf(IsDBNull(.Rows(0).Item("district")) = True, "", .Rows(0).Item("district")))
                Dim Oldstate As String = CStr(IIf(IsDBNull(.Rows(0).Item("state")) = True, "", .Rows(0).Item("state")))
                Dim Oldcontact1 As String = CStr(IIf(IsDBNull(.Rows(0).Item("contact1")) = True, "", .Rows(0).Item("contact1")))
                Dim Oldcontact2 As String = CStr(IIf(IsDBNull(.Rows(0).Item("contact2")) = True, "", .Rows(0).Item("contact2")))
                Dim Oldcontact3 As String = CStr(IIf(IsDBNull(.Rows(0).Item("contact3")) = True, "", .Rows(0).Item("contact3")))

                Dim objChange As New bChangeHistory
                If OldBankName <> BankName Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "BankName", OldBankName, _
                                            mvarBankCode & " Old BankName: " & OldBankName, BankName, mvarBankCode & " New BankName: " & BankName, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If OldBankBranchName <> BranchName Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "BranchName", OldBankBranchName, _
                                            mvarBankCode & " Old BranchName: " & OldBankBranchName, BranchName, mvarBankCode & " New BranchName: " & BranchName, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldbankaddr <> BankAddress Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "BankAddr", Oldbankaddr, _
                                            mvarBankCode & " Old BankAddr: " & Oldbankaddr, BankAddress, mvarBankCode & " New BankAddr: " & BankAddress, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                ' Short flags compare numerically; the & concatenation turns them into text for
                ' the description, e.g. "<code> Old AllowRTGS: 0".
                If Oldallowrtgs <> AllowRTGS Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "AllowRTGS", Oldallowrtgs, _
                                            mvarBankCode & " Old AllowRTGS: " & Oldallowrtgs, AllowRTGS, mvarBankCode & " New AllowRTGS: " & AllowRTGS, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldallowneft <> AllowNEFT Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "AllowNEFT", Oldallowneft, _
                                            mvarBankCode & " Old AllowNEFT: " & Oldallowneft, AllowNEFT, mvarBankCode & " New AllowNEFT: " & AllowNEFT, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldcentre <> centre Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "centre", Oldcentre, _
                                            mvarBankCode & " Old centre: " & Oldcentre, centre, mvarBankCode & " New centre: " & centre, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Olddistrict <> district Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "district", Olddistrict, _
                                            mvarBankCode & " Old district: " & Olddistrict, district, mvarBankCode & " New district: " & district, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldstate <> state Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "state", Oldstate, _
                                            mvarBankCode & " Old state: " & Oldstate, state, mvarBankCode & " New state: " & state, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldcontact1 <> contact1 Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "contact1", Oldcontact1, _
                                            mvarBankCode & " Old contact1: " & Oldcontact1, contact1, mvarBankCode & " New contact1: " & contact1, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldcontact2 <> contact2 Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "contact2", Oldcontact2, _
                                            mvarBankCode & " Old contact2: " & Oldcontact2, contact2, mvarBankCode & " New contact2: " & contact2, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If
                If Oldcontact3 <> contact3 Then
                    Recchange = True
                    objChange.AddChanges(9999, lNo, "RTGSBankMaster", "contact3", Oldcontact3, _
                                            mvarBankCode & " Old contact3: " & Oldcontact3, contact3, mvarBankCode & " New contact3: " & contact3, 0, 0, lDate, _
                                            Operator_Renamed, 0, 0, 0, DBNull.Value, 0, 0, 0, Nothing)
                End If

            End With
        Catch excp As Exception
            Throw LANVOVEXError(excp, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the data layer's table as it is; rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetList(ByVal intListOpt As myListOptions) As DataTable
        Try
            Dim objDB As New dRTGSBankMaster
            GetList = objDB.GetList(intListOpt)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetList", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetRecord but looks the row up by bank name and branch name. A following
    ''' update-mode InsertUpdateRecord therefore saves against the row found here.
    ''' </summary>
    Public Function GetRecordBankBrName(ByVal pBankName As String, ByVal pBrName As String) As Boolean
        ErrorStr = ""
        Dim objDB As dRTGSBankMaster
        Try
            objDB = New dRTGSBankMaster
            rsMain = objDB.GetRecordBankBrName(pBankName, pBrName)
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecordBankBrName = True
            Else
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0032")
                GetRecordBankBrName = False
            End If
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetRecordBankBrName", gModuleName)
        Finally
            objDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pure delegation: the table, target name and truncate flag go straight to the data layer and
    ''' its result is returned. ErrorStr is cleared but never set here. dt is ByRef, so a table the
    ''' data layer assigns reaches the caller.
    ''' </summary>
    Public Function BulkInsertRTGSMaster(ByRef dt As DataTable, ByVal pTableName As String, Optional ByVal pTruncateTable As Boolean = True) As Boolean
        ErrorStr = ""
        Dim oDB As dRTGSBankMaster
        Try
            oDB = New dRTGSBankMaster
            BulkInsertRTGSMaster = oDB.BulkInsertRTGSMaster(dt, pTableName, pTruncateTable)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "BulkInsertRTGSMaster", gModuleName)
        Finally
            oDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates with the flag unchanged. Unlike the other public methods, it does not clear
    ''' ErrorStr, so a message from an earlier call stays in place.
    ''' </summary>
    Public Function BulkInsertRTGSMasterFinal(ByVal pNotDelMaster As Boolean) As Boolean
        Dim oDB As dRTGSBankMaster
        Try
            oDB = New dRTGSBankMaster
            BulkInsertRTGSMasterFinal = oDB.BulkInsertRTGSMasterFinal(pNotDelMaster)
        Catch excp As Exception
            Throw LANVOVEXError(excp, "BulkInsertRTGSMasterFinal", gModuleName)
        Finally
            oDB = Nothing
        End Try
    End Function
End Class
