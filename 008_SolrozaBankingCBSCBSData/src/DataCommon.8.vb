' Date and lookup helpers for the partial DataCommon class, plus a few data-access routines that
' go through its shared connection helpers (cnOpen, cnClose, ExecuteScalar, OpenDataTable,
' GetDataAdapter). GetRegionDateMonthDescr depends on GetMonAndDate producing a "day/month/year"
' string, which it splits to pick a regional month name. UpdateDataTableForAccessLog must open the
' connection before building its adapter and always closes it in Finally. Every Try block wraps
' errors through LANVOVEXError, so callers receive that wrapped exception rather than the raw one.
Imports System.Data
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Web
Imports CS = Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient
Imports CBSTools
Imports Solroza.Banking.CBS.Common
Imports Solroza.Banking.CBS.Common.CrytoClass
Imports System.Data.Common
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports VstlCKBarcode128

Partial Public Class DataCommon

    ''' <summary>
    ''' Month numbers outside 1 to 12 give an empty string.
    ''' </summary>
    Public Function GetMonthName(ByVal intMonth As Integer, ByVal Abbreviate As Boolean) As String
        Dim sName As String
        Select Case intMonth
            Case 1
                sName = "January"
            Case 2
                sName = "February"
            Case 3
                sName = "March"
            Case 4
                sName = "April"
            Case 5
                sName = "May"
            Case 6
                sName = "June"
            Case 7
                sName = "July"
            Case 8
                sName = "August"
            Case 9
                sName = "September"
            Case 10
                sName = "October"
            Case 11
                sName = "November"
            Case 12
                sName = "December"
            Case Else
                sName = ""
        End Select
        ' The length check keeps Substring from running on the empty result, which is too short to
        ' cut. For example, 9 with Abbreviate gives "Sep".
        If sName.Trim.Length > 0 Then
            If Abbreviate Then sName = sName.Substring(0, 3)
        End If
        Return sName
    End Function

    ''' <summary>
    ''' Pushes the access-log rows in dt to the database, writing each new row's generated identity
    ''' back into its "Auto" column. pSQL, or "SELECT * FROM &lt;TableName&gt;" when pIsTableName is
    ''' True, only builds the adapter and its schema. Inserts always target dt.TableName.
    ''' </summary>
    Protected Function UpdateDataTableForAccessLog(ByRef dt As DataTable, ByVal pSQL As String, Optional ByVal pIsTableName As Boolean = False) As Boolean
        Dim sSQL As String
        Dim dbcmd As DbCommand
        Dim dbparam As DbParameter
        Dim daCurrent As DbDataAdapter
        Dim cb As DbCommandBuilder
        Try
            cnOpen()
            sSQL = pSQL
            If pIsTableName = True Then
                sSQL = "SELECT * FROM " & dt.TableName
            End If
            daCurrent = GetDataAdapter(sSQL)
            sSQL = ""

            ' This uses SQL Server syntax: named @p parameters and SCOPE_IDENTITY, which returns
            ' the identity created by this insert. The value is passed back through the output
            ' parameter @p11.
            dbcmd = GetDataCommand("INSERT INTO " & dt.TableName & " ([BranchCode], [FunctionID], [StartTime], [EndTime], [UserID], [TerminalID], [Status], [ClientIP], [MacAuto], [AppServerName]) VALUES (@p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10);SELECT @p11=SCOPE_IDENTITY();")
            dbparam = GetDBParameter(dbcmd, "@p1", System.Data.DbType.Int32, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "BranchCode"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p2", System.Data.DbType.Int32, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "FunctionID"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p3", System.Data.DbType.DateTime, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "StartTime"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p4", System.Data.DbType.DateTime, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "EndTime"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p5", System.Data.DbType.Int32, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "UserID"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p6", System.Data.DbType.Int32, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "TerminalID"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p7", System.Data.DbType.Int32, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "Status"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p8", System.Data.DbType.String, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "ClientIP"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p9", System.Data.DbType.Int32, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "MacAuto"
            dbcmd.Parameters.Add(dbparam)
            dbparam = GetDBParameter(dbcmd, "@p10", System.Data.DbType.String, Nothing, ParameterDirection.Input)
            dbparam.SourceColumn = "AppServerName"
            dbcmd.Parameters.Add(dbparam)
            ' Because this output parameter maps to SourceColumn "Auto", the adapter copies the
            ' new identity into that column of the inserted row.
            dbparam = GetDBParameter(dbcmd, "@p11", System.Data.DbType.Int32, Nothing, ParameterDirection.Output)
            dbparam.SourceColumn = "Auto"
            dbcmd.Parameters.Add(dbparam)
            daCurrent.InsertCommand = dbcmd
            ' With this off, rows keep their Added state until the explicit AcceptChanges call
            ' after Update. That call then marks the whole table unchanged in one step.
            daCurrent.AcceptChangesDuringUpdate = False

            ' This tells the adapter to read output parameters back into the row after each
            ' insert. Without it, "Auto" would stay unset.
            daCurrent.InsertCommand.UpdatedRowSource = UpdateRowSource.OutputParameters

            daCurrent.MissingSchemaAction = MissingSchemaAction.AddWithKey
            ' A command builder attached to the adapter generates any update or delete commands
            ' not set by hand. The explicit InsertCommand above is kept.
            cb = GetCommandBuilder(daCurrent)
            daCurrent.Update(dt)
            dt.AcceptChanges()
            Return True
        Catch ex As Exception
            ' The table name is added to the exception data before wrapping, so the failing table
            ' can be seen in the error.
            ex.Data.Add("TableName", dt.TableName)
            Throw LANVOVEXError(ex, "UpdateDataTableForAccessLog", "DataCommon", True)
        Finally
            ' The connection is closed on success and on failure, balancing the cnOpen at the
            ' start.
            cnClose()
            daCurrent = Nothing
            cb = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Uses Oracle-style syntax, reading NextVal from Dual. A DBNull result leaves lngID at its
    ''' default, so the function returns 0.
    ''' </summary>
    Public Function GetNextSequenceValue(ByVal SequenceName As String) As Integer
        Try
            Dim sSQL As String
            Dim objValue As Object
            Dim lngID As Integer
            sSQL = "SELECT " & SequenceName & ".NextVal From Dual"

            objValue = ExecuteScalar(sSQL, True)
            If Not IsDBNull(objValue) Then
                lngID = CInt(objValue)
            End If

            Return lngID
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextAutoNo", "DataCommon", True)
        End Try
    End Function



    ''' <summary>
    ''' Splits the "day/month/year" string from GetMonAndDate and maps the day and month to a
    ''' regional month name. Each name covers a span that crosses two Gregorian months. The checks
    ''' do not overlap, and together they cover every day of the year.
    ''' </summary>
    Public Function GetRegionDateMonthDescr(ByVal pDate As Date) As String
        Dim strMonSar As String

        Try
            Dim arrCurrDatePart() As String = GetMonAndDate(pDate).Split("/")
            Dim intCurrDate As Integer = CType(arrCurrDatePart(0), Integer)
            Dim intCurrMonth As Integer = CType(arrCurrDatePart(1), Integer)


            ' Each pair of checks covers one span. For example, 22 June gives "22/6/2024", so day
            ' 22 and month 6, which returns "Saratan". 20 June returns "Jaowza".
            If intCurrMonth = 3 And intCurrDate >= 20 Then
                strMonSar = "Hamal"
            End If
            If intCurrMonth = 4 And intCurrDate <= 20 Then
                strMonSar = "Hamal"
            End If
            If intCurrMonth = 4 And intCurrDate >= 21 Then
                strMonSar = "Sawer"
            End If
            If intCurrMonth = 5 And intCurrDate <= 21 Then
                strMonSar = "Sawer"
            End If
            If intCurrMonth = 5 And intCurrDate >= 22 Then
                strMonSar = "Jaowza"
            End If
            If intCurrMonth = 6 And intCurrDate <= 21 Then
                strMonSar = "Jaowza"
            End If
            If intCurrMonth = 6 And intCurrDate >= 22 Then
                strMonSar = "Saratan"
            End If

            If intCurrMonth = 7 And intCurrDate <= 22 Then
                strMonSar = "Saratan"
            End If

            If intCurrMonth = 7 And intCurrDate >= 23 Then
                strMonSar = "Asad"
            End If
            If intCurrMonth = 8 And intCurrDate <= 22 Then
                strMonSar = "Asad"
            End If

            If intCurrMonth = 8 And intCurrDate >= 23 Then
                strMonSar = "Sunbola"
            End If
            If intCurrMonth = 9 And intCurrDate <= 22 Then
                strMonSar = "Sunbola"
            End If

            If intCurrMonth = 9 And intCurrDate >= 23 Then
                strMonSar = "Mezan"
            End If
            If intCurrMonth = 10 And intCurrDate <= 22 Then
                strMonSar = "Mezan"
            End If
            If intCurrMonth = 10 And intCurrDate >= 23 Then
                strMonSar = "Aqrab"
            End If
            If intCurrMonth = 11 And intCurrDate <= 21 Then
                strMonSar = "Aqrab"
            End If
            If intCurrMonth = 11 And intCurrDate >= 22 Then
                strMonSar = "Quos"
            End If
            If intCurrMonth = 12 And intCurrDate <= 21 Then
                strMonSar = "Quos"
            End If
            If intCurrMonth = 12 And intCurrDate >= 22 Then
                strMonSar = "Jaddi"
            End If
            If intCurrMonth = 1 And intCurrDate <= 20 Then
                strMonSar = "Jaddi"
            End If
            If intCurrMonth = 1 And intCurrDate >= 21 Then
                strMonSar = "Dalwa"
            End If
            If intCurrMonth = 2 And intCurrDate <= 19 Then
                strMonSar = "Dalwa"
            End If
            If intCurrMonth = 2 And intCurrDate >= 20 Then
                strMonSar = "Hoot"
            End If
            If intCurrMonth = 3 And intCurrDate <= 19 Then
                strMonSar = "Hoot"
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMthlyTrnForDate", "DataCommom", True)
        End Try

        Return strMonSar

    End Function

    ''' <summary>
    ''' Builds "day/month/year" without zero padding, for example 5 March 2024 becomes "5/3/2024".
    ''' The caller reads parts by position, so this order must not change.
    ''' </summary>
    Function GetMonAndDate(ByVal pDate As Date) As String
        Dim strMonAndDate As String
        Dim strMonth, strDate, strYear As String
        Try

            strMonth = Month(pDate)
            strDate = CStr(pDate.Day)
            strYear = pDate.Year
            strMonAndDate = strDate + "/" + strMonth + "/" + strYear
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetMonAndDate", "DataCommom", True)
        End Try

        Return strMonAndDate
    End Function

    ''' <summary>
    ''' Sums the Amount values in interestmaster for one account where EffDate falls from
    ''' pIntGracePeriod days before pWorkingDate up to pWorkingDate, limited to intnature 1 and 2.
    ''' For example, a grace period of 3 with a working date of the 10th covers the 7th through the
    ''' 10th inclusive.
    ''' </summary>
    Public Function GetLastAppliedIntrestAmount(ByVal pAcNo As Double, ByVal pWorkingDate As Object, Optional ByVal pIntGracePeriod As Integer = 0) As Decimal

        Dim dtCurrent As DataTable
        Dim sSQL As String
        Try

            sSQL = "select sum(Amount) as IntAmount  from interestmaster" _
                & " where acno = " & pAcNo & " and EffDate between '" & DateAdd(DateInterval.Day, -1 * pIntGracePeriod, CDate(pWorkingDate)).ToString(SQLDATEFORMAT(False)) & "' and  '" _
                & CDate(pWorkingDate).ToString(SQLDATEFORMAT(False)) & "' and intnature in(1,2) "

            ' The third argument to OpenDataTable changes with the provider. OleDb passes False,
            ' and the other providers pass True.
            If DBType = CS.DataBaseTypeEnum.OleDb Then
                dtCurrent = OpenDataTable(sSQL, "interestmaster", False)
            Else    'Oracle and sqlclient server
                dtCurrent = OpenDataTable(sSQL, "interestmaster", True)
            End If

            If dtCurrent.Rows.Count <> 0 Then
                ' A SUM query returns one row even when nothing matches, with a null IntAmount.
                ' Appending "" turns that null into a string, and Val gives 0.
                GetLastAppliedIntrestAmount = Val(dtCurrent.Rows(0).Item("IntAmount") & "")
            Else
                ' Leaving here returns the Decimal default of 0.
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastAppliedIntrestAmount", "DataCommom", True)
        End Try
    End Function

    ''' <summary>
    ''' Returns, as an Object holding a Date, the most recent boundary date on or before pDate. From
    ''' 21 Dec 2012 onward the boundary is 21 December; before that it is 21 March.
    ''' </summary>
    Public Function GetYearEndDate(ByVal pDate As DateTime)
        Try
            ' The cutoff string is parsed by CDate, so how it is read depends on the current
            ' culture's date rules.
            If pDate >= CDate("21/dec/2012") Then
                ' For example, 1 June 2015 is before 21 Dec 2015, so this returns 21 Dec 2014. 21
                ' Dec 2015 itself returns 21 Dec 2015.
                If pDate < DateSerial(pDate.Year, 12, 21) Then
                    Return DateSerial(pDate.Year - 1, 12, 21)
                Else
                    Return DateSerial(pDate.Year, 12, 21)
                End If
            Else
                ' For example, 1 May 2010 returns 21 Mar 2010, and 1 Feb 2010 returns 21 Mar 2009.
                If pDate < DateSerial(pDate.Year, 3, 21) Then
                    Return DateSerial(pDate.Year - 1, 3, 21)
                Else
                    Return DateSerial(pDate.Year, 3, 21)
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetYearEndDate", "DataCommom", True)
        End Try
    End Function

End Class
