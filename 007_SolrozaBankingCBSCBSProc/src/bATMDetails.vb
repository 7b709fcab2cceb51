' Business-layer object for records keyed by ATM ID and currency. It keeps the record's fields as
' properties, loads and saves them through the CBSData.dATMDetails data class, and writes
' change-history entries. GetRecord fills rsMain and copies its first row into the properties.
' InsertUpdateRecord copies the properties back into that row, saves it, then reads the row back
' into the properties. An update logs each changed field before the row is overwritten, while an
' insert adds one history entry after saving. The list functions pass data-layer tables straight
' through to the caller.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums
Public Class bATMDetails
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch so that wrapped exceptions name this class along with
    ''' the failing method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bATMDetails"

    Private mvarATMID As String
    Private mvarCurrencyType As String
    Private mvarBranchCode As Integer
    Private mvarUserID As Integer
    Private mvarGLACNO As Double
    Private mvarSMSReqCodeList As String
    Private mvarSMSRespAddress As String
    ''' <summary>
    ''' Holds the most recent batch number taken from bRunningNumbers. RecordChanges replaces it for
    ''' every changed field.
    ''' </summary>
    Dim iBatchID As Integer

    Dim bDataChanged As Boolean
    ''' <summary>
    ''' CorrectedOpr and CorrectedNode are passed into every history entry written here, so the
    ''' caller must set them before InsertUpdateRecord.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    ''' <summary>
    ''' Used only on insert. A value of 0 is replaced with 9999 and stays 9999 on this object
    ''' afterwards.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Table whose first row is the record being edited. GetRecord loads it, RecordChanges reads
    ''' the old values from it, FillRs overwrites them, and FillProperties reads them back.
    ''' </summary>
    Dim rsMain As DataTable

    Public Property ATMID() As String
        Get
            ATMID = mvarATMID
        End Get
        Set(ByVal Value As String)
            mvarATMID = Value
        End Set
    End Property
    Public Property GLACNO() As Double
        Get
            GLACNO = mvarGLACNO
        End Get
        Set(ByVal Value As Double)
            mvarGLACNO = Value

        End Set
    End Property


    Public Property CurrencyType() As String
        Get
            CurrencyType = mvarCurrencyType
        End Get
        Set(ByVal Value As String)
            mvarCurrencyType = Value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property UserID() As Integer
        Get
            UserID = mvarUserID
        End Get
        Set(ByVal Value As Integer)
            mvarUserID = Value
        End Set
    End Property

    Public Property SMSReqCodeList() As String
        Get
            SMSReqCodeList = mvarSMSReqCodeList
        End Get
        Set(ByVal Value As String)
            mvarSMSReqCodeList = Value
        End Set
    End Property

    Public Property SMSRespAddress() As String
        Get
            SMSRespAddress = mvarSMSRespAddress
        End Get
        Set(ByVal Value As String)
            mvarSMSRespAddress = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties and turns DBNull into "" for text or 0 for
    ''' numbers. It fails if rsMain is Nothing or empty.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.ATMID = IIf(IsDBNull(.Rows(0).Item("ATMID")), "", .Rows(0).Item("ATMID"))
                Me.CurrencyType = IIf(IsDBNull(.Rows(0).Item("CurrencyType")), "", .Rows(0).Item("CurrencyType"))
                Me.BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Me.UserID = IIf(IsDBNull(.Rows(0).Item("UserID")), 0, .Rows(0).Item("UserID"))
                Me.GLACNO = IIf(IsDBNull(.Rows(0).Item("GLACNO")), 0, .Rows(0).Item("GLACNO"))
                ' ToString on DBNull gives an empty string, so these two fields need no null test.
                ' The values are trimmed on the way in.
                Me.SMSReqCodeList = .Rows(0).Item("SMSReqCodeList").ToString.Trim
                Me.SMSRespAddress = .Rows(0).Item("SMSRespAddress").ToString.Trim

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: it writes the properties into row 0 and stores blanks and zeros
    ''' as DBNull. For example, a UserID of 0 is saved as DBNull and comes back as 0 through
    ''' FillProperties.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("ATMID") = IIf(ATMID = "", DBNull.Value, ATMID)
                .Rows(0).Item("CurrencyType") = IIf(CurrencyType = "", DBNull.Value, CurrencyType)
                ' Both branches of this IIf yield the property value, so a BranchCode of 0 is
                ' stored as 0 rather than DBNull.
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0).Item("UserID") = IIf(UserID = 0, DBNull.Value, UserID)

                .Rows(0).Item("GLACNO") = IIf(GLACNO = 0, DBNull.Value, GLACNO)
                ' String.Concat with "" turns a Nothing property into "" so that Trim cannot fail.
                ' Whitespace-only text becomes DBNull, and any other text is stored untrimmed.
                .Rows(0).Item("SMSReqCodeList") = IIf(String.Concat(SMSReqCodeList, "").Trim = "", DBNull.Value, SMSReqCodeList)
                .Rows(0).Item("SMSRespAddress") = IIf(String.Concat(SMSRespAddress, "").Trim = "", DBNull.Value, SMSRespAddress)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetList() As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Dim rsTemp As New DataTable
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            rsTemp = objData.GetList()
            ' The Finally block clears only the local variable after the return value has been
            ' taken, so the caller still receives the table.
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Replaces rsMain with the data layer's result for the given ATM ID and currency. It fills the
    ''' properties and returns True only when at least one row comes back. Otherwise the properties
    ''' keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal ATMID As String, ByVal Currencycode As String, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            rsMain = objData.GetRecord(ATMID, Currencycode, Nothing)
            GetRecord = False
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties and returns the data layer's result. For Update, rsMain must
    ''' already hold the row loaded by GetRecord, because RecordChanges and FillRs both read row 0.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Dim rsRecord As DataRow
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer with a fixed ID of "0" and currency "INR", so
                ' the row added next takes the columns of the returned table. If that lookup finds
                ' a row, FillProperties runs and overwrites the properties with it.
                Call GetRecord("0", "INR")
                rsRecord = rsMain.NewRow
                rsMain.Rows.Add(rsRecord)
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Update Then
                ' Must run before FillRs. Once FillRs has written the new values into row 0, the
                ' old values are gone and no change could be detected.
                Call RecordChanges()
            End If
            Call FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Re-reads the saved row so the properties reflect the DBNull-to-blank conversions,
            ' for example whitespace-only SMS text becoming "".
            Call FillProperties()
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Dim objCurrency As bCurrency
                Dim currencyCode As Integer
                objCurrency = New bCurrency
                ' If the currency lookup fails, currencyCode stays 0 and the history entry is
                ' written with 0.
                If objCurrency.GetRecord(CurrencyType) Then currencyCode = objCurrency.NumCode
                objCurrency = Nothing
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ' BaseType is read from the row after saving. The ATM ID and currency are joined
                ' into the description, for example "New ATM ID " + ATMID + "-" + CurrencyType.
                Call ADDChangeHistory(CorrectedBranchCode, "ATMDetails", "ATMID", GetDoubleValue(rsMain.Rows(0).Item("BaseType")), "New ATM ID " + ATMID + "-" + CurrencyType, currencyCode, 0, CorrectedOpr, CorrectedOpr,
                           1, CorrectedNode, currencyCode, 0, Nothing, Nothing, 0)
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GETCurrencycode() As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Dim rsTemp As New DataTable
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            rsTemp = objData.GETCurrencycode
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETCurrencycode", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function

    Public Function GetBranchCode() As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Dim rsTemp As New DataTable
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            rsTemp = objData.GetBranchCode
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBranchCode", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function
    Public Function GetUser(ByVal Currencycode As String, ByVal Branchcode As Integer) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Dim rsTemp As New DataTable
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            rsTemp = objData.GetUser(Currencycode, Branchcode)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUser", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function


    Public Function GetUserName(ByVal Currencycode As String, ByVal Branchcode As Integer, ByVal alphacode As String) As DataTable
        Dim objData As Solroza.Banking.CBS.CBSData.dATMDetails
        Dim rsTemp As New DataTable
        Try
            objData = New Solroza.Banking.CBS.CBSData.dATMDetails
            rsTemp = objData.GetUserName(Currencycode, Branchcode, alphacode)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUser", gModuleName)
        Finally
            rsTemp = Nothing
            objData = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Compares the values held in row 0 of rsMain with the current properties and adds one
    ''' bChangeHistory entry for each field that differs. The fields compared are BranchCode,
    ''' UserID, GLACNO and the two SMS fields. ATMID and CurrencyType are not compared.
    ''' </summary>
    Private Sub RecordChanges()
        Dim gচলতারিখ
        Dim EffectedCurrency As Short
        Dim objHistory As bChangeHistory
        Dim objCurrency As bCurrency
        Try
            ' The working date for branch 9999 and the currency numeric code are fetched once and
            ' reused by every history entry below.
            gচলতারিখ = FetchWorkingDate(9999)
            iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID)
            objCurrency = New bCurrency
            If objCurrency.GetRecord(CurrencyType) Then EffectedCurrency = objCurrency.NumCode
            objCurrency = Nothing
            With rsMain

                objHistory = New bChangeHistory
                ' Each changed field takes its own new batch number, so two changed fields produce
                ' two batches.
                If GetIntegerValue(rsMain.Rows(0).Item("BranchCode")) <> BranchCode Then
                    bDataChanged = True
                    iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID)
                    objHistory.AddChanges(9999, iBatchID, "ATMDetails", "BranchCode", GetIntegerValue(rsMain.Rows(0).Item("BranchCode")), "Old BranchCode : " & GetIntegerValue(rsMain.Rows(0).Item("BranchCode")), BranchCode, "New BranchCode: " & BranchCode, EffectedCurrency, 0, gচলতারিখ, CorrectedOpr,
                         CorrectedOpr, 1, CorrectedNode, DBNull.Value, EffectedCurrency, 0, Nothing, Nothing)
                End If
                If GetIntegerValue(rsMain.Rows(0).Item("UserID")) <> UserID Then
                    bDataChanged = True
                    iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID)
                    objHistory.AddChanges(9999, iBatchID, "ATMDetails", "UserID", GetIntegerValue(rsMain.Rows(0).Item("UserID")), "Old UserID : " & GetIntegerValue(rsMain.Rows(0).Item("UserID")), UserID, "New UserID: " & UserID, EffectedCurrency, 0, gচলতারিখ, CorrectedOpr,
                         CorrectedOpr, 1, CorrectedNode, DBNull.Value, EffectedCurrency, 0, Nothing, Nothing)
                End If
                ' The stored GLACNO is read through GetLongValue and compared with the Double
                ' property.
                If GetLongValue(rsMain.Rows(0).Item("GLACNO")) <> GLACNO Then
                    bDataChanged = True
                    iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID)
                    objHistory.AddChanges(9999, iBatchID, "ATMDetails", "GLACNO", GetLongValue(rsMain.Rows(0).Item("GLACNO")), "Old GLACNO : " & GetLongValue(rsMain.Rows(0).Item("GLACNO")), GLACNO, "New GLACNO: " & GLACNO, EffectedCurrency, 0, gচলতারিখ, CorrectedOpr,
                         CorrectedOpr, 1, CorrectedNode, DBNull.Value, EffectedCurrency, 0, Nothing, Nothing)
                End If
                ' Both sides are trimmed and null-safe. A change that only adds or removes
                ' surrounding spaces therefore writes no history entry.
                If .Rows(0).Item("SMSReqCodeList").ToString.Trim <> String.Concat(SMSReqCodeList, "").Trim Then
                    bDataChanged = True
                    iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID)
                    objHistory.AddChanges(9999, iBatchID, "ATMDetails", "SMSReqCodeList", .Rows(0).Item("SMSReqCodeList").ToString.Trim, "Old SMSReqCodeList : " & .Rows(0).Item("SMSReqCodeList").ToString.Trim, String.Concat(SMSReqCodeList, "").Trim, "New SMSReqCodeList: " & String.Concat(SMSReqCodeList, "").Trim, EffectedCurrency, 0, gচলতারিখ, CorrectedOpr,
                         CorrectedOpr, 1, CorrectedNode, DBNull.Value, EffectedCurrency, 0, Nothing, Nothing)
                End If
                If .Rows(0).Item("SMSRespAddress").ToString.Trim <> String.Concat(SMSRespAddress, "").Trim Then
                    bDataChanged = True
                    iBatchID = New bRunningNumbers().NextNumber(EnumClass.RunningNumbersEnum.BatchID)
                    objHistory.AddChanges(9999, iBatchID, "ATMDetails", "SMSRespAddress", .Rows(0).Item("SMSRespAddress").ToString.Trim, "Old SMSRespAddress : " & .Rows(0).Item("SMSRespAddress").ToString.Trim, String.Concat(SMSRespAddress, "").Trim, "New SMSRespAddress: " & String.Concat(SMSRespAddress, "").Trim, EffectedCurrency, 0, gচলতারিখ, CorrectedOpr,
                         CorrectedOpr, 1, CorrectedNode, DBNull.Value, EffectedCurrency, 0, Nothing, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
