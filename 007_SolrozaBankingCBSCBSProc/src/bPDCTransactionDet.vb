'*******************************************************
'Class Name     : clsPDCTransactionDet
'Created Date   : 9/29/2010
'Purpose        : Manage clsPDCTransactionDet Organisation.
'*******************************************************

Public Class bPDCTransactionDet
    Inherits BusinessCommon

#Region "** Class Constants and Private Variables "

    'Put all constants and private variables here...
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPDCTransactionDet"

    ''' <summary>
    ''' Holds the table loaded by GetRecord and reused by InsertUpdateRecord; the private
    ''' FillProperties and FillRs overloads only ever read or write its first row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set by GetRecord when no record is found, and by IsValid, which builds it from one resource
    ''' message per failed check, each followed by "|".
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Data-access object created with each instance; it serves every database call made by this
    ''' class.
    ''' </summary>
    Private mvarObjData As New CBSData.dPDCTransactionDet

    Private Dim mvarSrNo As Integer
    Private Dim mvarPDCAuto As Integer
    Private Dim mvarChequeNo As Integer
    ''' <summary>
    ''' Typed as Object so it can be passed through GetDateFromDB and GetDateForDB for conversion to
    ''' and from the database value.
    ''' </summary>
    Private Dim mvarChequeDate As Object
    Private Dim mvarAmount As Decimal
    Private Dim mvarParticulars As String

    ''' <summary>
    ''' Zero means no status: FillProperties reads a null column as 0, and FillRs writes any value
    ''' of 0 or below back as DBNull.
    ''' </summary>
    Private Dim mvarStatus As Integer
    Private Dim mvarReason As String
    Private Dim mvarCorrDate As Object
    ''' <summary>
    ''' Like Status, ReturnOpr and ReturnSpr use 0 for a null column in both directions, so a value
    ''' of -1 is saved as DBNull and reads back as 0.
    ''' </summary>
    Private Dim mvarReturnOpr As Integer
    Private Dim mvarReturnSpr As Integer

#End Region

#Region "** Class Properties (Private) "
    'All private properties here ...
    Private ReadOnly Property objData() As CBSData.dPDCTransactionDet
        Get
            Return mvarObjData
        End Get
    End Property

#End Region

#Region "** Class Properties (Public) "
    'All public properties here ...

    Public Property SrNo() As Integer
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Integer)
            mvarSrNo = Value
        End Set
    End Property

    Public Property PDCAuto() As Integer
        Get
            PDCAuto = mvarPDCAuto
        End Get
        Set(ByVal Value As Integer)
            mvarPDCAuto = Value
        End Set
    End Property

    Public Property ChequeNo() As Integer
        Get
            ChequeNo = mvarChequeNo
        End Get
        Set(ByVal Value As Integer)
            mvarChequeNo = Value
        End Set
    End Property

    Public Property ChequeDate() As Object
        Get
            ChequeDate = mvarChequeDate
        End Get
        Set(ByVal Value As Object)
            mvarChequeDate = Value
        End Set
    End Property

    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property

    Public Property Reason() As String
        Get
            Reason = mvarReason
        End Get
        Set(ByVal Value As String)
            mvarReason = Value
        End Set
    End Property

    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(ByVal Value As Object)
            mvarCorrDate = Value
        End Set
    End Property

    Public Property ReturnOpr() As Integer
        Get
            ReturnOpr = mvarReturnOpr
        End Get
        Set(ByVal Value As Integer)
            mvarReturnOpr = Value
        End Set
    End Property

    Public Property ReturnSpr() As Integer
        Get
            ReturnSpr = mvarReturnSpr
        End Get
        Set(ByVal Value As Integer)
            mvarReturnSpr = Value
        End Set
    End Property
#End Region

    '<begin 12/02/2002 1109>
    'Functional changes brought.
    'Internal/public interface changed.

