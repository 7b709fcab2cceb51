Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.Enums
Partial Public Class dPRTProcess
	Inherits clsCommon
	
	
	Public Function GetClientQuery(ByVal BrCode As Short, ByVal AcCust As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StDate As Date, ByVal EndDate As Date) As DataTable
		Dim cmdString As String
		Dim ColumnName1, ColumnName2 As String
		Try
			
			ColumnName1 = " c.Code "
			ColumnName2 = " a.AcNo "
			
			
			If AcCust = 0 Then
				If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
					cmdString = "Select a.AcNo as ACNO, c.Code as CUSTNO, " & GetIsNullForSQL & "(b.Name,'') as NAME, " & " (" & GetIsNullForSQL & "(c.ResAddress1,'')  || ' ' || " & GetIsNullForSQL & "(c.ResAddress2,'') " & " || ' ' ||  " & GetIsNullForSQL & "(c.ResAddress3,'') || ' ' ||  " & GetIsNullForSQL & "(c.ResCity,'') " & " || ' ' ||  " & GetIsNullForSQL & "(c.ResPin,'')) as  ADDRESS , " & GetIsNullForSQL & "(a.Remarks,'') as REMARKS " & " from ClientQueryMst a, Accounts b, Customer c " & " where " & GetIsNullForSQL & "(a.status,0)<>9 and " & GetIsNullForSQL & "(a.CustomerNo,0) = c.Code and b.CustomerNumber = c.Code and a.SolveDate is Null " & " and " & GetIsNullForSQL & "(a.OptionID,0) in (1,2) and " & GetIsNullForSQL & "(c.Status,0) <> 9 " & " and " & GetIsNullForSQL & "(b.Status,0) <> 9 and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " >= " & StAcno & " and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " <= " & EndAcno & " and QueryDate >= '" & GetDateStringForSQL(StDate, False) & "' and QueryDate <= '" & GetDateStringForSQL(EndDate, False) & "'  "
				Else
					cmdString = "  SElect a.AcNo as ACNO, c.Code as CUSTNO,  " & GetIsNullForSQL & "(b.Name,'') as NAME, " & " (" & GetIsNullForSQL & "(c.ResAddress1,'')  " & " + ' ' + " & GetIsNullForSQL & "(c.ResAddress2,'') " & " + ' ' +  " & GetIsNullForSQL & "(c.ResAddress3,'') " & " + ' ' +  " & GetIsNullForSQL & "(c.ResCity,'') " & " + ' ' +  " & GetIsNullForSQL & "(c.ResPin,'') " & " ) as  ADDRESS , " & GetIsNullForSQL & "(a.Remarks,'') as REMARKS " & " from ClientQueryMst a, " & " Accounts b, " & " Customer c " & " where " & GetIsNullForSQL & "(a.status,0)<>9 and " & GetIsNullForSQL & "(a.CustomerNo,0) = c.Code and b.CustomerNumber = c.Code and a.SolveDate is Null " & " and " & GetIsNullForSQL & "(a.OptionID,0) in (1,2) " & " and " & GetIsNullForSQL & "(c.Status,0) <> 9 " & " and " & GetIsNullForSQL & "(b.Status,0) <> 9 and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " >= " & StAcno & " and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " <= " & EndAcno & " and QueryDate >= '" & GetDateStringForSQL(StDate, False) & "' and QueryDate <= '" & GetDateStringForSQL(EndDate, False) & "'  "
				End If
			ElseIf AcCust = 1 Then
				If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
					cmdString = "Select a.AcNo as ACNO, c.Code as CUSTNO, " & GetIsNullForSQL & "(b.Name,'') as NAME, " & " (" & GetIsNullForSQL & "(c.ResAddress1,'') || ' ' || " & GetIsNullForSQL & "(c.ResAddress2,'') " & " || ' ' ||  " & GetIsNullForSQL & "(c.ResAddress3,'') || ' ' ||  " & GetIsNullForSQL & "(c.ResCity,'') " & " || ' ' ||  " & GetIsNullForSQL & "(c.ResPin,'')) as  ADDRESS , " & GetIsNullForSQL & "(a.Remarks,'') as REMARKS " & " from ClientQueryMst a, Accounts b, Customer c " & " where " & GetIsNullForSQL & "(a.status,0)<>9 and " & GetIsNullForSQL & "(a.AcNo,0) = b.Acno and b.CustomerNumber = c.Code and a.SolveDate is Null " & " and " & GetIsNullForSQL & "(a.OptionID,0) in (1,2) " & " and " & GetIsNullForSQL & "(c.Status,0) <> 9 " & " and " & GetIsNullForSQL & "(b.Status,0) <> 9 and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " >= " & StAcno & " and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " <= " & EndAcno & " and QueryDate >= '" & GetDateStringForSQL(StDate, False) & "' and QueryDate <= '" & GetDateStringForSQL(EndDate, False) & "'  "
				Else
					cmdString = "  SElect a.AcNo as ACNO, c.Code as CUSTNO,  " & GetIsNullForSQL & "(b.Name,'') as NAME, " & " (" & GetIsNullForSQL & "(c.ResAddress1,'')  " & " + ' ' + " & GetIsNullForSQL & "(c.ResAddress2,'') " & " + ' ' +  " & GetIsNullForSQL & "(c.ResAddress3,'') " & " + ' ' +  " & GetIsNullForSQL & "(c.ResCity,'') " & " + ' ' +  " & GetIsNullForSQL & "(c.ResPin,'') " & " ) as  ADDRESS , " & GetIsNullForSQL & "(a.Remarks,'') as REMARKS " & " from ClientQueryMst a, " & " Accounts b, " & " Customer c " & " where " & GetIsNullForSQL & "(a.status,0)<>9 and " & GetIsNullForSQL & "(a.AcNo,0) = b.Acno and b.CustomerNumber = c.Code and a.SolveDate is Null " & " and " & GetIsNullForSQL & "(a.OptionID,0) in (1,2) " & " and " & GetIsNullForSQL & "(c.Status,0) <> 9 " & " and " & GetIsNullForSQL & "(b.Status,0) <> 9 and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " >= " & StAcno & " and " & IIf(AcCust = 0, ColumnName1, ColumnName2) & " <= " & EndAcno & " and QueryDate >= '" & GetDateStringForSQL(StDate, False) & "' and QueryDate <= '" & GetDateStringForSQL(EndDate, False) & "'  "
				End If
			End If
			
			GetClientQuery = OpenDataTable(cmdString, TableName, True)
			
		Catch excp As Exception
			Throw LANVOVEXError(excp, "GetClientQuery", gModuleName, True)
		End Try
	End Function
	
    Public Function GetIBCReliasedRegister(ByVal BrCode As Short, ByVal DrawerName As String, _
                                         ByVal FromDate As DateTime, ByVal ToDate As DateTime, _
                                         ByVal FromIbcNo As Integer, ByVal ToIbcNo As Integer, _
                                         Optional ByVal AcceptorNameFrom As String = "", _
                                         Optional ByVal AcceptorNameTo As String = "") As DataTable
        Dim mrsRelization As System.Data.DataTable = Nothing
        Dim lCmdStr As String = ""
        Try

            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then

                lCmdStr = " select  a.DraweeName as DraweeName," & _
                    " (" & GetIsNullForSQL() & "(a.Draweeaddress1,'')    " & _
                    " || ' ' || " & GetIsNullForSQL() & "(a.Draweeaddress2,'')  || ' ' || " & _
                    GetIsNullForSQL() & "(a.Draweeaddress3,''))   as DraweeAddress," & _
                     "a.AcceptorName, b.CreditAmount,b.BankName , " & _
                     " b.ChequeNumber, b.ChequeDate, b.SendBranchName,  " & _
                     " a.ibcnumber as IBCNo,a.LrNumber, " & _
                     " a.billnumber as InvoiceNo, a.billamount, b.realisedate, b.advicedate,a.realisedate ibcrealisedate,a.recchqddnumber from ibc a , ICCReceive b  " & _
                     " where a.ibcNumber = b.IccNo  and " & _
                     "" & GetIsNullForSQL() & "(a.status,0) =13 and b.billtype = 45 " & _
                    " and " & _
                    " a.ibcYear = b.billYear and " & _
                     " a.BranchCode = b.BranchCode and " & _
                     " a.BranchCode = " & BrCode

                If Not DrawerName.Trim = "" Then
                    lCmdStr = lCmdStr & " and a.DraweeName = '" & DrawerName.Replace("'", "''") & "'"
                End If
                lCmdStr = lCmdStr & " and ibcDate >=  '" & GetDateStringForSQL(FromDate, False) & "'" & " and ibcDate <=  '" & GetDateStringForSQL(ToDate, False) & "' and a.ibcnumber >= " & FromIbcNo & "  and a.ibcnumber <= " & ToIbcNo & " "
                If Not AcceptorNameFrom.Trim = "" Or Not AcceptorNameTo.Trim = "" Then
                    If Not AcceptorNameFrom.Trim = "" Then lCmdStr = lCmdStr & " and a.AcceptorName >= '" & AcceptorNameFrom.Replace("'", "''") & "'"
                    If Not AcceptorNameTo.Trim = "" Then lCmdStr = lCmdStr & " and a.AcceptorName <= '" & AcceptorNameTo.Replace("'", "''") & "'"
                End If
                lCmdStr = lCmdStr & " order by a.ibcnumber "
            Else

                lCmdStr = " select  a.DraweeName as DraweeName, " & _
                        " (" & GetIsNullForSQL() & "(a.Draweeaddress1,'')     + ' ' + " & _
                        GetIsNullForSQL() & "(a.Draweeaddress2,'')   + ' ' + " & _
                        GetIsNullForSQL() & "(a.Draweeaddress3,''))   as DraweeAddress,a.AcceptorName, " & _
                        " b.CreditAmount,b.BankName ,   " & _
                        " b.ChequeNumber, b.ChequeDate, b.SendBranchName  , " & _
                        " a.ibcnumber as IBCNo,a.LrNumber  , " & _
                        " a.billnumber as InvoiceNo,  a.billamount, b.realisedate, b.advicedate,a.realisedate ibcrealisedate,a.recchqddnumber,a.DiscountAmt,a.IBCDATE, "
                If getBankNature() = 20 Then
                    lCmdStr = lCmdStr & " (select top 1 InstrumentNumber from" & _
                                        " TrnRemitDetails" & _
                                        " where INSTRUMENTFROM = a.ibcyear AND" & _
                                        " DraftDetailCode=a.ibcnumber AND MODULETYPE = a.ibctype and branchcode = a.branchcode AND TRNDATE =a.realisedate ) AS DDNumber "
                Else
                    lCmdStr = lCmdStr & " 0 as DDNumber "
                End If

                lCmdStr = lCmdStr & "  from ibc a    , ICCReceive b  " & _
                    " where(a.ibcNumber = b.IccNo)" & _
                    "  and " & GetIsNullForSQL() & "(a.status,0) =13 " & _
                    " and b.billtype = a.ibctype " & _
                    " and  a.ibcYear = b.billYear " & _
                     " and  a.BranchCode = b.BranchCode and " & _
                     " a.BranchCode = " & BrCode

                If Not DrawerName.Trim = "" Then
                    lCmdStr = lCmdStr & " and a.DraweeName = '" & DrawerName.Replace("'", "''") & "'"
                End If
                If getBankNature() = 20 Then
                    lCmdStr = lCmdStr & " and a.realisedate >=  '" & GetDateStringForSQL(FromDate, False) & "'" & " and a.realisedate <=  '" & GetDateStringForSQL(ToDate, False) & "' and a.ibcnumber >= " & FromIbcNo & "  and a.ibcnumber <= " & ToIbcNo & " "

                Else
                    lCmdStr = lCmdStr & " and ibcDate >=  '" & GetDateStringForSQL(FromDate, False) & "'" & " and ibcDate <=  '" & GetDateStringForSQL(ToDate, False) & "' and a.ibcnumber >= " & FromIbcNo & "  and a.ibcnumber <= " & ToIbcNo & " "
                End If

                
                If Not AcceptorNameFrom.Trim = "" Or Not AcceptorNameTo.Trim = "" Then
                    If Not AcceptorNameFrom.Trim = "" Then lCmdStr = lCmdStr & " and a.AcceptorName >= '" & AcceptorNameFrom.Replace("'", "''") & "'"
                    If Not AcceptorNameTo.Trim = "" Then lCmdStr = lCmdStr & " and a.AcceptorName <= '" & AcceptorNameTo.Replace("'", "''") & "'"
                End If
                lCmdStr = lCmdStr & " order by a.ibcnumber "
            End If
            mrsRelization = OpenDataTable(lCmdStr, "ibc", True)
            Return mrsRelization
        Catch excp As Exception
            Throw LANVOVEXError(excp, "GetIBCReliasedRegister", gModuleName, True)
        End Try

    End Function

End Class
