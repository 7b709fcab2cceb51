' Reads and writes rows of the SecurityMastDet table, where each row belongs to a security and is
' identified by base code, field number and serial number, with its value held in ValueN, ValueD
' or ValueV. Each method builds a SQL string by joining its arguments into the text and passes it
' to the inherited OpenDataTable, UpdateDataTable or ExecuteQuery. Any exception is rethrown as
' whatever LANVOVEXError returns, tagged with a method label and gModuleName. A caller can load
' rows with GetRecord, edit the DataTable and save it with InsertUpdateRecord, taking new serial
' numbers from GetNextSerialNumber. Where SQL Server and Oracle syntax differ, the inherited
' DBType picks the statement.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Public Class dSecurityMastDet : Inherits DataCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with every wrapped exception so the error names this class.
    ''' </summary>
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dSecurityMastDet"
    ''' <summary>
    ''' Given to OpenDataTable as the table-name argument for the DataTables these methods return.
    ''' </summary>
    Protected Const TableName As String = "SecurityMastDet"
    Private Const SECVARCONSTNAME As String = "SecurityValue"

    ''' <summary>
    ''' With sQuery left as Nothing, the filter covers all four keys; for example, id 12, base code
    ''' 3, field 99 and serial 1 give "Where securityId =12 And SecurityBaseCode = 3 and
    ''' FieldNumber=99 and Serialnumber =1". Any other sQuery runs as given, and the four key
    ''' arguments are then ignored.
    ''' </summary>
    Public Function GetRecord(ByVal pSecurityId As Integer, _
                             ByVal pSecBaseCode As Short, _
                             ByVal pFieldNumber As Short, _
                             ByVal pSerialNumber As Short, _
                             Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim Sql As String
        Try
            If IsNothing(sQuery) = True Then
                Sql = "Select * from SecurityMastDet" & " Where securityId =" & pSecurityId _
                                 & " And SecurityBaseCode = " & CShort(pSecBaseCode) & _
                                  " and FieldNumber=" & pFieldNumber & _
                                  " and Serialnumber =" & pSerialNumber
            Else
                ' sQuery is declared ByRef As Object but is only read here, and its value is
                ' converted to String on assignment.
                Sql = sQuery
            End If

            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Hands the caller's edited DataTable to the inherited UpdateDataTable and returns that call's
    ''' Boolean unchanged.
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
            ' Max runs across all field numbers of the security, so stored serials 1, 2 and 5 give
            ' 6. Over no rows, Max yields NULL.
            sQuery = "Select Max(SerialNumber)+ 1 As NewValue From SecurityMastDet" & " Where securityId=" & pSecurityId
            Dim rs As DataTable = OpenDataTable(sQuery, "", True)
            If rs.Rows.Count > 0 Then
                ' An aggregate query without GROUP BY still returns one row when nothing matches,
                ' so the DBNull test is what turns a new security's NULL into 1.
                Return CInt(IIf(IsDBNull(rs.Rows(0).Item(0)), 1, rs.Rows(0).Item(0)))
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns only the key columns of every detail row of one security, sorted so that the fields
    ''' of each serial number come together.
    ''' </summary>
    Public Function GetList(ByVal pSecurityId As Integer) As DataTable
        Try
            Dim Sql As String
            Sql = "Select SecurityId,SerialNumber,FieldNumber " & _
                "From SecurityMastDet " & _
                "Where SecurityId =" & pSecurityId & _
                " Order By SerialNumber,FieldNumber"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Narrows GetList to one serial number. Because the serial is fixed, the ordering sorts by
    ''' FieldNumber alone, and SerialNumber is not among the returned columns.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pSecurityId As Integer, _
                                     ByVal pSerialNumber As Short) As DataTable
        Dim Sql As String
        Try
            Sql = "Select SecurityId,FieldNumber " & _
                  "From SecurityMastDet " & _
                  "Where Securityid =" & pSecurityId & _
                 "  And SerialNumber=" & CShort(pSerialNumber) & _
                  " Order By SerialNumber,FieldNumber"
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Selects through SecurityMaster by customer number and returns the serial number and numeric
    ''' value of every field-99 detail row of that customer's securities.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pSecurityId As Integer, ByVal pCustNo As Integer) As DataTable
        Try
            Dim Sql As String
            ' The caption join needs equal base codes on all three tables plus a field-99 caption,
            ' so a detail row whose base code has no such caption is dropped.
            Sql = "Select SD.SerialNumber,SD.ValueN " & _
                    "From SecurityMaster L,SecurityMastDet SD,SecurityCaption SC " & _
                    "Where L.SecurityId = SD.SecurityId And SC.SecurityBaseCode=L.SecurityBaseCode And SD.SecurityBaseCode=SC.SecurityBaseCode" & _
                    " And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber" & _
                    " And L.CustomerNumber =" & pCustNo
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' For one security, returns each field-99 detail row's serial number and ValueN, followed by
    ''' every SecurityCaption column of field 99 for the same base code.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Integer) As DataTable
        Try
            Dim Sql As String
            Sql = "Select SD.SerialNumber,SD.ValueN,SC.* " & _
                         "From SecurityMastDet SD,SecurityCaption SC " & _
                         "Where SD.SecurityBaseCode=SC.SecurityBaseCode" & _
                         " And SC.FieldNumber=99 And SC.FieldNumber=SD.FieldNumber" & _
                         " And SD.SecurityId =" & pSecurityId
            Return OpenDataTable(Sql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns every caption matched by the detail rows of one security and serial number, each
    ''' with its stored value as text in a Value column, ordered by caption TabIndex and then by
    ''' field number.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Integer, _
                                        ByVal pSerialNo As Short) As DataTable
        Dim Sql As String
        Try
            ' COALESCE takes the first non-null of the date, numeric and text columns. Style 103
            ' prints dates as dd/mm/yyyy, and the cast to decimal(19,5) pads numbers, so 12.5
            ' becomes "12.50000".
            If DBType = EnumClass.DataBaseTypeEnum.SqlServer Then
                Sql = "Select SC.*,coalesce(convert(varchar,SD.ValueD,103),convert(varchar(20),convert(decimal(19,5),SD.ValueN)),SD.ValueV) as Value " & _
                             "From SecurityCaption SC,SecurityMastDet SD " & _
                             "Where SC.SecurityBaseCode = SD.SecurityBaseCode" & _
                             " And sd.securityid=" & pSecurityId & _
                             " And SC.FieldNumber = SD.FieldNumber" & _
                             " And SD.SerialNumber=" & CShort(pSerialNo) & _
                             " Order By SC.TabIndex,SC.FieldNumber"
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                ' The Oracle form yields the same Value column with a dd/MM/yyyy date, but To_char
                ' on ValueN has no fixed scale, so 12.5 prints as "12.5".
                Sql = " select SC.*,COALESCE (to_char(SD.ValueD,'dd/MM/yyyy'),To_char(sd.ValueN),To_char(sd.Valuev)) as Value " & _
                             "From SecurityCaption SC,SecurityMastDet SD " & _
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
    ''' Joins goldsecurityview to SecurityNature for one account and one nature base code, keeping
    ''' only en-US descriptions. It returns distinct rows of limit, serial, description, amount,
    ''' quantity and net weight, with StockValue fixed at 0.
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
    ''' Sets the field-99 ValueN of the account's securities under one limit and base code to
    ''' mNewval, then writes the same figure to securitydetails.stockvalue. It returns True once
    ''' both statements run without an exception.
    ''' </summary>
    Public Function UpdateSecurityValue(ByVal mNewval As Decimal, ByVal mAcno As Double, ByVal mLimitNo As Integer, ByVal mSecCode As Integer) As Boolean
        Dim Sql As String
        Try
            ' Oracle has no UPDATE ... FROM join, so this branch picks the security ids through an
            ' IN subquery on SecurityData and Securitynature.
            If DBType = EnumClass.DataBaseTypeEnum.Oracle Then
                Sql = "update securityMastDet s set valuen= " & mNewval & _
                " where s.SecurityId in (select SecurityId from SecurityData sd,Securitynature sn where  sd.securitycode = sn.code and  acno = " & _
                mAcno & " and limitnumber = " & mLimitNo & _
                ")  and securitybasecode  = " & mSecCode & _
                " and fieldnumber = 99 "
            Else
                ' Every database type other than Oracle takes this UPDATE ... FROM form, joining
                ' the target to SecurityData on SecurityId.
                Sql = "update securityMastDet set valuen= " & mNewval & _
                  " from SecurityData sd,Securitynature sn where  acno = " & _
                  mAcno & " and limitnumber = " & mLimitNo & _
                  " and securityMastDet.securitybasecode  = " & mSecCode & _
                  " and securityMastDet.fieldnumber = 99 and sd.securitycode = sn.code " & _
                  " and securityMastDet.SecurityId = sd.SecurityId "
            End If

            ' The two updates are separate calls in this order, so if the securitydetails update
            ' throws, the SecurityMastDet update has already been issued.
            ExecuteQuery(Sql, True, 180)
            ' Filters only on account and limit, so every securitydetails row for that pair gets
            ' mNewval, whatever its security code.
            Sql = "update securitydetails set stockvalue = " & mNewval & " where acno = " & mAcno & " and limitno = " & mLimitNo
            ExecuteQuery(Sql, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName, True)
        End Try
    End Function

End Class
