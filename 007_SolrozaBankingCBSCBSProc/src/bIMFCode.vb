''' <summary>
''' Loads, edits and saves one record through a data-layer object, keeping the fetched table in
''' rsMain and mirroring its first row in the public properties. GetRecord or GetIMFIDLeave fill
''' rsMain and then the properties, while InsertUpdateRecord writes the properties back into rsMain
''' and passes the whole table to the data layer to save. An update needs the record to have been
''' loaded first, because RecordChanges compares the loaded row with the current properties and logs
''' each field that differs before FillRs overwrites that row. Each method rethrows failures through
''' LANVOVEXError, tagged with a method label and gModuleName.
''' </summary>
Public Class bIMFCode
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.dIMFCode"
    Private mvarCode As String 'local copy
    Private mvarDescr As String 'local copy
    Private mvarLangId As String 'local copy
    ''' <summary>
    ''' Record key. FillRs never writes it to the table, but RecordChanges sends it with each
    ''' history entry.
    ''' </summary>
    Private mvarID As Int16 'local copy
    Private mvarbrlf As String 'local copy
    ''' <summary>
    ''' Operator_Renamed and NodeId are set by the caller, and only RecordChanges reads them, when
    ''' it writes history entries.
    ''' </summary>
    Public Operator_Renamed As Integer
    Public NodeId As Integer
    ''' <summary>
    ''' Shared by every method: it holds the last table fetched, and row 0 is the record that the
    ''' properties mirror.
    ''' </summary>
    Private rsMain As DataTable
    Public Property ID() As Int16
        Get
            ID = mvarID
        End Get
        Set(ByVal Value As Int16)
            mvarID = Value
        End Set
    End Property
    Public Property Code() As String
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            mvarCode = Value
        End Set
    End Property
    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property
    Public Property LangId() As String
        Get
            LangId = mvarLangId
        End Get
        Set(ByVal Value As String)
            mvarLangId = Value
        End Set
    End Property

    Public Property brlf() As String
        Get
            brlf = mvarbrlf
        End Get
        Set(ByVal Value As String)
            mvarbrlf = Value
        End Set
    End Property
    ''' <summary>
    ''' Reads row 0 only, so callers check Rows.Count first. DBNull becomes 0 for ID and an empty
    ''' string for the text fields, so a null column and an empty one look the same afterwards.
    ''' </summary>
    Private Sub FillProperties()
        If rsMain Is Nothing = False Then
            Dim strCultureName As String = ""
            Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            strCultureName = ci.TextInfo.CultureName

            With rsMain.Rows(0)
                Try
                    ID = IIf(IsDBNull(.Item("ID")), 0, .Item("ID"))
                    Code = IIf(IsDBNull(.Item("Code")), "", .Item("Code"))
                    Descr = IIf(IsDBNull(.Item("Descr")), "", .Item("Descr"))
                    LangId = IIf(IsDBNull(.Item("LangId")), "", .Item("LangId"))
                    brlf = IIf(IsDBNull(.Item("brlf")), "", .Item("brlf"))
                Catch ex As Exception
                    Throw LANVOVEXError(ex, "FillProperties", gModuleName)
                End Try
            End With
        End If
    End Sub
    ''' <summary>
    ''' Works in the opposite direction to FillProperties: an empty string goes back as DBNull, so a
    ''' field cleared to "" is stored as null.
    ''' </summary>
    Private Sub FillRs(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum)
        If rsMain Is Nothing = False Then
            Dim strCultureName As String = ""
            Dim ci As System.Globalization.CultureInfo = System.Threading.Thread.CurrentThread.CurrentUICulture
            strCultureName = ci.TextInfo.CultureName

            Try
                Dim drMain As DataRow
                If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                    drMain = rsMain.NewRow
                    drMain.Item("Code") = IIf(Code = "", System.DBNull.Value, Code)
                    drMain.Item("Descr") = IIf(Descr = "", System.DBNull.Value, Descr)
                    ' On insert, LangId is taken from the current UI culture name, not from the
                    ' LangId property. For example, a thread running under fr-FR stores "fr-FR"
                    ' whatever LangId holds.
                    drMain.Item("LangId") = IIf(strCultureName = "", System.DBNull.Value, strCultureName)
                    drMain.Item("brlf") = IIf(brlf = "", System.DBNull.Value, brlf)

                    ' The new row is only appended to rsMain here. Nothing is saved until
                    ' InsertUpdateRecord passes the table on.
                    rsMain.Rows.Add(drMain)
                Else
                    ' An update overwrites row 0 in place, so the edits are saved as modified
                    ' values of the loaded row.
                    drMain = rsMain.Rows(0)
                    drMain.Item("Code") = IIf(Code = "", System.DBNull.Value, Code)
                    drMain.Item("Descr") = IIf(Descr = "", System.DBNull.Value, Descr)
                    drMain.Item("LangId") = IIf(LangId = "", System.DBNull.Value, LangId)
                    drMain.Item("brlf") = IIf(brlf = "", System.DBNull.Value, brlf)

                End If
            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillRs", gModuleName)
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns for ID. It returns False and leaves the
    ''' properties unchanged when no row comes back.
    ''' </summary>
    Public Function GetRecord(ByVal ID As Int16, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim cIMFCode As New CBSData.dIMFCode
            cIMFCode = CType(cIMFCode, CBSData.dIMFCode)
            rsMain = cIMFCode.GetRecord(ID, Nothing)

            GetRecord = False
            If rsMain Is Nothing = False AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            cIMFCode = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim cIMFCode As New CBSData.dIMFCode
        Try
            Dim bReturn As Boolean

            cIMFCode = CType(cIMFCode, CBSData.dIMFCode)

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer for ID 0, and FillRs then appends the new row
                ' to that table. If this lookup returns a row, FillProperties first copies that
                ' row into the properties.
                GetRecord(0)
            Else
                ' Must run before FillRs, because it reads the old values from row 0, which FillRs
                ' then overwrites.
                RecordChanges()
            End If

            FillRs(UpdateMode)

            bReturn = cIMFCode.InsertUpdateRecord(rsMain)

            ' Copies row 0 back into the properties after the save, so they match what rsMain
            ' holds at that point.
            FillProperties()
            cIMFCode = Nothing

            InsertUpdateRecord = bReturn
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    Private Sub RecordChanges()
        Try
            Dim cChangeHistory As New bChangeHistory
            Dim dtWorkingDate As Object = cChangeHistory.FetchWorkingDate(9999)

            Dim bReturn As Boolean
            Dim lngHistNo As Integer

            ' One batch number is drawn per call and shared by every entry it writes, so all field
            ' changes from a single save are grouped under it.
            lngHistNo = (New bRunningNumbers).NextNumber(Banking.CBS.Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            With rsMain
                Dim OldCode As String
                Dim OldDescr As String
                Dim OldLangId As String
                Dim Oldbrlf As String

                ' Nulls are read as empty strings, so a DBNull column compared with an empty
                ' property logs nothing.
                OldCode = IIf(IsDBNull(.Rows(0).Item("Code")), "", .Rows(0).Item("Code"))
                OldDescr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                OldLangId = IIf(IsDBNull(.Rows(0).Item("LangId")), "", .Rows(0).Item("LangId"))
                Oldbrlf = IIf(IsDBNull(.Rows(0).Item("brlf")), "", .Rows(0).Item("brlf"))

                ' Each differing field writes its own history entry with its old and new values. A
                ' field that has not changed writes nothing.
                If OldCode <> Code Then
                    bReturn = True
                    cChangeHistory.AddChanges(9999, lngHistNo, "IMFCodeMaster", "Code", OldCode, "Old Code: " & OldCode, Code, "New Code: " & Code, 0, 0, dtWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, System.DBNull.Value, mvarID, 0, 0, Nothing)
                End If
                If OldDescr <> Descr Then
                    bReturn = True
                    cChangeHistory.AddChanges(9999, lngHistNo, "IMFCodeMaster", "Descr", OldDescr, "Old Descr: " & OldDescr, Descr, "New Descr: " & Descr, 0, 0, dtWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, System.DBNull.Value, mvarID, 0, 0, Nothing)
                End If
                If OldLangId <> LangId Then
                    bReturn = True
                    cChangeHistory.AddChanges(9999, lngHistNo, "IMFCodeMaster", "LangId", OldLangId, "Old LangId: " & OldLangId, LangId, "New LangId: " & LangId, 0, 0, dtWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, System.DBNull.Value, mvarID, 0, 0, Nothing)
                End If
                If Oldbrlf <> brlf Then
                    bReturn = True
                    ' The text labels for the brlf entry say "Type", not the field name.
                    cChangeHistory.AddChanges(9999, lngHistNo, "IMFCodeMaster", "brlf", Oldbrlf, "Old Type: " & Oldbrlf, brlf, "New Type: " & brlf, 0, 0, dtWorkingDate, Operator_Renamed, Operator_Renamed, 1, NodeId, System.DBNull.Value, mvarID, 0, 0, Nothing)
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the call straight to the data layer. Failures are tagged "AutoNo" rather than the
    ''' method name.
    ''' </summary>
    Public Function GetAutoNo() As Integer
        Dim cIMFCode As CBSData.dIMFCode
        Try
            cIMFCode = New CBSData.dIMFCode
            Return cIMFCode.GetAutoNo()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            cIMFCode = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Follows the same load pattern as GetRecord but uses the data layer's GetIMFIDLeave lookup
    ''' for pID, and likewise returns False when no row comes back.
    ''' </summary>
    Public Function GetIMFIDLeave(ByVal pID As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try
            Dim cIMFCode As New CBSData.dIMFCode

            cIMFCode = New CBSData.dIMFCode
            rsMain = cIMFCode.GetIMFIDLeave(pID)

            GetIMFIDLeave = False
            If rsMain Is Nothing = False AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetIMFIDLeave = True
            End If
            cIMFCode = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetIMFIDLeave", gModuleName)
        End Try
    End Function
End Class
