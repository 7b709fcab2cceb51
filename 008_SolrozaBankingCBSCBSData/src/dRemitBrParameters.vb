' Reads and saves remittance parameters kept in RemitBrParameters per branch, remittance type and
' account code. It also answers questions about instrument numbers and the payable GL account for
' that combination. GetNextInstrumentNo proposes the next number from the stored InstrumentNumber,
' and CheckInstrumentNumberDuplicate tests a number against printed entries in TrnRemitDetails.
' Each method builds its SQL inline, runs it through the inherited data methods, and rethrows
' errors wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Public Class dRemitBrParameters : Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dRemitBrParameters"
    Protected Const TableName As String = "RemitBrParameters"


    Public Function GetRecord(ByRef BranchCode As Integer, ByRef RemitType As EnumClass.RemittanceParam, _
                             ByVal AcNo As Double, Optional ByRef sQuery As Object = Nothing) As DataTable
        'Purpose: Opens a recordset and returns it

        Dim sSQl As String

        Try
            ' If sQuery is given, it is run unchanged and the key arguments are ignored.
            If IsNothing(sQuery) Then
                sSQl = "select " & dbHelper.GetFieldNames(TableName) & " from RemitBrParameters" & _
                        " where branchcode=" & BranchCode & " and type=" & RemitType & _
                        " and accountcode=" & AcNo
            Else
                sSQl = sQuery
            End If
            Return Me.OpenDataTable(sSQl, TableName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function


    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        'this will insert or update a record
        Try
            ' Passes the caller's row changes to UpdateDataTable without assigning any keys.
            InsertUpdateRecord = UpdateDataTable(rs)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    Public Function GetNextInstrumentNo(ByVal pBranchCode As Integer, ByVal pAcno As Double, ByVal pRmType As EnumClass.RemittanceParam) As Integer
        Dim rsTemp As DataTable
        Dim sSQl As String
        Try
            sSQl = "Select InstrumentNumber From RemitBrParameters Where BranchCode=" & _
            pBranchCode & " And AccountCode=" & pAcno & " And Type=" & pRmType

            rsTemp = Me.OpenDataTable(sSQl, TableName)
            ' A missing parameter row and a null InstrumentNumber both start at 1; otherwise the
            ' stored value plus one is returned, so 1500 gives 1501. Nothing is written back, so
            ' two calls without a save return the same number.
            If rsTemp.Rows.Count > 0 Then
                If IsDBNull(rsTemp.Rows(0).Item(0)) Then
                    Return 1
                Else
                    Return Val(rsTemp.Rows(0).Item(0) + 1)
                End If
            Else
                Return 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextInstrumentNo", gModuleName, True)
        End Try

    End Function


    Public Function CheckInstrumentNumberDuplicate(ByVal pInstrNo As Int64, ByVal pBranchCode As Integer, ByVal SubTrCode As String, ByVal pAcno As Double, Optional ByVal alphaCode As String = "") As Boolean
        Dim rsTemp As DataTable
        Dim sSQl As String
        Try
            Try
                ' Only instruments whose PrintStatus is non-zero count, with null treated as 0.
                ' SubTrCode is trimmed and uppercased, then compared against UPPER(SubTrCode), so
                ' 'dd ' matches 'DD'.
                sSQl = "Select Count(*) From TrnRemitDetails Where BranchCode=" & _
                pBranchCode & " And AcNo=" & pAcno & " And UPPER(SubTrCode)='" & SubTrCode.ToUpper().Trim().Replace("'", "''") & "' and Instrumentnumber = " & pInstrNo & " and " & GetIsNullForSQL() & "(PrintStatus,0) <> 0 "
                ' A blank alphaCode adds no InstrumentAlpha test, so a number matches across all
                ' alpha prefixes.
                If (alphaCode.Trim().Length() <> 0) Then
                    sSQl = sSQl & " and InstrumentAlpha='" & alphaCode.Replace("'", "''") & "'"
                End If
                rsTemp = Me.OpenDataTable(sSQl, TableName)
                ' Count(*) always yields one row, so Rows(0) is present even when nothing matches.
                If (rsTemp.Rows(0).Item(0) > 0) Then
                    Return True
                Else
                    Return False
                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "CheckInstrumentNumberDuplicate", gModuleName, True)

            End Try
        Finally
            rsTemp = Nothing
        End Try
    End Function

    Public Function GetGlPayableAcno(ByRef BranchCode As Integer, ByVal RemitType As EnumClass.RemittanceParam, ByVal Acno As Double) As Double
        Dim rsTemp As Object
        Dim sSQl As String
        Try
            Try

                ' The null check is written per database, so a matching row with a null
                ' PayableGlAcno returns 0.
                If Me.DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                    sSQl = "select  nvl(PayableGlAcno,0) from RemitBrParameters where branchcode=" & BranchCode & " and type=" & RemitType & _
                                    " and accountcode=" & Acno

                Else
                    sSQl = "select  isnull(PayableGlAcno,0) from RemitBrParameters  where branchcode=" & BranchCode & " and type=" & RemitType & _
                                    " and accountcode=" & Acno
                End If
                rsTemp = ExecuteScalar(sSQl)
                ' When no row matches and ExecuteScalar gives Nothing, 0 is returned as the
                ' account number.
                If IsNothing(rsTemp) Then
                    Return 0
                Else
                    Return rsTemp
                End If

            Catch ex As Exception
                Throw LANVOVEXError(ex, "GetGlPayableAcno", gModuleName, True)
            End Try

        Finally
            ' Clearing runs after the return value is taken and does not change it.
            rsTemp = Nothing
        End Try
    End Function

End Class
