' Imports a daily-deposit data file of fixed-length text records for one agent, and turns the
' records dated on the working day into rows matched against that agent's distribution list. The
' caller sets BranchCode, AgentCode, TrnDate and FileName before calling ProcessFile. ProcessFile
' checks the agent and whether the file name is already in the import log. It then reads the file
' record by record, raising RecProcess for progress, builds an ImportReports table, and passes it
' with a log entry to the deposit and import-log objects. ErrorStr carries validation messages
' back to the caller, and GetDailyDepositAcType supplies the account type digits used to build
' account numbers.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums

Public Class ClsImpDailyAscii : Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.ClsImpDailyAscii"
    ''' <summary>
    ''' Characters per record; two more bytes are added to the record length when the file is
    ''' opened, so 27 plus 2 gives 29-byte records.
    ''' </summary>
    Private Const vintRecLen As Short = 27
    Private mvarFileName As String
    Public ErrorStr As String
    Public strUnProcessedRec As String
    Public UnProcessedRecCnt As Integer
    Public TotalRecs As Integer
    ''' <summary>
    ''' One instance lives as long as this object, so every ProcessFile call on it uses the same
    ''' instance; its ErrorStr is read after the validation and insert calls.
    ''' </summary>
    Private DailyDepositTrans As New bDailyDepositTransaction
    Private mvarOperator As Short
    Private mvarNodeNo As Short
    Private mvarSupervisor As Short
    Private mvarBranchCode As Integer
    Private mvarImportDate As Object
    Private mvarTrnDate As Object
    Private mvarAgentCode As Integer

    ''' <summary>
    ''' Raised once per record read, with the record count computed from the file length and the
    ''' number of records read so far, so a caller can show progress.
    ''' </summary>
    Public Event RecProcess(ByVal pTotalRecs As Integer, ByVal pCurrentRec As Integer)
    Public Event RecProcessFail(ByVal pRecNo As Integer, ByRef pRecDetails As EnumClass.ImpDailyAscii)

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal newValue As Integer)
            mvarBranchCode = newValue
        End Set
    End Property
    ''' <summary>
    ''' TrnDate is passed to the validity check and the distribution lookup, written into each row's
    ''' WDate and logged as the import date.
    ''' </summary>
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal newValue As Object)
            mvarTrnDate = newValue
        End Set
    End Property
    Public Property AgentCode() As Integer
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal newValue As Integer)
            mvarAgentCode = newValue
        End Set
    End Property
    Public Property Operator_Renamed() As Short
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal newValue As Short)
            mvarOperator = newValue
        End Set
    End Property
    Public Property NodeNo() As Short
        Get
            NodeNo = mvarNodeNo
        End Get
        Set(ByVal newValue As Short)
            mvarNodeNo = newValue
        End Set
    End Property

    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal newValue As String)
            mvarFileName = newValue
        End Set
    End Property

    Public Property ImportDate() As Object
        Get
            ImportDate = mvarImportDate
        End Get
        Set(ByVal Value As Object)
            mvarImportDate = Value
        End Set
    End Property

    ''' <summary>
    ''' BranchId forms the leading digits of each account number and fills BranchCode in the rows,
    ''' while the BranchCode property is used for validation and the import log; WorkingDate selects
    ''' which records are used.
    ''' </summary>
    Public Function ProcessFile(ByVal BranchId As Long, ByVal WorkingDate As Date, ByVal Userid As Integer) As Boolean
        Dim FileFreeNo As Object
        Dim i As Object
        Dim FailedRecCnt As Object
        Dim WLen As Object
        Dim RecCnt As Integer
        Dim DailyAsciiImpLogObj As bDailyAsciiImpLog
        Dim AC As Double
        ' Only element 27 is used, as the single record buffer.
        Dim ArrRecord(27) As String
        Dim ASCIIFileName As String
        Dim ASCIIFileName_ufld As String
        Dim DistributionRec, ImportReports As DataTable
        Dim dr As DataRow
        Try
            DistributionRec = New DataTable
            ImportReports = New DataTable
            DailyAsciiImpLogObj = New bDailyAsciiImpLog
            ASCIIFileName = FileName
            ' The record buffer holds vintRecLen characters, so each FileGet reads that many.
            ArrRecord(27) = Space(vintRecLen)
            WLen = Len(ArrRecord(27).ToString)
            DistributionRec = Nothing

            FileFreeNo = FreeFile()

            UnProcessedRecCnt = 0
            TotalRecs = 0
            '-----Code to open DD datafile----------
            For i = Len(FileName) - 1 To 0 Step -1
                If Mid(FileName, i, 1) = "\" Then
                    ASCIIFileName_ufld = Mid(FileName, i + 1)
                    Exit For
                End If
            Next i
            If DailyDepositTrans.IsValidForDistribution(AgentCode, BranchCode, TrnDate) = False Then
                ProcessFile = False
                ErrorStr &= DailyDepositTrans.ErrorStr
            Else
            End If
            If DailyAsciiImpLogObj.GetRecord(BranchCode, ASCIIFileName_ufld, Nothing) = True Then
                ProcessFile = False
                ErrorStr &= " Selected File is already imported !!" & vbCrLf
            End If

            ' ErrorStr is only appended to here, so text left in it before the call also ends the
            ' import, and the function then returns its default False.
            If Trim(ErrorStr) <> "" Then
                Exit Try
            End If
            With ImportReports
                .Columns.Add(New DataColumn("BranchCode", GetType(Integer)))
                .Columns.Add(New DataColumn("AcNo", GetType(Double)))
                .Columns.Add(New DataColumn("Name", GetType(String)))
                .Columns.Add(New DataColumn("TransAmt", GetType(Decimal)))
                .Columns.Add(New DataColumn("InstAmt", GetType(Decimal)))
                .Columns.Add(New DataColumn("AgentCode", GetType(Integer)))
                .Columns.Add(New DataColumn("WDate", GetType(DateTime)))
            End With
            FileOpen(FileFreeNo, ASCIIFileName, OpenMode.Random, OpenAccess.Default, OpenShare.Shared, WLen + 2)
            ' Adding one and then subtracting one leaves CInt(FileLen / 29), which rounds: a
            ' 290-byte file gives 10 records, and a 300-byte file also gives 10.
            TotalRecs = CInt(FileLen(ASCIIFileName) / (WLen + 2)) + 1
            TotalRecs -= 1
            RecCnt = 0
            FailedRecCnt = 0
            DistributionRec = DailyDepositTrans.GetDistributionListForAgent(AgentCode, CDate(TrnDate), 0, 0)
            While Not EOF(FileFreeNo)
                FileGet(FileFreeNo, ArrRecord(27), , True)

                FailedRecCnt = RecCnt
                ' Characters 1-10 must parse as a date equal to WorkingDate; any other record is
                ' only counted and reported as progress.
                If IsDate(Mid(ArrRecord(27).ToString, 1, 10)) Then
                    If CDate(Mid(ArrRecord(27).ToString, 1, 10)) = WorkingDate Then
                        If DistributionRec.Rows.Count > 0 Then
                            ' The account number is built as text and held as a Double: branch id,
                            ' then account type, then characters 11-16 trimmed and left-padded
                            ' with zeros to six digits. With BranchId 12, type "5" and suffix
                            ' "42", the loop runs from 6 down to 3, adding four zeros, which gives
                            ' 125000042.
                            AC = BranchId & GetDailyDepositAcType()
                            For i = 6 To Len(Trim(Mid(ArrRecord(27).ToString, 11, 6))) + 1 Step -1
                                AC = AC & "0"
                            Next
                            AC = AC & Trim(Mid(ArrRecord(27).ToString, 11, 6))
                            ''************************New Code for matching record
                            For Each rwDist As DataRow In DistributionRec.Rows
                                ' Every distribution row whose AcNo equals the built number adds a
                                ' row, so an account listed twice adds the record twice and an
                                ' unmatched record adds none.
                                If CDbl(rwDist("AcNo")) = AC Then
                                    dr = ImportReports.NewRow
                                    dr("BranchCode") = BranchId
                                    dr("AcNo") = AC
                                    ' Characters 17-20 are the transaction amount, stored as text
                                    ' into a Decimal column.
                                    dr("TransAmt") = Mid(ArrRecord(27).ToString, 17, 4)
                                    ' The installment amount is spread over 30 days, so 600
                                    ' becomes 20.
                                    dr("InstAmt") = CDbl(rwDist("InstallmentAmount")) / 30
                                    dr("AgentCode") = AgentCode
                                    dr("WDate") = TrnDate
                                    ImportReports.Rows.Add(dr)
                                End If
                            Next


                            ' Both branches increment UnProcessedRecCnt, so it counts every record
                            ' dated WorkingDate, whether matched or not.
                            UnProcessedRecCnt += 1
                        Else
                            UnProcessedRecCnt += 1
                        End If
                    End If
                End If
                i += 1
                RecCnt += 1
                ' FailedRecCnt ends equal to the number of records read.
                FailedRecCnt = RecCnt
                RaiseEvent RecProcess(TotalRecs, RecCnt)
            End While
            If ImportReports.Rows.Count <= 0 Then
                DailyDepositTrans.Operator_Renamed = Userid
                If DailyDepositTrans.InsertUpdateForDistribuion(ImportReports, 0, Nothing, 0, 0) = False Then MsgBox(DailyDepositTrans.ErrorStr)
            End If

            If Trim(DailyDepositTrans.ErrorStr) <> "" Then
                With DailyAsciiImpLogObj
                    .BranchCode = BranchCode
                    .FileName = ASCIIFileName_ufld
                    ' With 10 records read and 4 of them dated WorkingDate, the log gets 14 total,
                    ' 10 processed and 4 unprocessed.
                    .TotalRecords = FailedRecCnt + UnProcessedRecCnt
                    .ProcessedRecords = FailedRecCnt
                    .UnProcessedRecords = UnProcessedRecCnt
                    .ImportDate = TrnDate
                    .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
                Return True
            Else
                ErrorStr = DailyDepositTrans.ErrorStr
                Return False
            End If
        Catch ex As Exception
            ' Wraps the exception through LANVOVEXError with the method and module names and
            ' throws the result.
            Throw LANVOVEXError(ex, "ProcessFile", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes an import-log entry from the counters ProcessFile leaves behind, plus the caller's
    ''' constituent bank and branch codes; processed records are TotalRecs minus UnProcessedRecCnt,
    ''' so 10 and 4 give 6.
    ''' </summary>
    Private Function UpdateImportLog(ByVal pConstBank As Integer, ByVal pConstBranch As Integer) As Boolean
        Dim DDAsciiLogDetails As DataTable
        Dim DDAsciiImpLogObj As bDDAsciiImpLog

        Try
            DDAsciiLogDetails = New DataTable
            DDAsciiImpLogObj = New bDDAsciiImpLog

            With DDAsciiImpLogObj
                .ConstituentBankCode = pConstBank
                .ConstituentBranchCode = pConstBranch
                .BranchCode = BranchCode
                .ImportDate = ImportDate
                .ImportFileName = FileName
                .TotalRecords = TotalRecs
                .ProcessedRecords = TotalRecs - UnProcessedRecCnt
                .UnProcessedRecords = UnProcessedRecCnt
                .ImportOperator = Operator_Renamed
                .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateImportLog", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Supplies the account type text placed between the branch id and the padded suffix when
    ''' ProcessFile builds account numbers.
    ''' </summary>
    Public Function GetDailyDepositAcType() As String
        Try
            Dim objGLAc As New bAccountType
            Return objGLAc.GetAcTypeForDailyDeposit
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDailyDepositAcType", gModuleName)
        End Try
    End Function
End Class
