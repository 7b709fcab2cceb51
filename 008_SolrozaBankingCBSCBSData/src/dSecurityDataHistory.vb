' Reads and writes the SecurityDataHistory table, where each row holds one field value of a
' security entry keyed by branch, account number, limit number, serial number and field number.
' Lookups build SQL text from their arguments and load it through the inherited OpenDataTable,
' while writes go through UpdateDataTable or ExecuteQuery. Several queries join SecurityCaption on
' base code and field number, and some keep only field 99, the same field UpdateSecurityValue sets
' in securitydata. Each method wraps any exception with LANVOVEXError and gModuleName and rethrows
' it, so callers never get a partial result.
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports System.Data

Public Class dSecurityDataHistory
    Inherits DataCommon

    ''' <summary>
    ''' Error context passed to LANVOVEXError on every failure in this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityDataHistory"
    ''' <summary>
    ''' Name given to the DataTables loaded here; GetNextSerialNumber passes an empty name instead.
    ''' </summary>
    Protected Const TableName As String = "SecurityDataHistory"
    Private Const SECVARCONSTNAME As String = "SecurityValue"

    ''' <summary>
    ''' Loads the value of one field of one serial entry. A supplied sQuery replaces the whole built
    ''' statement, and the key arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short, ByVal pFieldNumber As Short, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            If IsNothing(sQuery) Then
                sSql = "Select * from SecurityDataHistory Where BranchCode=" & pBranchCode & " And Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SerialNumber=" & pSerialNumber & " And FieldNumber=" & pFieldNumber
            Else
                sSql = CType(sQuery, String)
            End If
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Saves the caller's pending row changes as they are. Unlike
    ''' dSecurityDetails.InsertUpdateRecord, it assigns no serial numbers, so new rows keep whatever
    ''' SerialNumber the caller set, for instance from GetNextSerialNumber.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            InsertUpdateRecord = UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the highest serial for the account and limit across all branches,
    ''' since BranchCode is not filtered. With serials 1 to 4 stored, Max is 4 and the result is 5.
    ''' With none stored, Max is NULL, NULL+1 stays NULL, and the IIf yields 1.
    ''' </summary>
    Public Function GetNextSerialNumber(ByVal pAcno As Double, ByVal pLimitNumber As Short) As Integer
        Dim rs As DataTable
        Try
            rs = OpenDataTable("Select Max(SerialNumber)+ 1 As NewValue From SecurityDataHistory Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber, "", True)
            If rs.Rows.Count > 0 Then
                GetNextSerialNumber = IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0))
                Exit Function
            End If
            GetNextSerialNumber = 1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Lists the key columns of every history row for the account and limit, sorted by serial and
    ''' then field, so the fields of one entry stay together.
    ''' </summary>
    Public Function GetList(ByVal pAcno As Double, ByVal pLimitNumber As Short) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "Select BranchCode,Acno,LimitNumber,SerialNumber,FieldNumber From SecurityDataHistory Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " Order By SerialNumber,FieldNumber"
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' The same key listing narrowed to one serial, with its rows in FieldNumber order.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "Select BranchCode,Acno,LimitNumber,FieldNumber From SecurityDataHistory Where Acno=" & pAcno & " And LimitNumber=" & pLimitNumber & " And SerialNumber=" & pSerialNumber & " Order By SerialNumber,FieldNumber"
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Gives the serial and numeric field-99 value of each history entry. LimitAccount is joined on
    ''' account and limit, and the limit, caption and history row must share one SecurityBaseCode.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pAcno As Double, ByVal pLimitNumber As Short) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "Select SD.SerialNumber,SD.ValueN From LimitAccount L,SecurityDataHistory SD,SecurityCaption SC Where L.AcNo = SD.AcNo And L.LimitNumber = SD.LimitNumber And SC.SecurityBaseCode=L.SecurityBaseCode And SD.SecurityBaseCode=SC.SecurityBaseCode And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber And L.Acno=" & pAcno & " And L.LimitNumber=" & pLimitNumber
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
        Return rs
    End Function
    ''' <summary>
    ''' Returns the full field-99 history rows without going through LimitAccount, so the base code
    ''' only has to match between the history row and its caption.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pAcno As Double, ByVal pLimitNumber As Short) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "Select SD.*  From SecurityDataHistory SD,SecurityCaption SC Where " & _
                    "SD.SecurityBaseCode=SC.SecurityBaseCode And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber And SD.Acno=" & pAcno & " And SD.LimitNumber=" & pLimitNumber

            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
        Return rs
    End Function
    ''' <summary>
    ''' Returns every captioned field, not only field 99. A nonzero pCorrId such as 7 appends "and
    ''' sd.correctionid = 7"; the default 0 applies no correction filter.
    ''' </summary>
    Public Function GetSecurityDataListForReverseValues(ByVal pAcno As Double, ByVal pLimitNumber As Short, Optional ByVal pCorrId As Integer = 0) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "Select SD.*  From SecurityDataHistory SD,SecurityCaption SC Where " & _
                    "SD.SecurityBaseCode=SC.SecurityBaseCode And SC.FieldNumber=SD.FieldNumber And SD.Acno=" & pAcno & " And SD.LimitNumber=" & pLimitNumber
            If pCorrId <> 0 Then
                sSql = sSql & " and sd.correctionid = " & pCorrId
            End If
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForReverseValues", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetSecurityDataList(ByVal pAcno As Double, ByVal pLimitNumber As Short, ByVal pSerialNo As Short) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            ' COALESCE takes the first non-null of the date, number and text columns into a single
            ' Value column. Style 103 writes dates as day/month/year, and decimal(19,5) turns 12.5
            ' into 12.50000. A null SecurityID or SecurityType becomes 0.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                sSql = "Select SC.*,coalesce(convert(varchar,SD.ValueD,103),convert(varchar(20),convert(decimal(19,5),SD.ValueN)),SD.ValueV) as Value,isnull(SD.SecurityID,0) as SecurityID,isnull(SD.SecurityType,0) as SecurityType  From SecurityCaption SC,SecurityDataHistory SD Where SC.SecurityBaseCode = SD.SecurityBaseCode And AcNo = " & pAcno & " And SD.LimitNumber=" & pLimitNumber & " And SC.FieldNumber = SD.FieldNumber And SD.SerialNumber=" & pSerialNo & " Order By SC.TabIndex,SC.FieldNumber"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle applies the same day/month/year mask, but To_char converts the number
                ' with no fixed scale, so 12.5 stays 12.5.
                sSql = "Select SC.*,COALESCE (to_char(SD.ValueD,'dd/MM/yyyy'),To_char(SD.ValueN),To_char(SD.ValueV))as Value ,nvl(SD.SecurityID,0) as SecurityID,nvl(SD.SecurityType,0) as SecurityType  From SecurityCaption SC,SecurityDataHistory SD Where SC.SecurityBaseCode = SD.SecurityBaseCode And AcNo = " & pAcno & " And SD.LimitNumber=" & pLimitNumber & " And SC.FieldNumber = SD.FieldNumber And SD.SerialNumber=" & pSerialNo & " Order By SC.TabIndex,SC.FieldNumber"
            End If
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Lists an account's gold security lines with English SecurityNature descriptions for base
    ''' code PValueGS. StockValue is a constant 0, and Distinct drops repeated rows.
    ''' </summary>
    Public Function GetSecutiyValue(ByVal pAcno As Double, ByVal PValueGS As Integer, Optional ByVal isForAutho As Boolean = False) As DataTable
        Dim rs As DataTable
        Dim sSql As String
        Try
            sSql = "select Distinct sd.acno, sd.LimitNumber as LimitNo,sd.SerialNumber as SerialNo,sn.Descr,sd.SecurityValue as Amount,Quantity as Qty,NetWeight as NetWeight, 0 as StockValue  from goldsecurityview sd,SecurityNature sn   where sd.securitycode = sn.code  and sn.basecode = " & PValueGS & " and sd.Acno = " & pAcno & " and (sn.langid = 'en-US')  "
            rs = OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Sets a new value in two separate statements: first field 99's ValueN in securitydata, then
    ''' stockvalue in securitydetails. It returns True only when both finish without an exception.
    ''' </summary>
    Public Function UpdateSecurityValue(ByVal mNewval As Decimal, ByVal mAcno As Double, ByVal mLimitNo As Integer, ByVal mSecCode As Integer) As Boolean
        Dim sSql As String
        Try
            ' Oracle restricts the rows with a correlated IN on securitynature, while the other
            ' branch joins through UPDATE ... FROM. Either way, only rows whose securitycode
            ' exists in securitynature change.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                sSql = "update securitydata s set s.valuen= " & mNewval & " where s.securitycode in (select code from securitynature where s.securitycode = code ) and acno = " & mAcno & " and limitnumber = " & mLimitNo & " and securitybasecode  = " & mSecCode & " and fieldnumber = 99 "
            Else
                sSql = "update securitydata set valuen= " & mNewval & " from SecurityData sd,Securitynature sn where  acno = " & mAcno & " and limitnumber = " & mLimitNo & " and securitybasecode  = " & mSecCode & " and fieldnumber = 99 and sd.securitycode = sn.code "
            End If
            ExecuteQuery(sSql, True, 180)
            ' This update has no base-code filter, so every securitydetails row of the account and
            ' limit receives mNewval.
            sSql = "update securitydetails set stockvalue = " & mNewval & " where acno = " & mAcno & " and limitno = " & mLimitNo
            ExecuteQuery(sSql, True, 180)
            UpdateSecurityValue = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function

End Class
