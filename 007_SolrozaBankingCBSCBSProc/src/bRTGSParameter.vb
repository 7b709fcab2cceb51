' Loads, saves and audits a single row of RTGS and NEFT settings. GetRecord reads the row through
' dRTGSParameter into rsMain, and FillProperties copies its columns into the properties, turning
' nulls into 0, empty text or False. InsertUpdateRecord first calls RecordChanges, which compares
' stored values with the current properties and logs one change-history entry per differing field,
' all under one batch number. It then deletes the stored row, appends a new row and fills it
' through FillRs. GetRecord has to run before InsertUpdateRecord, because several comparisons in
' RecordChanges read rsMain. All five methods rethrow any failure wrapped by LANVOVEXError with
' their own name.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Each instance mirrors one parameter row. The properties store values with no validation beyond
''' VB's implicit type conversions.
''' </summary>
Public Class bRTGSParameter
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped errors name this class.
    ''' </summary>
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bRTGSParameter"

    'Implemented Properties
    Dim mvarRTGSMinLimit As Double
    ''' <summary>
    ''' Zero means unset here: FillRs stores 0 as database null, and FillProperties reads null back
    ''' as 0.
    ''' </summary>
    Dim mvarOtherCustGLAcNo As Long
    Dim mvarOtherCustGLAcName As String
    Dim mvarAllowRTGS As Boolean
    Dim mvarAllowNEFT As Boolean
    Dim mvarUpperTimeLimit As Integer
    ''' <summary>
    ''' This is a Decimal, but Entry_Operator exposes it as a String, so every get and set goes
    ''' through VB's implicit string-number conversion.
    ''' </summary>
    Dim mvarOperator As Decimal 'Local copy
    ''' <summary>
    ''' Declared as Object so it can hold DBNull as well as a date; FillProperties and FillRs both
    ''' use DBNull for any value that is not a date.
    ''' </summary>
    Dim mvarEntryDate As Object 'Local copy
    ''' <summary>
    ''' FillRs always writes 0 to the Status column, so this value only matters in the
    ''' change-history comparison.
    ''' </summary>
    Dim mvarStatus As Integer
    ''' <summary>
    ''' Passed as the node argument of every change-history call. FillRs stores it as null when it
    ''' is 0, and FillProperties never sets it, so it only holds what the caller assigned.
    ''' </summary>
    Dim mvarEntryNode As Integer
    Dim mvarClassIIIExpRemDays As Integer
    Dim mvarAckReq As Boolean
    ''' <summary>
    ''' Kept as text. RecordChanges compares it with the stored value after trimming both sides.
    ''' </summary>
    Dim mvarRTGSTime As String
    Dim mvarNEFTTime As String
    ''' <summary>
    ''' Written unchanged by FillRs, with no zero-to-null mapping, unlike OtherCustGLAcNo.
    ''' </summary>
    Dim mvarParentBankAcNo As Long

    ''' <summary>
    ''' Holds the table last fetched from dRTGSParameter. FillProperties, FillRs and the later
    ''' comparisons in RecordChanges all address its Rows(0), so it must hold at least one row when
    ''' they run.
    ''' </summary>
    Dim rsMain As DataTable

    Public mLcControl As bRTGSParameter
    Public ErrorStr As String
    ''' <summary>
    ''' These four Short flags are written to the row exactly as held, with no mapping.
    ''' RecordChanges compares them with the stored columns through GetShortValue.
    ''' </summary>
    Dim mvarAllowRTGSOnHoliday As Short
    Dim mvarAllowRTGSOverTimeLimit As Short
    Dim mvarAllowNEFTOnHoliday As Short
    Dim mvarAllowNEFTOverTimeLimit As Short

    
    Public Property RTGSMinLimit() As Double
        Get
            RTGSMinLimit = mvarRTGSMinLimit
        End Get
        Set(ByVal value As Double)
            mvarRTGSMinLimit = value
        End Set
    End Property

    Public Property OtherCustGLAcNo() As Long
        Get
            OtherCustGLAcNo = mvarOtherCustGLAcNo
        End Get
        Set(ByVal value As Long)
            mvarOtherCustGLAcNo = value
        End Set
    End Property

    Public Property OtherCustGLAcName() As String
        Get
            OtherCustGLAcName = mvarOtherCustGLAcName
        End Get
        Set(ByVal value As String)
            mvarOtherCustGLAcName = value
        End Set
    End Property

    Public Property AllowRTGS() As Boolean
        Get
            AllowRTGS = mvarAllowRTGS
        End Get
        Set(ByVal value As Boolean)
            mvarAllowRTGS = value
        End Set
    End Property

    Public Property AllowNEFT() As Boolean
        Get
            AllowNEFT = mvarAllowNEFT
        End Get
        Set(ByVal value As Boolean)
            mvarAllowNEFT = value
        End Set
    End Property

    Public Property UpperTimeLimit() As Integer
        Get
            UpperTimeLimit = mvarUpperTimeLimit
        End Get
        Set(ByVal value As Integer)
            mvarUpperTimeLimit = value
        End Set
    End Property

    Public Property ClassIIIExpRemDays() As Integer
        Get
            ClassIIIExpRemDays = mvarClassIIIExpRemDays
        End Get
        Set(ByVal value As Integer)
            mvarClassIIIExpRemDays = value
        End Set
    End Property

    Public Property AckReq() As Boolean
        Get
            AckReq = mvarAckReq
        End Get
        Set(ByVal value As Boolean)
            mvarAckReq = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    ''' <summary>
    ''' The getter turns the Decimal field into text and the setter parses text back, so a numeric
    ''' operator code survives a round trip.
    ''' </summary>
    Public Property Entry_Operator() As String
        Get
            Entry_Operator = mvarOperator
        End Get
        Set(ByVal value As String)
            mvarOperator = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property RTGSTime() As String
        Get
            RTGSTime = mvarRTGSTime
        End Get
        Set(ByVal value As String)
            mvarRTGSTime = value
        End Set
    End Property

    Public Property NEFTTime() As String
        Get
            NEFTTime = mvarNEFTTime
        End Get
        Set(ByVal value As String)
            mvarNEFTTime = value
        End Set
    End Property

    Public Property ParentBankAcNo() As Long
        Get
            ParentBankAcNo = mvarParentBankAcNo
        End Get
        Set(ByVal value As Long)
            mvarParentBankAcNo = value
        End Set
    End Property

    'Fields added for exception handling
    Public Property AllowRTGSOnHoliday() As Short
        Get
            AllowRTGSOnHoliday = mvarAllowRTGSOnHoliday
        End Get
        Set(ByVal Value As Short)
            mvarAllowRTGSOnHoliday = Value
        End Set
    End Property

    Public Property AllowRTGSOverTimeLimit() As Short
        Get
            AllowRTGSOverTimeLimit = mvarAllowRTGSOverTimeLimit
        End Get
        Set(ByVal Value As Short)
            mvarAllowRTGSOverTimeLimit = Value
        End Set
    End Property

    Public Property AllowNEFTOnHoliday() As Short
        Get
            AllowNEFTOnHoliday = mvarAllowNEFTOnHoliday
        End Get
        Set(ByVal Value As Short)
            mvarAllowNEFTOnHoliday = Value
        End Set
    End Property

    Public Property AllowNEFTOverTimeLimit() As Short
        Get
            AllowNEFTOverTimeLimit = mvarAllowNEFTOverTimeLimit
        End Get
        Set(ByVal Value As Short)
            mvarAllowNEFTOverTimeLimit = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) of rsMain into the properties. Each column is null-checked first, so a DBNull
    ''' becomes 0, empty text, or False for Booleans (0 converts to False). GetRecord only calls
    ''' this after seeing at least one row.
    ''' </summary>
    Private Sub FillProperties()

        Try

            With rsMain
                ' IIf evaluates both branches, which is harmless here because neither has side
                ' effects. The Object result is converted to the property's type; a stored 200000
                ' gives RTGSMinLimit 200000, and a null gives 0.
                Me.RTGSMinLimit = IIf(IsDBNull(.Rows(0).Item("RTGSMinLimit")), 0, .Rows(0).Item("RTGSMinLimit"))
                Me.OtherCustGLAcNo = IIf(IsDBNull(.Rows(0).Item("OtherCustGLAcNo")), 0, .Rows(0).Item("OtherCustGLAcNo"))
                Me.OtherCustGLAcName = IIf(IsDBNull(.Rows(0).Item("OtherCustGLAcName")), "", .Rows(0).Item("OtherCustGLAcName"))
                Me.AllowRTGS = IIf(IsDBNull(.Rows(0).Item("AllowRTGS")), 0, .Rows(0).Item("AllowRTGS"))
                Me.AllowNEFT = IIf(IsDBNull(.Rows(0).Item("AllowNEFT")), 0, .Rows(0).Item("AllowNEFT"))
                Me.UpperTimeLimit = IIf(IsDBNull(.Rows(0).Item("UpperTimeLimit")), 0, .Rows(0).Item("UpperTimeLimit"))
                Me.ClassIIIExpRemDays = IIf(IsDBNull(.Rows(0).Item("ClassIIIExpRemDays")), 0, .Rows(0).Item("ClassIIIExpRemDays"))
                Me.AckReq = IIf(IsDBNull(.Rows(0).Item("AckReq")), 0, .Rows(0).Item("AckReq"))
                ' A null Operator becomes 0 and passes through the String setter into the Decimal
                ' field.
                Me.Entry_Operator = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                ' Uses IsDate instead of IsDBNull, so any stored value that is not a date, null
                ' included, is kept as DBNull.
                Me.EntryDate = IIf(Not IsDate(.Rows(0).Item("EntryDate")), System.DBNull.Value, .Rows(0).Item("EntryDate"))
                Me.Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Me.RTGSTime = IIf(IsDBNull(.Rows(0).Item("RTGSTime")), "", .Rows(0).Item("RTGSTime"))
                Me.NEFTTime = IIf(IsDBNull(.Rows(0).Item("NEFTTime")), "", .Rows(0).Item("NEFTTime"))
                Me.ParentBankAcNo = IIf(IsDBNull(.Rows(0).Item("ParentBankAcNo")), 0, .Rows(0).Item("ParentBankAcNo"))

                ' Null flags become 0, which is also the value FillRs would have written for an
                ' unset flag.
                Me.AllowRTGSOnHoliday = IIf(IsDBNull(.Rows(0).Item("AllowRTGSOnHoliday")), 0, .Rows(0).Item("AllowRTGSOnHoliday"))
                Me.AllowRTGSOverTimeLimit = IIf(IsDBNull(.Rows(0).Item("AllowRTGSOverTimeLimit")), 0, .Rows(0).Item("AllowRTGSOverTimeLimit"))
                Me.AllowNEFTOnHoliday = IIf(IsDBNull(.Rows(0).Item("AllowNEFTOnHoliday")), 0, .Rows(0).Item("AllowNEFTOnHoliday"))
                Me.AllowNEFTOverTimeLimit = IIf(IsDBNull(.Rows(0).Item("AllowNEFTOverTimeLimit")), 0, .Rows(0).Item("AllowNEFTOverTimeLimit"))


            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Mirror of FillProperties, writing the properties into Rows(0) of rsMain. Numeric fields
    ''' equal to 0 become DBNull, so a value of 0 saved here comes back as 0 through FillProperties.
    ''' </summary>
    Private Sub FillRs()

        Try
            With rsMain
                ' Example: RTGSMinLimit 0 stores null; RTGSMinLimit 200000 stores 200000.
                .Rows(0).Item("RTGSMinLimit") = IIf(Me.RTGSMinLimit = 0, System.DBNull.Value, Me.RTGSMinLimit)
                .Rows(0).Item("OtherCustGLAcNo") = IIf(Me.OtherCustGLAcNo = 0, System.DBNull.Value, Me.OtherCustGLAcNo)
                ' Booleans are written directly, so False is stored as False, not as null.
                .Rows(0).Item("AllowRTGS") = Me.AllowRTGS
                .Rows(0).Item("AllowNEFT") = Me.AllowNEFT
                .Rows(0).Item("UpperTimeLimit") = IIf(Me.UpperTimeLimit = 0, System.DBNull.Value, Me.UpperTimeLimit)
                .Rows(0).Item("ClassIIIExpRemDays") = IIf(Me.ClassIIIExpRemDays = 0, System.DBNull.Value, Me.ClassIIIExpRemDays)
                .Rows(0).Item("AckReq") = Me.AckReq
                ' Entry_Operator is text here; comparing it with 0 relies on VB converting it to a
                ' number.
                .Rows(0).Item("Operator") = IIf(Me.Entry_Operator = 0, System.DBNull.Value, Me.Entry_Operator)
                ' A non-date EntryDate, including DBNull or Nothing, is stored as null.
                .Rows(0).Item("EntryDate") = IIf(Not IsDate(Me.EntryDate), System.DBNull.Value, Me.EntryDate)
                ' Status is always stored as 0, whatever the Status property holds.
                .Rows(0).Item("Status") = 0
                .Rows(0).Item("EntryNode") = IIf(Me.EntryNode = 0, System.DBNull.Value, Me.EntryNode)
                ' The times and ParentBankAcNo are stored as held, with no zero or empty mapping.
                .Rows(0).Item("RTGSTime") = Me.RTGSTime
                .Rows(0).Item("NEFTTime") = Me.NEFTTime
                .Rows(0).Item("ParentBankAcNo") = Me.ParentBankAcNo

                ' The four Short flags are stored as held, including 0.
                .Rows(0).Item("AllowRTGSOnHoliday") = Me.AllowRTGSOnHoliday
                .Rows(0).Item("AllowRTGSOverTimeLimit") = Me.AllowRTGSOverTimeLimit
                .Rows(0).Item("AllowNEFTOnHoliday") = Me.AllowNEFTOnHoliday
                .Rows(0).Item("AllowNEFTOverTimeLimit") = Me.AllowNEFTOverTimeLimit
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after filling the properties when the data layer returns at least one row,
    ''' using only the first row. With no rows the function ends without a Return, so it yields
    ''' False and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord() As Boolean

        Try
            Dim data As New dRTGSParameter

            ' Replaces rsMain. RecordChanges later reads this table for the old time, parent
            ' account and flag values.
            rsMain = data.GetRecord()
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves by replacing the stored row. RecordChanges runs first so it can read the existing
    ''' row's old values before DeleteRecord runs. The result is whatever
    ''' dRTGSParameter.InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord() As Boolean

        Try
            Call RecordChanges()
            Dim data As New dRTGSParameter

            ' After the delete, GetRecord is reloaded to get a table with the right columns. A new
            ' row is appended so FillRs has a row to write to, and the whole table is then handed
            ' to the data layer.
            data.DeleteRecord()
            rsMain = data.GetRecord()
            rsMain.Rows.Add(rsMain.NewRow)

            Call FillRs()
            Return data.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Logs an audit trail for one save. If no row is stored, it writes a single "New RTGS
    ''' Parameter" entry. Otherwise it compares each stored field with its property and calls
    ''' AddChanges once per difference.
    ''' </summary>
    Private Sub RecordChanges()
        Dim ChangeMade As Boolean
        Dim PostingDate As Object
        Dim ChangeReqNumber As Integer
        Dim RTGSReqd As Boolean
        Dim NEFTReqd As Boolean
        Dim UpTimeLimit As Integer
        Dim ClassIIIExpRemDay As Integer
        Dim AckReqd As Boolean
        Dim OtherGLAcNo As Long
        Dim MinLimit As Double
        Dim Auto As Integer 'Stores No of Auto Transfer in Change History

        Dim rs As DataTable
        Dim NewStatus As Integer

        Try
            ' The posting date is fetched once with code 9999, the same code passed first to every
            ' change-history call below.
            PostingDate = FetchWorkingDate(9999)

            ' One batch number is drawn for the whole save, so every field entry from this call
            ' shares it. It is drawn even on the new-record path.
            With New bRunningNumbers
                ChangeReqNumber = .NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            End With

            'Check if the record exists
            rs = New dRTGSParameter().GetRecord
            ' No stored row means a first save. Only the summary entry is written, with no
            ' per-field entries, and the method exits.
            If rs Is Nothing OrElse rs.Rows.Count = 0 Then
                ADDChangeHistory(9999, "RTGSParameter", "Auto", 1, "New RTGS Parameter", 1, 0, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, 1, 0, Nothing, Me.EntryNode, 0)
                Exit Sub
            Else
                With rs
                    ' Old values come from the row just fetched, with nulls mapped to 0 or False.
                    ' A stored null and a property value of 0 therefore compare as unchanged.
                    Auto = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                    MinLimit = IIf(IsDBNull(.Rows(0)("RTGSMinLimit")), 0, .Rows(0)("RTGSMinLimit"))
                    OtherGLAcNo = IIf(IsDBNull(.Rows(0)("OtherCustGLAcNo")), 0, .Rows(0)("OtherCustGLAcNo"))

                    RTGSReqd = IIf(IsDBNull(.Rows(0)("AllowRTGS")), 0, .Rows(0)("AllowRTGS"))
                    NEFTReqd = IIf(IsDBNull(.Rows(0)("AllowNEFT")), 0, .Rows(0)("AllowNEFT"))
                    UpTimeLimit = IIf(IsDBNull(.Rows(0)("UpperTimeLimit")), 0, .Rows(0)("UpperTimeLimit"))
                    ClassIIIExpRemDay = IIf(IsDBNull(.Rows(0)("ClassIIIExpRemDays")), 0, .Rows(0)("ClassIIIExpRemDays"))
                    AckReqd = IIf(IsDBNull(.Rows(0)("AckReq")), 0, .Rows(0)("AckReq"))
                    NewStatus = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                End With

                ' Each block below compares one field. On a difference it passes the old value,
                ' "Old <field>: <value>", the new value and "New <field>: <value>", all under the
                ' same batch number and posting date.
                With New bChangeHistory

                    ' Example: stored 100000 and RTGSMinLimit 200000 log old 100000 with "Old
                    ' RTGSMinLimit: 100000" and new 200000 with "New RTGSMinLimit: 200000".
                    If MinLimit <> Me.RTGSMinLimit Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "RTGSMinLimit", MinLimit, "Old RTGSMinLimit: " & MinLimit, Me.RTGSMinLimit, "New RTGSMinLimit: " & Me.RTGSMinLimit, Auto, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    If OtherGLAcNo <> Me.OtherCustGLAcNo Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "OtherCustGLAcNo", OtherGLAcNo, "Old OtherCustGLAcNo: " & OtherGLAcNo, Me.OtherCustGLAcNo, "New OtherCustGLAcNo: " & Me.OtherCustGLAcNo, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    ' Booleans concatenated with & read as "True" or "False" in the text.
                    If RTGSReqd <> Me.AllowRTGS Then
                        ChangeMade = True
                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AllowRTGS", RTGSReqd, "Old AllowRTGS: " & RTGSReqd, Me.AllowRTGS, "New AllowRTGS: " & Me.AllowRTGS, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    If NEFTReqd <> Me.AllowNEFT Then
                        ChangeMade = True
                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AllowNEFT", NEFTReqd, "Old AllowNEFT: " & NEFTReqd, Me.AllowNEFT, "New AllowNEFT: " & Me.AllowNEFT, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    If UpTimeLimit <> Me.UpperTimeLimit Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "UpperTimeLimit", UpTimeLimit, "Old UpperTimeLimit: " & UpTimeLimit, Me.UpperTimeLimit, "New UpperTimeLimit: " & Me.UpperTimeLimit, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    If ClassIIIExpRemDay <> Me.ClassIIIExpRemDays Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "ClassIIIExpRemDays", ClassIIIExpRemDay, "Old ClassIIIExpRemDays: " & ClassIIIExpRemDay, Me.ClassIIIExpRemDays, "New ClassIIIExpRemDays: " & Me.ClassIIIExpRemDays, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    If AckReqd <> Me.AckReq Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AckReq", AckReqd, "Old AckReq: " & AckReqd, Me.AckReq, "New AckReq: " & Me.AckReq, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    ' Stored Status is whatever is in the table; rows saved by FillRs hold 0, so
                    ' any nonzero Status property produces an entry.
                    If NewStatus <> Me.Status Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "Status", NewStatus, "Old Status: " & NewStatus, Me.Status, "New Status: " & Me.Status, 0, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)
                    End If

                    ' From here on, old values come from rsMain, the table loaded by GetRecord,
                    ' rather than from rs. String.Concat(RTGSTime, "") turns Nothing into "", so
                    ' Trim cannot fail. Because both sides are trimmed, a stored "16:30 " equals
                    ' "16:30" and logs nothing.
                    If rsMain.Rows(0)("RTGSTime").ToString.Trim <> (String.Concat(RTGSTime, "")).Trim Then
                        ChangeMade = True

                        ' The new time itself is passed in the position where the earlier calls
                        ' pass 0.
                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "RTGSTime", rsMain.Rows(0)("RTGSTime").ToString.Trim, "Old RTGSTime : " & rsMain.Rows(0)("RTGSTime").ToString.Trim, (String.Concat(RTGSTime, "")).Trim, "New RTGSTime: " & (String.Concat(RTGSTime, "")).Trim, RTGSTime, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If

                    If rsMain.Rows(0)("NEFTTime").ToString.Trim <> (String.Concat(NEFTTime, "")).Trim Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "NEFTTime", rsMain.Rows(0)("NEFTTime").ToString.Trim, "Old NEFTTime : " & rsMain.Rows(0)("NEFTTime").ToString.Trim, (String.Concat(NEFTTime, "")).Trim, "New NEFTTime: " & (String.Concat(NEFTTime, "")).Trim, NEFTTime, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If

                    ' The stored parent account is read through GetLongValue both for the
                    ' comparison and for the logged old value.
                    If GetLongValue(rsMain.Rows(0)("ParentBankAcNo")) <> Me.ParentBankAcNo Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "ParentBankAcNo", GetLongValue(rsMain.Rows(0)("ParentBankAcNo")), "Old ParentBankAcNo : " & GetLongValue(rsMain.Rows(0)("ParentBankAcNo")), Me.ParentBankAcNo, "New ParentBankAcNo: " & Me.ParentBankAcNo, Me.ParentBankAcNo, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If
                    'Added fields Allow RTGS,NEFT on holiday,ceil value reached

                    If GetShortValue(rsMain.Rows(0)("AllowRTGSOnHoliday")) <> Me.AllowRTGSOnHoliday Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AllowRTGSOnHoliday", GetShortValue(rsMain.Rows(0)("AllowRTGSOnHoliday")), "Old AllowRTGSOnHoliday : " & GetShortValue(rsMain.Rows(0)("AllowRTGSOnHoliday")), Me.AllowRTGSOnHoliday, "New AllowRTGSOnHoliday: " & Me.AllowRTGSOnHoliday, Me.AllowRTGSOnHoliday, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If
                    ' The remaining flags follow the same pattern as AllowRTGSOnHoliday: the
                    ' stored column is read through GetShortValue and compared with the property,
                    ' and the new flag value also fills the position where the earlier calls pass
                    ' 0.
                    If GetShortValue(rsMain.Rows(0)("AllowRTGSOverTimeLimit")) <> Me.AllowRTGSOverTimeLimit Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AllowRTGSOverTimeLimit", GetShortValue(rsMain.Rows(0)("AllowRTGSOverTimeLimit")), "Old AllowRTGSOverTimeLimit : " & GetShortValue(rsMain.Rows(0)("AllowRTGSOverTimeLimit")), Me.AllowRTGSOverTimeLimit, "New AllowRTGSOverTimeLimit: " & Me.AllowRTGSOverTimeLimit, Me.AllowRTGSOverTimeLimit, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If
                    If GetShortValue(rsMain.Rows(0)("AllowNEFTOnHoliday")) <> Me.AllowNEFTOnHoliday Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AllowNEFTOnHoliday", GetShortValue(rsMain.Rows(0)("AllowNEFTOnHoliday")), "Old AllowNEFTOnHoliday : " & GetShortValue(rsMain.Rows(0)("AllowNEFTOnHoliday")), Me.AllowNEFTOnHoliday, "New AllowNEFTOnHoliday: " & Me.AllowNEFTOnHoliday, Me.AllowNEFTOnHoliday, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If
                    If GetShortValue(rsMain.Rows(0)("AllowNEFTOverTimeLimit")) <> Me.AllowNEFTOverTimeLimit Then
                        ChangeMade = True

                        Call .AddChanges(9999, ChangeReqNumber, "RTGSParameter", "AllowNEFTOverTimeLimit", GetShortValue(rsMain.Rows(0)("AllowNEFTOverTimeLimit")), "Old AllowNEFTOverTimeLimit : " & GetShortValue(rsMain.Rows(0)("AllowNEFTOverTimeLimit")), Me.AllowNEFTOverTimeLimit, "New AllowNEFTOverTimeLimit: " & Me.AllowNEFTOverTimeLimit, Me.AllowNEFTOverTimeLimit, 0, PostingDate, Me.Entry_Operator, Me.Entry_Operator, 1, Me.EntryNode, System.DBNull.Value, Auto, 0, Nothing, Me.EntryNode)

                    End If

                End With

            End If

        Catch ex As Exception
            ' The wrapped error carries "RecordChanges", so the audit step can be told apart from
            ' a failure in InsertUpdateRecord itself.
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
End Class
