' Fetches the records behind printed letters, advices, vouchers and certificates, and can merge
' some of them into fixed-width text templates. Most public methods create a dPRTProcess data
' object, pass the caller's filters to the method of the same name and return the DataTable, many
' of them turning an empty result into Nothing. A smaller set loads the shared rs field and calls
' openPrtFile, which replays a template file once per record. For each template line HeaderFtr has
' myArray filled for the current row through prtDataProcess, and PrintPRT then replaces every
' "$NAME,NN" placeholder with the padded value before the line is written.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Print jobs keep their state in instance fields rather than locals. openPrtFile, HeaderFtr and
''' PrintPRT pass data to each other through rs, myArray, myString, the line counters and the file
''' numbers, so two print calls on one instance must not overlap.
''' </summary>
Public Class bPRTProcess
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name handed to LANVOVEXError by every Catch block in the class, together with the
    ''' name of the failing method.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPRTProcess"
    Dim strPrtFileName As String
    ''' <summary>
    ''' Template variable table passed to PrtFun.FillPassBookPrtVarNames and to the prtDataProcess
    ''' fill routines. PrintPRT reads it, matching column 0 against a placeholder name and printing
    ''' the text in column 2.
    ''' </summary>
    Dim myArray(,) As String
    ''' <summary>
    ''' intStartTrnLine marks where the repeating detail band of a template begins, and only the two
    ''' general-advice methods set it. intLineCount counts the lines written toward the 64-line page
    ''' eject in HeaderFtr, and openPrtFile resets it for each record.
    ''' </summary>
    Dim intStartTrnLine, intLineCount As Short
    ''' <summary>
    ''' intDetailsLines is the height of the detail band. intLinesPrinted counts the template lines
    ''' consumed for the current record, and openPrtFile uses it to decide whether a line falls
    ''' inside that band.
    ''' </summary>
    Dim intDetailsLines, intLinesPrinted As Short

    ''' <summary>
    ''' Text copy of the printed lines. HeaderFtr appends to it only while ReturnAsString is True.
    ''' </summary>
    Private mPrtString As String
    Private mstrError As String
    Private mReturnAsString As Boolean
    ''' <summary>
    ''' PrintFile is the VB file number of the output file, and nextfile is the number of the
    ''' template, which is reopened for each record. Length holds the field width that PrintPRT read
    ''' from the current placeholder.
    ''' </summary>
    Dim PrintFile, Length, nextfile As Short
    ''' <summary>
    ''' Helper used to find the END3/END4 marker positions in a template and to prepare myArray from
    ''' each template line.
    ''' </summary>
    Dim PrtFun As New bPRTGenFunctions
    ''' <summary>
    ''' Set by the lookup loop in PrintPRT. If it is still False after the scan, the placeholder is
    ''' replaced by spaces.
    ''' </summary>
    Dim blnFound As Boolean
    ''' <summary>
    ''' Template line being processed. openPrtFile reads it with LineInput, and HeaderFtr and
    ''' PrintPRT consume it, so it is the channel between them.
    ''' </summary>
    Dim myString As String
    Dim bnlEditMode As Boolean
    ''' <summary>
    ''' rs holds the rows that a print run iterates; the template-print methods load it and most
    ''' methods clear it in Finally. SubRs receives extra rows for one record when openPrtFile runs
    ''' with SubDet = 1, and only the LODINSTNOTPAID branch of HeaderFtr reads it.
    ''' </summary>
    Dim rs, SubRs As New DataTable
    ''' <summary>
    ''' Data-layer object. Most methods create a fresh dPRTProcess before their query and drop it
    ''' once the table has come back.
    ''' </summary>
    Private ObjData As New dPRTProcess
    ''' <summary>
    ''' Records per printed page for return memos and vouchers. openPrtFile takes lgRecordsPrinted
    ''' Mod this value, so it must not be 0 when those types are printed.
    ''' </summary>
    Private mvarNoofRecordsPerPage As Short
    ''' <summary>
    ''' Running count of the records sent through openPrtFile. It is incremented and never reset in
    ''' this class, so on a reused instance the memo and voucher page breaks keep counting on from
    ''' the previous run.
    ''' </summary>
    Private lgRecordsPrinted As Integer
    Const PAGEEJECT As String = Chr(12)
    ''' <summary>
    ''' Zero-based index of the record being printed, updated by openPrtFile for each outer row.
    ''' </summary>
    Dim prtSrNo As Integer
    Private objBranch As Object

    ''' <summary>
    ''' Raised once per outer record in openPrtFile with the row count of the table and the current
    ''' row index, so a caller can show progress. The AcNo argument is passed as 0.
    ''' </summary>
    Public Event prtRecordChange(ByVal TotalRecord As Double, ByVal Recordposition As Double, ByVal AcNo As Double)

    ''' <summary>
    ''' Report type that selects which fill routine HeaderFtr runs and how openPrtFile pages the
    ''' output. Numbering starts at 1 and goes up by one, so an omitted Optional ListPrt argument
    ''' (Nothing, i.e. 0) matches no member.
    ''' </summary>
    Public Enum ListPrt As Integer
        NMBALCONFR = 1  'BALANCE CONFIRMATION ADVICE
        NMDOCEXPIR
        NMDPEXCES
        NMINSEXPIR
        NMMETURDEP
        NMSIEXECUT
        NMSSDEXPIR
        NMSIUNEXEC
        NMSINOTING
        NMSIEXPIRE
        NMTINTRO ' THANK YOU FOR INTODUCTION
        NMNPAAC
        NMLOANINST
        NMLMTSNC
        NMBGEXP
        NMFDOVD
        NMLIENCANC
        NMINSPNOTDONE
        NMMINBALNOTMAINTAIN
        NMLOCRENTDU
        NMADVICE
        NMFDRNWADV
        NMLMTEXPIR
        NMRTNMEMO
        NMSTPREVAD
        NMVOUCHER
        NMSTOPISUE
        NMFDACKNO
        NMTDSCERT
        NMFDINTADV
        NMSTOCK
        NMBGEXt 'BANKGUARANTEE EXPIRING
        NMBGINV 'BAnk gurantee Invoked
        NMBGREV 'BANKGUARANTEE REVALIDATED
        NMFDOPEN
        NMRDINSTDU
        NMNEWACCONF
        NMAVGBALNOTMAINTAIN
        NMGOODBAL
        NMNewRate
        NMSurityNot
        NMOccRemainder
        NMObcREmainder
        NMOccAckno
        NMMINTOMAJ
        NMINOPDORMANT
        NMUSEDCHEQUE
        LODINSTNOTPAID 'lOAN DP INSTALLMENT DUE BUt NOT PAID
    End Enum

#Region "Process Part"

    ''' <summary>
    ''' Returns the rows for the branch, customer indicator and account range, honouring the
    ''' closed-account, second-date, zero-balance and base-type options. Returns Nothing when none
    ''' match. baseType defaults to 0 when it is omitted.
    ''' </summary>
    Public Function GetBalanceConfermation(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal CloseAc As Boolean, ByVal WorkingDate As Object, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mShowZeroBalanceRecords As Boolean = True, Optional ByVal baseType As Short = Nothing) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GetBalanceConfermation = Nothing
            ObjData = New dPRTProcess
            ' Both the branch's own date from FetchWorkingDate(BrCode) and the WorkingDate
            ' supplied by the caller go to the data layer, so the two can differ.
            mStAcnoPrint = ObjData.GetBalanceConfermation(BrCode, CustInd, StAcno, EndAcno, CloseAc, FetchWorkingDate(BrCode), WorkingDate, mShowSecondDate, mShowZeroBalanceRecords, baseType)
            ObjData = Nothing

            ' An empty table is turned into Nothing, so callers must test the result for Nothing
            ' rather than for zero rows.
            If mStAcnoPrint.Rows.Count = 0 Then GetBalanceConfermation = Nothing : Exit Function
            GetBalanceConfermation = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            ' Any failure is rethrown as the exception built by LANVOVEXError, tagged with this
            ' method's name and g_modName. The other methods of the class wrap errors the same
            ' way.
            Throw LANVOVEXError(ex, "GetBalanceConfirmation", g_modName)
        Finally
            ' Clears only the shared rs field. The table being returned comes from the local
            ' mStAcnoPrint, so the caller's result is not affected.
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Handles one template line for the current record. Lines containing END produce nothing, and
    ''' blank lines become empty output lines. Any other line has its variables filled for report
    ''' type intprt and is written to PrintFile through PrintPRT. The row index comes through
    ''' prtDataProcess.PrtRowNo, which openPrtFile sets just before each call. Returns True unless
    ''' an exception is raised.
    ''' </summary>
    Function HeaderFtr(ByRef PrtFile As String, ByRef WorkingDate As Object, ByRef crTotal As Decimal, ByRef DrTotal As Decimal, ByRef intprt As ListPrt) As Boolean
        Try
            Dim myFn As Short
            HeaderFtr = False
            ' Strips the extension from the template name, e.g. ADV.PRT becomes ADV. A name with
            ' no dot makes InStr return 0, so Left gets a length of -1 and throws.
            PrtFile = Left(PrtFile, InStr(PrtFile, ".") - 1)
            ' Lines containing END, such as the END3/END4 markers that bound the detail band, are
            ' consumed without writing anything.
            If (InStr(myString, "END") = 0) Then
                If Trim(myString) <> "" Then
                    ' Prepares myArray from the current line before the type-specific routine
                    ' below fills it from rs.
                    myFn = PrtFun.FillPassBookPrtVarNames(myString, myArray)
                    ' Dispatches on the report type. Several types share one routine, e.g.
                    ' stop-payment reversal with stop-issue, and limit expiry with document
                    ' expiry. A type with no Case leaves myArray as it was prepared above.
                    Select Case intprt
                        Case ListPrt.NMBALCONFR
                            prtDataProcess.FillVarBalanceConf(rs, myArray, WorkingDate)
                        Case ListPrt.NMDPEXCES
                            prtDataProcess.FillLimitDpExcess(rs, myArray, WorkingDate)
                        Case ListPrt.NMSTPREVAD, ListPrt.NMSTOPISUE
                            prtDataProcess.FillStopRevAdv(rs, myArray, WorkingDate)
                        Case ListPrt.NMFDRNWADV
                            prtDataProcess.FillFdRenAdv(rs, myArray, WorkingDate)
                        Case ListPrt.NMINSEXPIR
                            prtDataProcess.FillInsuranceRen(rs, myArray, WorkingDate)
                        Case ListPrt.NMSIEXECUT
                            prtDataProcess.FillSiExcute(rs, myArray, WorkingDate)
                        Case ListPrt.NMMETURDEP
                            prtDataProcess.FillMATOdDep(rs, myArray, WorkingDate)
                        Case ListPrt.NMADVICE
                            prtDataProcess.FillGeneralAdvice(rs, myArray, WorkingDate, crTotal, DrTotal)
                        Case ListPrt.NMRTNMEMO
                            prtDataProcess.FillIwdReturnMemo(rs, myArray, WorkingDate)
                        Case ListPrt.NMVOUCHER
                            prtDataProcess.FillVoucherPrint(rs, myArray, WorkingDate)
                        Case ListPrt.NMFDACKNO
                            prtDataProcess.FillFdAcknowlege(rs, myArray, WorkingDate)
                        Case ListPrt.NMFDINTADV
                            prtDataProcess.FillFdIntAdv(rs, myArray, WorkingDate)
                        Case ListPrt.NMTDSCERT
                            prtDataProcess.FillTdsCerti(rs, myArray, WorkingDate)
                        Case ListPrt.NMLMTEXPIR
                            prtDataProcess.FillLmtDocExpir(rs, myArray, WorkingDate)
                        Case ListPrt.NMDOCEXPIR
                            prtDataProcess.FillLmtDocExpir(rs, myArray, WorkingDate)
                        Case ListPrt.NMTINTRO
                            prtDataProcess.FillThanksIntroducer(rs, myArray, WorkingDate)
                        Case ListPrt.NMNPAAC, ListPrt.NMSurityNot
                            prtDataProcess.FillAcBecomeNpa(rs, myArray, WorkingDate)
                        ' Loan instalment, limit sanction and new-rate letters all use
                        ' FillLoanInstDue, as do the three reminder and acknowledgement types
                        ' further down.
                        Case ListPrt.NMLOANINST, ListPrt.NMLMTSNC, ListPrt.NMNewRate 'Loan And DP executions
                            prtDataProcess.FillLoanInstDue(rs, myArray, WorkingDate)

                        Case ListPrt.NMUSEDCHEQUE
                            prtDataProcess.FillUsedCheque(rs, myArray, WorkingDate)
                        Case ListPrt.LODINSTNOTPAID
                            ' The only routine that also receives SubRs, the extra rows that
                            ' openPrtFile loads for each record when SubDet is 1.
                            prtDataProcess.FillLODInstNotPaid(rs, SubRs, myArray, WorkingDate)
                        Case ListPrt.NMOccRemainder, ListPrt.NMObcREmainder, ListPrt.NMOccAckno
                            prtDataProcess.FillLoanInstDue(rs, myArray, WorkingDate)

                    End Select

                    ' PrintPRT runs once here and once more for the string copy. Both calls see
                    ' the same myString and myArray, so the file output and PrtString match.
                    PrintLine(PrintFile, PrintPRT(myString))
                    If ReturnAsString Then
                        PrtString = PrtString & PrintPRT(myString) & vbCrLf
                    End If


                    ' Inward return memos are exempt from the 64-line eject, because openPrtFile
                    ' pages them by record count instead.
                    If intprt <> ListPrt.NMRTNMEMO Then
                        ' openPrtFile increments intLineCount after each call, and this test
                        ' follows the write. Once 64 lines have been counted, the next line is
                        ' written first, then a form feed follows, and the count restarts at 0.
                        If intLineCount = 64 Then
                            Print(PrintFile, Chr(12))
                            intLineCount = 0
                        End If
                    End If
                Else
                    ' Blank template lines are kept as empty output lines but are not added to
                    ' PrtString. They also bump intLinesPrinted here, on top of the increment that
                    ' openPrtFile applies after every line, so a blank line moves the band
                    ' position on by two.
                    PrintLine(PrintFile, "")
                    intLinesPrinted = intLinesPrinted + 1

                End If
            End If

            ' True only means no exception occurred. Skipped END lines and blank lines also report
            ' success.
            HeaderFtr = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "HeaderFtr", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces each placeholder of the form $NAME,NN in strFull with the value of NAME from
    ''' myArray, padded with spaces or cut to NN characters. Example: "Dear $NAME,10 x" with NAME =
    ''' ABC gives "Dear ABC", then seven spaces, then " x". A $ with no later comma stops the scan
    ''' and leaves the rest of the line unchanged.
    ''' </summary>
    Function PrintPRT(ByVal strFull As String) As String
        Dim BraClosepos As Integer
        Dim mystr As String
        Dim msub As Short
        Dim i As Short
        Dim j As Integer
        Dim strValue As String = ""

        Try
            Dim strRemaining As String
            Dim strVarName As String
            i = 1
            msub = 0
            Do
                ' The search starts at i, which moves past each processed $, so placeholders are
                ' handled from left to right.
                j = InStr(i, strFull, "$")
                If j = 0 Then Exit Do
                BraClosepos = InStr(j, strFull, ",")
                If BraClosepos = 0 Then Exit Do
                ' The name is everything between the $ and the first comma after it. In the
                ' example the $ is at 6 and the comma at 11, so Mid(strFull, 7, 4) gives NAME.
                strVarName = Mid$(strFull, j + 1, BraClosepos - 1 - j)
                ' Val of exactly the two characters after the comma. "10" gives 10 and "5 " gives
                ' 5. Non-numeric text gives 0, which makes the placeholder disappear from the
                ' output.
                Length = Val(Mid$(strFull, BraClosepos + 1, 2))
                mystr = Left$(strFull, j - 1)
                ' The text after the placeholder starts three characters past the comma, so
                ' exactly two width characters are dropped whatever they contain.
                strRemaining = Mid$(strFull, BraClosepos + 3)
                blnFound = False
                ' Linear scan over the first dimension of myArray that ignores case and
                ' surrounding spaces. The first matching row wins.
                For msub = 0 To UBound(myArray)
                    If UCase(Trim(myArray(msub, 0))) = UCase(Trim(strVarName)) Then
                        ' Appending Length spaces before taking Left gives exactly Length
                        ' characters. ABC at width 10 becomes ABC plus seven spaces, and a longer
                        ' value is truncated to 10.
                        strValue = Left(myArray(msub, 2) & Space(Length), Length)
                        blnFound = True
                        Exit For
                    Else
                        blnFound = False
                    End If

                Next

                If blnFound = False Then
                    ' Unknown names still take up their width as spaces, which keeps the later
                    ' columns of a fixed-width line aligned.
                    strValue = Space(Length)
                End If
                ' Rebuilds the line around the substituted value, so the positions after this
                ' placeholder shift by the difference between the placeholder's length and the
                ' width.
                strFull = mystr & strValue & strRemaining
                ' Resumes the search one character after the point where this placeholder began,
                ' which now holds the substituted text.
                i = j + 1
            Loop Until j = 0
            PrintPRT = strFull
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "PrintPRT", g_modName)
        Finally
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The branch name is written through to prtDataProcess rather than to a field of this class.
    ''' Reading it back returns whatever prtDataProcess currently holds.
    ''' </summary>
    Public Property BranchName() As String
        Set(ByVal Value As String)
            prtDataProcess.gBranchNameForPrt = Value
        End Set
        Get
            Return prtDataProcess.gBranchNameForPrt
        End Get
    End Property

    ''' <summary>
    ''' City and state follow the same pattern as BranchName: they are stored on prtDataProcess, not
    ''' on this instance.
    ''' </summary>
    Public Property BranchCity() As String
        Set(ByVal Value As String)
            prtDataProcess.gBranchCity = Value
        End Set
        Get
            Return prtDataProcess.gBranchCity
        End Get
    End Property

    Public Property BranchState() As String
        Set(ByVal Value As String)
            prtDataProcess.gBranchState = Value
        End Set
        Get
            Return prtDataProcess.gBranchState
        End Get
    End Property

    ''' <summary>
    ''' The terminal id and the user id below are stored on prtDataProcess in the same way.
    ''' </summary>
    Public Property TerminalID() As Short
        Set(ByVal Value As Short)
            prtDataProcess.gTerminalID = Value
        End Set
        Get
            Return prtDataProcess.gTerminalID
        End Get
    End Property

    Public Property UserId() As String
        Set(ByVal Value As String)
            prtDataProcess.gUserID = Value
        End Set
        Get
            Return prtDataProcess.gUserID
        End Get
    End Property

    ''' <summary>
    ''' Accumulated text output. HeaderFtr only ever appends to it, so it keeps the earlier text
    ''' until the caller assigns a new value.
    ''' </summary>
    Public Property PrtString() As String
        Get
            Return mPrtString
        End Get
        Set(ByVal Value As String)
            mPrtString = Value
        End Set
    End Property


    ''' <summary>
    ''' Message that openPrtFile sets when the template file cannot be found. Nothing in this class
    ''' clears it after a successful run.
    ''' </summary>
    Public Property strError() As String
        Get
            Return mstrError
        End Get
        Set(ByVal Value As String)

            mstrError = Value

        End Set
    End Property


    ''' <summary>
    ''' When True, HeaderFtr builds PrtString from the rendered lines alongside the file output.
    ''' </summary>
    Public Property ReturnAsString() As Boolean
        Get
            Return mReturnAsString
        End Get
        Set(ByVal Value As Boolean)
            mReturnAsString = Value
        End Set
    End Property

    ''' <summary>
    ''' With 3 records per page and 7 records, openPrtFile puts form feeds after records 3 and 6,
    ''' and its closing check adds one after record 7.
    ''' </summary>
    Public Property NoofRecordsPerPage() As Short
        Get
            NoofRecordsPerPage = mvarNoofRecordsPerPage
        End Get
        Set(ByVal Value As Short)
            mvarNoofRecordsPerPage = Value
        End Set
    End Property

    Private mvarblnIncludeCloseAc As Boolean

    ''' <summary>
    ''' The voucher methods copy this onto dPRTProcess.InclClosedAccounts before they query.
    ''' </summary>
    Public Property IncludeCloseAc() As Boolean
        Get
            Return mvarblnIncludeCloseAc
        End Get
        Set(ByVal value As Boolean)
            mvarblnIncludeCloseAc = value
        End Set
    End Property

    ''' <summary>
    ''' Prints renewal advices for the account, customer and date ranges into OutPutFile, using
    ''' PRTFileName as the template. Returns True only when both names are given, the query returns
    ''' rows and openPrtFile completes. The report type is fixed to NMFDRNWADV whatever intprt
    ''' holds.
    ''' </summary>
    Public Function GetFdRenAdvice(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef StCust As Integer, ByRef EndCust As Integer, ByRef Stdate As Object, ByRef EndDate As Object, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try
            GetFdRenAdvice = False

            ' If either file name is empty, the method returns False before any query runs.
            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            ' Loads the shared rs that openPrtFile iterates, so this must happen before that call.
            rs = ObjData.GetFdRenAdvice(StAcno, EndAcno, StCust, EndCust, Stdate, EndDate, WorkingDate)
            ObjData = Nothing


            If rs.Rows.Count = 0 Then Exit Function


            ' A missing template makes openPrtFile return False with strError set, and this method
            ' then returns False.
            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMFDRNWADV) = True Then
                GetFdRenAdvice = True
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFdRenAdvice", g_modName)
        Finally
            ' rs is cleared after the file is written, so the next print call works only from its
            ' own query.
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one rendering of the template for each record of rs into OutPutFile. For each row it
    ''' reopens PRTFileName and sends every line to HeaderFtr. Lines in the detail band are instead
    ''' repeated for the following rows that share the same AcNo. After each record it emits a page
    ''' break that depends on intprt. The output is opened in Output mode, so an existing file is
    ''' overwritten.
    ''' </summary>
    Private Function openPrtFile(ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, ByRef intprt As ListPrt, Optional ByRef SubDet As Short = Nothing) As Boolean
        Dim acno As Double
        Dim DrTotal, CrTotal As Decimal
        Dim drrow As DataRow
        Dim ii As Long
        Dim mDataProcess As dPRTProcess
        Try
            openPrtFile = False

            ' The file number is taken before the existence check. Nothing is opened on the
            ' failing path, so nothing needs closing there.
            PrintFile = FreeFile()

            ' Dir$ returns an empty string for a missing file. In that case Msg1258 from the
            ' common resource goes into strError and the method returns False.
            If Dir$(PRTFileName) = "" Then
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1258")
                Exit Function
            End If

            ' The output file is created or truncated once per run. All records go into this
            ' single file.
            FileOpen(PrintFile, OutPutFile, OpenMode.Output)
            mDataProcess = New dPRTProcess

            ' ii is the row index, but the body also moves it, both inside the detail band and at
            ' Final.
            For ii = 0 To rs.Rows.Count - 1
                drrow = rs.Rows(ii)
                ' Counted before printing, so on a fresh instance the Mod test below sees the
                ' 1-based number of this record.
                lgRecordsPrinted = lgRecordsPrinted + 1
                prtSrNo = ii
                ' Progress is reported with the index at the start of the record, before any
                ' detail rows are consumed.
                RaiseEvent prtRecordChange(rs.Rows.Count, ii, 0)

                ' With SubDet = 1, the row's mcode column is used to fetch its surety rows into
                ' SubRs for the LODINSTNOTPAID fill routine.
                If SubDet = 1 Then
                    SubRs = mDataProcess.GetSurety(drrow("mcode"))
                End If

                ' The template is reopened for every record so that each record is rendered from
                ' its first line. It is closed again at Final.
                nextfile = FreeFile()
                FileOpen(nextfile, PRTFileName, OpenMode.Input)
                With rs
                    Do Until EOF(nextfile)
                        myString = LineInput(nextfile)
                        If ii > rs.Rows.Count - 1 Then GoTo Final
                        ' Detail band test. If END3 and END4 are found at 10 and 14,
                        ' intStartTrnLine is 11 and intDetailsLines is 3, so lines read while
                        ' intLinesPrinted is 12, 13 or 14 are detail lines. With both fields at 0
                        ' no line qualifies, and each line prints once per record.
                        If intLinesPrinted > intStartTrnLine And intLinesPrinted <= intDetailsLines + intStartTrnLine Then
                            acno = drrow("AcNo")
                            ' Prints this template line once for each consecutive row with the
                            ' same AcNo, moving ii forward. rs has to be ordered by account for a
                            ' group to stay together. Running past the last row jumps to Final.
                            While drrow("AcNo") = acno
                                ' Points the fill routines at row ii before each line is rendered.
                                prtDataProcess.PrtRowNo = ii
                                HeaderFtr(Dir$(PRTFileName), WorkingDate, CrTotal, DrTotal, intprt)
                                intLineCount = intLineCount + 1
                                ii = ii + 1
                                If ii > rs.Rows.Count - 1 Then GoTo Final
                                drrow = rs.Rows(ii)
                            End While
                            ' Steps ii back from the first row of the next account to the last row
                            ' of the group just printed.
                            If ii > 0 Then
                                ii = ii - 1
                            End If
                        Else
                            ' Outside the band, each line is rendered once for the current record.
                            prtDataProcess.PrtRowNo = ii
                            HeaderFtr(Dir$(PRTFileName), WorkingDate, CrTotal, DrTotal, intprt)
                            intLineCount = intLineCount + 1
                        End If

                        ' Counts every template line read, including marker lines.
                        intLinesPrinted = intLinesPrinted + 1
                    Loop
                End With

                ' Return memos and vouchers share a page among NoofRecordsPerPage records and
                ' eject only when the running count is a multiple of it.
                If intprt = ListPrt.NMRTNMEMO Or intprt = ListPrt.NMVOUCHER Then
                    If lgRecordsPrinted Mod NoofRecordsPerPage = 0 Then
                        Print(PrintFile, Chr(12))
                    End If
                Else
                    ' Every other type starts each record on a new page: a form feed followed by
                    ' line breaks.
                    PrintLine(PrintFile, Chr(12) & vbCrLf & vbCrLf)
                End If
' Reached at the end of each record, and also by the jumps taken when ii passes the last row. It
' resets the per-record line counters and closes the template.
Final:
                If ii <= rs.Rows.Count - 1 Then ii += 1
                intLineCount = 0
                intLinesPrinted = 0
                FileClose(nextfile)

            Next

            ' Adds the closing form feed for a last, partly filled page of memos or vouchers, e.g.
            ' 7 records at 3 per page leave 7 Mod 3 = 1.
            If intprt = ListPrt.NMRTNMEMO Or intprt = ListPrt.NMVOUCHER Then
                If lgRecordsPrinted Mod NoofRecordsPerPage <> 0 Then
                    Print(PrintFile, Chr(12))
                End If
            End If

            FileClose(PrintFile)

            openPrtFile = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "openPrtFile", g_modName)
        Finally
            ' Drops the data object that was used for the surety lookups.
            mDataProcess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the customer indicator, the indicator Ind, the account and date ranges and the flags
    ''' to GetSiExecut in the data layer. Returns Nothing when no rows match. The data layer takes
    ''' CloseAc before WorkingDate, which differs from this method's parameter order.
    ''' </summary>
    Function GetSiExecut(ByVal CustInd As String, ByVal Ind As Short, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, ByVal CloseAc As Boolean, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            GetSiExecut = Nothing
            ObjData = New dPRTProcess
            Dim mStAcnoPrint As DataTable = ObjData.GetSiExecut(CustInd, Ind, StAcno, EndAcno, Stdate, EndDate, CloseAc, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GetSiExecut = Nothing : Exit Function
            GetSiExecut = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSiExecut", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches rows for the stop-payment advice variants. intprt decides the code and second-date
    ''' flag sent to the data layer, and an empty result gives Nothing.
    ''' </summary>
    Function GetStopPayRevAdv(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Object, ByVal EndDate As Object, ByVal PRTFileName As String, ByVal OutPutFile As String, ByVal WorkingDate As Object, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try

            ObjData = New dPRTProcess
            ' NMSTOPISUE sends 27 with the caller's mShowSecondDate. Any other value, including an
            ' omitted intprt, sends 25 with the flag forced to False.
            If intprt = ListPrt.NMSTOPISUE Then
                rs = ObjData.GetStopPayRevAdv(CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, 27, mShowSecondDate)
            Else
                rs = ObjData.GetStopPayRevAdv(CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, 25, False)
            End If

            ObjData = Nothing
            ' Returns rs itself. The Finally that then clears rs affects only the field, not the
            ' table already assigned as the result.
            If rs.Rows.Count > 0 Then GetStopPayRevAdv = rs Else GetStopPayRevAdv = Nothing : Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStopPayRevAdv", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's rows for the customer indicator and the account and date ranges, or
    ''' Nothing when none match. No second-date flag is sent.
    ''' </summary>
    Function GetLmtDPExcessAdv(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GetLmtDPExcessAdv = Nothing
            ObjData = New dPRTProcess
            mStAcnoPrint = ObjData.GetLmtDPExcessAdv(CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GetLmtDPExcessAdv = Nothing : Exit Function
            GetLmtDPExcessAdv = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLmtDPExcessAdv", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' intInsType defaults to 2 here, while GetPendingInsur defaults the same parameter to 0. Both
    ''' forward it unchanged with the second-date flag.
    ''' </summary>
    Function GetInsurRenew(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal intInsType As Integer = 2) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GetInsurRenew = Nothing
            ObjData = New dPRTProcess
            mStAcnoPrint = ObjData.GetInsurRenew(CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate, intInsType)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GetInsurRenew = Nothing : Exit Function
            GetInsurRenew = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInsurRenew", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same shape as GetInsurRenew, but it calls GetPendingInsur and defaults intInsType to 0.
    ''' </summary>
    Function GetPendingInsur(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal intInsType As Integer = 0) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GetPendingInsur = Nothing
            ObjData = New dPRTProcess
            mStAcnoPrint = ObjData.GetPendingInsur(CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate, intInsType)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GetPendingInsur = Nothing : Exit Function
            GetPendingInsur = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPendingInsur", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' intRepInd, the amount range and the branch code go straight to the data layer along with the
    ''' date range. An empty result becomes Nothing.
    ''' </summary>
    Function GetLmtDocExpir(ByVal intRepInd As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal WorkingDate As Date, ByVal mbranchcode As Integer, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GetLmtDocExpir = Nothing
            ObjData = New dPRTProcess
            mStAcnoPrint = ObjData.GetLmtDocExpir(intRepInd, CustInd, StAcno, EndAcno, Stdate, EndDate, StAmt, EndAmt, WorkingDate, mbranchcode, mShowSecondDate)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GetLmtDocExpir = Nothing : Exit Function
            GetLmtDocExpir = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLmtDocExpir", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Variant of GetLmtDocExpir that calls GetLmtDocExpirForGenAdv and sends no second-date flag.
    ''' Empty results also become Nothing.
    ''' </summary>
    Public Function GetLmtDocExpirForGenAdv(ByVal intRepInd As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal WorkingDate As Date, ByVal mbranchcode As Integer, Optional ByVal intprt As ListPrt = Nothing) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GetLmtDocExpirForGenAdv = Nothing
            ObjData = New dPRTProcess
            mStAcnoPrint = ObjData.GetLmtDocExpirForGenAdv(intRepInd, CustInd, StAcno, EndAcno, Stdate, EndDate, StAmt, EndAmt, WorkingDate, mbranchcode)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GetLmtDocExpirForGenAdv = Nothing : Exit Function
            GetLmtDocExpirForGenAdv = mStAcnoPrint
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLmtDocExpir", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prints deposit letters through the NMMETURDEP template path with the same guards as
    ''' GetFdRenAdvice. The detail-band fields keep whatever values an earlier general-advice call
    ''' on this instance left in them.
    ''' </summary>
    Public Function GetFDMature(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef Stdate As Object, ByRef EndDate As Object, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try

            GetFDMature = False

            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            rs = ObjData.GetFDMature(StAcno, EndAcno, Stdate, EndDate, WorkingDate)
            ObjData = Nothing

            If rs.Rows.Count = 0 Then Exit Function

            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMMETURDEP) = True Then
                GetFDMature = True
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFDMature", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Prints general advices. After loading rs it derives the detail band from the END3 and END4
    ''' markers of the template, then renders it as NMADVICE, whose fill routine also receives the
    ''' credit and debit totals kept by openPrtFile.
    ''' </summary>
    Public Function GetGeneralAdvice(ByRef BrCode As Short, ByRef StAcno As Double, ByRef EndAcno As Double, ByRef Stdate As Object, ByRef EndDate As Object, ByRef Validation As String, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try
            GetGeneralAdvice = False
            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            rs = ObjData.GetGeneralAdvice(BrCode, StAcno, EndAcno, Stdate, EndDate, Validation, WorkingDate)
            ObjData = Nothing
            If (rs.Rows.Count = 0) Then Exit Function

            ' intStartTrnLine is the line after END3, and intDetailsLines counts from there up to
            ' END4. For example, markers at 10 and 14 give 11 and 3.
            intStartTrnLine = PrtFun.GetStartTransLineNo("END3", PRTFileName) + 1
            intDetailsLines = PrtFun.GetStartTransLineNo("END4", PRTFileName) - intStartTrnLine

            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMADVICE) = True Then
                GetGeneralAdvice = True
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralAdvice", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetGeneralAdvice, but the rows come from GetGeneralAdviceAuto for one starting
    ''' account and the Auto_Renamed selector instead of a branch and date range.
    ''' </summary>
    Public Function GetGeneralAdviceAuto(ByRef StAcno As Double, ByRef Auto_Renamed As Integer, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try
            GetGeneralAdviceAuto = False

            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            rs = ObjData.GetGeneralAdviceAuto(StAcno, Auto_Renamed, WorkingDate)
            ObjData = Nothing

            If rs.Rows.Count = 0 Then Exit Function

            intStartTrnLine = PrtFun.GetStartTransLineNo("END3", PRTFileName) + 1
            intDetailsLines = PrtFun.GetStartTransLineNo("END4", PRTFileName) - intStartTrnLine

            ' If openPrtFile fails, the method returns False without an error. strError then holds
            ' the reason when the template was missing.
            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMADVICE) <> True Then Exit Function
            GetGeneralAdviceAuto = True


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralAdviceAuto", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the data layer's table as it is, without a template run and without mapping an empty
    ''' result to Nothing.
    ''' </summary>
    Public Function GetGeneralAdviceAutoNew(ByRef StAcno As Double, ByRef Auto_Renamed As Integer, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try

            ObjData = New dPRTProcess
            GetGeneralAdviceAutoNew = ObjData.GetGeneralAdviceAutoNew(StAcno, Auto_Renamed, WorkingDate, mShowSecondDate)
            ObjData = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGeneralAdviceAutoNew ", g_modName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Fetches voucher rows and reports through blndata whether any were found. IncludeCloseAc is
    ''' pushed to the data object first, and SIVoucher = 1 switches to getSIVoucherPrint. Returns
    ''' Nothing with blndata False when the query yields Nothing or no rows.
    ''' </summary>
    Public Function getVoucherPrint(ByRef blndata As Boolean, ByVal Sbrcode As Integer, _
                ByVal EBrcode As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, _
                ByVal sRecno As Double, ByVal Erecno As Double, ByVal sTNo As Short, ByVal eTNo As Short, _
                ByVal TrTyp As Short, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, _
                ByVal Stdate As Date, ByVal sysInd As Boolean, ByVal reprint As Boolean, _
                ByVal WorkingDate As Date, ByVal UpdateFlg As Boolean, Optional ByRef pList As String = "", _
                Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal AcClose As Boolean = False, _
                Optional ByVal PinterBr As Integer = 0, Optional ByVal sScrollNo As Long = 0, _
                Optional ByVal eScrollNo As Long = 0, Optional ByVal ATMVoucher As Integer = 0, _
                Optional ByVal ForAdviceVoucher As Long = 0, Optional ByVal pPO_DD_All As Short = 0, Optional ByVal SIVoucher As Short = 0, Optional ByVal pOnlyICC As Boolean = False) As DataTable

        Try
            getVoucherPrint = Nothing

            ObjData = New dPRTProcess

            ObjData.InclClosedAccounts = Me.IncludeCloseAc

            ' getSIVoucherPrint receives the same arguments except pOnlyICC, with pPO_DD_All
            ' passed by name.
            If SIVoucher = 1 Then
                rs = ObjData.getSIVoucherPrint(Sbrcode, EBrcode, StAcno, EndAcno, sRecno, Erecno, sTNo, eTNo, _
                                                TrTyp, StAmt, EndAmt, Stdate, sysInd, reprint, _
                                                WorkingDate, UpdateFlg, pList, mShowSecondDate, AcClose, PinterBr, sScrollNo, eScrollNo, ATMVoucher, ForAdviceVoucher, pPO_DD_All:=pPO_DD_All)
            Else
                rs = ObjData.getVoucherPrint(Sbrcode, EBrcode, StAcno, EndAcno, sRecno, Erecno, sTNo, eTNo, _
                                                TrTyp, StAmt, EndAmt, Stdate, sysInd, reprint, _
                                                WorkingDate, UpdateFlg, pList, mShowSecondDate, AcClose, PinterBr, sScrollNo, eScrollNo, ATMVoucher, ForAdviceVoucher, pPO_DD_All, pOnlyICC)
            End If

            ObjData = Nothing
            ' IsNothing is checked first so that Rows.Count is never read from a missing table.
            If IsNothing(rs) Then
                blndata = False
                Exit Function
            Else
                If rs.Rows.Count = 0 Then blndata = False : Exit Function
                If rs.Rows.Count > 0 Then
                    blndata = True
                    getVoucherPrint = rs
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getVoucherPrint", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches cash voucher rows like getVoucherPrint. When pList is not empty it also logs one
    ''' reprint-history row per voucher row through dVoucherRePrintHistory. blndata and the return
    ''' value follow the same empty/Nothing rules as getVoucherPrint.
    ''' </summary>
    Public Function GetCashVoucherPrint(ByRef blndata As Boolean, ByVal pCurr As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal sRecno As Double, ByVal Erecno As Double, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal StDate As Object, ByVal RePrint As Boolean, ByVal WorkingDate As Object, ByVal pBranchCode As Integer, ByVal UpdateFlg As Boolean, ByVal PType As Integer, Optional ByRef pList As String = "", Optional ByVal AcClose As Boolean = False, Optional ByVal POpr As Integer = 0, Optional ByVal pTerminal As Integer = 0, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pBankNature As Integer = 0, Optional ByVal scrollId As Integer = 0, Optional ByVal blnIsBGBatch As Boolean = False) As DataTable
        Dim MObjVoucherRePrintHistory As dVoucherRePrintHistory
        Dim EntryTb As New DataTable
        Try
            GetCashVoucherPrint = Nothing

            ObjData = New dPRTProcess
            MObjVoucherRePrintHistory = New dVoucherRePrintHistory

            ObjData.InclClosedAccounts = Me.IncludeCloseAc
            rs = ObjData.GetCashVoucherPrint(pCurr, StAcno, EndAcno, sRecno, Erecno, StAmt, EndAmt, StDate, RePrint, _
                                             WorkingDate, pBranchCode, UpdateFlg, PType, pList, AcClose, mShowSecondDate, pBankNature, scrollId, blnIsBGBatch)

            ObjData = Nothing
            If IsNothing(rs) Then
                blndata = False
                Exit Function
            Else
                If rs.Rows.Count = 0 Then blndata = False : Exit Function
                If rs.Rows.Count > 0 Then
                    If pList <> "" Then
                        ' GetRecord(0) supplies the table that the new history rows are added to.
                        ' Its columns must include Acno, Type, Opr, EntryNode and EntryTime, or
                        ' the assignments below throw.
                        EntryTb = MObjVoucherRePrintHistory.GetRecord(0)
                        Dim EntryTr As DataRow
                        ' One history row per voucher row: 3 voucher rows give 3 history rows,
                        ' each stamped with PType, POpr, pTerminal and the current time.
                        For Each Tr As DataRow In rs.Rows
                            EntryTr = EntryTb.NewRow
                            EntryTr("Acno") = Tr("Acno")
                            EntryTr("Type") = PType
                            EntryTr("Opr") = POpr
                            EntryTr("EntryNode") = pTerminal
                            EntryTr("EntryTime") = Now
                            EntryTb.Rows.Add(EntryTr)
                            EntryTr = Nothing
                        Next
                        ' All history rows are saved in one call after the loop.
                        MObjVoucherRePrintHistory.InsertUpdateRecord(EntryTb)
                    End If
                    blndata = True
                    GetCashVoucherPrint = rs
                End If
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCashVoucherPrint", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns outward return-memo rows for the branch, date and account ranges. blndata is
    ''' assigned only on the empty path, where it is set to False, so on success it keeps the value
    ''' the caller passed in.
    ''' </summary>
    Public Function GetOutwdReturnMemo(ByRef blndata As Boolean, ByVal Sbrcode As Integer, ByVal eBrcode As Integer, ByVal Stdate As Date, ByVal Endate As Date, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal RePrint As Boolean, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing) As DataTable
        Try
            GetOutwdReturnMemo = Nothing

            ObjData = New dPRTProcess
            rs = ObjData.GetOutwdReturnMemo(Sbrcode, eBrcode, Stdate, Endate, StAcno, EndAcno, RePrint, WorkingDate)

            If rs.Rows.Count <= 0 Then blndata = False : GetOutwdReturnMemo = Nothing : Exit Function

            GetOutwdReturnMemo = rs

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOutwdReturnMemo", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Inward counterpart of GetOutwdReturnMemo, with the same blndata handling and Nothing for no
    ''' rows.
    ''' </summary>
    Public Function GetIwdReturnMemo(ByRef blndata As Boolean, ByVal Sbrcode As Integer, ByVal eBrcode As Integer, ByVal Stdate As Date, ByVal Endate As Date, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal RePrint As Boolean, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing) As DataTable
        Try
            GetIwdReturnMemo = Nothing

            ObjData = New dPRTProcess
            rs = ObjData.GetIwdReturnMemo(Sbrcode, eBrcode, Stdate, Endate, StAcno, EndAcno, RePrint, WorkingDate)

            If rs.Rows.Count <= 0 Then blndata = False : GetIwdReturnMemo = Nothing : Exit Function

            GetIwdReturnMemo = rs

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIwdReturnMemo", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Prints an acknowledgement for one account and deposit number through the NMFDACKNO template
    ''' path. RePrint is forwarded to the query, and the return value follows the same rules as
    ''' GetFdRenAdvice.
    ''' </summary>
    Public Function GetFdAcknowledgement(ByRef StAcno As Double, ByRef DepNo As Double, ByRef RePrint As Boolean, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try

            GetFdAcknowledgement = False

            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            rs = ObjData.GetFdAcknowledgement(StAcno, DepNo, RePrint, WorkingDate)
            ObjData = Nothing

            If rs.Rows.Count = 0 Then Exit Function

            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMFDACKNO) = True Then
                GetFdAcknowledgement = True
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFdAcknowledgement", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Template-print path for NMTDSCERT over an account range. It returns False for empty names,
    ''' no rows or a missing template.
    ''' </summary>
    Public Function GetTdsCerti(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef RePrint As Boolean, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try

            GetTdsCerti = False

            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            rs = ObjData.GetTdsCerti(StAcno, EndAcno, RePrint, WorkingDate)
            ObjData = Nothing

            If rs.Rows.Count = 0 Then Exit Function

            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMTDSCERT) = True Then
                GetTdsCerti = True
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTdsCerti", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Template-print path for NMFDINTADV with the same guards and result as GetTdsCerti.
    ''' </summary>
    Public Function GetFdIntAdv(ByRef StAcno As Double, ByRef EndAcno As Double, ByRef RePrint As Boolean, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try

            GetFdIntAdv = False

            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            rs = ObjData.GetFdIntAdv(StAcno, EndAcno, RePrint, WorkingDate)
            ObjData = Nothing

            If rs.Rows.Count = 0 Then Exit Function

            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMFDINTADV) = True Then
                GetFdIntAdv = True
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFdIntAdv", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch code straight to the data layer and returns its table unchanged, empty or
    ''' not.
    ''' </summary>
    Public Function GetNewImmediatPrint(ByRef BrCode As Short, ByRef Err_Renamed As Boolean) As DataTable

        Dim ResName As String = ""
        Dim mDataProcess As dPRTProcess

        Try

            mDataProcess = New dPRTProcess
            GetNewImmediatPrint = mDataProcess.GetNewImmediatPrint(BrCode)
            mDataProcess = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNewImmediatPrint", g_modName)

        Finally
        End Try
    End Function

    ''' <summary>
    ''' Adds the bank nature from GetBankNature to the request before calling the data layer. When
    ''' omitted, mBranchcode defaults to 9999 and the deposit number range to 0..0, all forwarded
    ''' unchanged.
    ''' </summary>
    Public Function FDIntTDSCertiRS(ByVal Ind As Short, ByVal closeInd As Short, ByVal StAcno As Double, ByVal EnAcno As Double, ByVal Stdate As Object, ByVal Endate As Object, Optional ByVal mCustWise As Boolean = False, Optional ByVal mBranchcode As Integer = 9999, Optional ByVal stDepNo As Integer = 0, Optional ByVal enDepNo As Integer = 0) As DataTable

        Dim mDateProcess As dPRTProcess
        Try

            mDateProcess = New dPRTProcess
            Dim tmpRS As DataTable
            ' The value from GetBankNature is converted with CInt and then implicitly to
            ' BankNatureEnum, which Option Strict Off permits.
            Dim mBankNature As Enums.EnumClass.BankNatureEnum = CInt(GetBankNature())
            tmpRS = mDateProcess.FDIntTDSCertiRS(Ind, closeInd, StAcno, EnAcno, Stdate, Endate, mBankNature, mCustWise, mBranchcode, stDepNo, enDepNo)
            FDIntTDSCertiRS = tmpRS

            mDateProcess = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FDIntTDSCertiRS", g_modName)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Forwards the date and indicator to the data-layer method of the same name and returns its
    ''' table as it is.
    ''' </summary>
    Public Function BSNLPRTRs(ByVal Stdate As Object, ByVal Ind As Short) As DataTable

        Dim mDateProcess As dPRTProcess
        Try

            mDateProcess = New dPRTProcess

            Dim tmpRS As DataTable
            tmpRS = mDateProcess.BSNLPRTRs(Stdate, Ind)

            BSNLPRTRs = tmpRS

            mDateProcess = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "BSNLPRTRs", g_modName)

        Finally

        End Try

    End Function

    ''' <summary>
    ''' Returns the rows for the branch, customer indicator and account and date ranges, or Nothing
    ''' when there are none.
    ''' </summary>
    Public Function ThanksToIntroducer(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal WorkingDate As Date, ByVal Stdate As Date, ByVal Endate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            ThanksToIntroducer = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.ThanksToIntroducer(BrCode, CustInd, StAcno, EndAcno, WorkingDate, Stdate, Endate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then ThanksToIntroducer = Nothing : Exit Function

            ThanksToIntroducer = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ThanksToIntroducer", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as ThanksToIntroducer. Note that the data layer receives Stdate and EndDate
    ''' before workingdate here.
    ''' </summary>
    Public Function NewAcConformation(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal workingdate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            NewAcConformation = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.NewAcConformation(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, workingdate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then NewAcConformation = Nothing : Exit Function

            NewAcConformation = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewAcConformation ", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Filters by the indicator Ind and an amount range instead of dates. An empty result becomes
    ''' Nothing.
    ''' </summary>
    Public Function MinBalanceNotMaintein(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            MinBalanceNotMaintein = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.MinBalanceNotMaintein(BrCode, Ind, CustInd, StAcno, EndAcno, StAmt, EndAmt, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then MinBalanceNotMaintein = Nothing : Exit Function

            MinBalanceNotMaintein = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MinBalanceNotMaintein", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Forwards the account and date ranges with the second-date flag, and returns Nothing when no
    ''' rows match.
    ''' </summary>
    Public Function InspectionNotDone(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            InspectionNotDone = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.InspectionNotDone(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then InspectionNotDone = Nothing : Exit Function

            InspectionNotDone = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InspectionNotDone", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same filters and empty-result rule as InspectionNotDone, sent to AcBecomeNpa.
    ''' </summary>
    Public Function AcBecomeNpa(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            AcBecomeNpa = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.AcBecomeNpa(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then AcBecomeNpa = Nothing : Exit Function

            AcBecomeNpa = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AcBecomeNpa", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the overdue-period range from odPeriod to ToodPeriod, the optional instalment
    ''' amount filter, the closed-account flag and the all-surety flag. An empty result becomes
    ''' Nothing.
    ''' </summary>
    Public Function InstallmentNotPaid(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal odPeriod As Short, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal mForInstallmentAmount As Boolean = False, Optional ByVal mFromAmt As Double = 0, Optional ByVal mToAmt As Double = 0, Optional ByVal CloseAc As Boolean = False, Optional ByVal pAllSurety As Boolean = False, Optional ByVal ToodPeriod As Short = 0) As DataTable
        Try
            Dim OstnPrint As DataTable
            InstallmentNotPaid = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.InstallmentNotPaid(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, odPeriod, mShowSecondDate, mForInstallmentAmount, mFromAmt, mToAmt, CloseAc, pAllSurety, ToodPeriod)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then InstallmentNotPaid = Nothing : Exit Function

            InstallmentNotPaid = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InstallmentNotPaid", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table directly, so here an empty table reaches the caller as it is
    ''' rather than as Nothing.
    ''' </summary>
    Public Function InstallmentDueIntimation(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal mShowSecondDate As Boolean, ByVal mFromAmt As Double, ByVal mToAmt As Double) As DataTable
        Try

            ObjData = New dPRTProcess
            Return ObjData.InstallmentDueIntimation(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, mShowSecondDate, mFromAmt, mToAmt)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InstallmentDueIntimation", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Adds an amount range to the usual account and date filters. Nothing is returned when no rows
    ''' match.
    ''' </summary>
    Public Function GetLimitSanction(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal StAmt As Decimal, ByVal EndAmt As Decimal, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            GetLimitSanction = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetLimitSanction(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, StAmt, EndAmt, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetLimitSanction = Nothing : Exit Function

            GetLimitSanction = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitSanction", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' When omitted, Stdate and EndDate take the default value of the Date type and are forwarded
    ''' that way, together with ind and pOdAcAddress.
    ''' </summary>
    Public Function GetLienCancel(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal WorkingDate As Date, ByVal ind As Integer, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal Stdate As Date = Nothing, Optional ByVal EndDate As Date = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal pOdAcAddress As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            GetLienCancel = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetLienCancel(BrCode, CustInd, StAcno, EndAcno, WorkingDate, ind, Stdate, EndDate, mShowSecondDate, pOdAcAddress)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetLienCancel = Nothing : Exit Function

            GetLienCancel = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLienCancel", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Forwards the selection value, advance flag, activation code and deposit amount range, all of
    ''' which default to 0 or False. An empty result becomes Nothing.
    ''' </summary>
    Public Function DepMatOdNew(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal SelVal As Integer = 0, Optional ByVal mAdvance As Boolean = False, Optional ByVal FDODActivation As Integer = 0, Optional ByVal pStDepAmt As Decimal = 0, Optional ByVal pEnDepAmt As Decimal = 0) As DataTable
        Try
            Dim OstnPrint As New DataTable
            DepMatOdNew = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.DepMatOdNew(BrCode, Ind, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate, SelVal, mAdvance, FDODActivation, pStDepAmt, pEnDepAmt)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then DepMatOdNew = Nothing : Exit Function
            DepMatOdNew = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DepMatOdNew", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' favouringLetterReq defaults to 0 and is forwarded with the indicator and the ranges.
    ''' </summary>
    Public Function BGExpRevExtInvk(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal favouringLetterReq As Short = 0) As DataTable
        Try
            Dim OstnPrint As New DataTable
            BGExpRevExtInvk = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.BGExpRevExtInvk(BrCode, Ind, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate, favouringLetterReq)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then BGExpRevExtInvk = Nothing : Exit Function
            BGExpRevExtInvk = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "BGExpRevExtInvk", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' iStaffOther defaults to 0 and is passed on with the indicator and the ranges. Nothing is
    ''' returned for no rows.
    ''' </summary>
    Public Function LockerApplication(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False, Optional ByVal iStaffOther As Short = 0) As DataTable
        Try
            Dim OstnPrint As DataTable
            LockerApplication = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.LockerApplication(BrCode, Ind, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate, iStaffOther)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then LockerApplication = Nothing : Exit Function

            LockerApplication = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "LockerApplication", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A customer-number range and a single date are the only filters.
    ''' </summary>
    Public Function VisaPassport(ByVal BrCode As Short, ByVal pFCustNo As Integer, ByVal pTCustNo As Integer, ByVal Stdate As Date) As DataTable
        Try
            Dim OstnPrint As DataTable
            VisaPassport = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.VisaPassport(BrCode, pFCustNo, pTCustNo, Stdate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then VisaPassport = Nothing : Exit Function

            VisaPassport = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "VisaPassport", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pCharges selects the charge and pCusAc is passed along with the customer range. An empty
    ''' result becomes Nothing.
    ''' </summary>
    Public Function GetAllCharges(ByVal BrCode As Short, ByVal pFCustNo As Double, ByVal pTCustNo As Double, ByVal pCharges As Integer, ByVal pCusAc As String) As DataTable
        Try
            Dim OstnPrint As DataTable
            GetAllCharges = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetAllCharges(BrCode, pFCustNo, pTCustNo, pCharges, pCusAc)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetAllCharges = Nothing : Exit Function

            GetAllCharges = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllCharges", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same as GetAllCharges without the charge selector.
    ''' </summary>
    Public Function GetDebitBalance(ByVal BrCode As Short, ByVal pFCustNo As Double, ByVal pTCustNo As Double, ByVal pCusAc As String) As DataTable
        Try
            Dim OstnPrint As DataTable
            GetDebitBalance = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetDebitBalance(BrCode, pFCustNo, pTCustNo, pCusAc)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetDebitBalance = Nothing : Exit Function

            GetDebitBalance = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDebitBalance", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Filters by a customer range and a single start date. An empty result becomes Nothing.
    ''' </summary>
    Public Function NewDepositRate(ByVal BrCode As Short, ByVal StCust As Double, ByVal EndCust As Double, ByVal Stdate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            NewDepositRate = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.NewDepositRate(BrCode, StCust, EndCust, Stdate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then NewDepositRate = Nothing : Exit Function
            NewDepositRate = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "NewDepositRate", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' CustAcInd is passed in the position the other methods use for the customer indicator.
    ''' </summary>
    Public Function SurityNotice(ByVal BrCode As Short, ByVal CustAcInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            SurityNotice = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.SurityNotice(BrCode, CustAcInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then SurityNotice = Nothing : Exit Function

            SurityNotice = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SurityNotice", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the reminder rows and sets blndata. A Nothing or empty result gives blndata False
    ''' and a Nothing return; otherwise blndata is True.
    ''' </summary>
    Public Function OCCReminderPRt(ByRef blndata As Boolean, ByVal myOwnOtherBr As Short, ByVal mystBk As Integer, ByVal myENBk As Integer, ByVal mystType As Integer, ByVal myenType As Integer, ByVal mystYear As Integer, ByVal myenYear As Integer, ByVal mystNo As Integer, ByVal myEnNo As Integer, ByVal myStDt As Object, ByVal myenDt As Object, ByVal mystDesDt As Object, ByVal myenDesDt As Object, ByVal mystAmt As Double, ByVal myenAmt As Double, ByVal myPurNon As Short, ByVal WorkingDate As Date, Optional ByRef intprt As ListPrt = Nothing) As DataTable
        Try
            OCCReminderPRt = Nothing
            ObjData = New dPRTProcess
            Dim OstnPrint As DataTable = ObjData.OCCReminderPRt(myOwnOtherBr, mystBk, myENBk, mystType, myenType, mystYear, myenYear, mystNo, myEnNo, myStDt, myenDt, mystDesDt, myenDesDt, mystAmt, myenAmt, myPurNon, WorkingDate)
            ObjData = Nothing

            ' OrElse stops Rows.Count from being read when the data layer returns Nothing.
            If IsNothing(OstnPrint) OrElse OstnPrint.Rows.Count <= 0 Then blndata = False : OCCReminderPRt = Nothing : Exit Function

            blndata = True

            OCCReminderPRt = OstnPrint
        Catch ex As Exception
            Throw LANVOVEXError(ex, "OCCReminderPRt", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Template-print path for NMObcREmainder. Returns True only when both file names are given,
    ''' the data layer returns rows for the criteria and openPrtFile completes.
    ''' </summary>
    Public Function OBCReminderPRt(ByVal myOwnOtherBr As Short, ByVal mystBk As String, ByVal myENBk As String, ByVal mystType As Short, ByVal myenType As Short, ByVal mystYear As Short, ByVal myenYear As Short, ByVal mystNo As Short, ByVal myEnNo As Short, ByVal myStDt As Object, ByVal myenDt As Object, ByVal mystDesDt As Object, ByVal myenDesDt As Object, ByVal mystAmt As Double, ByVal myenAmt As Double, ByVal myPurNon As Short, ByRef PRTFileName As String, ByRef OutPutFile As String, ByRef WorkingDate As Object, Optional ByRef intprt As ListPrt = Nothing) As Boolean
        Try
            OBCReminderPRt = False
            If PRTFileName = "" Or OutPutFile = "" Then Exit Function

            ObjData = New dPRTProcess
            Dim OstnPrint As DataTable = ObjData.OBCReminderPRt(myOwnOtherBr, mystBk, myENBk, mystType, myenType, mystYear, myenYear, mystNo, myEnNo, myStDt, myenDt, mystDesDt, myenDesDt, mystAmt, myenAmt, myPurNon, WorkingDate)
            ObjData = Nothing
            ' An empty result jumps to next1, which just exits with False.
            If OstnPrint.Rows.Count = 0 Then GoTo next1

            If openPrtFile(PRTFileName, OutPutFile, WorkingDate, ListPrt.NMObcREmainder) Then OBCReminderPRt = True : Exit Function

next1:

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OBCReminderPRt", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' blndata reports whether acknowledgement rows exist for the type, year and number. ObjData is
    ''' released only when rows were found.
    ''' </summary>
    Public Function OCcAckno(ByRef blndata As Boolean, ByVal myOccType As Short, ByVal myYear As Short, ByVal mynumber As Short, ByVal WorkingDate As Date) As DataTable
        Try
            OCcAckno = Nothing
            ObjData = New dPRTProcess
            Dim tmpRS As DataTable = ObjData.OCcAckno(myOccType, myYear, mynumber, WorkingDate)


            If tmpRS.Rows.Count <= 0 Then blndata = False : OCcAckno = Nothing : Exit Function
            blndata = True
            ObjData = Nothing

            OCcAckno = tmpRS
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "OCcAckno", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Filters by the indicator and the account range with a single start date. Nothing is returned
    ''' when no rows match.
    ''' </summary>
    Public Function MinorToMajor(ByVal BrCode As Short, ByVal Ind As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            MinorToMajor = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.MinorToMajor(BrCode, Ind, CustInd, StAcno, EndAcno, Stdate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then MinorToMajor = Nothing : Exit Function

            MinorToMajor = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "MinorToMajor", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Forwards the account and date ranges with the second-date flag. An empty result becomes
    ''' Nothing.
    ''' </summary>
    Public Function QISStmtNotSubmit(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            QISStmtNotSubmit = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.QISStmtNotSubmit(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then QISStmtNotSubmit = Nothing : Exit Function

            QISStmtNotSubmit = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "QISStmtNotSubmit", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Filters by an account range and an amount range. No date range is involved.
    ''' </summary>
    Public Function ApprLetterToParty(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal curStAmt As Decimal, ByVal curEnAmt As Decimal, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            ApprLetterToParty = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.ApprLetterToParty(BrCode, CustInd, StAcno, EndAcno, curStAmt, curEnAmt, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then ApprLetterToParty = Nothing : Exit Function

            ApprLetterToParty = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ApprLetterToParty", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' A single start date and the working date bound the query.
    ''' </summary>
    Public Function InOperativeAcTrn(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            InOperativeAcTrn = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.InOperativeAcTrn(BrCode, CustInd, StAcno, EndAcno, Stdate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then InOperativeAcTrn = Nothing : Exit Function

            InOperativeAcTrn = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InOperativeAcTrn", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    Public Function UsedCheque(ByVal BrCode As Short, ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim OstnPrint As DataTable
            UsedCheque = Nothing

            ObjData = New dPRTProcess
            ' The second-date flag sent to the data layer is fixed at False whatever
            ' mShowSecondDate holds.
            OstnPrint = ObjData.UsedCheque(BrCode, CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, False)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then UsedCheque = Nothing : Exit Function

            UsedCheque = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UsedCheque", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' pWorkingDate defaults to Nothing and is forwarded as it is. An empty result becomes Nothing.
    ''' </summary>
    Public Function GetChargesAdvice(ByVal BrCode As Short, ByVal pAcno As Double, ByVal pToAcno As Double, ByVal pTrnDate As Object, ByVal pCharges As Integer, Optional ByVal pWorkingDate As Object = Nothing) As DataTable
        Try
            Dim OstnPrint As DataTable
            GetChargesAdvice = Nothing

            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetChargesAdvice(BrCode, pAcno, pToAcno, pTrnDate, pCharges, pWorkingDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetChargesAdvice = Nothing : Exit Function

            GetChargesAdvice = OstnPrint

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChargesAdvice", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns whatever table the data layer gives, including an empty one. tmpRS is returned after
    ''' the Try block.
    ''' </summary>
    Public Function PPFAgentCommision(ByVal Ind As Short, ByVal closeInd As Short, ByVal StAgent As Double, ByVal EnAgent As Double, ByVal Stdate As Object, ByVal Endate As Object) As DataTable
        Dim tmpRS As DataTable
        Try
            Dim mDataProcess As New dPRTProcess
            tmpRS = mDataProcess.PPFAgentCommision(Ind, closeInd, StAgent, EnAgent, Stdate, Endate)
            mDataProcess = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PPFAgentCommision", g_modName)

        Finally
        End Try
        Return tmpRS
    End Function
    ''' <summary>
    ''' Forwards the customer indicator, the ranges and the second-date flag. Nothing is returned
    ''' for no rows.
    ''' </summary>
    Public Function GETCCRENEW(ByVal CustInd As String, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date, ByVal WorkingDate As Date, Optional ByVal intprt As ListPrt = Nothing, Optional ByVal mShowSecondDate As Boolean = False) As DataTable
        Try
            Dim mStAcnoPrint As New DataTable
            GETCCRENEW = Nothing
            ObjData = New dPRTProcess
            mStAcnoPrint = ObjData.GETCCRENEW(CustInd, StAcno, EndAcno, Stdate, EndDate, WorkingDate, mShowSecondDate)
            ObjData = Nothing

            If mStAcnoPrint.Rows.Count = 0 Then GETCCRENEW = Nothing : Exit Function
            GETCCRENEW = mStAcnoPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETCCRENEW", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Thin pass-through over the account, date, amount and cheque-number ranges. The data object
    ''' is dropped in Finally after the Return value has been taken, and an empty table is returned
    ''' as it is.
    ''' </summary>
    Public Function GetChequeClearingCertificates(ByVal pBranchCode As Short, ByVal pCustInd As String, ByVal pStAcno As Long, ByVal pEndAcno As Long, ByVal pStDate As Date, ByVal pEndDate As Date, ByVal pShowSecondDate As Boolean, ByVal pFromAmt As Double, ByVal pToAmt As Double, ByVal pWorkingDate As Date, ByVal pStartChqNo As Integer, ByVal pEndChqNo As Integer) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim llsDT As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            llsDT = mDataProcess.GetChequeClearingCertificates(pBranchCode, pCustInd, pStAcno, pEndAcno, pStDate, pEndDate, pShowSecondDate, pFromAmt, pToAmt, pWorkingDate, pStartChqNo, pEndChqNo)
            Return llsDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetChequeClearingCertificates", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Fetches the rows for one account and deposit number in the branch, with no empty-result
    ''' mapping.
    ''' </summary>
    Public Function GetDataTableForNewFdAdvice(ByVal pBranchCode As Integer, ByVal pAcNo As Long, ByVal pDepNo As Short) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim llsDT As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            llsDT = mDataProcess.GetDataTableForNewFdAdvice(pBranchCode, pAcNo, pDepNo)
            Return llsDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableForNewFdAdvice", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Calls GetDataTableForOverDraft in the data layer. Omitted optional dates and SelTYpe are
    ''' forwarded as their default values.
    ''' </summary>
    Public Function GetDataTableOverDraft(ByVal pBranchCode As Short, ByVal FAcNo As Long, ByVal TAcNo As Long, ByVal pDate As Date, Optional ByVal FDODInt As Boolean = False, Optional ByVal TDate As Date = Nothing, Optional ByVal SelTYpe As Short = Nothing, Optional ByVal mFromDate As Date = Nothing, Optional ByVal mToDate As Date = Nothing) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim llsDT As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            llsDT = mDataProcess.GetDataTableForOverDraft(pBranchCode, FAcNo, TAcNo, pDate, FDODInt, TDate, SelTYpe, mFromDate, mToDate)
            Return llsDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableOverDraft", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function
    ''' <summary>
    ''' When omitted, the certificate-number limits default to -1 and the account limits to 0. They
    ''' are forwarded unchanged.
    ''' </summary>
    Public Function GetDataTableNSCKVP(ByVal RegNo As String, Optional ByVal FromDate As Date = Nothing, Optional ByVal ToDate As Date = Nothing, Optional ByVal MatuRityDtWise As Boolean = False, Optional ByVal FromCertiNo As Integer = -1, Optional ByVal ToCertiNo As Integer = -1, Optional ByVal FromAcNo As Long = 0, Optional ByVal ToAcNo As Long = 0) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim llsDT As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            llsDT = mDataProcess.GetDataTableNSCKVP(RegNo, FromDate, ToDate, MatuRityDtWise, FromCertiNo, ToCertiNo, FromAcNo, ToAcNo)
            Return llsDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataTableNSCKVP", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the code, the customer range and the optional dates, and returns the table as it
    ''' is.
    ''' </summary>
    Public Function GetKVPLICMatureData(ByVal SNCode As String, ByVal fromCustNo As Double, ByVal ToCustNo As Double, Optional ByVal FromDate As Date = Nothing, Optional ByVal ToDate As Date = Nothing) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim llsDT As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            llsDT = mDataProcess.GetKVPLICMatureData(SNCode, fromCustNo, ToCustNo, FromDate, ToDate)
            Return llsDT
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKVPLICMatureData", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Builds a comma-separated list of month names with years from the stock rows for the account
    ''' and period, stores it in Str and returns it. When there are no rows it returns Nothing and
    ''' leaves Str untouched.
    ''' </summary>
    Public Function GetStrFrmStockTran(ByRef Str As String, ByVal mAcno As Double, ByVal FromDate As Date, ByVal ToDate As Date) As String
        Dim intf As Short 'index For For Loop
        Dim mStkMonth As String = ""
        Dim Trimmedstring As String = ""
        Dim llsDT As DataTable
        Try
            llsDT = New DataTable
            ObjData = New dPRTProcess
            llsDT = ObjData.GetStrFrmStockTran(mAcno, FromDate, ToDate)
            ObjData = Nothing
            If llsDT.Rows.Count = 0 Then GetStrFrmStockTran = Nothing : Exit Function
            For intf = 0 To llsDT.Rows.Count - 1
                ' StockMth must be a month number that MonthName accepts, otherwise it throws and
                ' the error is rethrown through LANVOVEXError. False asks for full month names.
                mStkMonth = MonthName(llsDT.Rows(intf)("StockMth"), False)
                ' Each entry is a comma, the month, two spaces and the year, and a DBNull year
                ' prints as nothing. Months 3 and 4 with null years give ",March  ,April  ".
                Trimmedstring = Trimmedstring + ("," & mStkMonth & "  " & IIf(IsDBNull(llsDT.Rows(intf)("StockYr")), String.Empty, llsDT.Rows(intf)("StockYr")))
            Next
            ' Substring(1) drops the leading comma and gives "March  ,April  ". The loop has run
            ' at least once by this point, so the string is not empty.
            Str = Trimmedstring.Substring(1)
            GetStrFrmStockTran = Str
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStrFrmStockTran", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Filters by a customer range only. An empty result becomes Nothing.
    ''' </summary>
    Public Function GetTDSProjection(ByVal StCusNo As Double, ByVal EndCusNo As Double) As DataTable
        Try
            Dim llsDT As New DataTable
            GetTDSProjection = Nothing

            ObjData = New dPRTProcess
            llsDT = ObjData.GetTDSProjection(StCusNo, EndCusNo)
            ObjData = Nothing

            If llsDT.Rows.Count = 0 Then GetTDSProjection = Nothing : Exit Function

            GetTDSProjection = llsDT

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetTDSProjection", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' NoOfChque is forwarded with the account range. Nothing is returned for no rows.
    ''' </summary>
    Public Function GetPDCtransaction(ByVal StAcNo As Double, ByVal EndAcNo As Double, ByVal NoOfChque As Short) As DataTable
        Try
            Dim llsDT As New DataTable
            GetPDCtransaction = Nothing

            ObjData = New dPRTProcess
            llsDT = ObjData.GetPDCtransaction(StAcNo, EndAcNo, NoOfChque)
            ObjData = Nothing

            If llsDT.Rows.Count = 0 Then GetPDCtransaction = Nothing : Exit Function

            GetPDCtransaction = llsDT

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPDCtransaction", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Filters by a locker number range, a date range and the branch. An empty result becomes
    ''' Nothing.
    ''' </summary>
    Public Function GetLockerRentReceipt(ByVal StLockerNo As Double, ByVal EndLockerNo As Double, ByVal FromDate As Date, ByVal ToDate As Date, ByVal mWorkingDate As Date, ByVal pBranchCode As Integer) As DataTable
        Try
            Dim llsDT As New DataTable
            GetLockerRentReceipt = Nothing

            ObjData = New dPRTProcess
            llsDT = ObjData.GetLockerRentReceipt(StLockerNo, EndLockerNo, FromDate, ToDate, mWorkingDate, pBranchCode)
            ObjData = Nothing

            If llsDT.Rows.Count = 0 Then GetLockerRentReceipt = Nothing : Exit Function

            GetLockerRentReceipt = llsDT

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLockerRentReceipt", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike most fetch methods here, an empty table is returned as it is.
    ''' </summary>
    Public Function GetAcCloseCertificate(ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFromCloseDate As Date, ByVal pToCloseDate As Date, Optional ByVal AdvLoan As Boolean = False) As DataTable
        Dim llsDT As DataTable = Nothing
        Try
            ObjData = New dPRTProcess
            llsDT = ObjData.GetAcCloseCertificate(pFromAcNo, pToAcNo, pFromCloseDate, pToCloseDate, AdvLoan)
            ObjData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAcCloseCertificate", g_modName)
        End Try
        Return llsDT
    End Function

    ''' <summary>
    ''' CrdrType and summary default to 0. The data layer's table is returned even when it is empty.
    ''' </summary>
    Public Function GetAdviceMessage(ByVal pFromAcNo As Double, ByVal pToAcNo As Double, ByVal pFromCloseDate As Date, ByVal WorkingDate As Date, ByVal voucherType As Short, Optional ByVal CrdrType As Integer = 0, Optional ByVal summary As Integer = 0) As DataTable
        Dim llsDT As DataTable = Nothing
        Try
            ObjData = New dPRTProcess
            llsDT = ObjData.GetAdviceMessage(pFromAcNo, pToAcNo, pFromCloseDate, WorkingDate, voucherType, CrdrType, summary)
            ObjData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAdviceMessage", g_modName)
        End Try
        Return llsDT
    End Function

    ''' <summary>
    ''' Calls GETNpaAccountForNotice in the data layer. Omitted health codes and bank nature go
    ''' through as 0, and omitted dates as the default value of the Date type.
    ''' </summary>
    Public Function GetNpaAccountForNotice(ByVal fromACNo As Double, ByVal ToAcNo As Double, ByVal mBaseType As Short, ByVal mWorkingDate As Date, Optional ByVal FromDate As Date = Nothing, Optional ByVal ToDate As Date = Nothing, Optional ByVal fromHealthCode As Integer = Nothing, Optional ByVal toHealthCode As Integer = Nothing, Optional ByVal mWithSuitAcList As Boolean = True, Optional ByVal bankNature As EnumClass.BankNatureEnum = Nothing) As DataTable
        Dim tmpRs As DataTable = Nothing
        Dim mDataProcess As dPRTProcess
        Try
            mDataProcess = New dPRTProcess
            tmpRs = mDataProcess.GETNpaAccountForNotice(fromACNo, ToAcNo, mBaseType, mWorkingDate, FromDate, ToDate, fromHealthCode, toHealthCode, mWithSuitAcList, bankNature)
            Return tmpRs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNpaAccountForNotice", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the table for the account range unchanged.
    ''' </summary>
    Public Function getCustoDocNotReceived(ByVal mStAcNo As Long, ByVal mEnAcNo As Long) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim tmprs As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            tmprs = mDataProcess.getCustoDocNotReceived(mStAcNo, mEnAcNo)
            Return tmprs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getCustoDocNotReceived", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's Boolean for the account code.
    ''' </summary>
    Public Function GetAccountTypeisSoc(ByVal Acode As Long) As Boolean
        Dim mDataProcess As dPRTProcess
        Dim istrue As Boolean
        Try
            mDataProcess = New dPRTProcess
            istrue = mDataProcess.GetAccountTypeisSoc(Acode)
            Return istrue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAccountTypeisSoc", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
    End Function
    ''' <summary>
    ''' AcCust is forwarded as an Integer selector with the ranges. An empty result becomes Nothing.
    ''' </summary>
    Public Function GetClientQuery(ByVal BrCode As Short, ByVal AcCust As Integer, ByVal StAcno As Double, ByVal EndAcno As Double, ByVal Stdate As Date, ByVal EndDate As Date) As DataTable
        Try
            Dim OstnPrint As New DataTable
            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetClientQuery(BrCode, AcCust, StAcno, EndAcno, Stdate, EndDate)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetClientQuery = Nothing : Exit Function

            GetClientQuery = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientQuery", g_modName)
        Finally
            rs = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Acceptor names default to empty strings. OstnPrint is set to Nothing in Finally after it has
    ''' been assigned as the result, and the caller still receives the table.
    ''' </summary>
    Public Function GetIBCReliasedRegister(ByVal BrCode As Short, ByVal DrawerName As String, ByVal FromDate As Date, ByVal ToDate As Date, ByVal FromIbcNo As Integer, ByVal ToIbcNo As Integer, Optional ByVal AcceptorNameFrom As String = "", Optional ByVal AcceptorNameTo As String = "") As DataTable
        Dim OstnPrint As New DataTable
        Try

            ObjData = New dPRTProcess
            OstnPrint = ObjData.GetIBCReliasedRegister(BrCode, DrawerName, FromDate, ToDate, FromIbcNo, ToIbcNo, AcceptorNameFrom, AcceptorNameTo)
            ObjData = Nothing

            If OstnPrint.Rows.Count = 0 Then GetIBCReliasedRegister = Nothing : Exit Function

            GetIBCReliasedRegister = OstnPrint
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientQuery", g_modName)
        Finally
            OstnPrint = Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty table becomes Nothing through an early Return.
    ''' </summary>
    Public Function GetCreditGradeRateChange(ByVal BrCode As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date) As DataTable
        Dim tmprs As DataTable = Nothing
        Try

            ObjData = New dPRTProcess
            tmprs = ObjData.GetCreditGradeRateChange(BrCode, mFromAcno, mToAcno, mFromDate, mToDate)
            ObjData = Nothing

            If tmprs.Rows.Count = 0 Then Return Nothing
            Return tmprs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCreditGradeRateChange", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same filters and empty-result rule as GetCreditGradeRateChange.
    ''' </summary>
    Public Function GetNominees(ByVal BrCode As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date) As DataTable
        Dim tmprs As DataTable = Nothing
        Try

            ObjData = New dPRTProcess
            tmprs = ObjData.GetNominees(BrCode, mFromAcno, mToAcno, mFromDate, mToDate)
            ObjData = Nothing

            If tmprs.Rows.Count = 0 Then Return Nothing
            Return tmprs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNominees", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Same pattern again: the account and date ranges go in, and Nothing comes back for no rows.
    ''' </summary>
    Public Function GetGoldAuctionIntiToCust(ByVal BrCode As Short, ByVal mFromAcno As Double, ByVal mToAcno As Double, ByVal mFromDate As Date, ByVal mToDate As Date) As DataTable
        Dim tmprs As DataTable = Nothing
        Try


            ObjData = New dPRTProcess
            tmprs = ObjData.GetGoldAuctionIntiToCust(BrCode, mFromAcno, mToAcno, mFromDate, mToDate)
            ObjData = Nothing
            If tmprs.Rows.Count = 0 Then Return Nothing
            Return tmprs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGoldAuctionIntiToCust", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Returns the table for the date and sort code as it is, after the data object has been
    ''' dropped.
    ''' </summary>
    Public Function GetListForSubMemberReturn(ByVal pDate As Date, ByVal pDestSortCode As String) As DataTable
        Dim mDataProcess As dPRTProcess
        Dim mTmpRS As DataTable = Nothing
        Try
            mDataProcess = New dPRTProcess
            mTmpRS = mDataProcess.GetListForSubMemberReturn(pDate, pDestSortCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForSubMemberReturn", g_modName)
        Finally
            mDataProcess = Nothing
        End Try
        Return mTmpRS
    End Function
    ''' <summary>
    ''' Filters by locker number and locker type ranges. An empty result becomes Nothing.
    ''' </summary>
    Public Function GetAgreementofLockerData(ByVal mFromLockerNo As Integer, ByVal mToLockerNo As Integer, ByVal mFromLockerType As String, ByVal mToLockerType As String) As DataTable
        Dim tmprs As DataTable = Nothing
        Try

            ObjData = New dPRTProcess
            tmprs = ObjData.GetAgreementofLockerData(mFromLockerNo, mToLockerNo, mFromLockerType, mToLockerType)
            ObjData = Nothing

            If tmprs.Rows.Count = 0 Then Return Nothing
            Return tmprs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAgreementofLockerData", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Only asks the data layer to mark the vouchers listed in pList. On success the returned value
    ''' is Nothing.
    ''' </summary>
    Public Function MarkVoucherPrint(ByVal WorkingDate As Date, ByVal pDate As Date, ByVal pList As String) As Object

        Try
            ObjData = New dPRTProcess
            ObjData.MarkVoucherPrint(WorkingDate, pDate, pList)
            ObjData = Nothing

            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MarkVoucherPrint", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The Return expression is evaluated before Finally releases ObjData, so the table is fetched
    ''' before the object is dropped.
    ''' </summary>
    Public Function GetKYCDetailsPendlingRecords(ByVal mBranchCode As Integer, ByVal fromACNo As Double, ByVal ToAcNo As Double, ByVal mBaseType As Short, ByVal mWorkingDate As Date, ByVal FromDate As Date, ByVal ToDate As Date) As DataTable

        Try
            ObjData = New dPRTProcess

            Return ObjData.GetKYCDetailsPendlingRecords(mBranchCode, fromACNo, ToAcNo, mBaseType, mWorkingDate, FromDate, ToDate)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetKYCDetailsPendlingRecords", g_modName)
        Finally
            ObjData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' NoOfTimes is forwarded with the account and date filters. The table is returned as it is.
    ''' </summary>
    Public Function GetFrequentChequeReturnLetter(ByVal mBranchCode As Integer, ByVal fromACNo As Double, ByVal ToAcNo As Double, ByVal mBaseType As Short, ByVal mWorkingDate As Date, ByVal FromDate As Date, ByVal ToDate As Date, ByVal NoOfTimes As Short) As DataTable

        Try
            ObjData = New dPRTProcess

            Return ObjData.GetFrequentChequeReturnLetter(mBranchCode, fromACNo, ToAcNo, mBaseType, mWorkingDate, FromDate, ToDate, NoOfTimes)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetFrequentChequeReturnLetter", g_modName)
        Finally
            ObjData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The branch, date range and account range go straight through, and the table is returned
    ''' unchanged.
    ''' </summary>
    Public Function GetDisbursementDueReminder(ByVal mbranchcode As Short, ByVal mvarStDate As Date, ByVal mvarEnDate As Date, ByVal mFromAcNo As Long, ByVal mToAcNo As Long) As DataTable
        Try
            ObjData = New dPRTProcess

            Return ObjData.GetDisbursementDueReminder(mbranchcode, mvarStDate, mvarEnDate, mFromAcNo, mToAcNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDisbursementDueReminder", g_modName)
        Finally
            ObjData = Nothing
        End Try
    End Function

End Class
