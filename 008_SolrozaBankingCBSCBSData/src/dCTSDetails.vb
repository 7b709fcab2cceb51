' Reads and writes CTS detail rows in CTSDetails through the inherited DataCommon helpers, and
' links clearing transactions to them through the ctsauto column. Detail rows need the Auto values
' that InsertUpdateRecord assigns before UpdateCTSAuto or UpdateMulipleChequeCTSAuto can copy them
' into clearingtransactions. CheckImageUploadPending and GetCTSAuto then read that link. Every
' method rethrows failures through basGen.LANVOVEXError, tagged with a method name and
' gModuleName.
Imports System.Data.OracleClient
Imports Solroza.Banking.CBS.Utils.DBCommon
Imports Solroza.Banking.CBS.Utils
Public Class dCTSDetails
    Inherits DataCommon

#Region " Class Methods "

    Const TableName As String = "CTSDetails"
    Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dCTSDetails"

    ''' <summary>
    ''' Returns the CTSDetails rows whose Auto equals pAutoNo, using the generic select built for
    ''' the table.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal pAutoNo As Integer) As DataTable
        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where Auto= " & pAutoNo
            Return MyBase.OpenDataTable(strSql, TableName, True)
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Only rows in the Added state are numbered, counting up from the value GetNextAutoNo returns.
    ''' If it returns 50 and three rows are new, they get 50, 51 and 52, while modified rows keep
    ''' their Auto. The rows are changed in place before UpdateDataTable saves them.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim maxAuto As Integer = GetNextAutoNo(TableName)
            Dim dr As DataRow
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr.Item("Auto") = maxAuto
                    maxAuto = maxAuto + 1
                End If
            Next
            Return MyBase.UpdateDataTable(dt, True)
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Stamps one clearing transaction, found by its Auto, date and branch, with a CTS detail Auto.
    ''' The result is True when ExecuteQuery returns a nonzero count. A trnDate that CDate cannot
    ''' convert fails and is rethrown like any other error.
    ''' </summary>
    Public Function UpdateCTSAuto(ByVal ctsAuto As Integer, ByVal clearingAuto As Integer, ByVal trnDate As Object, ByVal branchcode As Integer) As Boolean
        Try

            Return Me.ExecuteQuery("update clearingtransactions set ctsauto =" & ctsAuto & " where Auto=" & clearingAuto & " and TrnDate='" & GetDateStringForSQL(CDate(trnDate), False) & "' and BranchCode=" & branchcode & "", True, 180) <> 0

        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "UpdateCTSAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' In one statement, sets ctsauto for every clearing transaction of the batch whose slip is
    ''' posted and which is still at status 0 and not authorised. The value comes from the Auto of
    ''' the CTS detail row that points at the same slip and batch.
    ''' </summary>
    Public Function UpdateMulipleChequeCTSAuto(ByVal batchAuto As Integer, ByVal branchcode As Integer) As Boolean
        Dim sql As String = ""
        Try
            sql = " update clearingtransactions set ctsauto=c.auto " & _
                    " from clearingtransactions ct " & _
                    " inner join  ClearingSlipBooking csp on ct.auto = csp.clgauto and ct.trndate=csp.trndate " & _
                    " and ct.branchcode= csp.branchcode and ct.acno =csp.acno " & _
                    " and ct.status=0 and ct.authorised=0 and csp.IsPosted=1 " & _
                    " and csp.BatchAuto=" & batchAuto & " AND csp.BranchCode=" & branchcode & " inner join ctsdetails c on c.slipbookingauto=csp.auto and c.slipbookingbatchauto = csp.batchauto "

            Return Me.ExecuteQuery(sql, True, 180) <> 0

        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "UpdateMulipleChequeCTSAuto", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Uses the same join as UpdateMulipleChequeCTSAuto, extended to image rows, and counts the
    ''' images still missing a front or back side. Zero means every linked image has both sides.
    ''' Changing one join without the other makes the two methods select different cheques for a
    ''' batch.
    ''' </summary>
    Public Function CheckImageUploadPending(ByVal batchAuto As Integer, ByVal branchcode As Integer) As Int16
        Dim sql As String = ""
        Try
            sql = " select count(ci.masterid) from clearingtransactions ct " & _
                              " inner join  ClearingSlipBooking csp on ct.auto = csp.clgauto and ct.trndate=csp.trndate " & _
                              " and ct.branchcode= csp.branchcode and ct.acno =csp.acno " & _
                              " and ct.status=0 and ct.authorised=0 and csp.IsPosted=1 " & _
                              " and csp.BatchAuto=" & batchAuto & " AND csp.BranchCode=" & branchcode & " inner join ctsdetails c" & _
                              " on c.slipbookingauto=csp.auto and c.slipbookingbatchauto = csp.batchauto  inner join ctsimgdetails ci on c.auto = ci.masterid and (frontside is null or backside is null) "
            Return Me.ExecuteScalar(sql, True)

        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "CheckImageUploadPending", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Matches on clgbranch rather than branchcode, and isnull turns a transaction that is not yet
    ''' linked into 0.
    ''' </summary>
    Public Function GetCTSAuto(ByVal chequeNo As Integer, ByVal bankCode As Integer, ByVal branchcode As Integer) As Integer
        Dim sql As String = ""
        Try
            sql = " select isnull(ct.ctsauto,0)  from clearingtransactions ct where ct.chequenumber=" & chequeNo & " and ct.bankcode=" & bankCode & " and ct.clgbranch=" & branchcode & " and ct.status=0 and ct.authorised=0 "
            Return Me.ExecuteScalar(sql, True)

        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "CheckImageUploadPending", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Counts CTSDetails rows with the same export date and the same hash: the front-side hash when
    ''' frontback is 1, the back-side hash when it is 2. Any other value reaches the end and yields
    ''' the Boolean default, False. Single quotes in chequeData are doubled before they enter the
    ''' literal.
    ''' </summary>
    Public Function IsDuplicateImage(ByVal frontback As Int16, ByVal chequeData As String, ByVal trndate As Object) As Boolean
        Try
            If frontback = 1 Then


                If ExecuteScalar("select count(*) from CTSDetails where exportdate='" & GetDateStringForSQL(CDate(trndate), False) & "' and FrontSideComputedHash='" & Replace(chequeData, "'", "''") & "'", True) > 0 Then
                    Return True
                Else
                    Return False
                End If
            ElseIf frontback = 2 Then

                If ExecuteScalar("select count(*) from CTSDetails where exportdate='" & GetDateStringForSQL(CDate(trndate), False) & "' and BackSideComputedHash='" & Replace(chequeData, "'", "''") & "'", True) > 0 Then
                    Return True
                Else
                    Return False
                End If
            End If
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "IsDuplicateImage", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Fetches the detail rows tied to one slip within one slip booking batch.
    ''' </summary>
    Public Function GetRecordBySlipBooingAuto(ByVal slipBookigAuto As Integer, ByVal SlipBookingBatchAuto As Integer) As DataTable
        Try
            Dim strSql As String = dbHelper.GetSelectQuery(TableName) & " where slipBookingAuto= " & slipBookigAuto & " and SlipBookingBatchAuto=" & SlipBookingBatchAuto
            Return MyBase.OpenDataTable(strSql, TableName, True)
        Catch vError As Exception
            Throw basGen.LANVOVEXError(vError, "GetRecordBySlipBooingAuto", gModuleName, True)
        End Try
    End Function
#End Region

End Class
