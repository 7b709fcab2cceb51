' Reads and writes slabs of the Commission table, where each row belongs to a charge type, a
' charge ID and a named pattern, and covers the amount range FromRS to ToRS. The lookups build SQL
' text with single quotes doubled, and most of them compare ChgType and PaternName in upper case.
' Lookups that take sQuery by reference run a caller's non-blank query unchanged, or else hand
' back the query they built. AutoNo and GetMaxPatternCode compute next numbers, and
' InsertUpdateRecord numbers new rows before saving them. GetChargesAmount finds the slab that
' holds an amount and turns its flat, per-part or percentage settings into a charge.
Imports System.Data
Imports Solroza.Banking.CBS.Enums
Imports Functions.Solroza.Banking.CBS.Functions
Public Class dCommission
    Inherits DataCommon

    ''' <summary>
    ''' Also passed to OpenDataTable and GetNextAutoNo as the table the rows belong to.
    ''' </summary>
    Private Const TableName As String = "Commission"
    ''' <summary>
    ''' Passed to LANVOVEXError with the method name whenever a method here fails.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.d" & TableName

    ''' <summary>
    ''' Returns the slab picked by charge type, charge ID, pattern name and slab number, matching
    ''' type and name regardless of case. A non-blank sQuery is run as given, and because sQuery is
    ''' ByRef a built query goes back to the caller.
    ''' </summary>
    Public Function GetRecord(ByVal ChargesType As String, ByVal ChargesID As Short, ByVal PatternName As String, ByVal SlabNo As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                ' Doubling single quotes keeps a quote inside a value from ending the SQL literal,
                ' so Staff's Rate becomes 'STAFF''S RATE' after upper-casing.
                sQuery = dbHelper.GetSelectQuery(TableName) & " Where UPPER(ChgType)='" & ChargesType.ToUpper().Replace("'", "''") & "' AND ChargesID=" & ChargesID & " AND UPPER(PaternName)='" & PatternName.ToUpper.Replace("'", "''") & "' AND Slab=" & SlabNo
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The next Auto is the table's largest Auto plus one, so a largest value of 41 gives 42. On an
    ''' empty table MAX returns NULL, and 1 is returned instead.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim dtCommission As New DataTable
        Dim sQuery As String
        Try
            sQuery = "SELECT max(Auto) FROM " & TableName & " "
            dtCommission = OpenDataTable(sQuery, TableName, True)
            Return If(IsDBNull(dtCommission.Rows(0)(0)), 1, CInt(dtCommission.Rows(0)(0)) + 1)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "AutoNo", gModuleName, True)
        Finally
            dtCommission = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A non-blank sQuery is run unchanged, and the built query is handed back through the ByRef
    ''' parameter.
    ''' </summary>
    Public Function GetRecordByAuto(ByVal AutoNo As Integer, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " WHERE Auto=" & AutoNo
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecordByAuto", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every slab of one pattern with the amount columns cast to two decimal places, using
    ''' CAST to NUMERIC on Oracle and CONVERT to decimal otherwise. Only the Oracle branch compares
    ''' ChgType in upper case; PaternName must match exactly in both branches.
    ''' </summary>
    Public Function GetList(ByVal ChargesType As String, ByVal ChargesID As Short, ByVal PatternName As String) As DataTable
        Dim sQuery As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.ORACLE Then
                sQuery = "SELECT  Auto, ChargesID, ChgType, PaternCode, PaternName, Slab, CAST(FromRS AS NUMERIC(19,2)) AS FromRS, CAST(ToRS AS NUMERIC(19,2)) AS ToRS, "
                sQuery += "CAST(Flat AS NUMERIC(19,2)) AS Flat, CAST(Base AS NUMERIC(19,2)) AS Base, CAST(Minimum AS NUMERIC(19,2)) AS Minimum, "
                sQuery += "CAST(PartOf AS NUMERIC(19,2)) AS PartOf, CAST(Charge AS NUMERIC(19,2)) AS Charge, CAST(Percentage AS NUMERIC(19,2)) AS Percentage, "
                sQuery += "CAST(Round AS NUMERIC(19,2)) AS Round, CAST(Maximum AS NUMERIC(19,2)) AS Maximum "
                sQuery += "FROM Commission  Where UPPER(ChgType)='" & ChargesType.ToUpper().Replace("'", "''") & "' AND ChargesID=" & ChargesID & " AND PaternName='" & Replace(PatternName, "'", "''") & "'"
            Else
                sQuery = "SELECT  Auto, ChargesID, ChgType, PaternCode, PaternName, Slab, CONVERT(decimal(19, 2), FromRS) AS FromRS, CONVERT(decimal(19, 2), ToRS) AS ToRS, "
                sQuery += "CONVERT(decimal(19, 2), Flat) AS Flat, CONVERT(decimal(19, 2), Base) AS Base, CONVERT(decimal(19, 2), Minimum) AS Minimum, "
                sQuery += "CONVERT(decimal(19, 2), PartOf) AS PartOf, CONVERT(decimal(19, 2), Charge) AS Charge, CONVERT(decimal(19, 2), Percentage) AS Percentage, "
                sQuery += "CONVERT(decimal(19, 2), Round) AS Round, CONVERT(decimal(19, 2), Maximum) AS Maximum "
                sQuery += "FROM Commission  Where ChgType='" & Replace(ChargesType, "'", "''") & "' AND ChargesID=" & ChargesID & " AND PaternName='" & Replace(PatternName, "'", "''") & "'"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' The condition 1=2 is never true, so the result has GetList's columns and no rows, which
    ''' gives a blank table that new slabs can be added to.
    ''' </summary>
    Public Function GetEmptyList() As DataTable
        Dim sQuery As String
        Try
            sQuery = "SELECT  Auto, ChargesID, ChgType, PaternCode, PaternName, Slab, CAST(FromRS AS NUMERIC(19,2)) AS FromRS, CAST(ToRS AS NUMERIC(19,2)) AS ToRS, "
            sQuery += "CAST(Flat AS NUMERIC(19,2)) AS Flat, CAST(Base AS NUMERIC(19,2)) AS Base, CAST(Minimum AS NUMERIC(19,2)) AS Minimum, "
            sQuery += "CAST(PartOf AS NUMERIC(19,2)) AS PartOf, CAST(Charge AS NUMERIC(19,2)) AS Charge, CAST(Percentage AS NUMERIC(19,2)) AS Percentage, "
            sQuery += "CAST(Round AS NUMERIC(19,2)) AS Round, CAST(Maximum AS NUMERIC(19,2)) AS Maximum "
            sQuery += "FROM Commission where 1=2"
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetEmptyList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns a one-cell table holding the charge's highest PaternCode plus one. When the charge
    ''' has no slabs yet, MAX yields NULL and so does the cell, which the caller has to handle.
    ''' </summary>
    Public Function GetMaxPatternCode(ByVal ChargesType As String, ByVal ChargesID As Short) As DataTable
        Dim sQuery As String
        Try
            sQuery = "SELECT Max(PaternCode)+1 From Commission WHERE UPPER(ChgType)='" & ChargesType.ToUpper().Replace("'", "''") & "' AND ChargesID=" & ChargesID
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetMaxPatternCode", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' DISTINCT collapses the many slabs of a pattern into one row for each upper-cased name and
    ''' code pair.
    ''' </summary>
    Public Function GetPatternList(ByVal ChargesType As String, ByVal ChargesID As Short, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = "SELECT Distinct(UPPER(PaternName)) PaternName,PaternCode FROM Commission Where UPPER(ChgType)='" & ChargesType.ToUpper().Replace("'", "''") & "' AND ChargesID=" & ChargesID
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetPatternList", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Returns every slab, whatever its number, whose charge type, charge ID and pattern name equal
    ''' the given ones, ignoring case.
    ''' </summary>
    Public Function CheckDuplicateRecord(ByVal ChargesType As String, ByVal ChargesID As Short, ByVal PatternName As String, Optional ByRef sQuery As String = "") As DataTable
        Try
            If sQuery.Trim = "" Then
                sQuery = dbHelper.GetSelectQuery(TableName) & " Where UPPER(ChgType)='" & ChargesType.ToUpper().Replace("'", "''") & "' AND ChargesID=" & ChargesID & " AND UPPER(PaternName)='" & PatternName.ToUpper.Replace("'", "''") & "'"
            End If
            Return OpenDataTable(sQuery, TableName, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "CheckDuplicateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' GetNextAutoNo supplies the first free Auto, and each Added row takes the next consecutive
    ''' value while modified and deleted rows keep theirs. A start of 100 gives two new rows 100 and
    ''' 101. UpdateDataTable then writes all changes, and its result is returned.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean
        Dim iAuto As Integer
        Try
            iAuto = GetNextAutoNo(TableName)
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added Then
                    dr("Auto") = iAuto
                    iAuto = iAuto + 1
                End If
            Next
            Return UpdateDataTable(dt, True)
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName, True)
        End Try
    End Function

    ''' <summary>
    ''' Finds the slab of the pattern whose FromRS to ToRS range contains crAmount, and derives the
    ''' charge from that slab. With no matching slab the If is skipped and the Decimal default of 0
    ''' is returned. Each column is read through Val(x &amp; ""), so NULL reads as 0, and a non-zero
    ''' value is what selects a branch.
    ''' </summary>
    Public Function GetChargesAmount(ByVal ChargesTP As String, ByVal ChargesID As Short, ByRef iPattern As Short, ByRef crAmount As Decimal) As Decimal
        Dim crFlat, crPartOf, crCharge, crPercentage as Decimal
        Dim dblRound, dblDivider as Double
        Dim dtRate As New DataTable
        Dim sQuery As String
        Dim crCharges, crTempCharges as Decimal
        Try
            sQuery = "" & dbHelper.GetSelectQuery("commission") & " where chargesid = " & ChargesID & " and UPPER(chgtype) = '" & ChargesTP.ToUpper().Replace("'", "''") & "' and paterncode = " & iPattern & " and " & crAmount & " between fromrs and tors "
            dtRate = OpenDataTable(sQuery, TableName, True)
            If dtRate.Rows.Count Then
                ' A non-zero Flat wins outright, and Base, PartOf and Percentage are then ignored.
                If Val(dtRate.Rows(0).Item("Flat") & "") Then
                    crCharges = Val(dtRate.Rows(0).Item("Flat") & "")
                Else
                    ' With a Base, the charge starts at Base and adds either a per-part amount or
                    ' a percentage amount. Here Minimum is added in the per-part case and is never
                    ' used as a floor.
                    If Val(dtRate.Rows(0).Item("Base") & "") Then
                        crCharges = Val(dtRate.Rows(0).Item("Base") & "")
                        If Val(dtRate.Rows(0).Item("PartOf") & "") Then
                            crPartOf = Val(dtRate.Rows(0).Item("PartOf") & "")
                            crCharge = Val(dtRate.Rows(0).Item("Charge") & "")
                            ' crTempCharges is still 0 at this point, so this yields crAmount.
                            crTempCharges = crAmount - crTempCharges
                            ' Adding PartOf less 0.01 before truncating counts a started part as a
                            ' whole one. Amount 2500 with PartOf 1000 gives Fix(3499.99/1000) = 3
                            ' parts, so Base 10 and Charge 5 give 25 plus Minimum.
                            crTempCharges = Fix((crTempCharges + (crPartOf - 0.01)) / crPartOf)
                            crCharges = crCharges + (crTempCharges * crCharge) + Val(dtRate.Rows(0).Item("Minimum") & "")
                        ElseIf Val(dtRate.Rows(0).Item("Percentage") & "") Then
                            crPercentage = Val(dtRate.Rows(0).Item("Percentage") & "")
                            dblRound = Val(dtRate.Rows(0).Item("Round") & "")
                            crTempCharges = crAmount - crTempCharges
                            crTempCharges = crTempCharges * crPercentage / 100.0
                            If dblRound Then
                                ' Round is the step the percentage charge is rounded to. For a
                                ' step under 1, such as 0.05, the divider is Fix(100/5) = 20, so
                                ' 18.51 becomes Fix((18.51+0.025)*20)/20 = 18.5.
                                dblDivider = Fix(100 / (dblRound * 100))
                                ' For a step of 1 or more the first divider truncates to 0, so
                                ' 1/Round is used instead. Round 5 gives 0.2, and 18.51 becomes
                                ' Fix(21.01*0.2)/0.2 = 20.
                                If dblDivider = 0 Then dblDivider = 1 / dblRound
                                crTempCharges = Fix((crTempCharges + (dblRound / 2)) * dblDivider)
                                crTempCharges = crTempCharges / dblDivider
                                crCharges += crTempCharges
                            Else
                                crCharges += crTempCharges
                            End If
                        End If
                    Else
                        ' Without a Base, the charge is only the per-part or percentage amount,
                        ' and Minimum then acts as a floor after either one.
                        crTempCharges = 0
                        If Val(dtRate.Rows(0).Item("PartOf") & "") Then
                            crPartOf = Val(dtRate.Rows(0).Item("PartOf") & "")
                            crCharge = Val(dtRate.Rows(0).Item("Charge") & "")
                            crTempCharges = crAmount - crTempCharges
                            crTempCharges = Fix((crTempCharges + (crPartOf - 0.01)) / crPartOf)
                            ' Minimum is added here as well, so the floor applied below can never
                            ' raise this result.
                            crCharges = crCharges + (crTempCharges * crCharge) + Val(dtRate.Rows(0).Item("Minimum") & "")
                        ElseIf Val(dtRate.Rows(0).Item("Percentage") & "") Then
                            crPercentage = Val(dtRate.Rows(0).Item("Percentage") & "")
                            dblRound = Val(dtRate.Rows(0).Item("Round") & "")
                            crTempCharges = crAmount - crTempCharges
                            crTempCharges = crTempCharges * crPercentage / 100.0
                            If dblRound Then
                                dblDivider = Fix(100 / (dblRound * 100))
                                If dblDivider = 0 Then dblDivider = 1 / dblRound
                                crTempCharges = Fix((crTempCharges + (dblRound / 2)) * dblDivider)
                                crTempCharges = crTempCharges / dblDivider
                                crCharges += crTempCharges
                            Else
                                ' crCharges is still 0 in this branch, so assigning gives the same
                                ' value as adding.
                                crCharges = crTempCharges
                            End If
                        End If
                        ' Raises a charge below the slab's Minimum up to it. This applies only
                        ' when Base is zero.
                        If crCharges < Val(dtRate.Rows(0).Item("Minimum") & "") Then crCharges = Val(dtRate.Rows(0).Item("Minimum") & "")
                    End If
                End If
                ' Every branch, Flat included, is capped at the slab's Maximum.
                If crCharges > Val(dtRate.Rows(0).Item("Maximum") & "") And Val(dtRate.Rows(0).Item("Maximum") & "") <> crCharges Then crCharges = Val(dtRate.Rows(0).Item("Maximum") & "")
                ' Fix truncates toward zero to two decimal places rather than rounding, so 18.519
                ' becomes 18.51.
                crCharges = Fix(crCharges * 100)
                crCharges = crCharges / 100.0
                Return crCharges
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetChargesAmount", gModuleName, True)
        End Try
    End Function


    ''' <summary>
    ''' Returns the upper-cased name of the given pattern code, or an empty string when no slab
    ''' carries that code.
    ''' </summary>
    Function GetPatternName(ByVal ChgType As String, ByVal ChgID as short, iPatCode as short) As String
        Dim dtPat As New DataTable
        Dim sQuery As String
        Try

                sQuery = "select distinct UPPER(paternname) paternname from commission where ChargesID=" & ChgID & " and UPPER(ChgType)='" & ChgType.ToUpper.Replace("'", "''") & "' and PaternCode=" & iPatCode
                dtPat = OpenDataTable(sQuery, TableName, True)
                If dtPat.Rows.Count Then
                    Return dtPat.Rows(0).Item(0).ToString
                Else
                    Return ""
                End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetPatternName", gModuleName, True)
        Finally
            dtPat = Nothing
        End Try
    End Function

End Class
