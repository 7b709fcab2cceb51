' Keeps one account's classification codes in memory and moves them between properties and a
' single-row DataTable that dAccountcodes reads and writes. GetRecord loads the row and
' FillProperties copies it into the properties. On a modify, InsertUpdateRecord first compares the
' row with the properties through RecordChanges; it then copies the properties back with FillRs,
' saves, and reloads the properties from the saved row. Most zero codes become database nulls on
' the way out, and nulls become zero on the way in. ReverseCorrectionDetails restores old values
' from history rows by column position, and FindRiskTypeAndScoreForAccounts sums risk points and
' keeps the highest risk level.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions.clsFunctions
Partial Public Class bAccountCodes
    Inherits BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Holds one account's classification codes and loads and saves them through dAccountcodes. On
    ''' an edit it writes each changed code to the change history, and it also works out the
    ''' account's risk score and category. Every failure is rethrown through LANVOVEXError with the
    ''' method and module name.
    ''' </summary>
    Private disposed As Boolean = False

    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bAccountCodes"
    ''' <summary>
    ''' Backing fields for the code properties. Each is read from and written to the column of the
    ''' same name, except mvarSubPrioritySector, whose column is SubSector.
    ''' </summary>
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarPassingIndicator As Short
    Private mvarAgentCode As Short
    Private mvarNRICode As Short
    Private mvarAuthority As Short
    Private mvarMRTP As Short
    Private mvarSSI As Short
    Private mvarIndustry As Short    'local copy
    Private mvarRefinance As Short
    Private mvarHealth As Short
    Private mvarTwentyPoint As Short
    Private mvarPurpose As Short
    Private mvarSubPurpose As Short
    Private mvarSCC As Short
    Private mvarSccClassification As Short
    Private mvarPrioritySector As Short
    Private mvarSubPrioritySector As Short
    Private mvarGovtGuarantee As Short
    Private mvarSegment As Short
    Private mvarFreezingInd As Short
    Private mvarActivityCode As Short
    Private mvarDirectorCode As Short
    Private mvarCreditGrade As Short
    Private mvarRelWithDirector As Short
    ''' <summary>
    ''' Decides whether InsertUpdateRecord records history. An insert forces it to Add, while Modify
    ''' must be set by the caller before saving.
    ''' </summary>
    Public AddEdit As EnumClass.AcAddEditEnum
    ''' <summary>
    ''' iBatchID groups the history entries of a save. RecordChanges takes a new number from the
    ''' running numbers only while it is 0 and keeps it afterwards, so later edits through the same
    ''' object share the batch unless the caller resets it. lngUserID is stored on each history
    ''' entry.
    ''' </summary>
    Public iBatchID As Integer, lngUserID As Integer
    ''' <summary>
    ''' Set to True by RecordChanges whenever a compared code differs; nothing in this class sets it
    ''' back to False.
    ''' </summary>
    Public bDataChanged As Boolean
    ''' <summary>
    ''' History collector used by RecordChanges. It is created there when it is Nothing and set to
    ''' Nothing again when that method finishes, so each save starts with a new instance unless the
    ''' caller supplies one.
    ''' </summary>
    Public objHist As bChangeHistory
    Public mvarRiskScore As Integer
    Public mvarRiskCategory As Byte

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Public Property PassingIndicator() As Short
        Get
            PassingIndicator = mvarPassingIndicator
        End Get
        Set(ByVal Value As Short)
            mvarPassingIndicator = Value
        End Set
    End Property
    Public Property AgentCode() As Short
        Get
            AgentCode = mvarAgentCode
        End Get
        Set(ByVal Value As Short)
            mvarAgentCode = Value
        End Set
    End Property
    Public Property NRICode() As Short
        Get
            NRICode = mvarNRICode
        End Get
        Set(ByVal Value As Short)
            mvarNRICode = Value
        End Set
    End Property
    Public Property Authority() As Short
        Get
            Authority = mvarAuthority
        End Get
        Set(ByVal Value As Short)
            mvarAuthority = Value
        End Set
    End Property
    Public Property MRTP() As Short
        Get
            MRTP = mvarMRTP
        End Get
        Set(ByVal Value As Short)
            mvarMRTP = Value
        End Set
    End Property
    Public Property SSI() As Short
        Get
            SSI = mvarSSI
        End Get
        Set(ByVal Value As Short)
            mvarSSI = Value
        End Set
    End Property
    Public Property Industry() As Short
        Get
            Industry = mvarIndustry
        End Get
        Set(ByVal Value As Short)
            mvarIndustry = Value
        End Set
    End Property
    Public Property Refinance() As Short
        Get
            Refinance = mvarRefinance
        End Get
        Set(ByVal Value As Short)
            mvarRefinance = Value
        End Set
    End Property
    Public Property Health() As Short
        Get
            Health = mvarHealth
        End Get
        Set(ByVal Value As Short)
            mvarHealth = Value
        End Set
    End Property
    Public Property TwentyPoint() As Short
        Get
            TwentyPoint = mvarTwentyPoint
        End Get
        Set(ByVal Value As Short)
            mvarTwentyPoint = Value
        End Set
    End Property
    Public Property Purpose() As Short
        Get
            Purpose = mvarPurpose
        End Get
        Set(ByVal Value As Short)
            mvarPurpose = Value
        End Set
    End Property
    Public Property SubPurpose() As Short
        Get
            SubPurpose = mvarSubPurpose
        End Get
        Set(ByVal Value As Short)
            mvarSubPurpose = Value
        End Set
    End Property
    Public Property SCC() As Short
        Get
            SCC = mvarSCC
        End Get
        Set(ByVal Value As Short)
            mvarSCC = Value
        End Set
    End Property
    Public Property SccClassification() As Short
        Get
            SccClassification = mvarSccClassification
        End Get
        Set(ByVal Value As Short)
            mvarSccClassification = Value
        End Set
    End Property
    Public Property PrioritySector() As Short
        Get
            PrioritySector = mvarPrioritySector
        End Get
        Set(ByVal Value As Short)
            mvarPrioritySector = Value
        End Set
    End Property
    Public Property SubPrioritySector() As Short
        Get
            SubPrioritySector = mvarSubPrioritySector
        End Get
        Set(ByVal Value As Short)
            mvarSubPrioritySector = Value
        End Set
    End Property
    Public Property GovtGuarantee() As Short
        Get
            GovtGuarantee = mvarGovtGuarantee
        End Get
        Set(ByVal Value As Short)
            mvarGovtGuarantee = Value
        End Set
    End Property
    Public Property Segment() As Short
        Get
            Segment = mvarSegment
        End Get
        Set(ByVal Value As Short)
            mvarSegment = Value
        End Set
    End Property
    Public Property ActivityCode() As Short
        Get
            ActivityCode = mvarActivityCode
        End Get
        Set(ByVal Value As Short)
            mvarActivityCode = Value
        End Set
    End Property
    Public Property DirectorCode() As Short
        Get
            DirectorCode = mvarDirectorCode
        End Get
        Set(ByVal Value As Short)
            mvarDirectorCode = Value
        End Set
    End Property
    Public Property FreezingInd() As Short
        Get
            FreezingInd = mvarFreezingInd
        End Get
        Set(ByVal Value As Short)
            mvarFreezingInd = Value
        End Set
    End Property
    Public Property CreditGrade() As Short
        Get
            CreditGrade = mvarCreditGrade
        End Get
        Set(ByVal Value As Short)
            mvarCreditGrade = Value
        End Set
    End Property
    Public Property RelWithDirector() As Short
        Get
            RelWithDirector = mvarRelWithDirector
        End Get
        Set(ByVal Value As Short)
            mvarRelWithDirector = Value
        End Set
    End Property
    ''' <summary>
    ''' FindRiskTypeAndScoreForAccounts only returns a score and does not store it here, so the
    ''' caller sets this property. FillRs writes it to the row even when it is 0.
    ''' </summary>
    Public Property RiskScore() As Integer
        Get
            RiskScore = mvarRiskScore
        End Get
        Set(ByVal Value As Integer)
            mvarRiskScore = Value
        End Set
    End Property
    ''' <summary>
    ''' The property is Short but the field is Byte, so with Option Strict Off a set value outside 0
    ''' to 255 raises an OverflowException during the implicit conversion.
    ''' </summary>
    Public Property RiskCategory() As Short
        Get
            RiskCategory = mvarRiskCategory
        End Get
        Set(ByVal Value As Short)
            mvarRiskCategory = Value
        End Set
    End Property
    ''' <summary>
    ''' Working copy of the account's row. The methods that use it read and write only row 0, so
    ''' loading a record or adding a new row must come before FillProperties, FillRs, RecordChanges
    ''' or ReverseCorrectionDetails.
    ''' </summary>
    Private rsMain As New DataTable
    ''' <summary>
    ''' Module name passed to LANVOVEXError by the methods of this class that catch errors.
    ''' </summary>
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bAccountCodes"

#Region "Methods"

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning each DBNull into 0. An empty table makes
    ''' Rows(0) fail, and that error is rethrown through LANVOVEXError. The property
    ''' SubPrioritySector is read from the column named SubSector.
    ''' </summary>
    Private Sub FillProperties()
        Const gProcName As String = "FillProperties"

        Try

            With rsMain
                ' Example: a BranchCode of DBNull gives 0 and a stored 12 gives 12; each value
                ' goes through implicit conversion to its property's type.
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
                PassingIndicator = IIf(IsDBNull(.Rows(0)("PassingIndicator")), 0, .Rows(0)("PassingIndicator"))
                AgentCode = IIf(IsDBNull(.Rows(0)("AgentCode")), 0, .Rows(0)("AgentCode"))
                NRICode = IIf(IsDBNull(.Rows(0)("NRICode")), 0, .Rows(0)("NRICode"))
                Authority = IIf(IsDBNull(.Rows(0)("Authority")), 0, .Rows(0)("Authority"))
                MRTP = IIf(IsDBNull(.Rows(0)("MRTP")), 0, .Rows(0)("MRTP"))
                SSI = IIf(IsDBNull(.Rows(0)("SSI")), 0, .Rows(0)("SSI"))

                Industry = IIf(IsDBNull(.Rows(0)("Industry")), 0, .Rows(0)("Industry"))
                Refinance = IIf(IsDBNull(.Rows(0)("Refinance")), 0, .Rows(0)("Refinance"))
                Health = IIf(IsDBNull(.Rows(0)("Health")), 0, .Rows(0)("Health"))
                TwentyPoint = IIf(IsDBNull(.Rows(0)("TwentyPoint")), 0, .Rows(0)("TwentyPoint"))
                Purpose = IIf(IsDBNull(.Rows(0)("Purpose")), 0, .Rows(0)("Purpose"))
                SubPurpose = IIf(IsDBNull(.Rows(0)("SubPurpose")), 0, .Rows(0)("SubPurpose"))

                SCC = IIf(IsDBNull(.Rows(0)("SCC")), 0, .Rows(0)("SCC"))
                SccClassification = IIf(IsDBNull(.Rows(0)("SccClassification")), 0, .Rows(0)("SccClassification"))
                PrioritySector = IIf(IsDBNull(.Rows(0)("PrioritySector")), 0, .Rows(0)("PrioritySector"))
                SubPrioritySector = IIf(IsDBNull(.Rows(0)("SubSector")), 0, .Rows(0)("SubSector"))
                GovtGuarantee = IIf(IsDBNull(.Rows(0)("GovtGuarantee")), 0, .Rows(0)("GovtGuarantee"))
                Segment = IIf(IsDBNull(.Rows(0)("Segment")), 0, .Rows(0)("Segment"))
                FreezingInd = IIf(IsDBNull(.Rows(0)("FreezingInd")), 0, .Rows(0)("FreezingInd"))
                ActivityCode = IIf(IsDBNull(.Rows(0)("ActivityCode")), 0, .Rows(0)("ActivityCode"))

                DirectorCode = IIf(IsDBNull(.Rows(0)("DirectorCode")), 0, .Rows(0)("DirectorCode"))
                CreditGrade = IIf(IsDBNull(.Rows(0)("CreditGrade")), 0, .Rows(0)("CreditGrade"))
                RelWithDirector = IIf(IsDBNull(.Rows(0)("RelWithDirector")), 0, .Rows(0)("RelWithDirector"))
                RiskScore = IIf(IsDBNull(.Rows(0)("RiskScore")), 0, .Rows(0)("RiskScore"))
                RiskCategory = IIf(IsDBNull(.Rows(0)("RiskCategory")), 0, .Rows(0)("RiskCategory"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, gProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties, copying the properties into row 0 of rsMain for saving.
    ''' A zero code is written as DBNull, so an unset code is stored as null. CreditGrade is written
    ''' as 0 rather than null, and RiskScore and RiskCategory are written as they are.
    ''' </summary>
    Private Sub FillRs()
        Const gProcName As String = "FillRs"

        Try

            With rsMain
                ' Example: BranchCode 0 writes DBNull and BranchCode 12 writes 12. IIf evaluates
                ' both branches, which does no harm here since each branch is a plain value.
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Rows(0)("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
                .Rows(0)("PassingIndicator") = IIf(PassingIndicator = 0, DBNull.Value, PassingIndicator)
                .Rows(0)("AgentCode") = IIf(AgentCode = 0, DBNull.Value, AgentCode)
                .Rows(0)("NRICode") = IIf(NRICode = 0, DBNull.Value, NRICode)
                .Rows(0)("Authority") = IIf(Authority = 0, DBNull.Value, Authority)
                .Rows(0)("MRTP") = IIf(MRTP = 0, DBNull.Value, MRTP)
                .Rows(0)("SSI") = IIf(SSI = 0, DBNull.Value, SSI)

                .Rows(0)("Industry") = IIf(Industry = 0, DBNull.Value, Industry)
                .Rows(0)("Refinance") = IIf(Refinance = 0, DBNull.Value, Refinance)
                .Rows(0)("Health") = IIf(Health = 0, DBNull.Value, Health)
                .Rows(0)("TwentyPoint") = IIf(TwentyPoint = 0, DBNull.Value, TwentyPoint)
                .Rows(0)("Purpose") = IIf(Purpose = 0, DBNull.Value, Purpose)
                .Rows(0)("SubPurpose") = IIf(SubPurpose = 0, DBNull.Value, SubPurpose)

                .Rows(0)("SCC") = IIf(SCC = 0, DBNull.Value, SCC)
                .Rows(0)("SccClassification") = IIf(SccClassification = 0, DBNull.Value, SccClassification)
                .Rows(0)("PrioritySector") = IIf(PrioritySector = 0, DBNull.Value, PrioritySector)
                .Rows(0)("SubSector") = IIf(SubPrioritySector = 0, DBNull.Value, SubPrioritySector)
                .Rows(0)("GovtGuarantee") = IIf(GovtGuarantee = 0, DBNull.Value, GovtGuarantee)
                .Rows(0)("Segment") = IIf(Segment = 0, DBNull.Value, Segment)
                .Rows(0)("FreezingInd") = IIf(FreezingInd = 0, DBNull.Value, FreezingInd)
                .Rows(0)("ActivityCode") = IIf(ActivityCode = 0, DBNull.Value, ActivityCode)

                .Rows(0)("DirectorCode") = IIf(DirectorCode = 0, DBNull.Value, DirectorCode)
                ' A zero grade stays 0 in the column instead of becoming DBNull, unlike the other
                ' codes.
                .Rows(0)("CreditGrade") = IIf(CreditGrade = 0, 0, CreditGrade)
                .Rows(0)("RelWithDirector") = IIf(RelWithDirector = 0, DBNull.Value, RelWithDirector)
                .Rows(0)("RiskScore") = RiskScore
                .Rows(0)("RiskCategory") = RiskCategory
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, gProcName, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the account's row through dAccountcodes into rsMain, fills the properties from it and
    ''' returns True. When no row comes back, the function returns the default False and the
    ''' properties keep their previous values, though rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByRef AccountID As Double) As Boolean
        Const gProcName As String = "GetRecord"
        Try
            Dim obj As New dAccountcodes

            ' rsMain is replaced by the returned table, so any earlier row and its unsaved edits
            ' are dropped.
            rsMain = obj.GetRecord(AccountID)
            ' A zero row count means FillProperties is not called, which keeps it from failing on
            ' Rows(0).
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, gProcName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the properties through dAccountcodes and returns that call's result. For an insert, or
    ''' when there is no table yet, it starts a fresh row; for a modify it first records the
    ''' differences against the loaded row. The order matters: RecordChanges must read the row's old
    ''' values before FillRs overwrites them with the properties.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim obj As dAccountcodes
        Const gProcName As String = "InsertUpdateRecord"
        Dim f As Boolean
        Dim Rec_Main As DataRow

        Try
            obj = New dAccountcodes

            ' Or evaluates both sides; either condition alone leads to a new table holding one
            ' empty row.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Fetching account 0 replaces rsMain with the table dAccountcodes returns, and the
                ' new row below takes that table's columns.
                GetRecord(0)
                Rec_Main = rsMain.NewRow
                rsMain.Rows.Add(Rec_Main)
                ' Marks the object as adding, so the history step below is skipped for a new
                ' record.
                AddEdit = AcAddEditEnum.Add
            End If

            ' History is written only when the caller has set AddEdit to Modify and rsMain still
            ' holds the row loaded by GetRecord.
            If AddEdit = AcAddEditEnum.Modify Then
                RecordChanges()
            End If

            Call FillRs()

            ' The data layer's result is passed back unchanged as this function's return value.
            f = obj.InsertUpdateRecord(rsMain)
            ' Reloads the properties from the row just written, so a code saved as DBNull reads
            ' back as 0.
            Call FillProperties()
            obj = Nothing
            InsertUpdateRecord = f

        Catch ex As Exception
            Throw LANVOVEXError(ex, gProcName, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Compares each code in row 0 of rsMain, as last loaded, with the current property and adds
    ''' one history entry per difference through objHist. It takes a batch ID if none is set and
    ''' looks up the branch working date once for all entries. It must run before FillRs, which
    ''' overwrites the old values it reads.
    ''' </summary>
    Private Sub RecordChanges()
        Dim dtWorkingDate As Object
        Const gProcName As String = "RecordChanges"
        Dim pPassingIndicator As Short, pAgentCode As Short, pNRICode As Short, _
                 pAuthority As Short, pMRTP As Short, _
                 pSSI As Short, pIndustry As Short, pRefinance As Short, _
                 pHealth As Short, pTwentyPoint As Short, _
                 pPurpose As Short, pSCC As Short, _
                 pSccClassification As Short, pPrioritySector As Short, _
                 pGovtGuarantee As Short, pSegment As Short, _
                 pFreezingInd As Short, pActivityCode As Short, _
                 pDirectorCode As Short, pCreditGrade As Short, _
                 pRelWithDirector As Short, pRiskScore As Integer, _
                 pRiskCategory As Byte

        Dim objRs As bRunningNumbers
        Try

            ' A batch ID of 0 means none has been taken yet. The new number stays in the public
            ' field after this call.
            If iBatchID = 0 Then
                objRs = New bRunningNumbers
                iBatchID = objRs.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
            End If

            ' A collector supplied by the caller before saving is used as it is; otherwise a new
            ' one is created.
            If objHist Is Nothing Then
                objHist = New bChangeHistory
            End If

            ' Fetched once here, so every entry in the batch carries the same working date.
            dtWorkingDate = FetchWorkingDate(BranchCode)

            With rsMain
                ' Old values follow the same DBNull-to-0 rule as FillProperties, so a null column
                ' and a zero property count as equal and add no entry.
                pPassingIndicator = IIf(IsDBNull(.Rows(0)("PassingIndicator")), 0, .Rows(0)("PassingIndicator"))
                pAgentCode = IIf(IsDBNull(.Rows(0)("AgentCode")), 0, .Rows(0)("AgentCode"))
                pNRICode = IIf(IsDBNull(.Rows(0)("NRICode")), 0, .Rows(0)("NRICode"))
                pAuthority = IIf(IsDBNull(.Rows(0)("Authority")), 0, .Rows(0)("Authority"))
                pMRTP = IIf(IsDBNull(.Rows(0)("MRTP")), 0, .Rows(0)("MRTP"))
                pSSI = IIf(IsDBNull(.Rows(0)("SSI")), 0, .Rows(0)("SSI"))

                pIndustry = IIf(IsDBNull(.Rows(0)("Industry")), 0, .Rows(0)("Industry"))
                pRefinance = IIf(IsDBNull(.Rows(0)("Refinance")), 0, .Rows(0)("Refinance"))
                pHealth = IIf(IsDBNull(.Rows(0)("Health")), 0, .Rows(0)("Health"))
                pTwentyPoint = IIf(IsDBNull(.Rows(0)("TwentyPoint")), 0, .Rows(0)("TwentyPoint"))
                pPurpose = IIf(IsDBNull(.Rows(0)("Purpose")), 0, .Rows(0)("Purpose"))

                pSCC = IIf(IsDBNull(.Rows(0)("SCC")), 0, .Rows(0)("SCC"))
                pSccClassification = IIf(IsDBNull(.Rows(0)("SccClassification")), 0, .Rows(0)("SccClassification"))
                pPrioritySector = IIf(IsDBNull(.Rows(0)("PrioritySector")), 0, .Rows(0)("PrioritySector"))
                pGovtGuarantee = IIf(IsDBNull(.Rows(0)("GovtGuarantee")), 0, .Rows(0)("GovtGuarantee"))
                pSegment = IIf(IsDBNull(.Rows(0)("Segment")), 0, .Rows(0)("Segment"))
                pFreezingInd = IIf(IsDBNull(.Rows(0)("FreezingInd")), 0, .Rows(0)("FreezingInd"))
                pActivityCode = IIf(IsDBNull(.Rows(0)("ActivityCode")), 0, .Rows(0)("ActivityCode"))

                pDirectorCode = IIf(IsDBNull(.Rows(0)("DirectorCode")), 0, .Rows(0)("DirectorCode"))
                pCreditGrade = IIf(IsDBNull(.Rows(0)("CreditGrade")), 0, .Rows(0)("CreditGrade"))
                pRelWithDirector = IIf(IsDBNull(.Rows(0)("RelWithDirector")), 0, .Rows(0)("RelWithDirector"))
                pRiskScore = IIf(IsDBNull(.Rows(0)("RiskScore")), 0, .Rows(0)("RiskScore"))
                pRiskCategory = IIf(IsDBNull(.Rows(0)("RiskCategory")), 0, .Rows(0)("RiskCategory"))


                ' Each differing code adds one history entry. It holds the old and new code, their
                ' descriptions from gStatisticsDescr (the risk score and category are described by
                ' their value), the branch working date and the user, and is tagged for screen
                ' verification. All entries of one save share iBatchID.
                If pPassingIndicator <> PassingIndicator Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "PassingIndicator", pPassingIndicator, "Old Passing Indicator : " & gStatisticsDescr(iEnumClass.spStatictics.PassingIndicator, pPassingIndicator), PassingIndicator, "New Passing Indicator : " & gStatisticsDescr(iEnumClass.spStatictics.PassingIndicator, PassingIndicator), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pAgentCode <> AgentCode Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "AgentCode", pAgentCode, "Old Agent Code : " & gStatisticsDescr(iEnumClass.spStatictics.AgentCode, pAgentCode), AgentCode, "New Agent Code : " & gStatisticsDescr(iEnumClass.spStatictics.AgentCode, AgentCode), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pNRICode <> NRICode Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "NRICode", pNRICode, "Old NRC Code : " & gStatisticsDescr(iEnumClass.spStatictics.NRCCode, pNRICode), NRICode, "New NRC Code : " & gStatisticsDescr(iEnumClass.spStatictics.NRCCode, NRICode), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pAuthority <> Authority Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "Authority", pAuthority, "Old Authority Code : " & gStatisticsDescr(iEnumClass.spStatictics.Authority, pAuthority), Authority, "New Authority Code : " & gStatisticsDescr(iEnumClass.spStatictics.Authority, Authority), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If

                If pMRTP <> MRTP Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "MRTP", pMRTP, "Old MRTP Code : " & gStatisticsDescr(iEnumClass.spStatictics.MRTP, pMRTP), MRTP, "New MRTP Code : " & gStatisticsDescr(iEnumClass.spStatictics.MRTP, MRTP), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                ' Example: old SSI 2 and new SSI 3 add one entry whose descriptions start with
                ' "Old SSI Code :" and "New SSI Code :". When the bank nature is MicroFinance, the
                ' label reads SME instead of SSI.
                If pSSI <> SSI Then
                    bDataChanged = True
                    Dim pSSIorSME As String
                    pSSIorSME = "SSI"
                    If GetBankNature() = BankNatureEnum.MicroFinance Then
                        pSSIorSME = "SME"
                    End If
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "SSI", pSSI, "Old " & pSSIorSME & " Code : " & gStatisticsDescr(iEnumClass.spStatictics.SSI, pSSI), SSI, "New " & pSSIorSME & " Code : " & gStatisticsDescr(iEnumClass.spStatictics.SSI, SSI), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pIndustry <> Industry Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "Industry", pIndustry, "Old Industry : " & gStatisticsDescr(iEnumClass.spStatictics.Industry, pIndustry), Industry, "New Industry : " & gStatisticsDescr(iEnumClass.spStatictics.Industry, Industry), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pRefinance <> Refinance Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "Refinance", pRefinance, "Old Refinance Code : " & gStatisticsDescr(iEnumClass.spStatictics.Refinance, pRefinance), Refinance, "New Refinance Code : " & gStatisticsDescr(iEnumClass.spStatictics.Refinance, Refinance), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pHealth <> Health Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "Health", pHealth, "Old Health Code : " & gStatisticsDescr(iEnumClass.spStatictics.Health, pHealth), Health, "New Health Code : " & gStatisticsDescr(iEnumClass.spStatictics.Health, Health), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pTwentyPoint <> TwentyPoint Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "TwentyPoint", pTwentyPoint, "Old 20 Point Code : " & gStatisticsDescr(iEnumClass.spStatictics.TwentyPoint, pTwentyPoint), TwentyPoint, "New 20 Point Code : " & gStatisticsDescr(iEnumClass.spStatictics.TwentyPoint, TwentyPoint), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pPurpose <> Purpose Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "Purpose", pPurpose, "Old Purpose Code : " & gStatisticsDescr(iEnumClass.spStatictics.Purpose, pPurpose), Purpose, "New Purpose Code : " & gStatisticsDescr(iEnumClass.spStatictics.Purpose, Purpose), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If

                If pSCC <> SCC Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "SCC", pSCC, "Old SCC Code : " & gStatisticsDescr(iEnumClass.spStatictics.SCC, pSCC), SCC, "New SCC Code : " & gStatisticsDescr(iEnumClass.spStatictics.SCC, SCC), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pSccClassification <> SccClassification Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "SccClassification", pSccClassification, "Old SccClassification Code : " & gStatisticsDescr(iEnumClass.spStatictics.SccClassification, pSccClassification), SccClassification, "New SccClassification Code : " & gStatisticsDescr(iEnumClass.spStatictics.SccClassification, SccClassification), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pPrioritySector <> PrioritySector Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "PrioritySector", pPrioritySector, "Old Priority Sector Code : " & gStatisticsDescr(iEnumClass.spStatictics.PrioritySector, pPrioritySector), PrioritySector, "New Priority Sector Code : " & gStatisticsDescr(iEnumClass.spStatictics.PrioritySector, PrioritySector), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pGovtGuarantee <> GovtGuarantee Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "GovtGuarantee", pGovtGuarantee, "Old Govt Guarantee Code : " & gStatisticsDescr(iEnumClass.spStatictics.GovernmentGuarantee, pGovtGuarantee), GovtGuarantee, "New Govt Guarantee Code : " & gStatisticsDescr(iEnumClass.spStatictics.GovernmentGuarantee, GovtGuarantee), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pSegment <> Segment Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "Segment", pSegment, "Old Segment Code : " & gStatisticsDescr(iEnumClass.spStatictics.Segment, pSegment), Segment, "New Segment Code : " & gStatisticsDescr(iEnumClass.spStatictics.Segment, Segment), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pFreezingInd <> FreezingInd Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "FreezingInd", pFreezingInd, "Old Freezing Ind Code : " & gStatisticsDescr(iEnumClass.spStatictics.FreezingIndicator, pFreezingInd), FreezingInd, "New Freezing Ind Code : " & gStatisticsDescr(iEnumClass.spStatictics.FreezingIndicator, FreezingInd), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pActivityCode <> ActivityCode Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "ActivityCode", pActivityCode, "Old Activity Code : " & gStatisticsDescr(iEnumClass.spStatictics.ActivityCode, pActivityCode), ActivityCode, "New Activity Code : " & gStatisticsDescr(iEnumClass.spStatictics.ActivityCode, ActivityCode), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pDirectorCode <> DirectorCode Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "DirectorCode", pDirectorCode, "Old Director Code : " & gStatisticsDescr(iEnumClass.spStatictics.DirectorCode, pDirectorCode), DirectorCode, "New Director Code : " & gStatisticsDescr(iEnumClass.spStatictics.DirectorCode, DirectorCode), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pCreditGrade <> CreditGrade Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "CreditGrade", pCreditGrade, "Old Credit Grade : " & gStatisticsDescr(iEnumClass.spStatictics.CreditGradeCode, pCreditGrade), CreditGrade, "New Credit Grade : " & gStatisticsDescr(iEnumClass.spStatictics.CreditGradeCode, CreditGrade), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pRelWithDirector <> RelWithDirector Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "RelWithDirector", pRelWithDirector, "Old Rel With Director : " & gStatisticsDescr(iEnumClass.spStatictics.RelationWithDirector, pRelWithDirector), RelWithDirector, "New Rel With Director : " & gStatisticsDescr(iEnumClass.spStatictics.RelationWithDirector, RelWithDirector), Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                ' The risk score and category have no description lookup, so their entry text
                ' carries the number itself, for example "Old Risk Score : 15".
                If pRiskScore <> RiskScore Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "RiskScore", pRiskScore, "Old Risk Score : " & pRiskScore, RiskScore, "New Risk Score : " & RiskScore, Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If
                If pRiskCategory <> RiskCategory Then
                    bDataChanged = True
                    objHist.AddChanges(BranchCode, iBatchID, "AccountCodes", "RiskCategory", pRiskCategory, "Old Risk Category : " & pRiskCategory, RiskCategory, "New Risk Category : " & RiskCategory, Acno, 0, dtWorkingDate, lngUserID, 0, 0, 0, DBNull.Value, Acno, 0, AccountOpeningProcessEnum.ScreenVerification, Nothing)
                End If


            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, gProcName, g_modName)
        Finally
            ' Runs on success and on failure. The next call creates a new collector unless the
            ' caller sets one first.
            objHist = Nothing
            objRs = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Restores old values from history rows into row 0 of rsMain and saves the row through
    ''' dAccountcodes. Each row's FieldCode is matched against column positions from 0 up to the
    ''' column count minus one, and the matching column gets that row's OldValue. With an empty
    ''' rsHist it returns False and saves nothing. The properties are not refreshed here and no new
    ''' history is written.
    ''' </summary>
    Public Function ReverseCorrectionDetails(ByRef rsHist As DataTable) As Boolean
        Const gProcName As String = "ReverseCorrectionDetails"
        Dim obj As dAccountcodes
        Dim rec As DataRow
        Dim i As Short
        Try
            If rsHist.Rows.Count <> 0 Then
                For Each rec In rsHist.Rows
                    ' Example: a FieldCode of 3 sets the fourth column of row 0 to OldValue, while
                    ' a FieldCode at or beyond the column count matches no column and changes
                    ' nothing. Exit For ends the column search after the first match.
                    For i = 0 To rsMain.Columns.Count - 1
                        With rsHist
                            If rec.Item("FieldCode") = i Then
                                rsMain.Rows(0)(i) = rec.Item("OldValue")
                                Exit For
                            End If
                        End With
                    Next
                Next
                ' The row is saved once after all history rows are applied, so the restored values
                ' go in a single write.
                obj = New dAccountcodes
                ReverseCorrectionDetails = obj.InsertUpdateRecord(rsMain)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, gProcName, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Public dispose entry point. It releases resources through the private overload and tells the
    ''' garbage collector that this object needs no finalization.
    ''' </summary>
    Public Overloads Sub Dispose() Implements System.IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub


    ''' <summary>
    ''' Releases the history collector and the working table once, and the disposed flag makes later
    ''' calls do nothing. objHist is disposed only when called with disposing True, while rsMain is
    ''' cleared and disposed in either case.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not disposed Then
            If disposing Then
                If Not objHist Is Nothing Then objHist.Dispose()
            End If

            'Resources
            disposed = True 'Do this so dispose can be called multiple times 
            objHist = Nothing
            ' rsMain may already be Nothing, so it is checked before its rows are cleared and it
            ' is disposed.
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then rsMain.Rows.Clear()
                rsMain.Dispose()
            End If
            rsMain = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Works out a risk score and risk level for an account from statistics codes. Each code above
    ''' 0 adds its points from dStatistics.getRiskLevelandPoints to the score. The highest risk
    ''' level read back from those calls is returned through pbytRiskCategory. With blnPassValue
    ''' set, it scores the given industry and sector codes and does not use dblAcNo; otherwise it
    ''' loads the account's occupation and constitution codes. With no usable code, both results are
    ''' 0.
    ''' </summary>
    Public Function FindRiskTypeAndScoreForAccounts(ByVal dblAcNo As Double, Optional ByVal blnPassValue As Boolean = False, Optional ByVal pintIndustry As Integer = 0, Optional ByVal pintSector As Integer = 0, Optional ByRef pbytRiskCategory As Byte = 0) As Integer
        Dim rsTemp As DataTable
        Dim intAccountRiskScore As Integer, _
        pValue As Integer, bytCustomerRiskType As Byte, bytAccountRiskType As Integer
        Try

            ' Example: if the industry lookup gives 10 points at level 2 and the sector lookup
            ' gives 5 points at level 3, the score is 15 and the category is 3.
            If blnPassValue Then
                If pintIndustry > 0 Then
                    Dim objDB As New dStatistics
                    pValue = objDB.getRiskLevelandPoints(pintIndustry, iEnumClass.spStatictics.Industry, bytAccountRiskType)
                    intAccountRiskScore = intAccountRiskScore + pValue
                    ' The level read after the lookup is kept only when it is higher than any seen
                    ' so far, so the result is the maximum across the codes.
                    If bytAccountRiskType > bytCustomerRiskType Then
                        bytCustomerRiskType = bytAccountRiskType
                    End If
                End If
                ' The sector code goes through GetIntegerValue before the check, while the
                ' industry code above is compared directly.
                If GetIntegerValue(pintSector) > 0 Then
                    Dim objDB As New dStatistics
                    pValue = objDB.getRiskLevelandPoints(pintSector, iEnumClass.spStatictics.PrioritySector, bytAccountRiskType)
                    intAccountRiskScore = intAccountRiskScore + pValue
                    If bytAccountRiskType > bytCustomerRiskType Then
                        bytCustomerRiskType = bytAccountRiskType
                    End If
                End If

            Else
                ' Row 0 of the returned table supplies the codes. A Nothing or empty table leaves
                ' the score and category at 0.
                rsTemp = New dAccountcodes().GetDataForAccountRiskCategorization(dblAcNo)
                If Not IsNothing(rsTemp) AndAlso rsTemp.Rows.Count > 0 Then

                    ' Occupation and constitution are scored the same way as industry and sector
                    ' in the other branch: points are added and the higher level is kept.
                    If GetIntegerValue(rsTemp.Rows(0).Item("Occupation")) > 0 Then
                        Dim objDB As New dStatistics
                        pValue = objDB.getRiskLevelandPoints(GetIntegerValue(rsTemp.Rows(0).Item("Occupation")), iEnumClass.spStatictics.Occupation, bytAccountRiskType)
                        intAccountRiskScore = intAccountRiskScore + pValue
                        If bytAccountRiskType > bytCustomerRiskType Then
                            bytCustomerRiskType = bytAccountRiskType
                        End If
                    End If
                    If GetIntegerValue(rsTemp.Rows(0).Item("Constitution")) > 0 Then
                        Dim objDB As New dStatistics
                        pValue = objDB.getRiskLevelandPoints(GetIntegerValue(rsTemp.Rows(0).Item("Constitution")), iEnumClass.spStatictics.Constitution, bytAccountRiskType)
                        intAccountRiskScore = intAccountRiskScore + pValue
                        If bytAccountRiskType > bytCustomerRiskType Then
                            bytCustomerRiskType = bytAccountRiskType
                        End If
                    End If
                End If
            End If
            ' The ByRef parameter carries the highest level back to the caller; the return value
            ' holds only the summed points.
            pbytRiskCategory = bytCustomerRiskType
            FindRiskTypeAndScoreForAccounts = intAccountRiskScore
        Catch ex As Exception
            ' Any failure, including one from the data layer, is rethrown through LANVOVEXError
            ' with this method's name.
            Throw LANVOVEXError(ex, "FindRiskTypeAndScoreForAccounts", g_modName)
        End Try
    End Function


#End Region
End Class
