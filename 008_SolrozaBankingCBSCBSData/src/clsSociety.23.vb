' Supplies lookup tables for society, deposit-mapping and loan-type screens: each public method
' builds a SQL query, passes it to OpenDataTable and returns the resulting DataTable. Any
' exception is rethrown as the value returned by LANVOVEXError, tagged with the method name and
' g_modName. GetGLPLAccountForDepositMap first reads the deposit mapping so it can exclude
' already-mapped GL/PL accounts from the branch list, and GetLoanTypeHeader validates its optional
' base-type filter through ToNumericList before putting it into SQL.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports System.Web
Imports System.Web.UI.WebControls
Imports Solroza.Banking.CBS.Enums

Partial Public Class clsSociety
    Inherits clsCommon


    Private Enum repType
        PrevOpBal = 1
        PrevNoOfAc = 2
        TodayCrBal = 3
        TodayNoOfAcOpen = 4
        TodayDrBal = 5
        TodayNoOFAcClose = 6
        ClosingBalance = 7
    End Enum

    ''' <summary>
    ''' Returns branch GL/PL accounts that are not yet used as glplacno in depositsubmap; for map
    ''' rows "401", "" and "405" the list becomes "401,405" and the query adds "not in (401,405)".
    ''' </summary>
    Public Function GetGLPLAccountForDepositMap(ByVal BranchId As Int16) As DataTable
        Try
            Dim dtDepositMap As DataTable
            Dim strPL As String
            Dim ctr As Integer
            Dim dtexcludeSubsidyAlloc As DataTable

            dtDepositMap = New DataTable
            dtDepositMap = OpenDataTable("select glplacno from depositsubmap", "", True)
            If dtDepositMap.Rows.Count > 0 Then
                For ctr = 0 To dtDepositMap.Rows.Count - 1
                    ' Blank glplacno values are skipped so the IN list gets no empty entries.
                    If dtDepositMap.Rows(ctr)("glplacno") <> "" Then
                        strPL = strPL & (dtDepositMap.Rows(ctr)("glplacno") & ",")
                    End If
                Next
            End If
            If strPL <> "" Then
                ' Removes the trailing comma left by the loop, turning "401,405," into "401,405".
                strPL = Microsoft.VisualBasic.Left(strPL, strPL.Length - 1)
            End If


            ' With no mapped accounts the NOT IN clause is left out, since an empty "not in ()" is
            ' not valid SQL.
            If strPL <> "" Then
                dtexcludeSubsidyAlloc = OpenDataTable("select br.acno,am.name  from branchglpl Br,Accounts Am where br.acno =am.Acno" & _
                                       " and br.BranchCode  =" & BranchId & " and br.acno not in (" & strPL & ") order by br.acno", "", True)
                Return dtexcludeSubsidyAlloc
            Else
                Return OpenDataTable("select br.acno,am.name  from branchglpl Br,Accounts Am where br.acno =am.Acno" & _
                                       " and br.BranchCode  =" & BranchId & " order by br.acno", "", True)
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetGLPLAccountForDepositMap", g_modName, True)
        End Try
    End Function

    Public Function GetSocietyCustomerList() As DataTable
        Try
            Dim strReqQry As String
            ''Changed for BaseType 6 Society
            strReqQry = "Select Code as AlphaCode, Name as AccountName, Code From Customer where BaseType = " & BaseTypeEnum.SOCIETYAC & " Order By Code"
            Return OpenDataTable(strReqQry, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetSocietyCustomerList", g_modName, True)
        End Try
    End Function
    Public Function GetDepositMap() As DataTable
        Dim strReqQry As String

        Try
            strReqQry = "select grpcode,grpname from depositmainmap order by grpcode"
            Return OpenDataTable(strReqQry, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetDepositMap", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' An empty mBaseType returns every mapping; otherwise a comma-separated list such as "3,6"
    ''' limits a.basetype, after ToNumericList normalises it.
    ''' </summary>
    Public Function GetLoanTypeHeader(Optional ByVal mBaseType As String = "") As DataTable
        Dim strSQL As String
        Try
            If mBaseType = "" Then
                strSQL = "select a.*,b.accountname,c.descr  from actypemap a,accounttype b,loantypeheader c " & _
                      " where a.code=b.code and a.mapcode=c.code order by a.code"
            Else
                strSQL = "select a.*,b.accountname,c.descr  from actypemap a,accounttype b,loantypeheader c " & _
                    " where a.code=b.code and a.mapcode=c.code and a.basetype in (" & ToNumericList(mBaseType) & ") order by a.code"
            End If

            Return OpenDataTable(strSQL, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetLoanTypeHeader", g_modName, True)
        End Try
    End Function

    ''' <summary>
    ''' Splits on commas, trims spaces and single quotes from each part, parses it as Long and
    ''' writes it back in invariant culture, so "'3', 6" becomes "3,6"; an empty or non-numeric
    ''' part, as in "3,,6", throws ArgumentException for mBaseType.
    ''' </summary>
    Private Function ToNumericList(ByVal mList As String) As String
        Dim parts() As String = mList.Split(","c)
        For i As Integer = 0 To parts.Length - 1
            Dim value As Long
            If Not Long.TryParse(parts(i).Trim().Trim("'"c).Trim(), value) Then
                Throw New ArgumentException("Invalid base type list", "mBaseType")
            End If
            parts(i) = value.ToString(System.Globalization.CultureInfo.InvariantCulture)
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' By default all loan types found are returned; passing False adds a filter on the purpose
    ''' description.
    ''' </summary>
    Public Function GetPurpose(Optional ByVal mNull As Boolean = True) As DataTable
        Dim strSQL As String
        Try

            ' The inner query links account types to loan type headers through actypemap and to
            ' the purpose codes of accounts, keeping only purposes above zero that match a Purpose
            ' row; the outer levels reduce this to distinct loan type code and description pairs.
            strSQL = "select distinct  a.typecode,a.descr from (  select distinct purpose,typecode,Descr,purposeDesc from" & _
                                " ( select distinct ac.purpose,p.descr as PurposeDesc, " & _
                                " a.code,a.alphacode,a.accountname,c.code as TypeCode,c.Descr from accounttype a,actypeMap b,LoantypeHeader c, " & _
                                " Accounts d,Purpose p  , Accountcodes ac Where (d.acno = ac.acno And a.code = b.code And b.mapcode = c.code " & _
                                " And a.code = d.AcType) and ac.purpose=p.code and ac.purpose>0 ) a ) a"
            ' The WHERE clause refers to the outermost alias a, which still carries the
            ' purposeDesc column from the middle query.
            If mNull = False Then
                strSQL = strSQL & " where a.purposedesc is not null"
            End If

            Return OpenDataTable(strSQL, "", True)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetPurpose", g_modName, True)
        End Try

    End Function

End Class
