' Holds shared helpers for printed advices and letters. Rupees spells an amount in Indian units
' (crore, lac, thousand, hundred, paise) and wraps the words to given line lengths, with
' Rupees26000 spelling each group. The private lookups fetch branch, surety, NPA reason and
' joint-holder text. The Fill routines load a template's variable array from one DataTable row,
' chosen through the module-level PrtRowNo, so PrtRowNo must be set before each call. Every
' procedure rethrows failures through LANVOVEXError with ModName.
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.Common


Module prtDataProcess
    Public mReport As Object

    ''' <summary>
    ''' Numbering starts at 1, so an Ind of 0 matches no case in getBrnDetails and yields an empty
    ''' string.
    ''' </summary>
    Public Enum BrEnum
        Name = 1
        Address
        City
    End Enum
    Public gBankName As String
    Public gBranchNameForPrt As String
    Public gBranchCity As String
    Public gBranchState As String
    Public gTerminalID As String
    Public gUserID As String
    Public gOuterJoin As String 'pass if it is according to Oracle 7.2 (+) or Oracle 8 (Right/Left outer join)
    Public Const DDMONYYYY As String = "dd-MMM-yyyy"
    Public Const DDMMYYYY As String = "dd-mm-yyyy"
    Public Function Rupees(ByRef Amount As Double, ByRef Length1 As Short, ByRef Length2 As Short) As String
        '-------------------------------------------------------------------------------------
        ' Function Name : Rupees
        '   Parameters  : Amount (Double) - Amount in Rs. (Can have a maximum value of 999999999999.99 i.e., 1 Lac Crores -1)
        '               : Length1 (Short) - Length of the first line
        '               : Length2 (Short) - Length of the following lines
        '   Returns     : Amount string of the passed parameters.
        '   Purpose     : Change the Amount in Numeric form to String
        '-------------------------------------------------------------------------------------
        Dim Digit As Object
        Dim h As Integer
        Dim Digit26000 As Integer, RupeesTmp As String = ""
        Dim rLn26000 As Short
        Dim fDigit26000 As Short
        Dim hSt26000 As String = "" 'Used with softcodes
        Dim hd26000 As String 'Used with softcodes
        Dim word26000, Figures As Object
        Dim Rupees1 As String

        Try
            If Length1 = 0 Then Length1 = 240

            word26000 = New Object() {"", "ONE ", "TWO ", "THREE ", "FOUR ", "FIVE ", "SIX ", "SEVEN ", "EIGHT ", "NINE ", "TEN ", "ELEVEN ", "TWELVE ", "THIRTEEN ", "FOURTEEN ", "FIFTEEN ", "SIXTEEN ", "SEVENTEEN ", "EIGHTEEN ", "NINETEEN "}
            Figures = New Object() {"", "", "TWENTY ", "THIRTY ", "FORTY ", "FIFTY ", "SIXTY ", "SEVENTY ", "EIGHTY ", "NINETY "}

            ' Length2 changes from a second-line length into a cumulative end position: with
            ' Length1 20 and Length2 30, the second line ends at character 50. Both parameters are
            ' ByRef, so this change, and the 240 set for a zero Length1, reach the caller's
            ' variables.
            Length2 = Length1 + Length2
            Rupees1 = ""
            ' Works in whole paise. The added 0.001 keeps an amount such as 0.29, whose product
            ' with 100 comes out just under 29 in binary, from truncating to 28 paise.
            Digit = Int((Amount + 0.001) * 100)
            ' Anything above thirteen paise digits is treated as zero and prints as * NIL *.
            If Digit > 9999999999999.0 Then
                Digit = 0
            End If
            ' Crores take every digit from the tenth one up. A count above 99 is split first, so
            ' 250 crores gives TWO HUNDRED and then FIFTY CRORE.
            If Digit > 999999999.0 Then '9 digits
                Digit26000 = Int(Digit / (1000000000.0))
                Digit = Digit - (Digit26000 * 1000000000.0)
                If Digit26000 > 99 Then
                    h = Digit26000
                    Digit26000 = Fix(Digit26000 / 100)
                    h = h - (Digit26000 * 100)
                    hd26000 = "HUNDRED "
                    Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
                    Digit26000 = h
                End If
                hd26000 = "CRORE "
                Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            End If
            If Digit > 999999999.0 Then
                Digit26000 = Int(Digit / (1000000000.0))
                Digit = Digit - (Digit26000 * 1000000000.0)
                If Digit26000 > 99 Then
                    h = Digit26000
                    Digit26000 = Fix(Digit26000 / 100)
                    h = h - (Digit26000 * 100)
                    hd26000 = "HUNDRED "
                    Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
                    Digit26000 = h
                End If
                hd26000 = "CRORE "
                Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            End If
            ' Each later step peels off one unit: lacs are the two digits above the thousands,
            ' thousands the next two, then the single hundreds digit, then the rupees below a
            ' hundred. Each group is at most 99, which is the range Rupees26000 can spell.
            If Digit > 9999999.0 Then '8 digits
                Digit26000 = Fix(Digit / (10000000.0))
                Digit = Digit - (Digit26000 * 10000000.0)
                hd26000 = "LAC(S) "
                Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            End If
            If Digit > 99999.0 Then '6 digits
                Digit26000 = Fix(Digit / (100000.0))
                Digit = Digit - (Digit26000 * 100000.0)
                hd26000 = "THOUSAND "
                Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            End If
            If Digit > 9999.0 Then '5 Digits
                Digit26000 = Fix(Digit / (10000.0))
                Digit = Digit - (Digit26000 * 10000.0)
                hd26000 = "HUNDRED "
                Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            End If
            ' The unit word is empty here because the last two rupee digits carry none.
            If Digit > 99.0 Then '3 digit
                Digit26000 = Fix(Digit / 100.0)
                Digit = Digit - (Digit26000 * 100.0)
                hd26000 = ""
                Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            End If
            ' For 12345678.90 the steps give ONE CRORE TWENTY THREE LAC(S) FORTY FIVE THOUSAND SIX
            ' HUNDRED SEVENTY EIGHT AND PAISE NINETY ONLY. A negative amount leaves a negative
            ' value here, which falls outside the word tables and is rethrown through LANVOVEXError.
            Digit26000 = CInt(Digit)
            ' What remains is the paise, 0 to 99. The closing ONLY. is written after them, or
            ' alone when they are zero.
            hd26000 = "ONLY."
            ' Zero paise with no rupee words means the amount was zero, or was reset above, so *
            ' NIL * replaces ONLY.
            If Digit26000 = 0 Then
                If Rupees1 = "" Then
                    hd26000 = "* NIL *"
                End If
            Else
                ' Paise alone read PAISE FIFTY ONLY. for 0.50. After rupee words, AND PAISE joins
                ' the two parts.
                If Rupees1 = "" Then
                    Rupees1 = "PAISE "
                Else
                    rLn26000 = Length1
                    If Len(Rupees1) > Length1 Then rLn26000 = Length2
                    ' Uses the same wrapping rule as Rupees26000, with 10 being the length of AND
                    ' PAISE plus its trailing space. If that text would cross the line end, the
                    ' words so far are first padded with spaces up to that end.
                    If Len(Rupees1) < rLn26000 And Len(Rupees1) + 10 > rLn26000 Then
                        Rupees1 = Left(Rupees1 & Space(rLn26000), rLn26000)
                    End If
                    Rupees1 = Rupees1 & "AND PAISE "
                End If
            End If
            Rupees26000(Length1, Length2, Rupees1, fDigit26000, Digit26000, rLn26000, hd26000, hSt26000, Figures, word26000)
            RupeesTmp = Rupees1
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Rupees", ModName)
        End Try
        Return RupeesTmp
    End Function

    ''' <summary>
    ''' Spells one group of 0 to 99 and appends its unit word. The caller passes the tens table as
    ''' word and the units-and-teens table as Figures, so 45 gives FORTY FIVE, while 15, not above
    ''' 19, goes whole to FIFTEEN. Each piece is appended whole; a piece that would cross the
    ''' current line end starts the next line, because the text is padded with spaces up to that
    ''' end.
    ''' </summary>
    Private Sub Rupees26000(ByRef Length1 As Short, ByRef Length2 As Short, ByRef RupeesTmp As String, ByRef fDigit As Short, ByRef Digit As Short, ByRef rLn As Short, ByRef hd As String, ByRef hSt As String, ByRef word As Object, ByRef Figures As Object)
        Try
            fDigit = 0
            If Digit > 19 Then
                fDigit = Digit \ 10
                Digit = Digit - (fDigit * 10)
            End If
            '----- First Digit as Words
            rLn = Length1
            ' The limit is Length1 until the text passes it, then Length2, and beyond Length2
            ' pieces are simply appended. With Length1 20, ONE CRORE TWENTY (17 characters) plus
            ' THREE would reach 23, so the text is padded to 20 and THREE starts the second line.
            If Len(RupeesTmp) > Length1 Then rLn = Length2
            If Len(RupeesTmp) < rLn And Len(RupeesTmp + word(fDigit)) > rLn Then RupeesTmp = Left(RupeesTmp & Space(rLn), rLn)
            RupeesTmp = RupeesTmp + word(fDigit)
            '----- Second Digit as Words
            If Len(RupeesTmp) < rLn And Len(RupeesTmp + Figures(Digit)) > rLn Then RupeesTmp = Left(RupeesTmp & Space(rLn), rLn)
            RupeesTmp = RupeesTmp + Figures(Digit)
            If Len(RupeesTmp) < rLn And Len(RupeesTmp + hd) > rLn Then RupeesTmp = Left(RupeesTmp & Space(rLn), rLn)
            RupeesTmp = RupeesTmp + hd
            If Len(RupeesTmp) < rLn And Len(RupeesTmp + hSt) > rLn Then RupeesTmp = Left(RupeesTmp & Space(rLn), rLn)
            RupeesTmp = RupeesTmp + hSt
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Rupees2600", ModName)
        End Try
    End Sub

    ''' <summary>
    ''' Module name passed to LANVOVEXError by every procedure in this module.
    ''' </summary>
    Public ModName As String

    ''' <summary>
    ''' Compares column names without regard to case and reads only the first row. No matching
    ''' column, or a DBNull value, gives an empty string. A matching column in a table with no rows
    ''' throws, and that error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Function SetValueFromFiled(ByRef rs As DataTable, ByRef VarName As String) As String
        'Variable No. s           Description
        ' 1                       Branch Name
        ' 2                       Branch Address
        ' 3                       Account No.
        ' 4                       Depositor Name
        ' 5                       Deposit Amount
        ' 6                       Deposit Date
        ' 7                       Maturity Date
        'if current row field name match with grid row then return field value
        Dim i As Short
        Try
            SetValueFromFiled = ""
            For i = 0 To rs.Columns.Count - 1
                If UCase(rs.Columns(i).ColumnName) = UCase(VarName) Then
                    If IsDBNull(rs.Rows(0).Item(i).Value) Then
                        Exit For
                    End If
                    SetValueFromFiled = CStr(rs.Rows(0).Item(i).Value)
                    Exit For
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetValueFromFiled", ModName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Loads the branch with GetRecord and builds the text from its fields: Name adds a space and
    ''' Address1, and Address joins Address2 and Address3 with no separator. A failed lookup gives
    ''' an empty string.
    ''' </summary>
    Private Function getBrnDetails(ByRef Ind As BrEnum, ByRef BrCode As Short) As String
        '--------------------------------------------------------------------------------------------------------
        ' Function Name : getBrnDetails()
        ' Parameters    : Ind (BrEnum) - Which details of the Branch are required -- Name, Address, City
        '               : BrCode(Short)- Code of the Branch for which details is requred
        ' Purpose       : This routine is used to get Branch Details
        '--------------------------------------------------------------------------------------------------------
        Dim mBranchMaster As bBranchMaster
        Try
            getBrnDetails = ""
            mBranchMaster = New bBranchMaster
            With mBranchMaster
                Select Case (Ind)
                    Case BrEnum.Name        ' Selects name of the Branch
                        If (.GetRecord(BrCode)) Then
                            getBrnDetails = .Name & " " & .Address1
                        End If

                    Case BrEnum.Address     ' Selects Address of the Branch
                        If (.GetRecord(BrCode)) Then
                            getBrnDetails = .Address2 & .Address3
                        End If

                    Case BrEnum.City        ' Selects City of the Branch
                        If (.GetRecord(BrCode)) Then
                            getBrnDetails = .City
                        End If

                End Select
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getBrnDetails", ModName)
        Finally
            mBranchMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' GuarRow counts from 0, and IndField picks one of six surety columns, from 1 for SURNO to 6
    ''' for SURCITY. The loop walks every row and keeps the value from row GuarRow. An out-of-range
    ''' row or field, or an empty table, leaves an empty string, while a DBNull in the chosen column
    ''' makes CStr throw.
    ''' </summary>
    Private Function getgurantee(ByRef SubRs As DataTable, ByRef IndField As Short, ByRef GuarRow As Short) As String
        Dim Row As DataRow, icount As Short
        Try
            getgurantee = ""
            If SubRs.Rows.Count > 0 Then
                icount = 0
                For Each Row In SubRs.Rows
                    icount = icount + 1
                    If icount - 1 = GuarRow Then
                        Select Case IndField
                            Case 1
                                getgurantee = CStr(Row("SURNO"))
                            Case 2
                                getgurantee = CStr(Row("SURNAME"))
                            Case 3
                                getgurantee = CStr(Row("SURADD1"))
                            Case 4
                                getgurantee = CStr(Row("SURADD2"))
                            Case 5
                                getgurantee = CStr(Row("SURADD3"))
                            Case 6
                                getgurantee = CStr(Row("SURCITY"))
                        End Select
                    End If
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getgurantee", ModName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Str leaves a leading space before a non-negative number, so code 3 gives a space, 3, a full
    ''' stop and then the description. A code that is not found gives an empty string.
    ''' </summary>
    Private Function GetNpaReasion(ByRef ReasionCode As Short) As String
        'Purpose: Gives description of a reasion
        Dim mNpaReasion As bNpaReasion
        Try
            mNpaReasion = New bNpaReasion
            If mNpaReasion.GetRecord(ReasionCode) Then
                GetNpaReasion = Str(ReasionCode) & ". " & mNpaReasion.Description
            Else
                GetNpaReasion = ""
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaReasion", ModName)
        Finally
            mNpaReasion = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Jno counts from 1. The string built from the account's joint-name list is split on spaces
    ''' into entries, each entry is split on ^, and field 3 is returned. A Jno beyond the last entry
    ''' gives an empty string, while a Jno of 0 or an entry with fewer fields throws and is
    ''' rethrown.
    ''' </summary>
    Private Function GetJointName(ByRef Jno As Short, ByRef AcNo As Double) As String
        'Name:GetJointName
        'Purpose: Returns Name of Joint holder
        Dim mJointNames As bJointNames
        Dim Reader(), J() As String
        Dim mBusinessCommon As BusinessCommon
        Try
            GetJointName = ""
            mJointNames = New bJointNames
            mBusinessCommon = New BusinessCommon
            J = Split(mBusinessCommon.GetStrings(mJointNames.GetList(AcNo, Nothing), "|", "|"), " ")
            If Jno - 1 <= UBound(J) Then
                Reader = Split(J(Jno - 1), "^")
                GetJointName = Reader(3)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetJointName", ModName)
        Finally
            mJointNames = Nothing
            mBusinessCommon = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Index of the rs row being printed. bPRTProcess.openPrtFile sets it before each template line,
    ''' because the Fill routines receive the whole table.
    ''' </summary>
    Public PrtRowNo As Integer

    ' Shared by the Fill routines: each template variable in myArray takes the value of the column
    ' of the same name, in any case, from row PrtRowNo of rs. A missing column, row or DBNull leaves
    ' the value as it is.
    Private Sub FillFromRow(ByRef rs As DataTable, ByVal RowNo As Integer, ByRef myArray(,) As String)
        Dim k As Short
        ' Leaves myArray unchanged when the table is missing or RowNo lies outside its rows, which
        ' covers an empty table.
        If rs Is Nothing OrElse RowNo < 0 OrElse RowNo > rs.Rows.Count - 1 Then Exit Sub
        ' Row 0 of myArray is never read: names sit in column 0 from row 1 down, and the first
        ' blank name ends the list. Values go to column 2, and column 1 is not touched.
        For k = 1 To UBound(myArray)
            If Trim(myArray(k, 0)) = "" Then Exit For
            If rs.Columns.Contains(Trim(myArray(k, 0))) Then
                If Not IsDBNull(rs.Rows(RowNo)(Trim(myArray(k, 0)))) Then
                    myArray(k, 2) = CStr(rs.Rows(RowNo)(Trim(myArray(k, 0))))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each Fill routine hands the table and PrtRowNo to FillFromRow and does no lookup of its own.
    ''' FillFromRow has no handler, so errors raised inside it are rethrown under this routine's
    ''' name.
    ''' </summary>
    Public Sub FillVarBalanceConf(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillVarBalanceConf", ModName)
        End Try
    End Sub

    ''' <summary>
    ''' Same as FillVarBalanceConf; only the name given to LANVOVEXError differs.
    ''' </summary>
    Public Sub FillLimitDpExcess(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLimitDpExcess", ModName)
        End Try
    End Sub

    Public Sub FillStopRevAdv(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillStopRevAdv", ModName)
        End Try
    End Sub

    Public Sub FillFdRenAdv(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillFdRenAdv", ModName)
        End Try
    End Sub

    Public Sub FillInsuranceRen(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillInsuranceRen", ModName)
        End Try
    End Sub

    Public Sub FillSiExcute(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillSiExcute", ModName)
        End Try
    End Sub

    Public Sub FillMATOdDep(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillMATOdDep", ModName)
        End Try
    End Sub

    Public Sub FillIwdReturnMemo(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillIwdReturnMemo", ModName)
        End Try
    End Sub

    ''' <summary>
    ''' Same as FillVarBalanceConf, so a voucher template gets its values from row PrtRowNo only.
    ''' </summary>
    Public Sub FillVoucherPrint(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillVoucherPrint", ModName)
        End Try
    End Sub

    Public Sub FillFdAcknowlege(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillFdAcknowlege", ModName)
        End Try
    End Sub

    Public Sub FillFdIntAdv(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillFdIntAdv", ModName)
        End Try
    End Sub

    Public Sub FillTdsCerti(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillTdsCerti", ModName)
        End Try
    End Sub

    Public Sub FillLmtDocExpir(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLmtDocExpir", ModName)
        End Try
    End Sub

    Public Sub FillThanksIntroducer(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillThanksIntroducer", ModName)
        End Try
    End Sub

    Public Sub FillAcBecomeNpa(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillAcBecomeNpa", ModName)
        End Try
    End Sub

    Public Sub FillLoanInstDue(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLoanInstDue", ModName)
        End Try
    End Sub

    ''' <summary>
    ''' Same as FillVarBalanceConf; only the name given to LANVOVEXError differs.
    ''' </summary>
    Public Sub FillUsedCheque(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillUsedCheque", ModName)
        End Try
    End Sub

    ' As above; crTotal and DrTotal are left as they are.
    Public Sub FillGeneralAdvice(ByRef rs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object, ByRef crTotal As Decimal, ByRef DrTotal As Decimal)
        Try
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillGeneralAdvice", ModName)
        End Try
    End Sub

    ' As above; variables not found in rs are then taken from the first surety row.
    Public Sub FillLODInstNotPaid(ByRef rs As DataTable, ByRef SubRs As DataTable, ByRef myArray(,) As String, ByRef WorkingDate As Object)
        Try
            ' The surety table is read first and rs second, so a column that is present and
            ' non-null in both takes its value from rs. An empty SubRs adds nothing.
            FillFromRow(SubRs, 0, myArray)
            FillFromRow(rs, PrtRowNo, myArray)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillLODInstNotPaid", ModName)
        End Try
    End Sub
End Module
