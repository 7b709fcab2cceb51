' Keeps named counters in the RunningNumbers table and hands out the next value of each.
' NextNumber maps an enum item to its row name through GetRunningNumberItemName and loads that row
' with GetRecord. It then adds one to Value and writes the row back through InsertUpdateRecord
' before returning the new number. GetRecord can also run a query supplied by the caller instead
' of the name lookup.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions
Imports System.Data
Imports System.Data.OracleClient
Public Class dRunningNumbers
   Inherits DataCommon

#Region "Module Level Constants Declaration Section"
   Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRunningNumbers"

#End Region

   Private Const TableName As String = "RunningNumbers"

   Public Function GetRecord(ByRef strName As String, Optional ByRef sQuery As Object = Nothing) As DataTable
      Dim strQuery As String
      Try
         ' With no query passed, rows are matched by name with case and outer spaces ignored on
         ' both sides, so " voucherNumber " finds the VOUCHERNUMBER row; single quotes in the name
         ' are doubled to stay inside the literal.
         If IsNothing(sQuery) Then
            strQuery = "select " & dbHelper.GetFieldNames(TableName) & _
                       " from RunningNumbers where upper(rtrim(ltrim(Name))) = '" & Replace(UCase(Trim(strName)), "'", "''") & "'"
         Else
            ' A supplied query is used exactly as given, and strName is then ignored.
            strQuery = CStr(sQuery)
         End If

         Return OpenDataTable(strQuery, TableName, True)

      Catch Excep As Exception
         Throw LANVOVEXError(Excep, "GetRecord", gModuleName, True)
      End Try
   End Function

   Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
      Try
         Return UpdateDataTable(rs, True)
      Catch Excep As Exception
         Throw LANVOVEXError(Excep, "InsertUpdateRecord", gModuleName, True)
      End Try
   End Function

   ''' <summary>
   ''' Adds one to the Value of the item's RunningNumbers row, saves the row and returns the new value.
   ''' An item with no row (or no name in GetRunningNumberItemName) throws.
   ''' </summary>
   Public Function NextNumber(ByVal pItemCode As EnumClass.RunningNumbersEnum) As Double
      Dim rs As DataTable
      Try
         rs = GetRecord(GetRunningNumberItemName(pItemCode))
         If rs.Rows.Count = 0 Then Throw New Exception("No RunningNumbers row for " & pItemCode.ToString())
         ' Value is read as text through Val, so a null or empty Value counts as 0 and the first
         ' call yields 1; a stored 41 becomes 42, which is saved and then returned.
         rs.Rows(0)("Value") = Val(rs.Rows(0)("Value") & "") + 1
         ' The row is saved before the value is returned, so the caller only gets a number that
         ' has been written back.
         InsertUpdateRecord(rs)
         Return CDbl(rs.Rows(0)("Value"))
      Catch Excep As Exception
         Throw LANVOVEXError(Excep, "NextNumber", gModuleName, True)
      End Try
   End Function

   Private Function GetRunningNumberItemName(ByVal pItemCode As EnumClass.RunningNumbersEnum) As String
      Select Case pItemCode
         Case EnumClass.RunningNumbersEnum.LoginHistoryNo

            Return "LOGINHISTORY"

         Case EnumClass.RunningNumbersEnum.VoucherNo

            Return "VOUCHERNUMBER"

         Case EnumClass.RunningNumbersEnum.CustomerNo

            Return "CUSTOMERNUMBER"

         Case EnumClass.RunningNumbersEnum.TrfBatchNo

            Return "TRANSFERBATCH"

         Case EnumClass.RunningNumbersEnum.CRClgScroll

            Return "CRCLGSCROLL"

         Case EnumClass.RunningNumbersEnum.DRClgScroll

            Return "DRCLGSCROLL"

         Case EnumClass.RunningNumbersEnum.CRCashScroll

            Return "CRCASHSCROLL"

         Case EnumClass.RunningNumbersEnum.DRCashScroll

            Return "DRCASHSCROLL"

         ' Both enum items share the CORRECTIONBATCH row, so numbers for either item come from one
         ' sequence.
         Case EnumClass.RunningNumbersEnum.ChangeHistoryBatchID, EnumClass.RunningNumbersEnum.BatchID

            Return "CORRECTIONBATCH"

         Case EnumClass.RunningNumbersEnum.TDBatchNumber

            Return "TDBATCHNUMBER"

         Case EnumClass.RunningNumbersEnum.TDRateCode

            Return "TDRATERECORD"

         Case EnumClass.RunningNumbersEnum.UserCode

            Return "USERNUMBER"

         Case EnumClass.RunningNumbersEnum.PassingLevelNo

            Return "PASSINGLEVELNUMBER"

         Case EnumClass.RunningNumbersEnum.NomineeNo

            Return "NOMINEENUMBER"

         Case EnumClass.RunningNumbersEnum.pBuyerCode

            Return "BUYERCODE"

         Case EnumClass.RunningNumbersEnum.TransportMaster

            Return "TRANSPORTMASTER"

         Case EnumClass.RunningNumbersEnum.GuaranteeNo

            Return "GUARANTEENO"

         Case EnumClass.RunningNumbersEnum.DelChnlAccessLog

            Return "DELCHNLACCESSLOG"

         Case EnumClass.RunningNumbersEnum.TdRunnigReceiptNo

            Return "TDRUNNINGRECEIPTNO"

         Case EnumClass.RunningNumbersEnum.AtmAsciiFileNo

            Return "ATMASCIIFILENO"

         Case EnumClass.RunningNumbersEnum.LCTrxMLFileNo

            Return "LCTRXMLFILENO"

         Case EnumClass.RunningNumbersEnum.PersonaliseChequeBookAscii

            Return "PERSONALISECHEQUEBOOKASCII"

         Case EnumClass.RunningNumbersEnum.LimitCorrection

            ' GetRecord upper-cases the name before comparing, so this mixed-case name matches its
            ' row just as the upper-case names do.
            Return "LimitCorrection"

         Case EnumClass.RunningNumbersEnum.NEFTUTRNO

            ' The enum name and the row name differ here: NEFTUTRNO reads the RTGSNEFTUTRNO
            ' counter.
            Return "RTGSNEFTUTRNO"
         Case EnumClass.RunningNumbersEnum.VirtualChequeNo

            Return "VIRTUALCHEQUENO"
         Case EnumClass.RunningNumbersEnum.RecPayNo

            Return "RECPAYNO"

      End Select

   End Function

End Class
