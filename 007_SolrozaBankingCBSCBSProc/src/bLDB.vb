' Wraps one row of a location lookup table in properties, where the level (district, tahsil,
' thana, block or gram) is picked by a BankNatureLDB value, and moves that row between the
' properties and a DataTable fetched and saved through dLDB. GetRecord or GetRecordLang loads
' rsMain and copies its first row into the properties through FillProperties. InsertUpdateRecord
' writes the properties back through FillRs, hands rsMain to dLDB for saving, then reloads the
' properties from it. FillRs logs each changed column through bChangeHistory under a batch number
' from bRunningNumbers before overwriting it. Every public method rethrows failures wrapped by
' LANVOVEXError with its procedure name and this module name.
Imports System.Globalization
Imports System.Threading
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bLDB
    ''' <summary>
    ''' Passed with each procedure name to LANVOVEXError so wrapped errors show where they came
    ''' from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bLDB"

    '~~~~~~Property variables
    Private mvarCode As Int16
    Private mvarDescr As String
    Private mvarDistCode As Int32
    Private mvarTahsilCode As Int32
    Private mvarThanaCode As Int32
    Private mvarBlockCode As Int32
    Private mvarGramCode As Int32
    Private mvarLangId As String

    ''' <summary>
    ''' Both values are stamped onto every change-history entry. NodeId is narrowed to Int16 there,
    ''' so a value above 32767 makes FillRs fail.
    ''' </summary>
    Public Operator_Renamed As Int32
    Public NodeId As Int32
    ''' <summary>
    ''' Holds the table from the last GetRecord, GetRecordLang or insert. FillProperties and FillRs
    ''' work on its first row, so a record must be loaded before an update.
    ''' </summary>
    Private rsMain As DataTable


    ''' <summary>
    ''' Record key; FillRs also turns it into the change-history key field.
    ''' </summary>
    Public Property Code() As Int16
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Int16)
            mvarCode = value
        End Set
    End Property


    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal value As String)
            mvarDescr = value
        End Set
    End Property


    Public Property DistCode() As Int32
        Get
            DistCode = mvarDistCode
        End Get
        Set(ByVal value As Int32)
            mvarDistCode = value
        End Set
    End Property


    Public Property TahsilCode() As Int32
        Get
            TahsilCode = mvarTahsilCode
        End Get
        Set(ByVal value As Int32)
            mvarTahsilCode = value
        End Set
    End Property


    Public Property ThanaCode() As Int32
        Get
            ThanaCode = mvarThanaCode
        End Get
        Set(ByVal value As Int32)
            mvarThanaCode = value
        End Set
    End Property


    Public Property BlockCode() As Int32
        Get
            BlockCode = mvarBlockCode
        End Get
        Set(ByVal value As Int32)
            mvarBlockCode = value
        End Set
    End Property


    Public Property GramCode() As Int32
        Get
            GramCode = mvarGramCode
        End Get
        Set(ByVal value As Int32)
            mvarGramCode = value
        End Set
    End Property


    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal value As String)
            mvarLangId = value
        End Set
    End Property


    ''' <summary>
    ''' Copies the first row of rsMain into the properties and does nothing when no table is loaded.
    ''' </summary>
    Private Sub FillProperties(ByVal LDBCode As BankNatureLDB)
        Const cProcName As String = "FillProperties"
        If rsMain Is Nothing Then
            Exit Sub
        End If

        Dim ThreadCultureControl As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Dim tLangId As String = ThreadCultureControl.TextInfo.CultureName
        Dim rsMainRow As DataRow
        ' This is read before the Try, so an empty table raises its error without LANVOVEXError
        ' wrapping. GetRecord and GetRecordLang call this only after seeing at least one row.
        rsMainRow = rsMain.Rows(0)
        Try

            ' Code is Int16, so a stored code outside -32768 to 32767 fails the conversion and is
            ' rethrown through LANVOVEXError.
            Code = CType(IIf(IsDBNull(rsMainRow.Item("Code")) = True, 0, rsMainRow.Item("Code")), Int16)

            ' A NULL description or language comes back as an empty string rather than Nothing.
            Descr = CType((IIf(IsDBNull(rsMainRow.Item("Descr")) = True, "", rsMainRow.Item("Descr"))), String)
            LangId = CType((IIf(IsDBNull(rsMainRow.Item("LangId")) = True, "", rsMainRow.Item("LangId"))), String)

            ' Only the code column for the requested level is read. The other code properties keep
            ' whatever they held, and a level outside these five cases reads none.
            Select Case LDBCode
                Case BankNatureLDB.District
                    DistCode = CType((IIf(IsDBNull(rsMainRow.Item("DistCode")) = True, 0, rsMainRow.Item("DistCode"))), Int32)
                Case BankNatureLDB.Tahsil
                    TahsilCode = CType((IIf(IsDBNull(rsMainRow.Item("TahsilCode")) = True, 0, rsMainRow.Item("TahsilCode"))), Int32)
                Case BankNatureLDB.Thana
                    ThanaCode = CType((IIf(IsDBNull(rsMainRow.Item("ThanaCode")) = True, 0, rsMainRow.Item("ThanaCode"))), Int32)
                Case BankNatureLDB.Block
                    BlockCode = CType((IIf(IsDBNull(rsMainRow.Item("BlockCode")) = True, 0, rsMainRow.Item("BlockCode"))), Int32)
                Case BankNatureLDB.Gram
                    GramCode = CType((IIf(IsDBNull(rsMainRow.Item("GramCode")) = True, 0, rsMainRow.Item("GramCode"))), Int32)
            End Select

        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        End Try
    End Sub

    '~~~ FillRS: sets the fields of the of the recordset with the members values
    Private Sub FillRs(ByVal LDBCode As BankNatureLDB, ByRef UpdateMode As DataUpdateEnum, ByVal PEnUS As Int32)
        Const cProcName As String = "FillRs"
        If rsMain Is Nothing Then
            Exit Sub
        End If

        Dim ThreadCultureControl As CultureInfo = Thread.CurrentThread.CurrentUICulture
        Dim tLangId As String = ThreadCultureControl.TextInfo.CultureName

        Dim rsMainRow As DataRow
        Dim mTime As Object
        Dim mNOi As Int32
        Dim pKeyFld As String
        Dim pKeyValue As String
        Dim objChangeHistory As New bChangeHistory
        Try
            ' mTime is declared without a value, so this test is true on every call and the bank
            ' working date is fetched each time.
            If IsDate(mTime) = False OrElse mTime = #12:00:00 AM# Then
                mTime = (New DataCommon).getBankWorkingDate()
            End If

            ' mNOi likewise starts at zero, so each call draws a fresh ChangeHistoryBatchID that
            ' groups all entries logged by this one save.
            If mNOi = 0 Then
                mNOi = CInt(New bRunningNumbers().NextNumber(RunningNumbersEnum.ChangeHistoryBatchID))
            End If

            ' Both keys are later converted to Double for AddChanges. For example, Code 15 becomes
            ' "15" and then 15.0, and PEnUS 1 becomes 1.0.
            pKeyFld = CStr(Code)
            pKeyValue = CStr(PEnUS)
            ' An insert builds a detached row. Any other mode edits the loaded first row in place.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMainRow = rsMain.NewRow
            Else
                rsMainRow = rsMain.Rows(0)
            End If


            ' The comparison ignores case and surrounding spaces. A stored "Main Road " against a
            ' new "MAIN ROAD" logs nothing, yet the row is still overwritten with the new text.
            If rsMainRow.Item("Descr").ToString.Trim.ToUpper <> (Descr & "").Trim.ToUpper Then
                objChangeHistory.AddChanges(9999, CType(mNOi, Int32), rsMainRow.Table.TableName, "Descr", rsMainRow.Item("Descr").ToString, "Old Descr: " & rsMainRow.Item("Descr").ToString, Descr, "New Descr: " & Descr, 0, CType(0, Int16), mTime, Operator_Renamed, Operator_Renamed, 1, CType(NodeId, Int16), DBNull.Value, CType(pKeyFld, Double), CType(pKeyValue, Double), 0, Nothing)
            End If
            ' An empty description is stored as DBNull, not as an empty string.
            rsMainRow.Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)

            ' A zero PEnUS tags the row with the current UI culture name (e.g. "hi-IN"); any other
            ' value forces "en-US".
            If PEnUS = 0 Then
                rsMainRow.Item("LangId") = IIf(tLangId = "", DBNull.Value, tLangId)
            Else
                rsMainRow.Item("LangId") = "en-US"
            End If


            Select Case LDBCode
                Case BankNatureLDB.District
                    ' On a new row the column is DBNull, whose text is "". That differs from "0",
                    ' so even a zero code is logged as a change on insert.
                    If rsMainRow.Item("DistCode").ToString.Trim.ToUpper <> (DistCode & "").Trim.ToUpper Then
                        objChangeHistory.AddChanges(9999, CType(mNOi, Int32), rsMainRow.Table.TableName, "DistCode", rsMainRow.Item("DistCode").ToString, "Old DistCode: " & rsMainRow.Item("DistCode").ToString, CStr(DistCode), "New DistCode: " & DistCode, 0, CType(0, Int16), mTime, Operator_Renamed, Operator_Renamed, 1, CType(NodeId, Int16), DBNull.Value, CType(pKeyFld, Double), CType(pKeyValue, Double), 0, Nothing)
                    End If
                    rsMainRow.Item("DistCode") = DistCode
                Case BankNatureLDB.Tahsil
                    If rsMainRow.Item("TahsilCode").ToString.Trim.ToUpper <> (TahsilCode & "").Trim.ToUpper Then
                        objChangeHistory.AddChanges(9999, CType(mNOi, Int32), rsMainRow.Table.TableName, "TahsilCode", rsMainRow.Item("TahsilCode").ToString, "Old TahsilCode: " & rsMainRow.Item("TahsilCode").ToString, CStr(TahsilCode), "New TahsilCode: " & TahsilCode, 0, CType(0, Int16), mTime, Operator_Renamed, Operator_Renamed, 1, CType(NodeId, Int16), DBNull.Value, CType(pKeyFld, Double), CType(pKeyValue, Double), 0, Nothing)
                    End If
                    rsMainRow.Item("TahsilCode") = TahsilCode
                Case BankNatureLDB.Thana
                    If rsMainRow.Item("ThanaCode").ToString.Trim.ToUpper <> (ThanaCode & "").Trim.ToUpper Then
                        objChangeHistory.AddChanges(9999, CType(mNOi, Int32), rsMainRow.Table.TableName, "ThanaCode", rsMainRow.Item("ThanaCode").ToString, "Old ThanaCode: " & rsMainRow.Item("ThanaCode").ToString, CStr(ThanaCode), "New ThanaCode: " & ThanaCode, 0, CType(0, Int16), mTime, Operator_Renamed, Operator_Renamed, 1, CType(NodeId, Int16), DBNull.Value, CType(pKeyFld, Double), CType(pKeyValue, Double), 0, Nothing)
                    End If
                    rsMainRow.Item("ThanaCode") = ThanaCode
                Case BankNatureLDB.Block
                    If rsMainRow.Item("BlockCode").ToString.Trim.ToUpper <> (BlockCode & "").Trim.ToUpper Then
                        objChangeHistory.AddChanges(9999, CType(mNOi, Int32), rsMainRow.Table.TableName, "BlockCode", rsMainRow.Item("BlockCode").ToString, "Old BlockCode: " & rsMainRow.Item("BlockCode").ToString, CStr(BlockCode), "New BlockCode: " & BlockCode, 0, CType(0, Int16), mTime, Operator_Renamed, Operator_Renamed, 1, CType(NodeId, Int16), DBNull.Value, CType(pKeyFld, Double), CType(pKeyValue, Double), 0, Nothing)
                    End If
                    rsMainRow.Item("BlockCode") = BlockCode
                Case BankNatureLDB.Gram
                    If rsMainRow.Item("GramCode").ToString.Trim.ToUpper <> (GramCode & "").Trim.ToUpper Then
                        objChangeHistory.AddChanges(9999, CType(mNOi, Int32), rsMainRow.Table.TableName, "GramCode", rsMainRow.Item("GramCode").ToString, "Old GramCode: " & rsMainRow.Item("GramCode").ToString, CStr(GramCode), "New GramCode: " & GramCode, 0, CType(0, Int16), mTime, Operator_Renamed, Operator_Renamed, 1, CType(NodeId, Int16), DBNull.Value, CType(pKeyFld, Double), CType(pKeyValue, Double), 0, Nothing)
                    End If
                    rsMainRow.Item("GramCode") = GramCode
            End Select
            ' The new row joins the table only after every column is set. A failure earlier leaves
            ' rsMain without a half-filled row.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Add(rsMainRow)
            End If
        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the ordering and level straight to dLDB and returns its table unchanged.
    ''' </summary>
    Public Function GetList(ByVal Order As myListOptions, ByVal LDBCode As BankNatureLDB) As DataTable
        Const cProcName As String = "GetList"


        Dim dLDB As dLDB
        Dim result As New DataTable

        Try
            dLDB = New Solroza.Banking.CBS.CBSData.dLDB
            result = dLDB.GetList(Order, LDBCode)
            Return result
        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        Finally
            ' The return value is captured before Finally runs, so clearing this local does not
            ' affect the table handed back.
            result = Nothing
            dLDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsMain with whatever dLDB returns, even an empty table. It returns True and
    ''' refreshes the properties only when at least one row came back.
    ''' </summary>
    Public Function GetRecord(ByVal LDBCode As BankNatureLDB, ByVal Code As Int16, Optional ByVal dt As DataTable = Nothing) As Boolean
        Const cProcName As String = "GetRecord"

        Dim dLDB As dLDB
        Try
            dLDB = New Solroza.Banking.CBS.CBSData.dLDB
            dLDB = New dLDB
            rsMain = dLDB.GetRecord(LDBCode, Code)
            GetRecord = False
            If Not (rsMain Is Nothing) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties(LDBCode)
                    GetRecord = True
                End If
            End If
            dLDB = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same as GetRecord, but the language is passed through to dLDB by reference, so the data
    ''' layer may change the caller's variable.
    ''' </summary>
    Public Function GetRecordLang(ByVal LDBCode As BankNatureLDB, ByVal Code As Int16, ByRef plang As String) As Boolean
        Const cProcName As String = "GetRecord"

        Try
            Dim dLDB As New dLDB
            dLDB = New dLDB
            rsMain = dLDB.GetRecordLang(LDBCode, Code, plang)
            GetRecordLang = False
            If Not (rsMain Is Nothing) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties(LDBCode)
                    GetRecordLang = True
                End If
            End If
            dLDB = Nothing
        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Requires a loaded record for updates, because FillRs edits the first row of rsMain.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal LDbCode As BankNatureLDB, ByRef UpdateMode As DataUpdateEnum, ByVal PEnUs As Int32) As Boolean
        Const cProcName As String = "InsertUpdateRecord"

        Dim dblDB As New dLDB

        Try
            dblDB = New dLDB


            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' For an insert, rsMain is reloaded from dLDB with code 0, so FillRs adds the new
                ' row to the table the data layer returns.
                Call GetRecord(LDbCode, 0)
            End If

            Call FillRs(LDbCode, UpdateMode, PEnUs)

            ' The save result is the method's result. Code is passed along with the table as the
            ' key.
            InsertUpdateRecord = dblDB.InsertUpdateRecord(LDbCode, rsMain, PEnUs, Code)
            ' Re-reads the first row of rsMain after saving so the properties match what dLDB left
            ' in the table.
            Call FillProperties(LDbCode)

            dblDB = Nothing

        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Asks dLDB for the next number for the given level and returns it unchanged.
    ''' </summary>
    Public Function GetAutoNo(ByVal LDBCode As BankNatureLDB) As Int32
        Const cProcName As String = "AutoNo"

        Dim dLDB As dLDB

        Try

            dLDB = New dLDB
            GetAutoNo = dLDB.GetAutoNo(LDBCode)

        Catch myError As Exception
            Throw LANVOVEXError(myError, cProcName, gModuleName)
        Finally
            dLDB = Nothing
        End Try

    End Function

End Class
