' Holds a set of query filters (branch, account-number and account-type ranges, start, end and
' report dates, a register number) and turns them into DataTables by calling a data-layer object.
' The pattern, summary and paid-details methods each call fSetDBPara first, which copies the
' current property values onto the single dIntAdvice built in the constructor, and then run one
' query on it, so callers must set the properties before calling any of them. Most of those
' methods can also flatten the result into one delimited string through an optional ByRef
' argument. The public Get... methods near the end take their filters as arguments and build a
' fresh data object per call, so they ignore the properties. Every exception is rethrown through
' LANVOVEXError, tagged with the method name and g_modName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Filters live both on this instance and on its one data object and are overwritten on every
''' query, so callers running queries at the same time need separate instances.
''' </summary>
Public Class bIntAdvice
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError with every wrapped exception to identify this module.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntAdvice"

    ''' <summary>
    ''' Only the Byte setter writes this, so it always holds 0 to 255; it starts at 0 until set.
    ''' </summary>
    Dim mvarRegister As Byte            '  Local variable to hold property value
    ''' <summary>
    ''' Stored as Short while the property reads and writes Byte; since only the Byte setter assigns
    ''' it, the value stays within 0 to 255 and the getter's narrowing conversion, which Option
    ''' Strict Off permits, cannot overflow.
    ''' </summary>
    Dim mvarSelectionSlab As Short     '  Local variable to hold property value
    ''' <summary>
    ''' Branch bounds are passed to the data object exactly as set; nothing here checks that the
    ''' start is not above the end.
    ''' </summary>
    Dim mvarStartBranch As Integer         '  Local variable to hold property value
    Dim mvarEndBranch As Integer            '  Local variable to hold property value
    ''' <summary>
    ''' Dates are kept as Object, so whatever the caller assigns, including Nothing, reaches the
    ''' data object with no conversion or validation in this class.
    ''' </summary>
    Dim mvarStartDate As Object      '  Local variable to hold property value
    Dim mvarEndDate As Object        '  Local variable to hold property value
    ''' <summary>
    ''' Account-number bounds are Double and are copied unchanged onto the data object by
    ''' fSetDBPara.
    ''' </summary>
    Dim mvarStartAcNo As Double              '  Local variable to hold property value
    Dim mvarEndAcno As Double                '  Local variable to hold property value
    Dim mvarOrderBy As String          '  Local variable to hold property value
    ''' <summary>
    ''' Kept as Object like the start and end dates and forwarded unconverted by fSetDBPara.
    ''' </summary>
    Dim mvarRepDate As Object        '  Local variable to hold property value
    ''' <summary>
    ''' Account-type bounds are Short here and are forwarded to the data object without range
    ''' checks.
    ''' </summary>
    Dim mvarStartAcType As Short       '  Local variable to hold property value
    Dim mvarEndAcType As Short         '  Local variable to hold property value
    ''' <summary>
    ''' Created once in the constructor and reused by every method that calls fSetDBPara; its filter
    ''' values are whatever the most recent fSetDBPara call copied onto it.
    ''' </summary>
    Dim objDB As dIntAdvice
    Public ErrorStr As String

    ''' <summary>
    ''' Assigning a number outside 0 to 255 fails with an overflow at the caller's conversion to
    ''' Byte, before the setter runs.
    ''' </summary>
    Property Register() As Byte
        Get

            Register = mvarRegister

        End Get

        Set(ByVal Value As Byte)

            mvarRegister = Value

        End Set
    End Property

    ''' <summary>
    ''' The Byte type limits slabs to 0 to 255 even though the backing field is a Short.
    ''' </summary>
    Property SelectionSlab() As Byte
        Get

            SelectionSlab = mvarSelectionSlab

        End Get
        Set(ByVal Value As Byte)

            mvarSelectionSlab = Value

        End Set
    End Property

    Property StartBranch() As Integer

        Get

            StartBranch = mvarStartBranch

        End Get

        Set(ByVal Value As Integer)

            mvarStartBranch = Value

        End Set
    End Property

    Property EndBranch() As Integer

        Get

            EndBranch = mvarEndBranch

        End Get

        Set(ByVal Value As Integer)

            mvarEndBranch = Value

        End Set
    End Property

    Property StartAcNo() As Double

        Get

            StartAcNo = mvarStartAcNo

        End Get

        Set(ByVal Value As Double)

            mvarStartAcNo = Value

        End Set
    End Property

    Property EndAcno() As Double

        Get

            EndAcno = mvarEndAcno

        End Get

        Set(ByVal Value As Double)

            mvarEndAcno = Value

        End Set
    End Property

    ''' <summary>
    ''' Any object is accepted and stored as is; with Option Strict Off the data object receives it
    ''' late-bound.
    ''' </summary>
    Property Startdate() As Object
        Get
            Startdate = mvarStartDate
        End Get
        Set(ByVal Value As Object)
            mvarStartDate = Value
        End Set
    End Property

    Property EndDate() As Object
        Get

            EndDate = mvarEndDate
        End Get
        Set(ByVal Value As Object)

            mvarEndDate = Value

        End Set
    End Property

    Property OrderBy() As String

        Get

            OrderBy = mvarOrderBy

        End Get

        Set(ByVal Value As String)

            mvarOrderBy = Value

        End Set
    End Property

    Property RepDate() As Object
        Get

            RepDate = mvarRepDate
        End Get

        Set(ByVal Value As Object)

            mvarRepDate = Value
        End Set
    End Property

    Property StartAcType() As Short
        Get

            StartAcType = mvarStartAcType

        End Get
        Set(ByVal Value As Short)
            mvarStartAcType = Value
        End Set
    End Property

    Property EndAcType() As Short
        Get

            EndAcType = mvarEndAcType

        End Get

        Set(ByVal Value As Short)

            mvarEndAcType = Value
        End Set
    End Property

    ''' <summary>
    ''' Pushes the filters, runs the query and returns its table. An empty result is still returned
    ''' as an empty DataTable and pRetRsStr is reset to an empty string; with rows and pReturnStr
    ''' False, pRetRsStr keeps the value the caller passed in.
    ''' </summary>
    Function fGetCrPattern(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetCrPattern()
            ' A missing table yields Nothing and leaves pRetRsStr untouched, which differs from
            ' the empty-table case below.
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                ' GetStrings flattens every row of the table into one string using the "^" and "|"
                ' separators, so callers can get text instead of walking the DataTable.
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCrPattern", g_modName)
        Finally
            ' The Return value has already been captured when Finally runs, so clearing the local
            ' here does not change what the caller receives.
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Unlike fGetCrPattern, an empty result returns Nothing instead of an empty table and never
    ''' assigns pRetRsStr. For example, with zero rows and pReturnStr True, the caller gets Nothing
    ''' and its string keeps whatever it held before the call.
    ''' </summary>
    Function fGetFLDSIQ(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetFLDSIQ()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                Return Nothing
            End If
            If pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetFLDSIQ", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same contract as fGetFLDSIQ: Nothing for a missing or empty table, and the string is filled
    ''' only when rows exist and pReturnStr is True.
    ''' </summary>
    Function fGetPLRPattern(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetPLRPattern()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                Return Nothing

            End If

            If pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetPLRPattern", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Same empty-result rule as fGetFLDSIQ, so callers must test for Nothing rather than for zero
    ''' rows.
    ''' </summary>
    Function fGetDrPattern(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetDrPattern()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                Return Nothing

            End If

            If pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetDrPattern", g_modName)

        Finally
            lReturnValue = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Follows the fGetFLDSIQ contract: zero rows give Nothing, and pRetRsStr is set only when rows
    ''' exist and the flag is on.
    ''' </summary>
    Function fGetPenalPattern(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetPenalPattern()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                Return Nothing

            End If

            If pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetPenalPattern", g_modName)

        Finally
            lReturnValue = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Same pattern again: filters are pushed, the query runs, and an empty or missing table
    ''' becomes Nothing with pRetRsStr unchanged.
    ''' </summary>
    Function fGetAgClPattern(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetAgClPattern()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                Return Nothing
            End If
            If pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If

            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetAgClPattern", g_modName)

        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Offers no string output; both a missing and an empty table come back as Nothing, so a
    ''' non-Nothing result always has at least one row.
    ''' </summary>
    Function fGetIntDistribution() As DataTable

        Dim lReturnValue As DataTable

        Try
            fSetDBPara()
            lReturnValue = objDB.fGetIntDistribution()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                Return Nothing
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntDistribution", g_modName)

        Finally
            lReturnValue = Nothing

        End Try

    End Function


    ''' <summary>
    ''' Does not call fSetDBPara, so the query runs with whatever filters the last fSetDBPara call
    ''' copied onto objDB, or with the data object's initial values if none has run yet. The result
    ''' is returned by assigning to the function name.
    ''' </summary>
    Private Function fGetIntAppliedDetails() As DataTable

        Try
            fGetIntAppliedDetails = objDB.fGetIntAppliedDetails()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetIntAppliedDetails", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Copies ten of this class's properties onto objDB and must run before each objDB query, or
    ''' the query would use stale values from an earlier call. It has no As clause, so under Option
    ''' Strict Off it returns Object, which is always Nothing here and ignored by callers.
    ''' </summary>
    Private Function fSetDBPara()
        Try

            With objDB
                .StartDate = Startdate
                .EndDate = EndDate
                .StartAcNo = StartAcNo
                .EndAcno = EndAcno
                .StartBranch = StartBranch
                .EndBranch = EndBranch
                .Register = Register
                .RepDate = RepDate
                .StartAcType = StartAcType
                .EndAcType = EndAcType
            End With

        Catch ex As Exception

            Throw LANVOVEXError(ex, "fSetDBPara", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' objDB must exist before any method that calls fSetDBPara, so it is built here and never
    ''' replaced afterward.
    ''' </summary>
    Sub New()
        objDB = New dIntAdvice
    End Sub

    ''' <summary>
    ''' Shares fGetCrPattern's contract: an empty table is returned as is with pRetRsStr cleared,
    ''' and Nothing from the data layer comes back as Nothing with pRetRsStr untouched.
    ''' </summary>
    Function fGetCrPatternHist(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetCrPatternHist()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCrPatternHist", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' An empty table is returned rather than Nothing, and pRetRsStr is cleared in that case, as in
    ''' fGetCrPattern.
    ''' </summary>
    Function fGetFLDSIQPatternHist(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetFLDSIQPatternHist()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetFLDSIQPatternHist", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the empty table and clears pRetRsStr when there are no rows; only a missing table
    ''' gives Nothing.
    ''' </summary>
    Function fGetPLRPatternHist(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetPLRPatternHist()
            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue Is Nothing Then Return Nothing

            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""

            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")

            End If
            Return lReturnValue

        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetPLRPatternHist", g_modName)

        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same contract as fGetCrPattern: an empty table comes back as is with pRetRsStr reset to an
    ''' empty string.
    ''' </summary>
    Function fGetSBCAIntPaidDetails(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetSBCAIntPaidDetails()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetSBCAIntPaidDetails", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' The data call gets the fixed argument 11, which is not taken from any property, so callers
    ''' cannot change it through this class.
    ''' </summary>
    Function fGetCCODLNIntPaidDetails(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fGetCCODLNIntPaidDetails(11)
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetCCODLNIntPaidDetails", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Runs on the pushed filters; zero rows give an empty table and an empty pRetRsStr, as in
    ''' fGetCrPattern.
    ''' </summary>
    Function fGetForwardInt(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try

            fSetDBPara()
            lReturnValue = objDB.fGetForwardInt()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fGetForwardInt", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same contract as fGetCrPattern; the grouping of the summary is decided entirely by the
    ''' data-layer call.
    ''' </summary>
    Function fBrAcTypeWiseSummary(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fBrAcTypeWiseSummary()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fBrAcTypeWiseSummary", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the fixed value 9999 to the data layer in addition to the pushed filters; no property
    ''' here controls it.
    ''' </summary>
    Function fAcTypeBrWiseSummary(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.fAcTypeBrWiseSummary(9999)
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "fAcTypeBrWiseSummary", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pushes the filters and returns the table even when empty, clearing pRetRsStr in that case.
    ''' </summary>
    Function CrIntPaidDetails(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.CrIntPaidDetails()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CrIntPaidDetails", g_modName)

        Finally
            lReturnValue = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Same contract as CrIntPaidDetails: empty table returned as is, string cleared, and string
    ''' filled only when rows exist and pReturnStr is True.
    ''' </summary>
    Function DrIntPaidDetails(Optional ByVal pReturnStr As Boolean = False, Optional ByRef pRetRsStr As String = "") As DataTable
        Dim lReturnValue As DataTable
        Try
            fSetDBPara()
            lReturnValue = objDB.DrIntPaidDetails()
            If lReturnValue Is Nothing Then Return Nothing
            If lReturnValue.Rows.Count <= 0 Then
                pRetRsStr = ""
            ElseIf pReturnStr = True Then
                pRetRsStr = GetStrings(lReturnValue, "^", "|")
            End If
            Return lReturnValue
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DrIntPaidDetails", g_modName)
        Finally
            lReturnValue = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Builds its own dIntAdvice rather than using objDB, so none of this instance's properties
    ''' apply; the six arguments alone define the query and the table is returned unchanged, empty
    ''' or not.
    ''' </summary>
    Public Function GetDataForZeroInterest(ByVal pFromBranchCode As Integer, ByVal pToBranchCode As Integer, ByVal pFromDate As Date, ByVal pToDate As Date, ByVal pFromAcNo As Double, ByVal pToAcNo As Double) As DataTable
        Dim objDInstrument As New Solroza.Banking.CBS.CBSData.dIntAdvice
        Try
            Return objDInstrument.GetDataForZeroInterest(pFromBranchCode, pToBranchCode, pFromDate, pToDate, pFromAcNo, pToAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForZeroInterest", g_modName)
        Finally
            objDInstrument = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pBaseType is an enum, so when the caller omits it the parameter holds that enum's zero
    ''' value.
    ''' </summary>
    Public Function GetIntPayableAcList(Optional ByVal pBaseType As BaseTypeEnum = Nothing) As DataTable
        Dim objDAccountType As New Solroza.Banking.CBS.CBSData.dAccountType
        Dim objData As DataTable
        Try
            If IsNothing(pBaseType) = False Then
                objData = objDAccountType.GetIntPayableAcList(pBaseType)
            Else
                objData = objDAccountType.GetIntPayableAcList(Nothing)
            End If

            ' Missing and empty tables are both turned into Nothing, so a non-Nothing result
            ' always has rows.
            If objData Is Nothing Then
                Return Nothing
            End If

            If objData.Rows.Count <= 0 Then
                Return Nothing
            Else
                Return objData
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntPayableAcList", g_modName)

        Finally
            objDAccountType = Nothing
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates straight to a new dDepositmaster with the caller's arguments and returns its
    ''' result without checking for empty tables.
    ''' </summary>
    Public Function GetDataForFDIntTallyRep(ByVal AddCloseDeposit As Boolean, ByVal ConsiderOverDueDeposit As Boolean _
                                            , ByVal pFromAcType As Integer, ByVal pToAcType As Integer) As DataTable
        Dim objDepositMaster As New Solroza.Banking.CBS.CBSData.dDepositmaster
        Try
            Return objDepositMaster.GetDataForFDIntTallyRep(AddCloseDeposit, ConsiderOverDueDeposit, pFromAcType, pToAcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForFDIntTallyRep", g_modName)
        Finally
            objDepositMaster = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mirrors GetIntPayableAcList on the receivable side: an omitted pBaseType holds the enum's
    ''' zero value, and Nothing is returned for a missing or empty table.
    ''' </summary>
    Public Function GetIntRecableAcList(Optional ByVal pBaseType As BaseTypeEnum = Nothing) As DataTable
        Dim objDAccountType As New Solroza.Banking.CBS.CBSData.dAccountType
        Dim objData As DataTable
        Try
            If IsNothing(pBaseType) = False Then
                objData = objDAccountType.GetIntRecableAcList(pBaseType)
            Else
                objData = objDAccountType.GetIntRecableAcList(Nothing)
            End If

            If objData Is Nothing Then
                Return Nothing
            Else
                If objData.Rows.Count <= 0 Then
                    Return Nothing
                Else
                    Return objData
                End If
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIntRecableAcList", g_modName)

        Finally
            objDAccountType = Nothing
            objData = Nothing

        End Try
    End Function

    ''' <summary>
    ''' Calls a new dTrnLoanDetails directly; the instance's filter properties play no part and an
    ''' empty table is passed back as is.
    ''' </summary>
    Public Function GetDataForLoanIntTallyRep(ByVal AddCloseLoan As Boolean, ByVal pFromAcType As Integer, ByVal pToAcType As Integer) As DataTable
        Dim objDTrnLoanDetails As New Solroza.Banking.CBS.CBSData.dTrnLoanDetails
        Try
            Return objDTrnLoanDetails.GetDataForLoanIntTallyRep(AddCloseLoan, pFromAcType, pToAcType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForLoanIntTallyRep", g_modName)
        Finally
            objDTrnLoanDetails = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Omitted FrIntAmt and ToIntAmt arrive as 0D, since Nothing for a Decimal is zero, and an
    ''' omitted mBranchCode is 9999; all eight values go to a new dDepositmaster unchanged. The
    ''' account-type bounds are Double here, unlike the Integer version above.
    ''' </summary>
    Public Function GetDataForFDIntTallyRep1(ByVal AddCloseDeposit As Boolean, ByVal showzero As Boolean, ByVal ConsiderOverDueDeposit As Boolean _
                                             , ByVal pFromAcType As Double, ByVal pToAcType As Double, Optional ByVal FrIntAmt As Decimal = Nothing, Optional ByVal ToIntAmt As Decimal = Nothing _
                                             , Optional ByVal mBranchCode As Integer = 9999) As DataTable
        Dim objDepositMaster As New Solroza.Banking.CBS.CBSData.dDepositmaster
        Try
            Return objDepositMaster.GetDataForFDIntTallyRep1(AddCloseDeposit, showzero, ConsiderOverDueDeposit, pFromAcType, pToAcType, FrIntAmt, ToIntAmt, mBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForFDIntTallyRep", g_modName)
        Finally
            objDepositMaster = Nothing
        End Try
    End Function


    ''' <summary>
    ''' An omitted mCurrencyCode reaches the data layer as an empty string; the table, empty or not,
    ''' is returned without further checks.
    ''' </summary>
    Public Function GetDataForLoanIntTallyRep1(ByVal AddCloseLoan As Boolean, ByVal showzero As Boolean, ByVal pFromAcType As Double, ByVal pToAcType As Double, Optional ByVal mCurrencyCode As String = "") As DataTable
        Dim objDTrnLoanDetails As New Solroza.Banking.CBS.CBSData.dTrnLoanDetails
        Try
            Return objDTrnLoanDetails.GetDataForLoanIntTallyRep1(AddCloseLoan, showzero, pFromAcType, pToAcType, mCurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataForLoanIntTallyRep", g_modName)
        Finally
            objDTrnLoanDetails = Nothing
        End Try
    End Function

End Class
