' Reads and writes the SecurityMastDetHistory table with the same lookups as the live detail
' table: by security, base code, field and serial number, plus serial-number allocation and saving
' through UpdateDataTable. Each method concatenates its arguments into SQL, runs it through a
' DataCommon helper, and rethrows failures as the result of LANVOVEXError with gModuleName. The
' one-argument GetSecurityDataList returns the history rows' own columns rather than caption
' columns. GetSecutiyValue reads goldsecurityview and SecurityNature, not the history table.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dSecurityMastDetHistory : Inherits DataCommon

    ''' <summary>
    ''' Identifies this class in every exception wrapped by LANVOVEXError.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityMastDetHistory"
    ''' <summary>
    ''' Passed as the table-name argument of OpenDataTable for the returned tables.
    ''' </summary>
    Protected Const TableName As String = "SecurityMastDetHistory"
    Private Const SECVARCONSTNAME As String = "SecurityValue"

    ''' <summary>
    ''' Without sQuery, matches one security, base code, field and serial in the history table; for
    ''' example, id 7, base code 2, field 99 and serial 3 filter on all four. A supplied sQuery
    ''' replaces that filter entirely.
    ''' </summary>
    Public Function GetRecord(ByVal pSecurityId As Integer, _
                             ByVal pSecBaseCode As Short, _
                             ByVal pFieldNumber As Short, _
                             ByVal pSerialNumber As Short, _
                             Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim Sql As String
        Try
            If IsNothing(sQuery) = True Then
                Sql = "Select * from SecurityMastDetHistory" & " Where securityId =" & pSecurityId _
                                 & " And SecurityBaseCode = " & CShort(pSecBaseCode) & _
                                  " and FieldNumber=" & pFieldNumber & _
                                  " and Serialnumber =" & pSerialNumber
            Else
                ' The Object argument is converted to String here and is never written back,
                ' despite being ByRef.
                Sql = sQuery
            End If

            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns whatever the inherited UpdateDataTable reports for the caller's DataTable.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    Public Function GetNextSerialNumber(ByVal pSecurityId As Integer) As Integer
        Try
            Dim sQuery As String
            ' Numbering is counted per security within the history table alone, so history serials
            ' 4 and 9 give 10, independent of the live table's serials.
            sQuery = "Select Max(SerialNumber)+ 1 As NewValue From SecurityMastDetHistory" & " Where securityId=" & pSecurityId
            Dim rs As DataTable = OpenDataTable(sQuery, "", True)
            If rs.Rows.Count > 0 Then
                ' A security with no history rows makes Max return NULL in a single row, which
                ' becomes 1 here.
                Return CInt(IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0)))
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists key columns of one security's history rows, grouped by serial and then by field
    ''' number.
    ''' </summary>
    Public Function GetList(ByVal pSecurityId As Integer) As DataTable
        Try
            Dim Sql As String
            Sql = "Select SecurityId,SerialNumber,FieldNumber " & _
                "From SecurityMastDetHistory " & _
                "Where SecurityId =" & pSecurityId & _
                " Order By SerialNumber,FieldNumber"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fields recorded under one history serial number, in field-number order; the serial itself is
    ''' not returned.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pSecurityId As Integer, _
                                     ByVal pSerialNumber As Short) As DataTable
        Dim Sql As String
        Try
            Sql = "Select SecurityId,FieldNumber " & _
                  "From SecurityMastDetHistory " & _
                  "Where Securityid =" & pSecurityId & _
                 "  And SerialNumber=" & CShort(pSerialNumber) & _
                  " Order By SerialNumber,FieldNumber"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Finds the field-99 history values of every security whose SecurityMaster row carries
    ''' customer number pCustNo, returning serial number and ValueN.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pSecurityId As Integer, ByVal pCustNo As Integer) As DataTable
        Try
            Dim Sql As String
            Sql = "Select SD.SerialNumber,SD.ValueN " & _
                    "From SecurityMaster L,SecurityMastDetHistory SD,SecurityCaption SC " & _
                    "Where L.SecurityId = SD.SecurityId And SC.SecurityBaseCode=L.SecurityBaseCode And SD.SecurityBaseCode=SC.SecurityBaseCode" & _
                    " And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber" & _
                    " And L.CustomerNumber =" & pCustNo
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Unlike its live-table counterpart, this returns all history columns for field-99 rows. The
    ''' SecurityCaption join only requires that a field-99 caption exists for the row's base code.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Integer) As DataTable
        Try
            Dim Sql As String
            Sql = "Select SD.* " & _
                         "From SecurityMastDetHistory SD,SecurityCaption SC " & _
                         "Where SD.SecurityBaseCode=SC.SecurityBaseCode" & _
                         " And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber" & _
                         " And SD.SecurityId =" & pSecurityId
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Pairs each caption of the base code with the history value of the same field for one
    ''' security and serial, ordered by TabIndex and then by field number.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Integer, _
                                        ByVal pSerialNo As Short) As DataTable
        Dim Sql As String
        Try
            ' On SQL Server, a date prints in style 103 (dd/mm/yyyy) and a number prints through
            ' decimal(19,5), so 3 becomes "3.00000"; text is used only when both are null.
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                Sql = "Select SC.*,coalesce(convert(varchar,SD.ValueD,103),convert(varchar(20),convert(decimal(19,5),SD.ValueN)),SD.ValueV) as Value " & _
                             "From SecurityCaption SC,SecurityMastDetHistory SD " & _
                             "Where SC.SecurityBaseCode = SD.SecurityBaseCode" & _
                             " And sd.securityid=" & pSecurityId & _
                             " And SC.FieldNumber = SD.FieldNumber" & _
                             " And SD.SerialNumber=" & CShort(pSerialNo) & _
                             " Order By SC.TabIndex,SC.FieldNumber"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' Oracle's To_char gives unpadded numbers, so 3 prints as "3", while dates print
                ' as dd/MM/yyyy.
                Sql = " select SC.*,COALESCE (to_char(SD.ValueD,'dd/MM/yyyy'),To_char(sd.ValueN),To_char(sd.Valuev)) as Value " & _
                             "From SecurityCaption SC,SecurityMastDetHistory SD " & _
                             "Where SC.SecurityBaseCode = SD.SecurityBaseCode" & _
                             " And sd.securityid=" & pSecurityId & _
                             " And SC.FieldNumber = SD.FieldNumber" & _
                             " And SD.SerialNumber=" & CShort(pSerialNo) & _
                             " Order By SC.TabIndex,SC.FieldNumber"
            End If
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns the gold-security rows of one account for a nature base code, with English
    ''' descriptions, distinct values and StockValue always 0.
    ''' </summary>
    Public Function GetSecutiyValue(ByVal pAcno As Double, ByVal PValueGS As Integer, Optional ByVal isForAutho As Boolean = False) As DataTable
        Dim Sql As String
        Try
            Sql = "select Distinct sd.acno, sd.LimitNumber as LimitNo,sd.SerialNumber as SerialNo,sn.Descr,sd.SecurityValue as Amount,Quantity as Qty,NetWeight as NetWeight, 0 as StockValue " & _
                   " from goldsecurityview sd,SecurityNature sn  " & _
                   " where(sd.securitycode = sn.code) " & _
                   " and sn.basecode = " & PValueGS & _
                   " and sd.Acno = " & pAcno & _
                   " and (sn.langid = 'en-US')  "

            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Writes mNewval as the field-99 value for base code mSecCode on the account's securities
    ''' under limit mLimitNo, then as stockvalue for that account and limit. It returns True when
    ''' both statements finish without an exception.
    ''' </summary>
    Public Function UpdateSecurityValue(ByVal mNewval As Decimal, ByVal mAcno As Double, ByVal mLimitNo As Integer, ByVal mSecCode As Integer) As Boolean
        Dim Sql As String
        Try
            ' This writes to securityMastDet and securitydetails, not to the history table, using
            ' a subquery to pick the account's securities so the same form runs on either database type.
            Sql = "update securityMastDet set valuen= " & mNewval & _
                       " where securitybasecode  = " & mSecCode & _
                       " and fieldnumber = 99 and securityid in (select sd.securityid" & _
                       " from SecurityData sd,Securitynature sn where  acno = " & _
                       mAcno & " and limitnumber = " & mLimitNo & _
                       " and sd.securitycode = sn.code)"
            ' Runs first, so a failure in the following statement leaves this change already
            ' issued.
            ExecuteQuery(Sql, True, 180)
            ' For example, mNewval 25000.50 with account 1001 and limit 2 sets stockvalue to
            ' 25000.50 on every securitydetails row of that pair, independent of mSecCode.
            Sql = "update securitydetails set stockvalue = " & mNewval & " where acno = " & mAcno & " and limitno = " & mLimitNo
            ExecuteQuery(Sql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function

End Class
