' Manages loan-collection assignment lists kept in three tables, picked by a type code: 1 is
' AssignmentListCaller, 2 is AssignmentListFieldOfficer and 3 is AssignmentListCollector. Any
' other code leaves the table name empty in the built SQL. Rows move by status.
' GetListForAssignment lists status 1 rows, and MarkAssignment moves one to 2.
' GetListForReAssignment lists status 2 rows, and MarkReAssignment copies one into a new row and
' sets the old one to 12. GetUserListByType supplies the users that can be assigned, and
' GetAssignmentSummary counts status 2 rows per user.
Option Explicit On


Public Class dLoanCollectionRecovery
    Inherits DataCommon

    Protected Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dLoanCollectionRecoery"

    Public Function GetListForAssignment(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, _
                        ByVal pLoanCollectionType As Int16) As DataTable
        Dim rs As DataTable
        Dim pTableName As String = String.Empty
        Dim sQuery As String
        Try
            Select Case pLoanCollectionType
                Case 1
                    pTableName = "AssignmentListCaller"
                Case 2
                    pTableName = "AssignmentListFieldOfficer"
                Case 3
                    pTableName = "AssignmentListCollector"
            End Select
            ' Joins list rows to their accounts and customers. Industry and occupation
            ' descriptions come through outer joins limited to LangId EN-US, compared in upper
            ' case, so they are null when missing. Only status 1 rows of accounts in the branch
            ' whose status is null or not 9 are returned. AssigntoAlpha and AssignByAlpha are
            ' empty strings, which gives the result the same columns as GetListForReAssignment.
            sQuery = "select l.*,cu.code,cu.name,o.Descr as OccupationName,I.descr as IndustryName, " & _
                        "cu.ResPhone1,cu.ResPhone2, cu.ResCity,cu.OffPhone1,cu.OffPhone2,cu.CellPhone,cu.Designation,cu.office,cu.OffCity,'' as AssigntoAlpha,'' as AssignByAlpha" & _
                        " from  " & pTableName & " l, Accounts a left outer join Accountcodes ac on a.Acno=ac.Acno left outer join " & _
                        "Industry I on ac.Industry=I.code and upper(I.LangId)='EN-US', " & _
                        " Customer cu left outer join occupation o on cu.Occupation=o.code" & _
                        " and upper(o.LangId)='EN-US' " & _
                        " where l.status=1 and l.acno=a.Acno and a.CustomerNumber=cu.Code and " & _
                         GetIsNullForSQL() & "(a.status,0)<>9 " & _
                         " and a.branchcode=" & pBranchCode & " order by l.acno"
            rs = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAssignment", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetListForReAssignment(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, ByVal pLoanCollectionType As Int16, ByVal pCondition As String) As DataTable
        Dim rs As DataTable
        Dim pTableName As String = String.Empty
        Dim sQuery As String
        Try
            Select Case pLoanCollectionType
                Case 1
                    pTableName = "AssignmentListCaller"
                Case 2
                    pTableName = "AssignmentListFieldOfficer"
                Case 3
                    pTableName = "AssignmentListCollector"
            End Select
            ' Same shape as GetListForAssignment, but for status 2 rows, with assignee and
            ' assigner alphacodes from two outer joins to users. These are null when no user
            ' matches. pCondition is pasted between the branch filter and ORDER BY, so it must be
            ' empty or a valid continuation such as one starting with AND.
            sQuery = "select l.*,cu.code,cu.name,o.Descr as OccupationName,I.descr as IndustryName, " & _
                        "cu.ResPhone1,cu.ResPhone2, cu.ResCity,cu.OffPhone1,cu.OffPhone2,cu.CellPhone,cu.Designation,cu.office,cu.OffCity,u1.alphacode as AssigntoAlpha,u2.alphacode as AssignByAlpha" & _
                        " from  " & pTableName & " l left outer join users u1 on l.assignto=u1.Code left outer join users u2 on l.assignby=u2.Code," & _
                          "  Accounts a left outer join Accountcodes ac on a.Acno=ac.Acno left outer join " & _
                        "Industry I on ac.Industry=I.code and upper(I.LangId)='EN-US', " & _
                        " Customer cu left outer join occupation o on cu.Occupation=o.code and upper(o.LangId)='EN-US' " & _
                        " where l.status=2 and l.acno=a.Acno and a.CustomerNumber=cu.Code and " & _
                         GetIsNullForSQL() & "(a.status,0)<>9  and a.branchcode=" & pBranchCode & " " & _
                      pCondition & " order by l.acno"
            rs = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForReAssignment", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function GetUserListByType(ByVal pBranchCode As Integer, ByVal pLoanCollectionType As Int16) As DataTable
        Dim rs As DataTable
        Dim pTableName As String = String.Empty
        Dim sQuery As String
        Try
            ' Returns code, alphacode and name for users in the branch whose LoanCollectType
            ' equals the type code. Users must be authorised, with indicator neither 99 nor 9 and
            ' disabled null or 0. The code column is the value stored in Assignto.
            sQuery = "select code,alphacode,name" & _
                        " from users" & _
                        " where authorised=1 and indicator<>99 " & _
                        " and branchcode=" & pBranchCode & " and indicator<>9 " & _
                        " and (disabled is null or disabled=0) and LoanCollectType=" & pLoanCollectionType & _
                        " order by alphacode"
            rs = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUserListByType", gModuleName, True)
        End Try
        Return rs
    End Function

    Public Function MarkAssignment(ByVal pAuto As Integer, ByVal pAssignTo As Integer, ByVal pPriority As Int16, ByVal pOperator As Integer, ByVal pWorkingDate As Date, ByVal pLoanCollectionType As Int16) As Boolean
        Dim pTableName As String = String.Empty
        Dim sQuery As String
        Try
            Select Case pLoanCollectionType
                Case 1
                    pTableName = "AssignmentListCaller"
                Case 2
                    pTableName = "AssignmentListFieldOfficer"
                Case 3
                    pTableName = "AssignmentListCollector"
            End Select
            ' The Status=1 guard leaves rows that are already assigned untouched. The method still
            ' returns True when no row matched, since the result of ExecuteQuery is not checked.
            sQuery = "Update " & pTableName & " set Status=2,Assignto=" & pAssignTo & _
                        ",AssignBy=" & pOperator & ",AsignDate='" & GetDateStringForSQL(pWorkingDate, False) & _
                          "',jobpriority=" & pPriority & " where Auto=" & pAuto & " and Status=1"
            ExecuteQuery(sQuery, True, 180)

            'This update script has been updated to take care of the 
            'situation where Batchid has not been updated by the SDI for
            'a newly-uploaded list.
            sQuery = "Update " & pTableName & " set BatchId=Auto where (BatchId is null or BatchId = 0) and Auto=" & pAuto
            ExecuteQuery(sQuery, True, 180)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkAssignment", gModuleName, True)
        End Try
    End Function


    Public Function MarkReAssignment(ByVal pAuto As Integer, ByVal pAssignTo As Integer, ByVal pPriority As Int16, ByVal pOperator As Integer, ByVal pWorkingDate As Date, ByVal pLoanCollectionType As Int16) As Boolean
        Dim pTableName As String = String.Empty
        Dim sQuery As String
        Try
            Select Case pLoanCollectionType
                Case 1
                    pTableName = "AssignmentListCaller"
                Case 2
                    pTableName = "AssignmentListFieldOfficer"
                Case 3
                    pTableName = "AssignmentListCollector"
            End Select
            ' Copies the status 2 row into a new row with the new assignee, operator, working date
            ' and priority. Status and Batchid are kept, and PrevAuto records the old Auto. The
            ' insert must come before the status 12 update, because it selects by Status=2 and
            ' would copy nothing afterwards.
            sQuery = "insert into " & pTableName & " (AcNo,Trndate,Balance,OverdueAmt,DueDate,DueInst,AssignFor,Status," & _
                            "AssignBy,Assignto,AsignDate,opr,jobpriority,Batchid,PrevAuto) " & _
                            " select AcNo,Trndate,Balance,OverdueAmt,DueDate,DueInst,AssignFor,Status," & _
                            pOperator & "," & pAssignTo & ",'" & GetDateStringForSQL(pWorkingDate, False) & "',opr," & pPriority & ",Batchid,Auto" & _
                        " from " & pTableName & " " & _
                        " where Auto=" & pAuto & " and Status=2"
            ExecuteQuery(sQuery, True, 180)

            ' Status 12 drops the old row from the status 2 listings and from the summary counts.
            sQuery = "Update " & pTableName & " Set Status=12 where Auto=" & pAuto & " and Status=2"
            ExecuteQuery(sQuery, True, 180)
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkReAssignment", gModuleName, True)
        End Try
    End Function

    Public Function GetAssignmentSummary(ByVal pBranchCode As Integer, ByVal pWorkingDate As Date, _
                        ByVal pLoanCollectionType As Int16) As DataTable
        Dim rs As DataTable
        Dim pTableName As String = String.Empty
        Dim sQuery As String
        Try
            Select Case pLoanCollectionType
                Case 1
                    pTableName = "AssignmentListCaller"
                Case 2
                    pTableName = "AssignmentListFieldOfficer"
                Case 3
                    pTableName = "AssignmentListCollector"
            End Select
            ' Groups by users in the branch who have status 2 rows, so users with none do not
            ' appear. The branch is the user's, not the account's. For example, a user with 5
            ' status 2 rows, 2 of them with AsignDate on the working date, gets TotalAssignements
            ' 5 and TodayAssignements 2.
            sQuery = "Select u.code,U.AlphaCode,Count(Auto) as TotalAssignements, " & _
                        " (Select Count(Auto) as TodayAssignment from " & pTableName & _
                        " where Assignto=u.code and Status=2 and AsignDate='" & _
                          GetDateStringForSQL(pWorkingDate, False) & "') TodayAssignements" & _
                          " From Users u, " & pTableName & " l where u.Code=l.Assignto" & _
                          " and l.Status=2 and U.branchcode=" & pBranchCode & _
                          " group by u.code,u.AlphaCode"
            rs = OpenDataTable(sQuery, "", True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAssignmentSummary", gModuleName, True)
        End Try
        Return rs
    End Function

End Class
