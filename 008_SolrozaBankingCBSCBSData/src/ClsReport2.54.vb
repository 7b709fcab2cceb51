' Turns up to twelve maturity limits into SQL filter fragments and matching report row headings
' for a maturity-bucket report, with one extra closing bucket after the last limit. The caller
' passes limit and unit arrays and receives the filters in RowCondition and the headings in
' RowHead, both indexed by bucket. Each fragment compares the days from the working date to
' MaturityDate against a limit, written in Oracle date subtraction or SQL Server DateDiff syntax
' according to DBType.
Option Strict Off
Option Explicit On

Imports System.Data
Imports System.Data.OleDb
Imports CrystalDecisions
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Transactions
Imports System.Data.OracleClient

Imports iCBSData.ClsLocalizationData
Imports iCBSData.ClsKeywordsData
Imports iCBSData.ClsTooltipData
Imports iCBSData.ClsGeneralKeywordsData

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Functions

Partial Public Class ClsReport2
    Inherits clsCommon

    ''' <summary>
    ''' RowCondition and RowHead must hold at least 13 elements, because the closing bucket can land
    ''' at index 12. An ArrPeriod value of 0 means the matching ArrRow limit is in days; any other
    ''' value means months, counted as 30 days each.
    ''' </summary>
    Public Sub MakeRowHead(ByVal WorkingDate As Date, ByVal ArrRow As Object, ByRef RowCondition As Object, ByRef RowHead As Object, ByVal ArrPeriod As Object)
        Dim I As Short
        Try
            ' Each pass fills bucket I, and it may also fill bucket I+1 as the open-ended "More
            ' than" bucket when the following limit is zero.
            For I = 0 To 11
                ' A zero or non-numeric limit leaves the bucket blank, as does a zero limit that
                ' follows another zero one.
                If Val(ArrRow(I)) <> 0 Then
                    Select Case I
                        Case 0
                            ' The working date is embedded as a literal formatted with
                            ' SQLDATEFORMAT and usCulture, so the server reads the same date
                            ' whatever the client locale is.
                            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                RowCondition(I) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) < " _
                                                & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                            Else
                                ' On SQL Server the first bucket also requires a positive day
                                ' count, which leaves out maturities on or before the working
                                ' date.
                                RowCondition(I) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) <= " _
                                                & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30) & " and  DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) > 0 "
                            End If
                            ' Headings concatenate the raw limit text, so "7" with unit 0 gives
                            ' "Upto  7 Days ".
                            RowHead(I) = "Upto  " & ArrRow(I) & IIf(ArrPeriod(I) = 0, " Days ", " Months ")
                            ' A zero next limit makes this the last real limit, so the bucket
                            ' after it collects every maturity at or beyond it.
                            If Val(ArrRow(I + 1)) = 0 Then
                                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                    RowCondition(I + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) >= " _
                                                      & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                                Else
                                    RowCondition(I + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) >= " _
                                                      & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                                End If
                                RowHead(I + 1) = "More than " & ArrRow(I) & IIf(ArrPeriod(I) = 0, " Days ", " Months ")
                                ' Skipping the closing bucket is needed because otherwise the next
                                ' pass would see its zero limit and blank the condition just
                                ' written.
                                I = I + 1
                            End If
                        ' A middle bucket runs from just above the previous limit to its own
                        ' limit, using the previous limit's unit for the lower bound.
                        Case 1 To 10
                            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                RowCondition(I) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) > " _
                                                  & IIf(ArrPeriod(I - 1) = 0, Val(ArrRow(I - 1)), Val(ArrRow(I - 1)) * 30)
                            Else
                                RowCondition(I) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) > " _
                                                  & IIf(ArrPeriod(I - 1) = 0, Val(ArrRow(I - 1)), Val(ArrRow(I - 1)) * 30)
                            End If
                            ' For example, with ArrRow = {7, 1, 0, ...} and ArrPeriod = {0, 1,
                            ' ...}, bucket 1 gets the condition "> 7 and <= 30" and the heading "8
                            ' Days   To  1 Months ".
                            RowHead(I) = ArrRow(I - 1) + 1 & IIf(ArrPeriod(I - 1) = 0, " Days ", " Months ")
                            If Val(ArrRow(I)) <> 0 Then
                                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                    RowCondition(I) = RowCondition(I) & " and (MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) <= " _
                                                      & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                                Else
                                    RowCondition(I) = RowCondition(I) & " and DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) <= " _
                                                      & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                                End If
                                RowHead(I) = RowHead(I) & "  To  " & ArrRow(I) & IIf(ArrPeriod(I) = 0, " Days ", " Months ")
                            End If
                            ' Continuing the example, ArrRow(2) is 0, so bucket 2 becomes ">= 30"
                            ' with the heading "More than 1 Months ". Buckets 3 to 11 then fall to
                            ' the blanking branch.
                            If Val(ArrRow(I + 1)) = 0 Then
                                If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                    RowCondition(I + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) >= " _
                                                      & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                                Else
                                    RowCondition(I + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) >= " _
                                                      & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                                End If
                                RowHead(I + 1) = "More than " & ArrRow(I) & IIf(ArrPeriod(I) = 0, " Days ", " Months ")
                                I = I + 1
                            End If
                        ' The twelfth limit always writes the closing bucket at index 12, since no
                        ' further limit exists to test.
                        Case 11
                            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                RowCondition(I) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) > " _
                                                  & IIf(ArrPeriod(I - 1) = 0, Val(ArrRow(I - 1)), Val(ArrRow(I - 1)) * 30) & " and (MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) >= " _
                                                  & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                            Else
                                RowCondition(I) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) > " _
                                                  & IIf(ArrPeriod(I - 1) = 0, Val(ArrRow(I - 1)), Val(ArrRow(I - 1)) * 30) & " and DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) < " _
                                                  & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                            End If
                            ' Unlike middle buckets, this heading shows the previous limit itself
                            ' rather than that limit plus one.
                            RowHead(I) = ArrRow(I - 1) & IIf(ArrPeriod(I - 1) = 0, " Days ", " Months ") & " To " & ArrRow(I) & IIf(ArrPeriod(I) = 0, " Days ", " Months ")
                            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                                RowCondition(I + 1) = "(MaturityDate - to_date('" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "')) >= " _
                                                  & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                            Else
                                RowCondition(I + 1) = "DateDiff(dd,'" & WorkingDate.ToString(SQLDATEFORMAT(False), usCulture) & "',MaturityDate) >= " _
                                                  & IIf(ArrPeriod(I) = 0, Val(ArrRow(I)), Val(ArrRow(I)) * 30)
                            End If
                            RowHead(I + 1) = " More than " & ArrRow(I) & IIf(ArrPeriod(I) = 0, " Days ", " Months ")
                        Case Else
                    End Select
                Else
                    ' Clearing entries lets the caller tell unused buckets apart by their empty
                    ' strings.
                    RowCondition(I) = ""
                    RowHead(I) = ""
                    ' Index 12 is only cleared here, when the last limit is zero; otherwise it
                    ' keeps whatever earlier passes or the caller left there.
                    If I = 11 Then
                        RowCondition(I + 1) = ""
                        RowHead(I + 1) = ""
                    End If
                End If
            Next I
        Catch ex As Exception
            ' Errors are wrapped together with the method name and g_modName and then rethrown, so
            ' the caller sees where the failure happened.
            Throw LANVOVEXError(ex, "MakeRowHead", g_modName, True)
        End Try
    End Sub

End Class
