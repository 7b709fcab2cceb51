' Reads and writes ECSMANDATE rows through the inherited DataCommon helpers, and works out mandate
' numbers per account. GetRecord is the shared reader, and GenerateMandateNo sends its own
' aggregate query through it. The two per-account lookups call OpenDataTable directly with fixed
' filters. Each method rethrows failures wrapped by LANVOVEXError, with its method name and
' gModuleName.
Option Strict Off
Option Explicit On

Public Class dECSMANDATE : Inherits DataCommon

    Private Const TableName As String = "ECSMANDATE"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dECSMANDATE"


    ''' <summary>
    ''' sQuery is ByRef, so when the argument is blank it is replaced by the generated select for
    ''' ECSMANDATE, and the caller sees that text afterwards.
    ''' </summary>
    Public Function GetRecord(Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = GetSelectQuery("ECSMANDATE")
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch Ex As Exception
            Throw LANVOVEXError(Ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim mflag As Boolean = False

        Try
            mflag = UpdateDataTable(dt)

        Catch Ex As Exception
            mflag = False
            Throw LANVOVEXError(Ex, "InsertUpdateRecord", gModuleName, True)
        End Try

        Return mflag
    End Function

    ''' <summary>
    ''' Returns one more than the highest MandateNo on the account. Existing mandates 1, 2 and 3
    ''' give 4. An account with none gives 0 + 1 = 1, because the null max is replaced by 0. CShort
    ''' throws for results above 32767, and that error is rethrown wrapped.
    ''' </summary>
    Public Function GenerateMandateNo(ByVal mAcno As Decimal) As Int16
        Dim mdt As DataTable
        Try
            Dim sSQL As String
            sSQL = "select " & GetIsNullForSQL() & "(max(mandateNo),0) + 1 as MandateNo from ecsmandate where Acno=" & mAcno
            mdt = GetRecord(sSQL)
            If mdt.Rows.Count <> 0 Then
                Return CShort(mdt.Rows(0).Item(0))
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GenerateMandateNo", gModuleName, True)
        Finally
            mdt = Nothing
        End Try

    End Function

    Public Function GetEcsMandateRecord(ByVal acno As Long) As DataTable
        Dim sQuery As String
        Try
            sQuery = "select AcNo,MandateNo,Effectivedate,ValidUpTo,LimitAmount,UserNumber,UserName,Auto " & _
                        "from ECSMANDATE where acno=" & acno & " and Status=0 and Authorised=1"
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEcsMandateRecord", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Uses the same columns and the same Authorised=1 filter as GetEcsMandateRecord, but selects
    ''' rows with Status 7 instead of 0.
    ''' </summary>
    Public Function GetEcsMandateStopPaymentRecord(ByVal acno As Long) As DataTable
        Dim sQuery As String
        Try
            sQuery = "select AcNo,MandateNo,Effectivedate,ValidUpTo,LimitAmount,UserNumber,UserName,Auto " & _
                        "from ECSMANDATE where acno=" & acno & " and Status=7 and Authorised=1"
            Return OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetEcsMandateRecord", gModuleName, True)
        End Try
    End Function

End Class
