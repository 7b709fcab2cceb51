' Reads and writes TrnPointDetails rows, which carry NoofUnits against an account, account type,
' branch, calculation date, credit line and, for deposits, a deposit number, and builds unit
' summaries from them. The report queries all filter on inclusive ranges of branch, account number
' and CalcDate, plus account type where it is not fixed. They total NoofUnits at finer and finer
' levels: per credit line, then per account type within one credit line, then per account or
' deposit within one account type. The result columns line up so a CrLineNo from the first query,
' and an AcType with its BaseType from the second, can feed the next call. Every failure is
' rethrown wrapped by LANVOVEXError with the method and module name.
Imports System.Data
Imports System.Data.OracleClient
Imports System.Text.RegularExpressions
Imports Solroza.Banking.CBS.Enums
Imports Functions

Public Class dTrnPointDetails
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnPointDetails"
    Protected Const TableName As String = "TrnPointDetails"

    ''' <summary>
    ''' The record is found by account, calculation date and branch together. Because sQuery is
    ''' ByRef, the caller gets back the SQL that actually ran, whether it was built here or passed
    ''' in.
    ''' </summary>
    Public Function GetRecord(ByVal mCalcDate As Object, ByVal mAcNo As Double, ByVal lgBranchId As Integer, _
                              Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery = "" Then
                sQuery = "select * from TrnPointDetails where Acno=" & mAcNo & " and Calcdate ='" & _
                                GetDateStringForSQL(mCalcDate, False) & "' and branchcode =" & lgBranchId
            Else
                sQuery = sQuery
            End If
            GetRecord = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        'To Save or Update Record
        Try
            ' Rows are written as the caller built them; no key numbers are assigned here.
            InsertUpdateRecord = UpdateDataTable(rs, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetCrLineNoOfUnits(ByVal pCrLineNo As String, _
                                        ByVal pFBrCode As Integer, _
                                        ByVal pTBrCode As Integer, _
                                        ByVal pFAcType As Integer, _
                                        ByVal pTAcType As Integer, _
                                        ByVal pFAcno As Double, _
                                        ByVal pTAcno As Double, _
                                        ByVal pFDate As Date, _
                                        ByVal pTDate As Date) As DataTable
        'pCrLineNo
        Dim sQuery As String
        Try
            ' pCrLineNo is pasted straight into an IN list, so it may hold only digits, commas and
            ' whitespace, such as "3, 7,12". Anything else raises ArgumentException, which the
            ' Catch below wraps like any other error. A Nothing value skips the check.
            If pCrLineNo IsNot Nothing AndAlso Not Regex.IsMatch(pCrLineNo, "^[\s\d,]*$") Then
                Throw New ArgumentException("Invalid credit line list.", "pCrLineNo")
            End If
            ' Units are summed per credit line and its BankCreditLine title, matched through
            ' t.CrLineNo = b.Auto. A credit line with no detail rows inside the ranges does not
            ' appear.
            sQuery = " select t.CrLineNo,b.Title,Sum(t.NoofUnits) as NoofUnits " & _
                     "   from TrnPointDetails t,BankCreditLine b  where crlineNo in (" & _
                     pCrLineNo & ") and t.CrLineNo = b.Auto  and t.BranchCOde between " & _
                     pFBrCode & " and " & pTBrCode & " and t.actype between " & _
                     pFAcType & " and " & pTAcType & "  and t.acno between " & _
                     pFAcno & " and " & pTAcno & "   and t.CalcDate between '" & _
                     GetDateStringForSQL(pFDate, False) & "' and '" & _
                     GetDateStringForSQL(pTDate, False) & "'  Group by t.CrLineNo,b.Title Order by t.CrLineNo "
            GetCrLineNoOfUnits = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCrLineNoOfUnits", gModuleName, True)
        End Try
    End Function

    Public Function GetAcTypeWiseNoOfUnit(ByVal pCrLineNo As Integer, _
                                          ByVal pFBrCode As Integer, _
                                        ByVal pTBrCode As Integer, _
                                        ByVal pFAcType As Integer, _
                                        ByVal pTAcType As Integer, _
                                        ByVal pFAcno As Double, _
                                        ByVal pTAcno As Double, _
                                        ByVal pFDate As Date, _
                                        ByVal pTDate As Date) As DataTable
        'pCrLineNo
        Dim sQuery As String
        Try
            ' Narrows to a single credit line and sums units per account type, carrying BaseType,
            ' AccountName and AlphaCode from AccountType; rows come back sorted by BaseType.
            sQuery = " select t.CrLineNo,t.AcType ,at.BaseType,at.AccountName,at.AlphaCode " & _
                     ",SUm(NoofUnits) as NoofUnits  from TrnPointDetails t,AccountType at " & _
                     " where t.Actype = at.Code " & _
                     " and t.CrLineNo = " & pCrLineNo & "  and t.BranchCOde between " & _
                     pFBrCode & " and " & pTBrCode & " and t.actype between " & _
                     pFAcType & " and " & pTAcType & "  and t.acno between " & _
                     pFAcno & " and " & pTAcno & "   and t.CalcDate between '" & _
                     GetDateStringForSQL(pFDate, False) & "' and '" & _
                     GetDateStringForSQL(pTDate, False) & "'  group by t.CrLineNo,t.AcType " & _
                     ",at.BaseType ,at.AccountName,at.AlphaCode  order by at.BaseType "
            GetAcTypeWiseNoOfUnit = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcTypeWiseNoOfUnit", gModuleName, True)
        End Try
    End Function

    Public Function GetBrCodeWiseNoOfUnit(ByVal pAcType As Integer, ByVal pBasetype As Integer, _
                                        ByVal pFBrCode As Integer, _
                                        ByVal pTBrCode As Integer, _
                                        ByVal pFAcno As Double, _
                                        ByVal pTAcno As Double, _
                                        ByVal pFDate As Date, _
                                        ByVal pTDate As Date) As DataTable

        Dim sQuery As String
        Try
            ' BaseType decides the shape. Deposit schemes are totalled per deposit number from
            ' DepositMaster; every other type is totalled per account with a constant 0 as
            ' DepositNumber, so both branches return the same columns.
            If pBasetype <> BaseTypeEnum.DepositsScheme Then
                ' Accounts rows are matched on acno and BranchCode together, giving the account
                ' Name for each branch and account pair.
                sQuery = " select t.BranchCode ,a.acno ,a.Name ,0 as DepositNumber, sum(NoofUnits) as NoofUnits " & _
                         " from TrnPointDetails t,Accounts a " & _
                         " where t.acno = a.acno and t.BranchCOde = a.BranchCode and t.actype = " & _
                         pAcType & "  and t.BranchCOde between " & _
                         pFBrCode & " and " & pTBrCode & "   and t.acno between " & _
                         pFAcno & " and " & pTAcno & "   and t.CalcDate between '" & _
                         GetDateStringForSQL(pFDate, False) & "' and '" & _
                         GetDateStringForSQL(pTDate, False) & "'  Group by t.BranchCode ,a.acno ,a.Name " & _
                         "Order by t.BranchCode,a.acno "
            Else
                ' Here one account can yield several rows: for example, account 1001 holding
                ' deposits 1 and 2 gives two rows, each with its own unit total.
                sQuery = " select t.BranchCode ,a.acno ,a.Name ,d.DepositNumber,sum(NoofUnits) as NoofUnits " & _
                         " from TrnPointDetails t,Accounts a,DepositMaster d " & _
                         " where t.acno = a.acno and t.BranchCOde = a.BranchCode and t.actype = " & _
                         pAcType & "  and a.acno = d.acno and d.acno = t.acno and t.DepositNumber = d.DepositNumber and d.BranchCode = t.BranchCode  and t.BranchCOde between " & _
                         pFBrCode & " and " & pTBrCode & "   and t.acno between " & _
                         pFAcno & " and " & pTAcno & "   and t.CalcDate between '" & _
                         GetDateStringForSQL(pFDate, False) & "' and '" & _
                         GetDateStringForSQL(pTDate, False) & "'  Group by t.BranchCode ,a.acno ,a.Name ,d.DepositNumber " & _
                         " order by t.BranchCode,a.acno  "
            End If
            GetBrCodeWiseNoOfUnit = OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBrCodeWiseNoOfUnit", gModuleName, True)
        End Try
    End Function

End Class
