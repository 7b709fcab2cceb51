' Turns user-entered interest-rate and amount thresholds into SQL condition fragments and header
' labels for an ALM bills report. It also maintains ALM report master rows in almrepmaster and
' their mapping lines in almmastermaping. The band builders read ArrRow and ArrCol and write to
' RowCondition/RowHead and ColCondition/ColHead, at indexes up to 12. The master routines share
' lngALMRepMasterNo, strALMRepName and strALMRepTitle, so the caller sets these before an update
' or delete. Failed saves are reported through strError, and exceptions are rethrown wrapped by
' LANVOVEXError.
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData.basGen
Imports System.Transactions


Partial Public Class dALM
    Inherits DataCommon

    ''' <summary>
    ''' Builds up to 13 interest-rate bands from the 12 entries of ArrRow, each band being half-open
    ''' (&gt;= lower and &lt; upper). The first zero or blank entry after a value ends the list, and
    ''' the band above the last value is open-ended. Example: ArrRow = 5, 8, 0, ... gives slot 0
    ''' "InterestRate &lt; 5" / "Upto 5", slot 1 "&gt;= 5 and &lt; 8" / "5 To 8", slot 2 "&gt;= 8" /
    ''' "More than 8", and blank slots 3 to 11.
    ''' </summary>
    Private Sub BillsALMRowHead()
        Try
            Dim rowCounter As Int16
            For rowCounter = 0 To 11
                If Val(ArrRow(rowCounter)) <> 0 Then
                    Select Case rowCounter
                        Case 0
                            RowCondition(rowCounter) = " InterestRate < " & ArrRow(rowCounter)
                            RowHead(rowCounter) = "Upto " & ArrRow(rowCounter)
                            ' When the next threshold is zero, the open-ended band goes into the
                            ' next slot. The counter is advanced so that the Else branch on the
                            ' following pass does not blank that slot.
                            If Val(ArrRow(rowCounter + 1)) = 0 Then
                                RowCondition(rowCounter + 1) = " InterestRate >= " & ArrRow(rowCounter)
                                RowHead(rowCounter + 1) = "More than " & ArrRow(rowCounter)
                                rowCounter = rowCounter + 1
                            End If
                        Case 1 To 10
                            RowCondition(rowCounter) = " InterestRate >= " & ArrRow(rowCounter - 1)
                            RowHead(rowCounter) = ArrRow(rowCounter - 1)
                            ' The value here is already known to be non-zero, so every middle band
                            ' gets both a lower and an upper bound.
                            If Val(ArrRow(rowCounter)) <> 0 Then
                                RowCondition(rowCounter) = RowCondition(rowCounter) & " and InterestRate < " & ArrRow(rowCounter)
                                RowHead(rowCounter) = RowHead(rowCounter) & " To " & ArrRow(rowCounter)
                            End If
                            If Val(ArrRow(rowCounter + 1)) = 0 Then
                                RowCondition(rowCounter + 1) = " InterestRate >= " & ArrRow(rowCounter)
                                RowHead(rowCounter + 1) = "More than " & ArrRow(rowCounter)
                                rowCounter = rowCounter + 1
                            End If
                        ' All 12 thresholds are filled, so the open-ended band spills into slot
                        ' 12.
                        Case 11
                            RowCondition(rowCounter) = " InterestRate >= " & ArrRow(rowCounter - 1) & " and InterestRate < " & ArrRow(rowCounter)
                            RowHead(rowCounter) = ArrRow(rowCounter - 1) & " To " & ArrRow(rowCounter)
                            RowCondition(rowCounter + 1) = " InterestRate >= " & ArrRow(rowCounter)
                            RowHead(rowCounter + 1) = "More than " & ArrRow(rowCounter)
                    End Select
                Else
                    RowCondition(rowCounter) = ""
                    RowHead(rowCounter) = ""
                    ' Slot 12 is cleared only when the last threshold is blank, so a shorter list
                    ' leaves no stale open-ended band from an earlier call.
                    If rowCounter = 11 Then
                        RowCondition(rowCounter + 1) = ""
                        RowHead(rowCounter + 1) = ""
                    End If
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BillsALMRowHead", gModuleName, True)
        End Try
    End Sub
    ''' <summary>
    ''' Same banding as the rate rows, but applied to the column expression passed in amountstr with
    ''' inclusive integer bounds. Each band starts at the previous threshold plus 1 and ends with
    ''' &lt;= its own threshold. Example: ArrCol = 1000, 5000, 0 gives "&lt;= 1000" / "Upto 1000",
    ''' "&gt;= 1001 and &lt;= 5000" / "1001 To" + line break + "5000", and "&gt;= 5001" / "More than
    ''' 5001".
    ''' </summary>
    Private Sub BillsALMColHead(ByVal amountstr As String)
        Try
            Dim colCounter As Int16
            For colCounter = 0 To 11
                If Val(ArrCol(colCounter)) <> 0 Then
                    Select Case colCounter
                        Case 0
                            ColCondition(colCounter) = amountstr & " <= " & ArrCol(colCounter)
                            ColHead(colCounter) = "Upto " & ArrCol(colCounter)
                            If Val(ArrCol(colCounter + 1)) = 0 Then
                                ' Because + binds tighter than &, Val(...) + 1 is computed as a
                                ' number before it is joined to the text, giving for example
                                ' "amount >= 1001".
                                ColCondition(colCounter + 1) = amountstr & " >= " & Val(ArrCol(colCounter)) + 1
                                ColHead(colCounter + 1) = "More than " & Val(ArrCol(colCounter)) + 1
                                colCounter = colCounter + 1
                            End If
                        Case 1 To 10
                            ColCondition(colCounter) = amountstr & " >= " & Val(ArrCol(colCounter - 1)) + 1
                            ' The lower bound is stored as a number and only becomes text when it
                            ' is joined below. The vbCrLf splits the header over two lines.
                            ColHead(colCounter) = Val(ArrCol(colCounter - 1)) + 1
                            If Val(ArrCol(colCounter)) <> 0 Then
                                ColCondition(colCounter) = ColCondition(colCounter) & " and " & amountstr & " <= " & ArrCol(colCounter)
                                ColHead(colCounter) = ColHead(colCounter) & " To" & vbCrLf & ArrCol(colCounter)
                            End If
                            If Val(ArrCol(colCounter + 1)) = 0 Then
                                ColCondition(colCounter + 1) = amountstr & " >= " & Val(ArrCol(colCounter)) + 1
                                ColHead(colCounter + 1) = "More than " & Val(ArrCol(colCounter)) + 1
                                colCounter = colCounter + 1
                            End If
                        Case 11
                            ColCondition(colCounter) = amountstr & " >= " & Val(ArrCol(colCounter - 1)) + 1 & " and " & amountstr & " <= " & ArrCol(colCounter)
                            ColHead(colCounter) = Val(ArrCol(colCounter - 1)) + 1 & " To" & vbCrLf & ArrCol(colCounter)
                            ColCondition(colCounter + 1) = amountstr & " >= " & Val(ArrCol(colCounter)) + 1
                            ColHead(colCounter + 1) = "More than " & Val(ArrCol(colCounter)) + 1
                    End Select
                Else
                    ColCondition(colCounter) = ""
                    ColHead(colCounter) = ""
                    ' Slot 12 is cleared only when the twelfth threshold is blank, matching the
                    ' row builder.
                    If colCounter = 11 Then
                        ColCondition(colCounter + 1) = ""
                        ColHead(colCounter + 1) = ""
                    End If
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BillsALMColHead", gModuleName, True)
        End Try
    End Sub


    ''' <summary>
    ''' Returns the number, name and title of every ALM report, in report-number order, loaded into
    ''' a table named by the class-level TableName.
    ''' </summary>
    Public Function GetALMRepMasterList() As DataTable
        Try
            Dim dt As New DataTable
            Dim strSQL As String
            strSQL = "select almrepno,repname,title from almrepmaster order by almrepno"
            dt = OpenDataTable(strSQL, dt, TableName, True)
            GetALMRepMasterList = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMRepMastList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a new report master or renames an existing one, using the shared name and title
    ''' fields. For an update, only the row whose number equals lngALMRepMasterNo is loaded. A
    ''' missing row sets strError and returns False.
    ''' </summary>
    Public Function GetDataUpdateALMRepMast(ByVal intDataUpdate As DataUpdateEnum) As Boolean
        Dim Row As DataRow
        Dim strQuery As String
        Dim dt As DataTable
        Try
            GetDataUpdateALMRepMast = False
            ' For an insert, the select has no filter; the table is used to supply the schema for
            ' NewRow.
            strQuery = dbHelper.GetSelectQuery("almrepmaster")
            If intDataUpdate = DataUpdateEnum.Update Then
                strQuery = strQuery & " where almrepno = " & lngALMRepMasterNo
            End If
            dt = OpenDataTable(strQuery, "almrepmaster", True)
            If (intDataUpdate = DataUpdateEnum.Update) AndAlso (dt.Rows.Count <= 0) Then
                strError = " No Record Found "
                GetDataUpdateALMRepMast = False
                Exit Function
            End If

            With dt
                If intDataUpdate = DataUpdateEnum.Insert Then
                    Row = dt.NewRow()
                    dt.Rows.Add(Row)
                    ' The row is added to the table before its key is assigned. The key comes from
                    ' GetNewALMRepNo, which reads the current maximum at this moment.
                    Row("ALMRepNo") = GetNewALMRepNo()
                    Row("repname") = strALMRepName
                    Row("Title") = strALMRepTitle
                Else
                    Row = dt.Rows(0)
                    Row("repname") = strALMRepName
                    Row("Title") = strALMRepTitle
                End If
            End With
            ' The result becomes True once the save has been attempted, so a caller has to check
            ' strError to tell whether the row was written.
            If UpdateDataTable(dt, True) = False Then
                Select Case intDataUpdate
                    Case DataUpdateEnum.Insert
                        strError = " Record Not Inserted "
                    Case DataUpdateEnum.Update
                        strError = " Record Not Updated "
                End Select
            End If
            GetDataUpdateALMRepMast = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataUpdateALMRepMast", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the next report number as the current maximum plus 1. The null-replacing function
    ''' makes an empty table yield 0, so the first report gets 1; an existing maximum of 7 gives 8.
    ''' </summary>
    Public Function GetNewALMRepNo() As Integer
        Dim dt As New DataTable
        Dim strSQL As String
        Try
            strSQL = " select " & GetIsNullForSQL() & "(max(almrepno),0) as almrepno from almrepmaster "
            dt = OpenDataTable(strSQL, "almrepmaster", True)
            If dt.Rows.Count > 0 Then
                GetNewALMRepNo = Val(dt.Rows(dt.Rows.Count - 1)("ALMRepNo")) + 1
            Else
                GetNewALMRepNo = 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewALMRepNo", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Deletes the report in lngALMRepMasterNo together with its notes, report rows and mapping
    ''' rows. The dependent tables are cleared first and the master last, so no almnote, almreport
    ''' or almmastermaping row is left holding a removed report number. Each statement runs
    ''' separately.
    ''' </summary>
    Public Function GetDeleteALMRepMaster() As Boolean
        Try
            GetDeleteALMRepMaster = False
            ExecuteQuery("delete from almnote where almrepno = " + lngALMRepMasterNo.ToString, True, 180)
            ExecuteQuery("delete from almreport where almrepno = " + lngALMRepMasterNo.ToString, True, 180)
            ExecuteQuery("delete from almmastermaping where almrepno = " + lngALMRepMasterNo.ToString, True, 180)
            ExecuteQuery("delete from almrepmaster where almrepno = " + lngALMRepMasterNo.ToString, True, 180)
            GetDeleteALMRepMaster = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDeleteALMRepMaster", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Lists every mapping line of one report in ALM-number order, including the bucket columns,
    ''' the flags and the AUTO key that GetALMMapingInsertUpdate uses to find a row for update.
    ''' </summary>
    Public Function GetALMMapingList(ByVal intRepNo As Int16) As DataTable
        Try
            Dim dt As New DataTable
            Dim strSQL As String
            strSQL = "select ALMNO,DESCRIPTION,ENTRYFLAG,FORMULAFIELD,BASETYPE,ACNO, " _
                          & " DEPOSITAMOUNT,INTERESTDUE,INTERESTPAID,PARTWITHDRAWAL,TDS,MATURITYAMOUNT, " _
                          & " B1_15,B16_30,B31_60,B61_90,B91_180,B181_365,B1_2,B2_3,B3_4,B4_5,B5above,Dummy1,Dummy2,Dummy3,AUTO,PER " _
                          & " From almmastermaping WHERE ALMREPNO = " & CStr(intRepNo) & " order by almno"
            dt = OpenDataTable(strSQL, dt, TableName, True)
            GetALMMapingList = dt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMAppingList", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Inserts a mapping line when intInsert is 1 and updates one for any other value. The ByRef
    ''' parameters are only read here, never assigned. Bucket and percentage values are stored as
    ''' given.
    ''' </summary>
    Public Function GetALMMapingInsertUpdate(ByVal intInsert As Int16, _
                                       Optional ByVal ALMRepNo As Integer = 0, Optional ByVal ALMNo As Integer = 0, Optional ByVal OldALMNo As Integer = 0, Optional ByVal strDesc As String = "", Optional ByVal intFldType As Int16 = 0, _
                                       Optional ByRef strFormula As String = "", Optional ByRef intBaseType As Int16 = 0, Optional ByRef strAcNo As String = "", Optional ByRef intdepositamount As Int16 = 0, _
                                       Optional ByRef intinterestdue As Int16 = 0, Optional ByRef IntInterestPaid As Int16 = 0, Optional ByRef IntPartWithdrawal As Int16 = 0, Optional ByRef IntTds As Int16 = 0, Optional ByRef IntMaturityAmount As Int16 = 0, _
                                       Optional ByRef dbl1_15 As Double = 0, Optional ByRef dbl16_30 As Double = 0, Optional ByRef dbl31_60 As Double = 0, _
                                       Optional ByRef dbl61_90 As Double = 0, Optional ByRef dbl91_180 As Double = 0, Optional ByRef dbl181_365 As Double = 0, _
                                       Optional ByRef dbl1_2 As Double = 0, Optional ByRef dbl2_3 As Double = 0, Optional ByRef dbl3_4 As Double = 0, _
                                       Optional ByRef dbl4_5 As Double = 0, Optional ByRef dbl5Above As Double = 0, Optional ByRef dblPer As Double = 0) As Boolean
        Dim Row As DataRow
        Dim strQuery As String
        Dim dt As DataTable
        Try
            ' The insert path loads the unfiltered table only to create a row with the right
            ' schema, then saves the single added row. AUTO is not set here.
            If intInsert = 1 Then
                strQuery = dbHelper.GetSelectQuery("almmastermaping")
                dt = OpenDataTable(strQuery, "almmastermaping", True)
                Row = dt.NewRow()
                With dt
                    Row("ALMRepNo") = Val(ALMRepNo)
                    Row("ALMNo") = ALMNo
                    Row("Description") = strDesc
                    Row("entryflag") = intFldType
                    Row("FORMULAfield") = strFormula
                    Row("BaseType") = intBaseType
                    Row("AcNo") = strAcNo
                    Row("DepositAmount") = intdepositamount
                    Row("INTERESTDUE") = intinterestdue
                    Row("INTERESTPAID") = IntInterestPaid
                    Row("PARTWITHDRAWAL") = IntPartWithdrawal
                    Row("TDS") = IntTds
                    Row("MaturityAmount") = IntMaturityAmount
                    Row("b1_15") = dbl1_15
                    Row("b16_30") = dbl16_30
                    Row("b31_60") = dbl31_60
                    Row("b61_90") = dbl61_90
                    Row("b91_180") = dbl91_180
                    Row("b181_365") = dbl181_365
                    Row("b1_2") = dbl1_2
                    Row("b2_3") = dbl2_3
                    Row("b3_4") = dbl3_4
                    Row("b4_5") = dbl4_5
                    Row("b5above") = dbl5Above
                    Row("per") = dblPer
                    dt.Rows.Add(Row)
                    If UpdateDataTable(dt, True) = False Then
                        strError = " Record Not Inserted "
                    End If
                End With
            Else
                ' Updates are matched on the AUTO column, not on ALMNo: OldALMNo must carry the
                ' AUTO value from GetALMMapingList. The ALMRepNo in the condition keeps the match
                ' within one report. ALMNo itself may be changed by this update.
                strQuery = dbHelper.GetSelectQuery("almmastermaping") & " where auto = " & OldALMNo & " and almrepno = " & ALMRepNo
                dt = OpenDataTable(strQuery, "almmastermaping", True)
                ' A missing row is reported only through strError; the function still returns True
                ' below.
                If dt.Rows.Count <= 0 Then
                    strError = "Record Not Found For Updating"
                Else
                    Row = dt.Rows(0)
                    ' The report number is left as it is, so an update cannot move a line to
                    ' another report.
                    Row("ALMNo") = ALMNo
                    Row("Description") = strDesc
                    Row("entryflag") = intFldType
                    Row("FORMULAfield") = strFormula
                    Row("BaseType") = intBaseType
                    Row("AcNo") = strAcNo
                    Row("DepositAmount") = intdepositamount
                    Row("INTERESTDUE") = intinterestdue
                    Row("INTERESTPAID") = IntInterestPaid
                    Row("PARTWITHDRAWAL") = IntPartWithdrawal
                    Row("TDS") = IntTds
                    Row("MaturityAmount") = IntMaturityAmount
                    Row("b1_15") = dbl1_15
                    Row("b16_30") = dbl16_30
                    Row("b31_60") = dbl31_60
                    Row("b61_90") = dbl61_90
                    Row("b91_180") = dbl91_180
                    Row("b181_365") = dbl181_365
                    Row("b1_2") = dbl1_2
                    Row("b2_3") = dbl2_3
                    Row("b3_4") = dbl3_4
                    Row("b4_5") = dbl4_5
                    Row("b5above") = dbl5Above
                    Row("per") = dblPer
                    If UpdateDataTable(dt, True) = False Then
                        strError = " Record Not Updated "
                    End If
                End If
            End If
            ' True is returned on both paths whenever no exception occurs. An insert or update
            ' that did not save is reported only through strError.
            GetALMMapingInsertUpdate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMappingInsertUpdate", gModuleName, True)
        End Try
    End Function
End Class
