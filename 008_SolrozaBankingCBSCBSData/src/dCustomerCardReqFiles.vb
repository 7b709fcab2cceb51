' Manages the CustomerCardReqFiles records for generated card-request files, and builds a
' caret-separated card summary for an account or card. InsertUpdateRecord gives each new row a
' key, a per-request-type sequence number from GetNextFileSequence and a file name ending in that
' number, then saves the table through UpdateDataTable. GetCustomerCardDetail first reads the
' branch working date through dBranchMaster and queries card, customer and response data only when
' that date exists. Errors are wrapped by LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.Enums

Public Class dCustomerCardReqFiles : Inherits DataCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSData.dCustomerCardReqFiles"
    Const TableName = "CustomerCardReqFiles"

    Public Function GetRecord(ByVal pAuto As Integer) As DataTable
        Try
            Dim mSQLString As String = dbHelper.GetSelectQuery(TableName) & " where Auto = " & pAuto

            Return OpenDataTable(mSQLString, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Try
            Dim mNew As Integer
            Dim mSeq As Integer
            Dim Dr As DataRow

            For Each Dr In dt.Rows
                If Dr.RowState = DataRowState.Added Then
                    Dim RequestType As Short = IIf(IsDBNull(Dr.Item("RequestType")), 0, Dr.Item("RequestType"))
                    Dim CardCategory As Short = IIf(IsDBNull(Dr.Item("CardCategory")), 0, Dr.Item("CardCategory"))

                    ' GetNextAutoNo is called once, for the first added row, and later added rows
                    ' take consecutive numbers from mNew. A batch of three new rows starting at 40
                    ' gets Auto 40, 41 and 42.
                    If mNew = 0 Then mNew = GetNextAutoNo(TableName)

                    Dim mDate As Date

                    ' Only for a FinanceCorporation bank is an empty working date filled from
                    ' getBankWorkingDate and then used to scope the sequence. For any other nature
                    ' mDate keeps its default value.
                    If getBankNature() = Solroza.Banking.CBS.Enums.EnumClass.BankNatureEnum.FinanceCorporation Then
                        If IsDateNull(Dr.Item("workingdate")) Then
                            Dr.Item("workingdate") = getBankWorkingDate()
                        End If

                        mDate = Dr.Item("workingdate")
                    End If

                    mSeq = GetNextFileSequence(RequestType, mDate)

                    Dr.Item("Auto") = mNew
                    Dr.Item("SequenceNo") = mSeq

                    ' The sequence is appended to the name already in the row, so a prefix of
                    ' CARDREQ with sequence 5 becomes CARDREQ5.txt.
                    Dr.Item("CreatedFileName") = Dr.Item("CreatedFileName") & mSeq & ".txt"

                    mNew += 1
                End If
            Next

            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns one more than the highest SequenceNo stored for the request type, with null read as
    ''' 0. When a date is given the search is limited to that working date. A maximum of 7 gives 8.
    ''' </summary>
    Private Function GetNextFileSequence(ByVal pRequestType As Short, ByVal mDate As Date) As Integer
        Try
            Dim mValue As Object
            Dim mSQLString As String

            If IsDateNull(mDate) Then
                mSQLString = "SELECT MAX(SequenceNo) AS SequenceNo FROM CustomerCardReqFiles Where " & GetIsNullForSQL() & "(RequestType,0)=" & pRequestType

            Else
                mSQLString = "SELECT MAX(SequenceNo) AS SequenceNo FROM CustomerCardReqFiles Where " & GetIsNullForSQL() & "(RequestType,0)=" & pRequestType & " and workingdate='" & GetDateStringForSQL(mDate, False) & "'"
            End If

            mValue = ExecuteScalar(mSQLString, True)

            ' OrElse stops a DBNull result from reaching the numeric comparison. No rows or a
            ' maximum of 0 both restart the sequence at 1.
            If IsDBNull(mValue) OrElse mValue = 0 Then
                Return 1
            Else
                Return CInt(mValue) + 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextFileSequence", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns the columns of the first matching card record joined by ^. It returns an empty
    ''' string when the branch has no working date or no card matches.
    ''' </summary>
    Public Function GetCustomerCardDetail(ByVal pAcno As Double, ByVal mCardnumber As String, ByVal mbranchcode As Integer) As String
        Dim mdt As DataTable
        Dim mDateString As String
        Dim mWorkingDate As Date = Nothing
        Dim str As String = ""

        Try
            Dim objBm As New Solroza.Banking.CBS.CBSData.dBranchMaster
            With objBm

                mDateString = "select workingdate from branchmaster where code=" & mbranchcode
                Dim objdt As DataTable = .GetRecord(mbranchcode, mDateString)
                mdt = objdt
                If mdt.Rows.Count > 0 Then
                    If Not IsDBNull(mdt.Rows(0).Item("WorkingDate")) Then
                        mWorkingDate = mdt.Rows(0).Item("WorkingDate")

                    End If
                End If
            End With
            mdt = Nothing
            objBm = Nothing

            ' The working date serves only as a gate: if the branch row is missing or its date is
            ' null, the card query never runs.
            If mWorkingDate = Nothing Then
                Return ""
            End If


            ' A card number other than 0 selects by card number, with single quotes doubled;
            ' otherwise the account number is used. Only requests with CardProdStatus 100 and a
            ' status other than 9 are included. The left join keeps requests that have no
            ' response.
            mDateString = " Select creq.ExpiryDate,C1.EmailID,a.Name,creq.CardCategory,creq.status, Creq.CardNumber,a.Acno,creq.DateOfApplication," & _
                         "cres.RecordDate as CardIssueDate, creq.EmbossLine1," & _
                         "c1.ResAddress1,c1.ResAddress2,c1.ResAddress3,c1.ResCity,c1.ResPin,c1.ResPhone1,c1.ResPhone2, " & _
                         " creq.OtherAdr1, creq.OtherAdr2, creq.OtherAdr3, creq.OtherAdr4, creq.OtherClientCity, Creq.OtherEmail,c1.CellPhone,creq.ResponseAuto " & _
                         " from accounts a " & _
                         " ,CustomerCardRequest Creq " & _
                         " Left Outer join CustomerCardResponse CRes on cres.Auto = cReq.ResponseAuto,customer c1 " & _
                         " where " & IIf(mCardnumber <> 0, " cReq.CardNumber = '" & mCardnumber.Replace("'", "''") & "'", " a.acno = " & pAcno & "  ") _
                          & " And a.Acno = creq.AcNo and cReq.CardProdStatus=100 And c1.code = Creq.CustNo " & _
                         " and isnull(cReq.status,0) <>9 "

            mdt = OpenDataTable(mDateString, TableName, True)
            If mdt.Rows.Count = 0 Then
                Return ""
            ElseIf mdt.Rows.Count > 0 Then
                ' Columns come out in select-list order with null written as empty text, so
                ' callers split on ^ by position: values A, null, B give A^^B. Only the first row
                ' is read.
                For i As Integer = 0 To mdt.Columns.Count - 1
                    If i = 0 Then
                        str = IIf(IsDBNull(mdt.Rows(0).Item(i)), "", mdt.Rows(0).Item(i))
                    Else
                        str = str & "^" & IIf(IsDBNull(mdt.Rows(0).Item(i)), "", mdt.Rows(0).Item(i))
                    End If
                Next i
            End If
            Return str
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitDetailsList", gModuleName, True)
        End Try
    End Function

End Class
