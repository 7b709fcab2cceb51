' Business object for one security master detail history entry. Each entry is keyed by security
' id, base code, field number and serial number, and holds a caption plus a text, numeric or date
' value. GetRecord loads the matching row through dSecurityMastDetHistory into rsMain and copies
' it into the properties with FillProperties. InsertUpdateRecord copies the properties back with
' FillRs and saves the table, so rsMain and dr are shared state between these steps. The list
' methods hand tables straight from the data layer, and ReverseOldSecurityMastDetValues writes
' stored history values back onto matching bSecurityMastDet records.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.AppCode
Imports Solroza.Banking.CBS.CBSData.dSecurityMastDetHistory
Partial Public Class bSecurityMastDetHistory
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityMastDetHistory"
    'Local variable(s) to hold property value(s)
    Private mvarSecurityBaseCode As Int16 'local copy
    Private mvarFieldNumber As Int16 'local copy
    Private mvarCaption As String 'local copy
    Private mvarValueV As String 'local copy
    Private mvarValueN As Decimal 'local copy
    ''' <summary>
    ''' Held as Object so it can carry either a date or DBNull.Value, which FillProperties assigns
    ''' when the column is null.
    ''' </summary>
    Private mvarValueD As Object 'local copy
    Private mvarStatus As Int16 'local copy
    Private mvarSecurityId As Int16
    Private mvarSerialNumber As Int16
    Public InsuranceObj As bInsuranceDetails

    ''' <summary>
    ''' Table from the latest GetRecord. InsertUpdateRecord reuses it as the row source and schema
    ''' for saving.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Current row that FillProperties reads and FillRs writes. InsertUpdateRecord points it at the
    ''' row being saved.
    ''' </summary>
    Private dr As DataRow
    Public Property SecurityBaseCode() As Int16
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal Value As Int16)
            mvarSecurityBaseCode = Value
        End Set
    End Property
    Public Property FieldNumber() As Int16
        Get
            FieldNumber = mvarFieldNumber
        End Get
        Set(ByVal Value As Int16)
            mvarFieldNumber = Value
        End Set
    End Property
    Public Property SerialNumber() As Int16
        Get
            SerialNumber = mvarSerialNumber
        End Get
        Set(ByVal Value As Int16)
            mvarSerialNumber = Value
        End Set
    End Property
    Public Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property
    Public Property ValueV() As String
        Get
            ValueV = mvarValueV
        End Get
        Set(ByVal Value As String)
            mvarValueV = Value
        End Set
    End Property
    Public Property ValueN() As Decimal
        Get
            ValueN = mvarValueN
        End Get
        Set(ByVal Value As Decimal)
            mvarValueN = Value
        End Set
    End Property
    Public Property ValueD() As Object
        Get
            ValueD = mvarValueD
        End Get
        Set(ByVal Value As Object)
            mvarValueD = Value
        End Set
    End Property
    Public Property Status() As Int16
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Int16)
            mvarStatus = Value
        End Set
    End Property
    Public Property SecurityId() As Int16
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal value As Int16)
            mvarSecurityId = value
        End Set
    End Property
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, turning nulls into 0 or "" (ValueD stays
    ''' DBNull). For example, a null Caption becomes "". Callers must ensure rsMain has at least one
    ''' row.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)
            SecurityId = IIf(IsDBNull(dr.Item("SecurityId")), 0, dr.Item("SecurityId"))
            SecurityBaseCode = IIf(IsDBNull(dr.Item("SecurityBaseCode")), 0, dr.Item("SecurityBaseCode"))
            FieldNumber = IIf(IsDBNull(dr.Item("FieldNumber")), 0, dr.Item("FieldNumber"))
            SerialNumber = IIf(IsDBNull(dr.Item("SerialNumber")), 0, dr.Item("SerialNumber"))
            Caption = IIf(IsDBNull(dr.Item("Caption")), "", dr.Item("Caption"))
            ValueV = IIf(IsDBNull(dr.Item("ValueV")), "", dr.Item("ValueV"))
            ValueN = IIf(IsDBNull(dr.Item("ValueN")), 0, dr.Item("ValueN"))
            ValueD = IIf(IsDBNull(dr.Item("ValueD")), System.DBNull.Value, dr.Item("ValueD"))
            Status = IIf(IsDBNull(dr.Item("Status")), 0, dr.Item("Status"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties, writing zeros and empty strings back as DBNull. For example,
    ''' ValueN = 0 is stored as null and 12.5 as 12.5. SecurityId and Status are written as they
    ''' are, so a 0 there stays 0 rather than null.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("SecurityId") = Me.SecurityId
            dr.Item("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            dr.Item("FieldNumber") = IIf(FieldNumber = 0, DBNull.Value, FieldNumber)
            dr.Item("SerialNumber") = IIf(SerialNumber = 0, DBNull.Value, SerialNumber)
            dr.Item("Caption") = IIf(Caption = "", DBNull.Value, Caption)
            dr.Item("ValueV") = IIf(ValueV = "", DBNull.Value, ValueV)
            dr.Item("ValueN") = IIf(ValueN = 0, DBNull.Value, ValueN)
            ' IsDateNull decides whether ValueD is saved as null.
            dr.Item("ValueD") = IIf(IsDateNull(ValueD), DBNull.Value, ValueD)
            dr.Item("Status") = Me.Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when a row is found; otherwise the result stays at its default False. In
    ''' both cases rsMain is replaced by the returned table, even an empty one, which
    ''' InsertUpdateRecord relies on to create new rows.
    ''' </summary>
    Public Function GetRecord(ByVal pSecurityId As Integer, ByVal pSecBaseCode As Int16, ByVal pFieldNumber As Int16, ByVal pSerialNumber As Int16) As Boolean
        Try

            Dim db As New dSecurityMastDetHistory
            rsMain = db.GetRecord(pSecurityId, pSecBaseCode, pFieldNumber, pSerialNumber, Nothing)
            If rsMain.Rows.Count > 0 Then FillProperties() : GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Saves the current property values. For Insert, or when nothing was loaded yet, it first
    ''' fetches the table for the current key so there is a table to add to. For Update it writes
    ''' into row 0, so a record must already be loaded or found for that key.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim Result As Boolean
        Try
            Dim db As New dSecurityMastDetHistory
            ' Reloading by the current key properties gives a table of the right shape even when
            ' no row matches.
            If rsMain Is Nothing = True Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(SecurityId, SecurityBaseCode, FieldNumber, SerialNumber)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow only builds the row; it must be added to rsMain before FillRs and the
                ' data-layer save can see it.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            FillRs()
            Result = db.InsertUpdateRecord(rsMain)
            ' The data object is released here after the save result is captured.
            db = Nothing
            Return Result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetList(ByVal pSecurityId As Int16) As DataTable
        Dim tblList As DataTable = New DataTable
        Try
            Dim db As New dSecurityMastDetHistory
            If tblList.Rows.Count <> 0 Then
                Return tblList
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing instead of an empty table when the security and serial number have no rows,
    ''' so callers must test for Nothing.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pSecurityId As Int16, ByVal pSerialNumber As Int16) As DataTable
        Try
            Dim db As New dSecurityMastDetHistory
            Dim tblList As DataTable
            tblList = db.GetList_SerialNo(pSecurityId, pSerialNumber)
            If tblList.Rows.Count > 0 Then
                Return tblList
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the data-layer table through unchanged, so an empty table (not Nothing) comes back
    ''' when nothing matches.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pAcNo As Double, ByVal pLimitNumber As Int16) As DataTable
        Dim tblList As DataTable = New DataTable
        Try
            Dim db As New dSecurityMastDetHistory
            tblList = db.GetSecurityDataListForDisplay(pAcNo, pLimitNumber)
            Return tblList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' One-argument overload returning every history row for the security as given by the data
    ''' layer, possibly empty.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Int16) As DataTable
        Dim tblList As DataTable = New DataTable
        Try
            Dim db As New dSecurityMastDetHistory
            tblList = db.GetSecurityDataList(pSecurityId)
            Return tblList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Two-argument overload narrowing to one serial number. Unlike the one-argument form, it
    ''' returns Nothing when no rows match.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pSecurityId As Int16, ByVal pSerialNo As Int16) As DataTable
        Try
            Dim db As New dSecurityMastDetHistory
            Dim tblList As DataTable
            tblList = db.GetSecurityDataList(pSecurityId, pSerialNo)
            If tblList.Rows.Count > 0 Then
                Return tblList
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Delegates entirely to the data layer; the next-number rule lives there.
    ''' </summary>
    Public Function GetNextSerialNumber(ByVal pSecurityId As Int16) As Integer
        Try
            Dim db As New dSecurityMastDetHistory
            Return db.GetNextSerialNumber(pSecurityId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextSerialNumber", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Restores current security detail values from history for one security. Each history row is
    ''' matched to a bSecurityMastDet record by the full four-part key, and only matches are
    ''' overwritten and saved with Update. Rows without a match are skipped, and the method returns
    ''' True whenever no exception occurs, including when there are no history rows.
    ''' </summary>
    Public Function ReverseOldSecurityMastDetValues(ByVal pSecurityId As Integer) As Boolean
        Try
            Dim tblList As DataTable
            Dim bMast As New bSecurityMastDet
            Dim db As New dSecurityMastDetHistory
            ' This local dr hides the class-level dr field, so the loop leaves the loaded record's
            ' row untouched.
            Dim dr As DataRow
            tblList = db.GetSecurityDataList(pSecurityId)

            If tblList.Rows.Count > 0 Then
                For Each dr In tblList.Rows
                    ' GetRecord loads the master record first so that InsertUpdateRecord in Update
                    ' mode has a row 0 to write into.
                    If bMast.GetRecord(dr("SecurityId"), dr("SecurityBaseCode"), dr("FieldNumber"), dr("SerialNumber")) = True Then
                        bMast.SecurityId = dr("SecurityId")
                        bMast.SecurityBaseCode = dr("SecurityBaseCode")
                        bMast.FieldNumber = dr("FieldNumber")
                        bMast.SerialNumber = dr("SerialNumber")
                        ' Caption and ValueV nulls are turned into "", matching how FillProperties
                        ' treats them.
                        bMast.Caption = IIf(IsDBNull(dr.Item("Caption")), "", dr.Item("Caption"))
                        bMast.ValueV = IIf(IsDBNull(dr.Item("ValueV")), "", dr.Item("ValueV"))
                        ' Status is not copied, so the master record keeps its own Status.
                        bMast.ValueN = dr("ValueN")
                        bMast.ValueD = dr("ValueD")
                        bMast.InsertUpdateRecord(DataUpdateEnum.Update)
                    End If
                Next

            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldSecurityMastDetValues", gModuleName)
        End Try
    End Function
End Class
