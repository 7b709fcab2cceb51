' Keeps one commemorative stock line in memory and syncs it with a single-row DataTable, rsMain,
' through the data class dCommemoStockDtl. The line holds item code, branch, teller, and the
' received, issued, balance and lost amounts. GetRecord (by code, branch and Auto) and
' GetRecordTeller (by code, branch and teller) load rsMain and copy row 0 into the properties when
' a row comes back. InsertUpdateRecord writes the properties into row 0, hands the table to the
' data class to save, then reads row 0 back. Balance is stored as it is given; nothing here
' computes it from Received, Issue or Lost.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient
Imports System.Data
''' <summary>
''' Stock line of one commemorative item for a branch and teller. As in bCommemoRativeMst, the
''' properties mirror row 0 of rsMain and errors are rethrown through basGen.LANVOVEXError.
''' </summary>
Public Class bCommemoStockDtl
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCommemoStockDtl"
    ''' <summary>
    ''' Working table; FillRs and FillProperties use only Rows(0), so it must hold a row before
    ''' either runs.
    ''' </summary>
    Private rsMain As DataTable
    Private mvarCommemoCode As String 'local copy
    Private mvarBranchCode As Int32 'local copy
    Private mvarReceived As Decimal 'local copy
    Private mvarIssue As Decimal 'local copy
    Private mvarBalance As Decimal 'local copy
    Private mvarTellerCode As Int32 'local copy
    ''' <summary>
    ''' Unlike the other fields, Auto is neither read from rsMain by FillProperties nor written by
    ''' FillRs, so it changes only through its setter.
    ''' </summary>
    Private mvarAuto As Integer  'local copy
    Private mvarLost As Decimal
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Public Property CommemoCode() As String
        Get
            CommemoCode = mvarCommemoCode
        End Get
        Set(ByVal Value As String)
            mvarCommemoCode = Value
        End Set
    End Property
    Public Property BranchCode() As Int32
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Int32)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property Received() As Decimal
        Get
            Received = mvarReceived
        End Get
        Set(ByVal Value As Decimal)
            mvarReceived = Value
        End Set
    End Property
    Public Property Issue() As Decimal
        Get
            Issue = mvarIssue
        End Get
        Set(ByVal Value As Decimal)
            mvarIssue = Value
        End Set
    End Property
    Public Property Balance() As Decimal
        Get
            Balance = mvarBalance
        End Get
        Set(ByVal Value As Decimal)
            mvarBalance = Value
        End Set
    End Property
    Public Property TellerCode() As Int32
        Get
            TellerCode = mvarTellerCode
        End Get
        Set(ByVal Value As Int32)
            mvarTellerCode = Value
        End Set
    End Property
    Public Property Lost As Decimal
        Get
            Lost = mvarLost
        End Get
        Set(ByVal value As Decimal)
            mvarLost = value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 into the properties, mapping DBNull to 0 or an empty string. Auto is left
    ''' untouched, and a type mismatch on the implicit conversion is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                CommemoCode = VB.IIf(IsDBNull(.Rows(0)("CommemoCode")), "", .Rows(0)("CommemoCode"))
                BranchCode = VB.IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Received = VB.IIf(IsDBNull(.Rows(0)("Received")), 0, .Rows(0)("Received"))
                Issue = VB.IIf(IsDBNull(.Rows(0)("Issue")), 0, .Rows(0)("Issue"))
                Balance = VB.IIf(IsDBNull(.Rows(0)("Balance")), 0, .Rows(0)("Balance"))
                TellerCode = VB.IIf(IsDBNull(.Rows(0)("TellerCode")), 0, .Rows(0)("TellerCode"))
                Lost = VB.IIf(IsDBNull(.Rows(0)("Lost")), 0, .Rows(0)("Lost"))
            End With
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0. The numeric IIf checks return the same value either way,
    ''' but CommemoCode differs: an empty code is written as the number 0, not as an empty string.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("CommemoCode") = VB.IIf(CommemoCode = "", 0, CommemoCode)
                .Rows(0)("BranchCode") = VB.IIf(BranchCode = 0, 0, BranchCode)
                .Rows(0)("Received") = VB.IIf(Received = 0, 0, Received)
                .Rows(0)("Issue") = VB.IIf(Issue = 0, 0, Issue)
                .Rows(0)("Balance") = VB.IIf(Balance = 0, 0, Balance)
                .Rows(0)("TellerCode") = VB.IIf(TellerCode = 0, 0, TellerCode)
                .Rows(0)("Lost") = VB.IIf(Lost = 0, 0, Lost)
            End With
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads by item code, branch and Auto. It returns True and refreshes the properties only when
    ''' a row comes back; otherwise it returns False, and the properties are unchanged even though
    ''' rsMain has been replaced.
    ''' </summary>
    Public Function GetRecord(ByVal pCommCode As String, ByVal pBrCode As Int32, ByVal pAuto As Int32 _
                       , Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim tmp As dCommemoStockDtl
        Try
            tmp = New dCommemoStockDtl
            Dim dcMode As Object = Nothing
            tmp = New dCommemoStockDtl
            rsMain = tmp.GetRecord(pCommCode, pBrCode, pAuto, dcMode)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            tmp = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Loads the line for one teller at a branch, with the same True/False rule as GetRecord.
    ''' Failures are tagged "GetRecord" as the procedure name, so log entries from both methods look
    ''' alike.
    ''' </summary>
    Public Function GetRecordTeller(ByVal pCommCode As String, ByVal pBrCode As Int32, ByVal pTeller As Int32 _
                       , Optional ByRef sQuery As Object = Nothing) As Boolean
        Dim tmp As dCommemoStockDtl
        Try
            tmp = New dCommemoStockDtl
            Dim dcMode As Object = Nothing
            tmp = New dCommemoStockDtl
            rsMain = tmp.GetRecordTeller(pCommCode, pBrCode, pTeller, dcMode)
            GetRecordTeller = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordTeller = True
                End If
            End If
            tmp = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The insert path calls GetRecord(0, 0, 0) to reload rsMain and appends a blank row; FillRs
    ''' writes row 0, so it fills the new row only when that load returned none. Updates need rsMain
    ''' already loaded by GetRecord or GetRecordTeller. After the save, row 0 is read back into the
    ''' properties, except Auto.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dTemp As New dCommemoStockDtl
        Try
            dTemp = New dCommemoStockDtl
            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0, 0, 0)
                Dim nRow As DataRow
                nRow = rsMain.NewRow()
                rsMain.Rows.Add(nRow)
            End If
            FillRs()
            InsertUpdateRecord = dTemp.InsertUpdateRecord(rsMain)
            FillProperties()
            dTemp = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data class's list; clearing vList in Finally does not affect the table already
    ''' returned.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim tmpList As dCommemoStockDtl, vList As New DataTable
        Try
            tmpList = New dCommemoStockDtl
            vList = tmpList.GetList
            Return vList
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            vList = Nothing
            tmpList = Nothing
        End Try
    End Function
End Class
