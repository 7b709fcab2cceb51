''' <summary>
''' Looks up MBMaster rows by mobile number and resolves which linked account a numbered slot refers
''' to. GetRecord matches MobileNo case-insensitively by upper-casing both sides. CheckAccount calls
''' GetRecord, requires exactly one match, and copies the chosen account number and the row's status
''' into its ByRef arguments. InsertUpdateRecord saves caller-edited rows through UpdateDataTable.
''' </summary>
Public Class dMobile
    Inherits DataCommon

#Region "Data Handler for Table"    
    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dMobile"
    Protected Const TableName As String = "MBMaster"

#End Region
    Public Function GetRecord(ByVal MobileID As String, Optional ByVal sQuery As Object = Nothing) As DataTable
        Try
            Dim sSql As String
            If IsNothing(sQuery) Then
                ' Apostrophes are doubled so the number stays inside the SQL literal; for example,
                ' "ab'c" becomes 'AB''C'.
                sSql = "Select " & dbHelper.GetFieldNames(TableName) & " from MBMaster where UPPER(MobileNo) = '" & MobileID.ToUpper.Replace("'", "''") & "'"
            Else
                ' A supplied sQuery overrides the lookup, and MobileID is then ignored.
                sSql = CType(sQuery, String)
            End If
            Return OpenDataTable(sSql, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function
    ''' <summary>
    ''' Returns True only when exactly one row matches and the selected account number is non-zero.
    ''' mSrNo 0 selects PrimaryAcNo, and 1 to 5 select SecondaryAcNo1 to SecondaryAcNo5.
    ''' </summary>
    Public Function CheckAccount(ByVal mMobileID As String, ByVal mSrNo As Int16, ByRef mAcNo As Double, ByRef mStatus As Int16) As Boolean
        Try


            Dim rs As New DataTable
            rs = GetRecord(mMobileID, Nothing)
            ' Zero or several matching rows return False, leaving mAcNo and mStatus as the caller
            ' passed them.
            If rs.Rows.Count = 1 Then
                ' An mSrNo outside 0 to 5 matches no Case, so mAcNo keeps its incoming value and
                ' that value decides the result.
                Select Case mSrNo
                    Case 0
                        ' PrimaryAcNo is assigned without a DBNull check, so a NULL here raises an
                        ' exception that the Catch wraps.
                        mAcNo = rs.Rows(0)("PrimaryAcNo")
                    Case 1
                        ' A NULL secondary slot becomes 0, which makes the method return False
                        ' below.
                        mAcNo = IIf(IsDBNull(rs.Rows(0)("SecondaryAcNo1")), 0, rs.Rows(0)("SecondaryAcNo1"))
                    Case 2
                        mAcNo = IIf(IsDBNull(rs.Rows(0)("SecondaryAcNo2")), 0, rs.Rows(0)("SecondaryAcNo2"))
                    Case 3
                        mAcNo = IIf(IsDBNull(rs.Rows(0)("SecondaryAcNo3")), 0, rs.Rows(0)("SecondaryAcNo3"))
                    Case 4
                        mAcNo = IIf(IsDBNull(rs.Rows(0)("SecondaryAcNo4")), 0, rs.Rows(0)("SecondaryAcNo4"))
                    Case 5
                        mAcNo = IIf(IsDBNull(rs.Rows(0)("SecondaryAcNo5")), 0, rs.Rows(0)("SecondaryAcNo5"))
                End Select

                ' A NULL Status is reported as 0.
                If IsDBNull(rs.Rows(0)("Status")) Then
                    mStatus = 0
                Else
                    mStatus = rs.Rows(0)("Status")
                End If
            Else
                Return False
            End If

            ' Example: mSrNo 2 with SecondaryAcNo2 NULL gives mAcNo 0 and a return of False, even
            ' though mStatus has already been set.
            If mAcNo = 0 Then
                Return False
            Else
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAccount", gModuleName, True)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef rs As DataTable) As Boolean
        Try
            Return UpdateDataTable(rs, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

End Class