#Region "** Class Methods (Private) "
    'All private methods here ...

    'To fill data from Recordset to class properties.
    Private Sub FillProperties()

        Try
            'Exit if Recordset is not initialised appropriately
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            'Fill all properties from DB values
            FillProperties(rsMain.Rows(0))

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    'Fill same class properties with record selected in given DataRow
    Friend Sub FillProperties(ByVal dr As DataRow)

        Try
            If IsNothing(dr) Then Exit Sub

            ' These four columns are assigned with no null check, so a DBNull in any of them
            ' fails the conversion and is rethrown through LANVOVEXError.
            PDCAuto = dr("PDCAuto")
            SrNo = dr("SrNo")
            ChequeNo = dr("ChequeNo")
            ChequeDate = GetDateFromDB(dr("ChequeDate"))
            Amount = dr("Amount")
            Particulars = dr("Particulars").ToString

            ' Calling ToString on a DBNull gives an empty string, and FillRs turns an empty or
            ' blank string back into DBNull, so a null Reason or Particulars survives a round
            ' trip.
            Reason = dr("Reason").ToString

            If dr.IsNull("Status") Then
                Status = 0
            Else
                ' CShort narrows the stored value before it widens back into the Integer property,
                ' so a stored value outside the Short range raises an error here that is rethrown
                ' through LANVOVEXError.
                Status = CShort(dr("Status"))
            End If

            CorrDate = GetDateFromDB(dr("CorrDate"))
            If dr.IsNull("ReturnOpr") Then
                ReturnOpr = 0
            Else
                ReturnOpr = dr("ReturnOpr")
            End If

            If dr.IsNull("ReturnSpr") Then
                ReturnSpr = 0
            Else
                ReturnSpr = dr("ReturnSpr")
            End If


            '<end 12/02/2002 1109>

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    'To fill data from class properties to recordset with current values.
    Private Sub FillRs()

        Try
            'Exit if Recordset is not initialised appropriately
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub

            'Fill the record from property values
            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    'Fill Current class property values to given DataRow
    Friend Sub FillRs(ByVal dr As DataRow)

        Try
            If IsNothing(dr) Then Exit Sub

            dr("PDCAuto") = PDCAuto
            dr("SrNo") = SrNo
            dr("ChequeNo") = ChequeNo
            ' Dates go through GetDateForDB, which mirrors the GetDateFromDB conversion used when
            ' reading.
            dr("ChequeDate") = GetDateForDB(ChequeDate)
            dr("Amount") = Amount
            ' Values are trimmed before saving, so "  note " is stored as "note", and a value of
            ' only spaces is stored as DBNull.
            If IsNothing(Particulars) OrElse Particulars.Trim.Length = 0 Then
                dr("Particulars") = DBNull.Value
            Else
                dr("Particulars") = Particulars.Trim
            End If
            ' A value of 0 or below is stored as DBNull, which matches the way FillProperties
            ' reads a null Status as 0.
            If Status <= 0 Then
                dr("Status") = System.DBNull.Value
            Else
                dr("Status") = Status
            End If
            If IsNothing(Reason) OrElse Reason.Trim.Length = 0 Then
                dr("Reason") = DBNull.Value
            Else
                dr("Reason") = Reason.Trim
            End If
            dr("CorrDate") = GetDateForDB(CorrDate)
            If ReturnOpr <= 0 Then
                dr("ReturnOpr") = DBNull.Value
            Else
                dr("ReturnOpr") = ReturnOpr
            End If
            If ReturnSpr <= 0 Then
                dr("ReturnSpr") = DBNull.Value
            Else
                dr("ReturnSpr") = ReturnSpr
            End If

            '<end 12/02/2002 1109>

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    'To validate field values of a record of the property.
    Private Function IsValid() As Boolean

        ' The result stays False unless the final check finds that no message was added.
        IsValid = False
        Try
            ' ErrorStr is reset first, so it only holds messages from this call.
            ErrorStr = ""
            ' Every check runs, even after one fails, so all messages are gathered. For example,
            ' ChequeNo 0 with Amount 0 gives ErrorStr "<Trn0596 text>|<Trn0598 text>|".
            If PDCAuto <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0595") & "|"
            End If
            If ChequeNo <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0596") & "|"
            End If
            If IsDateNull(ChequeDate) Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0597") & "|"
            End If
            If Amount <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0598") & "|"
            End If

            If ErrorStr.Trim.Length = 0 Then IsValid = True

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "IsValid", gModuleName)
        End Try

    End Function
#End Region

#Region "** Class Methods (Public) "
    'All public methods here ...

    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pSrNo As Integer) As Boolean

        Try
            ' rsMain is replaced by whatever the data layer returns, even when that result is
            ' empty or Nothing.
            rsMain = objData.GetRecord(pAutoNo, pSrNo) '<24/04/2003 1433 clsPDCTransactionDet-001-1.UPG>

            ' No match sets ErrorStr to the not-found message and leaves the properties holding
            ' their earlier values.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ' CHECK IF RECORD EXISTS
                '<05/02/2004 1351 clsPDCTransactionDet-001-21>
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")  '<24/04/2003 1433 clsPDCTransactionDet-001-3.UPG>
                Return False
            End If

            ' Copies the first returned row into the properties. Any further rows are ignored.
            FillProperties()
            Return True

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' In update mode this writes the current properties onto the row from an earlier GetRecord. If
    ''' no row is loaded, FillRs writes nothing, and the data layer is handed the unchanged table.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            InsertUpdateRecord = False

            ' This makes sure a table exists, so the update path has something to pass to the data
            ' layer.
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain through GetRecord with keys 0 and 0, so the row added next takes
                ' its columns from the returned table. GetRecord's False result and its ErrorStr
                ' are ignored here.
                GetRecord(0, 0)
                ' When the reloaded table is empty, this new row becomes Rows(0), which is the row
                ' FillRs writes next.
                rsMain.Rows.Add(rsMain.NewRow)
                ' Resetting Status to 0 makes FillRs store DBNull for a new record's status.
                Status = 0
            End If

            FillRs() 'transfer current property values to the record

            ' The whole table, with its added or changed row, is passed to the data layer in one
            ' call.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord = True Then
                'Refill the same record back
                FillProperties()
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    Public Function GetList(ByVal pAutoNo As Long) As DataTable

        ' The result defaults to Nothing before the data-layer call. The catch block always
        ' rethrows, so that default never reaches a caller on failure.
        GetList = Nothing
        Try
            GetList = objData.GetList(pAutoNo)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetList", gModuleName)
        End Try

    End Function

    Public Function GetListForReturnMaring(ByVal pAutoNo As Long) As DataTable

        GetListForReturnMaring = Nothing
        Try
            ' Pass-through to the data layer with the same parent key. The returned table is not
            ' copied into any property.
            GetListForReturnMaring = objData.GetListForReturnMaring(pAutoNo)

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetListForReturnMaring", gModuleName)
        End Try

    End Function

#End Region


End Class
