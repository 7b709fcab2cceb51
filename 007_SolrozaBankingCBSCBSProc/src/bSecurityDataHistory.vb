' Wraps one security data history record and the list queries over that data, passing all database
' work to the dSecurityDataHistory data class. GetRecord loads a DataTable into rsMain. When that
' table has a row, FillProperties copies the first row into the properties. InsertUpdateRecord
' goes the other way: it makes sure rsMain holds a table, picks or appends a row, lets FillRs copy
' the properties into the first row, and hands the whole table to the data class to save. rsMain
' and dr are the state these steps share. Each method outside the property procedures rethrows
' failures through LANVOVEXError.
Imports Solroza.Banking.CBS.ToolsFunctions.Validate
Imports Solroza.Banking.CBS.ToolsFunctions.GeneralFunctions
Imports Solroza.Banking.CBS.CBSFunctions.GenericFunctions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSFunctions.IntegrationFunctions
Imports Solroza.Banking.CBS.CBSData

Imports System.Transactions
Imports System.Data.SqlClient
Public Class bSecurityDataHistory
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block, so wrapped errors name
    ''' this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityDataHistory"
#Region "      Properties"

#Region "      Class Properties"

    Private mvarBranchCode As Integer                      'Local copy
    Private mvarAcno As Double                             'Local copy
    Private mvarLimitNumber As Short                       'Local copy
    Private mvarSerialNumber As Short                      'Local copy
    Private mvarSecurityBaseCode As Short                  'Local copy
    Private mvarFieldNumber As Short                       'Local copy
    Private mvarCaption As String                          'Local copy
    Private mvarValueV As String                           'Local copy
    ''' <summary>
    ''' Uses 0 to mean null. FillProperties turns a DBNull column into 0, and FillRs turns 0 back
    ''' into DBNull, so a real stored value of 0 is saved as null.
    ''' </summary>
    Private mvarValueN As Decimal                          'Local copy
    ''' <summary>
    ''' Declared as Object rather than Date so it can hold DBNull.Value; FillProperties stores
    ''' DBNull.Value here for a null column, not Nothing.
    ''' </summary>
    Private mvarValueD As Object                           'Local copy
    Private mvarStatus As Short                            'Local copy
    Private mvarSecurityCode As Short                      'Local copy
    Private mvarSecurityId As Integer                      'Local copy
    Private mvarSecurityType As Short                      'Local copy
    Private mvarCorrectionID As Integer                    'Local copy
    ''' <summary>
    ''' Declared as Object for the same reason as mvarValueD; FillRs copies it to the CorrDate
    ''' column with no null test.
    ''' </summary>
    Private mvarCorrDate As Object                         'Local copy

    Public InsuranceObj As bInsuranceDetails
#End Region

#Region "Class Property Procedures"

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property

    Public Property LimitNumber() As Short
        Get
            LimitNumber = mvarLimitNumber
        End Get
        Set(ByVal value As Short)
            mvarLimitNumber = value
        End Set
    End Property

    Public Property SerialNumber() As Short
        Get
            SerialNumber = mvarSerialNumber
        End Get
        Set(ByVal value As Short)
            mvarSerialNumber = value
        End Set
    End Property

    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal value As Short)
            mvarSecurityBaseCode = value
        End Set
    End Property

    Public Property FieldNumber() As Short
        Get
            FieldNumber = mvarFieldNumber
        End Get
        Set(ByVal value As Short)
            mvarFieldNumber = value
        End Set
    End Property

    Public Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal value As String)
            mvarCaption = value
        End Set
    End Property

    Public Property ValueV() As String
        Get
            ValueV = mvarValueV
        End Get
        Set(ByVal value As String)
            mvarValueV = value
        End Set
    End Property

    Public Property ValueN() As Decimal
        Get
            ValueN = mvarValueN
        End Get
        Set(ByVal value As Decimal)
            mvarValueN = value
        End Set
    End Property

    Public Property ValueD() As Object
        Get
            ValueD = mvarValueD
        End Get
        Set(ByVal value As Object)
            mvarValueD = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property SecurityCode() As Short
        Get
            SecurityCode = mvarSecurityCode
        End Get
        Set(ByVal value As Short)
            mvarSecurityCode = value
        End Set
    End Property

    Public Property SecurityId() As Integer
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal value As Integer)
            mvarSecurityId = value
        End Set
    End Property

    Public Property SecurityType() As Short
        Get
            SecurityType = mvarSecurityType
        End Get
        Set(ByVal value As Short)
            mvarSecurityType = value
        End Set
    End Property

    Public Property CorrectionID() As Integer
        Get
            CorrectionID = mvarCorrectionID
        End Get
        Set(ByVal value As Integer)
            mvarCorrectionID = value
        End Set
    End Property

    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal value As Object)
            mvarCorrDate = value
        End Set
    End Property

#End Region

#End Region

    ''' <summary>
    ''' The table last returned by the data class for this record. FillProperties reads from it, and
    ''' InsertUpdateRecord sends it back to be saved.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' FillProperties and FillRs both reset this to rsMain.Rows(0) before use, so both always work
    ''' on the first row.
    ''' </summary>
    Private dr As DataRow

    ''' <summary>
    ''' Copies the first row of rsMain into the properties, so rsMain must hold at least one row;
    ''' GetRecord checks this before calling. IIf returns Object, so each value is converted on
    ''' assignment. A value that does not fit, such as 40000 into a Short property, raises an error
    ''' that is wrapped below.
    ''' </summary>
    Private Sub FillProperties()
        Try
            dr = rsMain.Rows(0)

            ' A null numeric column becomes 0, a null text column becomes an empty string, and the
            ' two date columns keep DBNull.Value.
            BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
            Acno = IIf(IsDBNull(dr("Acno")), 0, dr("Acno"))
            LimitNumber = IIf(IsDBNull(dr("LimitNumber")), 0, dr("LimitNumber"))
            SerialNumber = IIf(IsDBNull(dr("SerialNumber")), 0, dr("SerialNumber"))
            SecurityBaseCode = IIf(IsDBNull(dr("SecurityBaseCode")), 0, dr("SecurityBaseCode"))
            SecurityCode = IIf(IsDBNull(dr("SecurityCode")), 0, dr("SecurityCode"))
            FieldNumber = IIf(IsDBNull(dr("FieldNumber")), 0, dr("FieldNumber"))
            Caption = IIf(IsDBNull(dr("Caption")), "", dr("Caption"))
            ValueV = IIf(IsDBNull(dr("ValueV")), "", dr("ValueV"))
            ValueN = IIf(IsDBNull(dr("ValueN")), 0, dr("ValueN"))
            ValueD = IIf(IsDBNull(dr("ValueD")), DBNull.Value, dr("ValueD"))
            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))
            SecurityId = IIf(IsDBNull(dr("SecurityId")), 0, dr("SecurityId"))
            SecurityType = IIf(IsDBNull(dr("SecurityType")), 0, dr("SecurityType"))
            CorrectionID = IIf(IsDBNull(dr("CorrectionID")), 0, dr("CorrectionID"))
            CorrDate = IIf(IsDBNull(dr("CorrDate")), DBNull.Value, dr("CorrDate"))
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError, tagged with the method name and gModuleName.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The reverse of FillProperties: writes the properties into the existing first row of rsMain.
    ''' Key and value fields holding 0 or an empty string are stored as DBNull, so a LimitNumber of
    ''' 0 is saved as null rather than 0.
    ''' </summary>
    Private Sub FillRs()

        Try
            dr = rsMain.Rows(0)

            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("LimitNumber") = IIf(LimitNumber = 0, DBNull.Value, LimitNumber)
            dr("SerialNumber") = IIf(SerialNumber = 0, DBNull.Value, SerialNumber)
            dr("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            ' SecurityCode, Status, SecurityId, SecurityType and CorrectionID are written as they
            ' stand, so 0 is stored as 0, not null.
            dr("SecurityCode") = SecurityCode
            dr("FieldNumber") = IIf(FieldNumber = 0, DBNull.Value, FieldNumber)
            dr("Caption") = IIf(Caption = "", DBNull.Value, Caption)
            dr("ValueV") = IIf(ValueV = "", DBNull.Value, ValueV)
            dr("ValueN") = IIf(ValueN = 0, DBNull.Value, ValueN)
            ' The date is tested with IsDateNull instead of a compare to 0; DBNull.Value is
            ' written when that returns True.
            dr("ValueD") = IIf(IsDateNull(ValueD) = True, DBNull.Value, ValueD)
            dr("Status") = Status
            dr("SecurityId") = SecurityId
            dr("SecurityType") = SecurityType
            dr("CorrectionID") = CorrectionID
            ' Copied without a test, so a DBNull.Value loaded by FillProperties goes back
            ' unchanged.
            dr("CorrDate") = CorrDate
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for the given key into rsMain. It returns True only when a row came back
    ''' and the properties were filled. If no row is found, the result stays False, the properties
    ''' keep their earlier values, and rsMain holds the table with no rows.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short, ByVal pFieldNumber As Short) As Boolean
        Try
            Dim db As New dSecurityDataHistory
            rsMain = db.GetRecord(pBranchCode, pAcNo, pLimitNumber, pSerialNumber, pFieldNumber)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties and returns the result of the data class's InsertUpdateRecord.
    ''' Any mode other than Insert takes the update path, which overwrites the first row of the
    ''' loaded table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim db As dSecurityDataHistory
        Dim rv As Boolean
        Try
            db = New dSecurityDataHistory
            ' A table is needed to add to or edit. When none is loaded yet, or on insert, one is
            ' fetched with BranchCode, Acno, LimitNumber and 0 for serial and field number, so
            ' NewRow below gets that table's columns.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                Call GetRecord(BranchCode, Acno, LimitNumber, 0, 0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If
            Call FillRs()
            ' The whole table is passed on, not just the row, so the data class receives every row
            ' rsMain holds.
            rv = db.InsertUpdateRecord(rsMain)
            db = Nothing

            InsertUpdateRecord = rv
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
        End Try
    End Function

    Public Function GetList(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim rsDBList As New DataTable
            Dim db As New dSecurityDataHistory
            If rsDBList.Rows.Count <> 0 Then
                GetList = rsDBList
            Else
                GetList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally

        End Try
    End Function


    ''' <summary>
    ''' Returns the list for the account, limit and serial number, or Nothing when it has no rows,
    ''' so callers must test for Nothing rather than for an empty table.
    ''' </summary>
    Public Function GetList_SerialNo(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSerialNumber As Short) As DataTable
        Try
            Dim db As New CBSData.dSecurityDataHistory
            Dim rsDBList As DataTable = db.GetList_SerialNo(pAcNo, pLimitNumber, pSerialNumber)
            If rsDBList.Rows.Count > 0 Then
                GetList_SerialNo = rsDBList
            Else
                GetList_SerialNo = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList_SerialNo", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Passes the data-layer result straight through. Unlike GetList_SerialNo, an empty result
    ''' comes back as a table with no rows, not Nothing.
    ''' </summary>
    Public Function GetSecurityDataListForDisplay(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim rsDBList As New DataTable
            Dim db As New dSecurityDataHistory
            rsDBList = db.GetSecurityDataListForDisplay(pAcNo, pLimitNumber)
            GetSecurityDataListForDisplay = rsDBList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' This two-argument overload returns the data-layer table as is, even when it is empty.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pAcNo As Double, ByVal pLimitNumber As Short) As DataTable
        Try
            Dim rsDBList As New DataTable
            Dim db As New dSecurityDataHistory
            rsDBList = db.GetSecurityDataList(pAcNo, pLimitNumber)
            GetSecurityDataList = rsDBList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataListForDisplay", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' This three-argument overload narrows the list by serial number and, unlike the two-argument
    ''' form, returns Nothing when no rows match.
    ''' </summary>
    Public Function GetSecurityDataList(ByVal pAcNo As Double, ByVal pLimitNumber As Short, ByVal pSerialNo As Short) As DataTable
        Try
            Dim db As New dSecurityDataHistory
            Dim rsDBList As DataTable = db.GetSecurityDataList(pAcNo, pLimitNumber, pSerialNo)
            If rsDBList.Rows.Count > 0 Then
                GetSecurityDataList = rsDBList
            Else
                GetSecurityDataList = Nothing
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSecurityDataList", gModuleName)
        End Try
    End Function

End Class
