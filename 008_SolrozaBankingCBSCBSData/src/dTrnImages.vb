' Stores the person details and image file names captured for a transaction, keyed by branchcode,
' trndate and auto, with RecNo as a number running across the whole table. InsertUpdateRecord
' numbers new rows from GetNextRecNo, which adds one to the table's highest RecNo. The other
' methods look rows up by key, by RecNo, by part of a name, by a built set of identity criteria,
' or by an exact match on all identity fields. Text inputs are upper-cased with quotes doubled and
' compared with UPPER of the column, so matching ignores case.
Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class dTrnImages
    Inherits DataCommon

    Private Const TableName As String = "TrnImages"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dTrnImages"

    ''' <summary>
    ''' CStr turns a missing sQuery into an empty string, so the default builds the key query; given
    ''' text is run as is and is not written back.
    ''' </summary>
    Public Function GetRecord(ByVal iBranchCode As Integer, ByRef iTrndate As Object, ByRef iAuto As Integer, Optional ByRef sQuery As Object = Nothing) As DataTable
        Dim oData As New DataTable
        Dim sSQL As String
        Try
            If String.IsNullOrEmpty(CStr(sQuery)) Then
                sSQL = "select branchcode, trndate, auto, acno, personname, filename, trntime,birthyear, nicnumber, passportno, refautono, PassportFileName,NicFileName,RecNo from trnimages where branchcode = " & iBranchCode & " and trndate = '" & GetDateStringForSQL(CDate(iTrndate), False) & "' and Auto = " & iAuto
            Else
                sSQL = CStr(sQuery)
            End If
            oData = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
        Return oData
    End Function

    ''' <summary>
    ''' Matches any name containing the text; an empty string becomes '%%' and returns every row
    ''' with a non-null personname. The N prefix makes the literal Unicode.
    ''' </summary>
    Public Function GetListSearchPersonName(ByVal iPersonName As String) As DataTable
        Try
            Dim sSQL As String
            sSQL = "select branchcode, trndate, auto, acno, personname, filename, trntime,birthyear, nicnumber, passportno, refautono,PassportFileName,NicFileName,RecNo from trnimages where UPPER(personname) like N'%" & iPersonName.Replace("'", "''").ToUpper & "%'"
            Return OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListSearchPersonName", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Adds optional criteria to a name-contains filter that always applies. Birth year, NIC and
    ''' passport each give a fragment. With JCOr the fragment opens a parenthesis and ends in " Or
    ''' ", leaving the group open for the next term; otherwise it is closed and ends in ") And ". A
    ''' fragment is used only when its value is non-zero or non-empty.
    ''' </summary>
    Public Function GetListBySpecificCriteria(ByVal iPersonName As String, ByVal pBirthYear As Short, ByVal pBirthYrCnd As Short, _
    ByVal pNicNumber As String, ByVal pNicNumberCnd As Short, ByVal pPassportNo As String, ByVal pPassportNoCnd As Short, _
    ByVal pBrCode As Short, ByVal pStDate As Object, ByVal pEndDate As Object) As DataTable
        Dim strCri As String
        Dim strOBirthYear As String, strONicNumber As String, strOPassportNo As String
        Dim strSql As String
        Try

            strSql = String.Empty
            strCri = String.Empty

            'get  operator type for  fields conditions 
            If pBirthYrCnd = JoinCondEnum.JCOr Then
                strOBirthYear = "(BirthYear=" & pBirthYear & " Or "
            Else
                strOBirthYear = "(BirthYear=" & pBirthYear & ") And "
            End If
            If pNicNumberCnd = JoinCondEnum.JCOr Then
                strONicNumber = "(UPPER(NicNumber)='" & pNicNumber.Replace("'", "''").ToUpper & "' Or "
            Else
                strONicNumber = "(UPPER(NicNumber)='" & pNicNumber.Replace("'", "''").ToUpper & "') And "
            End If
            If pPassportNoCnd = JoinCondEnum.JCOr Then
                strOPassportNo = "(UPPER(PassportNo)='" & pPassportNo.Replace("'", "''").ToUpper & "' Or "
            Else
                strOPassportNo = "(UPPER(PassportNo)='" & pPassportNo.Replace("'", "''").ToUpper & "') And "
            End If

            'set fields conditions based on entered parameter
            If pBirthYear <> 0 Then
                strCri = strOBirthYear
            End If


            If pNicNumber <> "" Then
                ' After an open Or group, the next fragment drops its leading parenthesis so that
                ' it joins that group.
                If UCase(Trim(Right(strCri, 4))) = "OR" Then
                    If strONicNumber.Trim <> "" Then
                        strCri = strCri & strONicNumber.Substring(1, strONicNumber.Length - 1)
                    End If
                Else
                    strCri = strCri & strONicNumber
                End If
            End If

            If pPassportNo <> "" Then
                If UCase(Trim(Right(strCri, 4))) = "OR" Then
                    If strOPassportNo.Trim <> "" Then
                        strCri = strCri & strOPassportNo.Substring(1, strOPassportNo.Length - 1)
                    End If
                Else
                    strCri = strCri & strOPassportNo
                End If
            End If

            ' Settles the trailing connector. After And, the branch test is appended, or the last
            ' four characters "And " are cut. After Or, the branch closes the group, or " Or " is
            ' cut and a parenthesis added. Birth year 1980 with Or, NIC AB1 with And, and branch 0
            ' give "(BirthYear=1980 Or UPPER(NicNumber)='AB1') ".
            If UCase(Trim(Right(strCri, 4))) = "AND" Then
                If pBrCode > 0 Then
                    strCri = strCri & " (BranchCode=" & pBrCode & ")"
                Else
                    strCri = Left(strCri, Len(strCri) - 4)
                End If
            ElseIf UCase(Trim(Right(strCri, 4))) = "OR" Then
                If pBrCode > 0 Then
                    strCri = strCri & " BranchCode=" & pBrCode & ")"
                Else
                    strCri = Left(strCri, Len(strCri) - 4) & ")"
                End If
            End If

            strSql = "select branchcode, trndate, auto, acno, personname, filename, trntime, birthyear, nicnumber, passportno, refautono,PassportFileName,NicFileName,RecNo from trnimages where UPPER(personname) like N'%" & iPersonName.Replace("'", "''").ToUpper & "%'"
            If strCri <> "" Then
                strSql = strSql & " And " & strCri
            End If
            ' The date span applies only when IsDateNull reports both dates present; with just
            ' one, no date filter is added.
            If IsDateNull(pStDate) = False AndAlso IsDateNull(pEndDate) = False Then
                strSql = strSql & " And trndate between '" & GetDateStringForSQL(CDate(pStDate), False) & "' and '" & GetDateStringForSQL(CDate(pEndDate), False) & "'"
            End If
            Return OpenDataTable(strSql, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListBySpecificCriteria", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The first added row takes GetNextRecNo and later added rows follow one by one, so a highest
    ''' RecNo of 57 gives new rows 58, 59 and so on.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim bln As Boolean = False
        Dim lNextRecNo As Long
        Dim dr As DataRow
        Try

            lNextRecNo = 0
            For Each dr In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    If lNextRecNo = 0 Then lNextRecNo = GetNextRecNo()
                    dr("RecNo") = lNextRecNo
                    lNextRecNo += 1
                End If
            Next
            bln = UpdateDataTable(dt)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
        Return bln
    End Function

    ''' <summary>
    ''' Here sQuery is ByVal, so the query used is not handed back.
    ''' </summary>
    Public Function GetRecordByRecNo(ByVal pRecNo As Long, Optional ByVal sQuery As String = "") As DataTable
        Dim sSQL As String
        Dim rsOpen As New DataTable
        Try
            If String.IsNullOrEmpty(sQuery) Then
                sSQL = "select branchcode, trndate, auto, acno, personname, filename, trntime,birthyear, nicnumber, passportno, refautono, PassportFileName,NicFileName,RecNo from trnimages where recno=" & pRecNo
            Else
                sSQL = sQuery
            End If
            rsOpen = OpenDataTable(sSQL, TableName, True)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByRecNo", gModuleName, True)
        End Try
        Return rsOpen
    End Function

    ''' <summary>
    ''' The maximum is over the whole table, not one branch or date; an empty table gives a null
    ''' maximum and so 1, as does a missing result.
    ''' </summary>
    Private Function GetNextRecNo() As Long
        Try
            Dim rsOpen As DataTable
            rsOpen = OpenDataTable("select max(recno)+ 1 as NewValue from TrnImages", "", True)
            If Not rsOpen Is Nothing AndAlso rsOpen.Rows.Count > 0 Then
                GetNextRecNo = CLng(IIf(IsDBNull(rsOpen.Rows(0)(0)), 1, rsOpen.Rows(0)(0)))
            Else
                GetNextRecNo = 1
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextRecNo", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds rows equal on name, birth year, NIC, passport and branch. Nulls are read as '' or 0
    ''' through the function from GetIsNullForSQL, so passing 0 or an empty string matches rows
    ''' where that field is null as well as rows holding that value.
    ''' </summary>
    Public Function GetList(ByVal iPersonName As String, ByVal pBirthYear As Short, _
                                ByVal pNicNumber As String, ByVal pPassportNo As String, ByVal pBrCode As Short) As DataTable
        Dim sSQL As String
        Try
            sSQL = String.Empty
            sSQL = sSQL & "select branchcode, trndate, auto, acno, personname, filename, trntime, birthyear, nicnumber, passportno, refautono,PassportFileName,NicFileName,RecNo from trnimages "

            sSQL = sSQL & " where UPPER(" & GetIsNullForSQL() & "(personname,''))='" & iPersonName.Replace("'", "''").ToUpper & "'"
            sSQL = sSQL & " and " & GetIsNullForSQL() & "(BirthYear,0)=" & pBirthYear
            sSQL = sSQL & " and UPPER(" & GetIsNullForSQL() & "(NICNumber,''))='" & pNicNumber.Replace("'", "''").ToUpper & "'"
            sSQL = sSQL & " and UPPER(" & GetIsNullForSQL() & "(PassportNo,''))='" & pPassportNo.Replace("'", "''").ToUpper & "'"
            sSQL = sSQL & " and BranchCode=" & pBrCode

            Return OpenDataTable(sSQL, TableName, True)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

End Class
