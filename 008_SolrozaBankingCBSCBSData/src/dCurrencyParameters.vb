' Provides data access for currency settings: CurrencyParameters rows, the live Currency list, and
' the rates and GL accounts needed to post foreign currency and cross-currency vouchers. It also
' records suspense entry details. Each method builds SQL text, with string inputs' single quotes
' doubled. It runs that SQL through the inherited DataCommon helpers and rethrows any error
' wrapped by LANVOVEXError with this class's module name. Oracle and other databases are handled
' by separate SQL where key generation differs.
#Region "Imports"
Imports System.Data
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OracleClient
#End Region

Public Class dCurrencyParameters
    Inherits DataCommon

#Region "Constants"
    Private Const TableName As String = "CurrencyParameters"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCurrencyParameters"
#End Region

#Region "Functions"
    ''' <summary>
    ''' Looks up the parameter row by code without regard to case, because both sides are
    ''' upper-cased in SQL.
    ''' </summary>
    Public Function GetRecord(ByVal pCode As String) As DataTable
        Try
            Dim sSQL As String

            sSQL = dbHelper.GetSelectQuery(TableName) & " where UPPER(code) = UPPER('" & Replace(pCode, "'", "''") & "')"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Saves table changes through UpdateDataTable with its extra flag set to True, and returns its
    ''' result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns live currencies ordered by NumCode. A NULL status counts as 0 and is kept. A NULL
    ''' islive counts as 0 and is excluded. Status 9 is excluded.
    ''' </summary>
    Public Function GetRecordOrderbyNumCode() As DataTable
        Try
            Dim sSQL As String
            sSQL = dbHelper.GetSelectQuery("Currency") & " WHERE " & GetIsNullForSQL() & "(status,0) <> 9 and " & GetIsNullForSQL() & "(islive,0) = 1 Order By NumCode "
            Return OpenDataTable(sSQL, "Currency", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordOrderbyNumCode", gModuleName, True)
        End Try

    End Function

#Region "Common  Functions"
    ''' <summary>
    ''' Cross-joins two derived tables. The first holds the debit account's currency and that
    ''' currency's TransferBuyingRate. The second holds the target currency's nostro GL account, its
    ''' name and TransferSellingRate. One row results when each side finds one row, and none when
    ''' either side finds none.
    ''' </summary>
    Public Function GetCurrencyDetailsForOTT(ByVal pDrAcNo As Long, ByVal pCurrencyCode As String) As DataTable
        Try
            Dim sSQL As String

            sSQL = "select * from (  SELECT a.CurrencyCode,c.TransferBuyingRate FROM accounts a  " & _
                " inner join Currency c on c.Code = a.CurrencyCode " & _
                " where a.acno  = " & pDrAcNo & ")d " & _
                " cross join (  SELECT c.NostroGLACno,a.Name as NostroGLAcName,c.TransferSellingRate " & _
                "FROM currency c  inner join accounts a on a.Acno = c.NostroGLAcno" & _
                " where c.Code = '" & Replace(pCurrencyCode, "'", "''") & "') t "
            Return OpenDataTable(sSQL, "Currency", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCurrencyDetailsForOTT", gModuleName, True)
        End Try

    End Function

    ''' <summary>
    ''' Fills pBuyingRate from the debit account's currency and pSellingRate from the credit
    ''' account's currency. Cash rates are used when pType is 1, and transfer rates otherwise.
    ''' </summary>
    Public Function GetDataForCrossCurrencyVouchers(ByVal pDrAcNo As Long, ByVal pCrAcNo As Long, ByVal pType As Integer, ByRef pBuyingRate As Double, ByRef pSellingRate As Double) As Boolean
        Dim rsTmp As New DataTable
        Try
            Dim SQLstring As String
            Try
                If pType = 1 Then
                    SQLstring = "SELECT b.BuyingRate,s.SellingRate  FROM currency b "
                Else
                    SQLstring = "SELECT b.TransferBuyingRate as BuyingRate,s.TransferSellingRate as SellingRate FROM currency b "
                End If
                SQLstring = SQLstring & " cross join Currency s  where b.code=(select CurrencyCode from accounts where acno  = " & pDrAcNo & ") " & _
                " and s.code=(select CurrencyCode from accounts where acno  = " & pCrAcNo & ")"
                rsTmp = OpenDataTable(SQLstring, "Currency", True)
                If Not rsTmp Is Nothing Then
                    If rsTmp.Rows.Count > 0 Then
                        ' A NULL or non-numeric rate becomes 0, so a matched row always sets both
                        ' outputs.
                        pBuyingRate = IIf(Not IsNumeric(rsTmp.Rows(0).Item("BuyingRate")), 0, rsTmp.Rows(0).Item("BuyingRate"))
                        pSellingRate = IIf(Not IsNumeric(rsTmp.Rows(0).Item("SellingRate")), 0, rsTmp.Rows(0).Item("SellingRate"))
                        Return True
                    End If
                End If
                ' False means no row matched, and the two ByRef rates keep whatever values the
                ' caller passed in.
                Return False
            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetDataForCrossCurrencyVouchers", gModuleName, True)
            End Try
        Finally
            ' Runs on every path, including a return or a rethrow, so the temporary table is
            ' always cleared and disposed.
            If Not rsTmp Is Nothing Then
                rsTmp.Rows.Clear()
                rsTmp.Dispose()
                rsTmp = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the suspense GL account number for a currency code. The code is trimmed and
    ''' upper-cased before it is compared.
    ''' </summary>
    Public Function GetSuspenceGLAc(ByVal pCurrency As String) As Long
        Dim vRetValue As Object
        Try
            Dim sSQL As String

            sSQL = "select  SuspenceGLAc from currency where UPPER(code)='" & (pCurrency & "").Trim().ToUpper().Replace("'", "''") & "'"
            vRetValue = ExecuteScalar(sSQL, True)
            ' An unknown currency or a NULL column yields 0, so callers must treat 0 as no
            ' account.
            If IsNothing(vRetValue) Or IsDBNull(vRetValue) Then vRetValue = 0
            Return vRetValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSuspenceGLAc", gModuleName, True)
        End Try

    End Function

#Region "Suspense Entry Details"
    ''' <summary>
    ''' Inserts one suspense entry row and returns True, or throws. There are four SQL variants: on
    ''' Oracle, AutoNo is taken from SEQ_SuspenseEntryDetails.Nextval, while elsewhere the column is
    ''' not listed. ImportDate is included only when IsDateNull reports it as set.
    ''' </summary>
    Public Function SaveSuspenseEntryDetails(ByVal mBranchCode As Integer, ByVal mTrndate As Date, _
                                      ByVal mTDBatchNumber As Integer, ByVal mScrollId As Integer, ByVal mDailyAuto As Integer, _
                                      ByVal mAcNo As Long, ByVal mRefType As Short, ByVal mBulkUploadAuto As Integer, ByVal mDepositNo As Short, _
                                      ByVal mImportDate As Date) As Boolean
        Try
            Dim SQLstring As String
            If IsDateNull(mImportDate) = False Then
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    SQLstring = "Insert into SuspenseEntryDetails (AutoNo,BranchCode,Trndate,TDBatchNumber,ScrollId,DailyAuto,AcNo,RefType,BulkUploadAuto,DepositNo,ImportDate) values (SEQ_SuspenseEntryDetails.Nextval," & mBranchCode & _
                    ",'" & GetDateStringForSQL(mTrndate, False) & "'," & mTDBatchNumber & "," & mScrollId & "," & mDailyAuto & "," & mAcNo & "," & mRefType & "," & mBulkUploadAuto & "," & mDepositNo & _
                    ",'" & GetDateStringForSQL(mImportDate, False) & "')"
                Else
                    SQLstring = "Insert into SuspenseEntryDetails (BranchCode,Trndate,TDBatchNumber,ScrollId,DailyAuto,AcNo,RefType,BulkUploadAuto,DepositNo,ImportDate) values (" & mBranchCode & _
                    ",'" & GetDateStringForSQL(mTrndate, False) & "'," & mTDBatchNumber & "," & mScrollId & "," & mDailyAuto & "," & mAcNo & "," & mRefType & "," & mBulkUploadAuto & "," & mDepositNo & _
                    ",'" & GetDateStringForSQL(mImportDate, False) & "')"
                End If

            Else
                If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                    SQLstring = "Insert into SuspenseEntryDetails (AutoNo,BranchCode,Trndate,TDBatchNumber,ScrollId,DailyAuto,AcNo,RefType,BulkUploadAuto,DepositNo) values (SEQ_SuspenseEntryDetails.Nextval," & mBranchCode & _
                    ",'" & GetDateStringForSQL(mTrndate, False) & "'," & mTDBatchNumber & "," & mScrollId & "," & mDailyAuto & "," & mAcNo & "," & mRefType & "," & mBulkUploadAuto & "," & mDepositNo & _
                    ")"
                Else
                    SQLstring = "Insert into SuspenseEntryDetails (BranchCode,Trndate,TDBatchNumber,ScrollId,DailyAuto,AcNo,RefType,BulkUploadAuto,DepositNo) values (" & mBranchCode & _
                    ",'" & GetDateStringForSQL(mTrndate, False) & "'," & mTDBatchNumber & "," & mScrollId & "," & mDailyAuto & "," & mAcNo & "," & mRefType & "," & mBulkUploadAuto & "," & mDepositNo & _
                    ")"
                End If

            End If
            ' ExecuteScalar only runs the INSERT here, and its return value is not used.
            ExecuteScalar(SQLstring, True)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SaveSuspenseEntryDetails", gModuleName, True)
        End Try
    End Function
#End Region

#End Region

#End Region
End Class
