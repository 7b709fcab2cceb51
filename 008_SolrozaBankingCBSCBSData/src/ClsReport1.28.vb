' Builds a Crystal report listing, for a range of account numbers, each document mapped to an
' account's security nature and whether it has been received. GetDocumentReg checks the range,
' then builds one SQL query as a string. That query has one part for accounts with receipt records
' and, unless only received documents are wanted, a second part joined by Union All for accounts
' with none. The rows are read into a DataTable and bound to report 114, loaded through
' clsCallReport, and header text is filled in. blndata tells the caller whether a report was
' produced.
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Imports Solroza.Banking.CBS.Enums.EnumClass


Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports Microsoft.VisualBasic
Imports System.Data.OracleClient
Partial Public Class ClsReport1
    Inherits clsCommon

#Region "AdditionalReports"

#Region "Report Related to Advances"
#Region "Reports are given below"
    
    ''' <summary>
    ''' Returns the bound ReportDocument, or Nothing with blndata False when the range is reversed,
    ''' no rows match or the report file fails to load. docRec selects received documents (1),
    ''' pending ones (2) or both (any other value).
    ''' </summary>
    Public Function GetDocumentReg(ByRef blndata As Boolean, ByVal mbranchcode As Integer, ByVal mStAcNo As Double, ByVal mEnAcNo As Double, ByVal mWorkingDate As Date, ByVal UserID As String, ByVal TerminalId As Integer, Optional ByVal docRec As Int16 = 0) As ReportDocument


        Dim oCallReport As New clsCallReport

        Dim mCondition As String = ""

        Dim oData As DataTable

        oData = New DataTable

        Try

            ' A reversed range such as 500 to 100 returns at once, before any query is run.
            If Val(CStr(mStAcNo)) > Val(CStr(mEnAcNo)) Then
                blndata = False
                Return Nothing
            End If

            ' The filter is added only to the first part of the query; 3 or the default 0 leaves
            ' it empty, so both Y and N rows are listed.
            Select Case docRec
                Case 1
                    mCondition = " and a.Docrec = 'Y' "
                Case 2
                    mCondition = " and a.Docrec = 'N' "
                Case 3

            End Select

            Dim mQry As String
            ' Starts from documentReceivemaster rows in the range and pairs each with the
            ' documents mapped to the same security nature. Null slots among Document1Id to
            ' Document20Id become 0. A document is marked Y when a receipt row exists for that
            ' account, document code and security nature, otherwise N. Accounts with status 9 are
            ' left out.
            mQry = "select a.acno, c.name,b.description, d.alphacode as opr, e.alphacode as spr,at.AlphaCode,at.CurrencyCode,  a.LimitNo,a.SecurityNature  , a.Docrec, ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin from " & _
                "(Select distinct a.Auto as DocumentCode, " & _
                " A.Description, " & _
                " d.LimitNo, d.SecurityNature ," & _
                " D.Acno , " & _
                " Case When " & GetIsNullForSQL() & "((Select distinct dr.DocumentCode from documentReceivemaster  dr" & _
                " where dr.acno = d.acno and dr.documentcode= A.Auto and dr.securitynature = d.Securitynature),0) = 0 then 'N' else 'Y'  end as DocRec" & _
                " from documentReceivemaster d ,(Select M.Auto, D.SecurityNature, M.Description  from DocumentMasterMapping D, DocumentMaster M" & _
                " where  M.Auto in (" & GetIsNullForSQL() & "(Document1Id,0),  " & _
                GetIsNullForSQL() & "(Document2Id,0), " & _
                GetIsNullForSQL() & "(Document3Id,0), " & _
                GetIsNullForSQL() & "(Document4Id,0), " & _
                GetIsNullForSQL() & "(Document5Id,0),  " & _
                GetIsNullForSQL() & "(Document6Id,0), " & _
                GetIsNullForSQL() & "(Document7Id,0), " & _
                GetIsNullForSQL() & "(Document8Id,0) , " & _
                GetIsNullForSQL() & "(Document9Id,0) ,  " & _
                GetIsNullForSQL() & "(Document10Id,0)," & _
                GetIsNullForSQL() & "(Document11Id,0)," & _
                GetIsNullForSQL() & "(Document12Id,0), " & _
                GetIsNullForSQL() & "(Document13Id,0) ,  " & _
                GetIsNullForSQL() & "(Document14Id,0) , " & _
                GetIsNullForSQL() & "(Document15Id,0), " & _
                GetIsNullForSQL() & "(Document16Id,0), " & _
                GetIsNullForSQL() & "(Document17Id,0),  " & _
                GetIsNullForSQL() & "(Document18Id,0) , " & _
                GetIsNullForSQL() & "(Document19Id,0) , " & _
                GetIsNullForSQL() & "(Document20Id,0) )) a where d.sECURITYNATURE =  a.SecurityNature And" & _
                " D.Acno between " & mStAcNo & " And " & mEnAcNo & ") a,documentmaster b,accounts c, " & _
                " users d, users e," & _
                "AccountType at,Customer CM Where a.documentcode = b.Auto And a.acno = c.acno And at.code = c.Actype  And at.CurrencyCode = c.CurrencyCode and c.operator = d.code and c.supervisor = e.code and c.customernumber = cm.code  and a.acno between " & mStAcNo & " and " & mEnAcNo & mCondition & "  and " & GetIsNullForSQL() & "(c.status,0) <> 9 "


            ' Adds accounts in the range that have no documentReceivemaster row at all, taking
            ' their documents from the security codes of their limitaccount rows whose status is
            ' not 9. LimitNo is fixed at 0. Because no receipt rows exist for these accounts, each
            ' row comes out N, so docRec 2 keeps them and only docRec 1 skips this part. For
            ' example, an account with one active limit whose security code maps to three
            ' documents adds three N rows.
            If docRec <> 1 Then
                mQry = mQry & " Union All select a.acno, c.name,b.description, d.alphacode as opr, e.alphacode as spr,at.AlphaCode,at.CurrencyCode,  0  as LimitNo,a.SecurityNature  , a.Docrec,ResAddress1,ResAddress2,ResAddress3,ResCity,ResPin   from accounts c " & _
                " left outer join  (Select distinct a.Auto as DocumentCode, " & _
                " A.Description,a.SecurityNature," & _
                " ac.Acno ,   " & _
                " Case When " & GetIsNullForSQL() & _
                "((Select distinct dr.DocumentCode from documentReceivemaster   dr" & _
                " where dr.acno = ac.acno and dr.documentcode= A.Auto and dr.securitynature = a.Securitynature),0) = 0 then 'N' else 'Y'    end as DocRec" & _
                " from accounts ac  " & _
                " left outer join  (Select M.Auto, D.SecurityNature, M.Description  from DocumentMasterMapping D, DocumentMaster M   " & _
                " where  M.Auto in (" & GetIsNullForSQL() & "(Document1Id,0),  " & _
                GetIsNullForSQL() & "(Document2Id,0), " & _
                GetIsNullForSQL() & "(Document3Id,0),   " & _
                GetIsNullForSQL() & "(Document4Id,0), " & _
                GetIsNullForSQL() & "(Document5Id,0),  " & _
                GetIsNullForSQL() & "(Document6Id,0), " & _
                GetIsNullForSQL() & "(Document7Id,0),   " & _
                GetIsNullForSQL() & "(Document8Id,0) , " & _
                GetIsNullForSQL() & "(Document9Id,0) , " & _
                GetIsNullForSQL() & "(Document10Id,0)," & _
                GetIsNullForSQL() & "(Document11Id,0),  " & _
                GetIsNullForSQL() & "(Document12Id,0), " & _
                GetIsNullForSQL() & "(Document13Id,0) , " & _
                GetIsNullForSQL() & "(Document14Id,0) , " & _
                GetIsNullForSQL() & "(Document15Id,0),   " & _
                GetIsNullForSQL() & "(Document16Id,0), " & _
                GetIsNullForSQL() & "(Document17Id,0), " & _
                GetIsNullForSQL() & "(Document18Id,0) , " & _
                GetIsNullForSQL() & "(Document19Id,0) ,   " & _
                GetIsNullForSQL() & "(Document20Id,0) )) a on a.SecurityNature  in (select securitycode from limitaccount where acno = ac.Acno and " & GetIsNullForSQL() & "(status,0)<>9)" & _
                " where ac.Acno between " & mStAcNo & " and " & mEnAcNo & " and " & GetIsNullForSQL() & "(ac.Status,0) <> 9 and ac.Acno not in (select acno from documentReceivemaster where acno between  " & mStAcNo & " and " & mEnAcNo & " ) ) a on a.acno = c.acno , documentmaster b,users d, users e,AccountType at,Customer CM " & _
                " Where a.documentcode = b.Auto And at.code = c.Actype And at.CurrencyCode = c.CurrencyCode  and c.operator = d.code and c.supervisor = e.code and c.customernumber = cm.code   and c.acno between " & mStAcNo & " and " & mEnAcNo & "  and " & GetIsNullForSQL() & "(c.status,0) <> 9 "
            End If

            ' The combined result is sorted by account number, using the bare column name for
            ' Oracle and the alias-qualified name for other databases.
            If DBType = DataBaseTypeEnum.Oracle Then
                mQry = mQry & " order by acno "
            Else
                mQry = mQry & " order by a.acno "
            End If

            ' The full query text is written to the log, including the account range.
            AddToLog("GetDocumentReg", mQry)

            ' An empty result returns before any report file is loaded.
            oData = OpenDataTable(mQry, "", True)
            If oData.Rows.Count <= 0 Then
                blndata = False
                Return Nothing
            End If

            ' Loads report 114 in CRY format; if loading fails the caller gets Nothing and blndata
            ' False.
            If oCallReport.GetReport(114, RptFileTypeEnum.CRY, True) = True Then
                With oCallReport.m_Report
                    ' The first report table takes the query result, so its columns must keep the
                    ' names and order the report's fields expect.
                    .Database.Tables(0).SetDataSource(oData)
                    ' Header objects are set inside their own Try, so a missing or renamed object
                    ' is ignored and the report is still returned with its default text.
                    Try

                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtbrname"), TextObject).Text = gStrRepHeader

                        DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtuser"), TextObject).Text = UserID & " / " & TerminalId

                        Dim oText As TextObject = DirectCast(.ReportDefinition.Areas("PageHeaderArea1").Sections(0).ReportObjects("txtRepTitle"), TextObject)
                        ' The title repeats the account range as passed and gives the working date
                        ' in day/month/year form.
                        oText.Text = "Document Details Report For The A/c From " & mStAcNo & " To " & mEnAcNo & " As On " & mWorkingDate.ToString("dd/MM/yyyy")

                    Catch ex As Exception

                    End Try
                End With
                ' blndata becomes True only on this path, after the data has been bound.
                blndata = True ' data exists, display the report.
            Else
                blndata = False
                Return Nothing
            End If

            Return oCallReport.m_Report

        Catch ex As Exception
            ' Any other failure is wrapped by LANVOVEXError with the module name and rethrown, so
            ' blndata keeps whatever value it had before.
            Throw LANVOVEXError(ex, "", g_modName, True)
        End Try

    End Function

    

#End Region

#End Region

#End Region

End Class
