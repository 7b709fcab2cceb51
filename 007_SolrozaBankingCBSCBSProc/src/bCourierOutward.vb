' Holds one outward courier consignment, keyed by courier code and POD number, as a business
' object over the data-layer class dCourierOutward. GetRecord loads the matching table into rsMain
' and copies row 0 into the properties, turning nulls into zero, False or empty text. FillRs does
' the reverse when saving, turning blank text and zero or negative numbers back into DBNull.
' IsValid checks the current values against the courier, courier-branch and customer masters and
' collects every failure in ErrorStr. InsertUpdateRecord does not call IsValid, so validation is a
' separate step. An update needs a prior successful GetRecord on the same instance, and an insert
' refuses a key that already exists.
Option Strict Off
Option Explicit On

Imports iCBSCommon.Common
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bCourierOutward
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCourierOutward"
    ''' <summary>
    ''' Table from the last GetRecord. Only row 0 is read or written, and it stays between calls,
    ''' which is what lets an update save the row that was loaded.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' IsValid fills this with messages, each followed by a '|'. GetRecord and InsertUpdateRecord
    ''' set a single message. Only IsValid clears it, and a successful call leaves any earlier text
    ''' in place.
    ''' </summary>
    Public ErrorStr As String
    Private mobjData As New CBSData.dCourierOutward

    Private ReadOnly Property objData() As CBSData.dCourierOutward
        Get
            objData = mobjData
        End Get
    End Property

    ''' <summary>
    ''' CourierCode and PODNo together form the key used by GetRecord, RecordExists, DeleteRecord
    ''' and the duplicate check on insert.
    ''' </summary>
    Private mvarCourierCode As Integer
    Private mvarPODNo As Integer
    ''' <summary>
    ''' IsValid checks BrCode against the courier-branch master together with CourierCode.
    ''' BranchCode is saved and loaded but not validated here.
    ''' </summary>
    Private mvarBrCode As Integer
    Private mvarBranchCode As Integer
    ''' <summary>
    ''' This and the other date fields declared without a type are Objects. They are filled through
    ''' GetDateFromDB and written through GetDateForDB, so they hold whatever those helpers produce.
    ''' </summary>
    Private mvarBookingDate
    Private mvarOrigin As String
    Private mvarDestination As String
    ''' <summary>
    ''' IsValid passes only when this names an existing customer. The consignee name and address
    ''' fields are stored separately and are not filled from that customer here.
    ''' </summary>
    Private mvarConsigneeCustNo As Integer
    Private mvarConsigneeName As String
    Private mvarConsigneeAdd1 As String
    Private mvarConsigneeAdd2 As String
    Private mvarConsigneeCity As String
    Private mvarConsigneePin As String
    Private mvarBookedBy As String
    Private mvarCouriertype As Short
    Private mvarNoOfPcs As Integer
    ''' <summary>
    ''' KGS and Gms are separate columns, and neither is derived from the other. FillRs writes
    ''' either one as DBNull when it is zero or negative.
    ''' </summary>
    Private mvarKGS As Decimal
    Private mvarGms As Decimal
    ''' <summary>
    ''' Saved as 1 or 0 rather than as a Boolean. A null column reads back as False.
    ''' </summary>
    Private mvarInsurance As Boolean
    Private mvarCourierChrges As Decimal
    Private mvarEntryOpr As Integer
    Private mvarEntryNode As Integer
    Private mvarEntryDate
    ''' <summary>
    ''' InsertUpdateRecord sets this to 0 on insert, and FillRs writes zero or negative as DBNull,
    ''' so new rows store a null status.
    ''' </summary>
    Private mvarStatus As Short
    Private mvarReceivedDate
    Private mvarReceivedBy As String
    Private mvarReturnDate
    Private mvarReturnReason As String
    Private mvarCorrDate
    Private mvarCorrOpr As Integer
    Private mvarCorrNode As Integer

    Public Property CourierCode() As Integer
        Get
            CourierCode = mvarCourierCode
        End Get
        Set(value As Integer)
            mvarCourierCode = value
        End Set
    End Property

    Public Property PODNo() As Integer
        Get
            PODNo = mvarPODNo
        End Get
        Set(value As Integer)
            mvarPODNo = value
        End Set
    End Property

    Public Property BrCode() As Integer
        Get
            BrCode = mvarBrCode
        End Get
        Set(value As Integer)
            mvarBrCode = value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property BookingDate() As Object
        Get
            BookingDate = mvarBookingDate
        End Get
        Set(value As Object)
            mvarBookingDate = value
        End Set
    End Property

    Public Property Origin() As String
        Get
            Origin = mvarOrigin
        End Get
        Set(value As String)
            mvarOrigin = value
        End Set
    End Property

    Public Property Destination() As String
        Get
            Destination = mvarDestination
        End Get
        Set(value As String)
            mvarDestination = value
        End Set
    End Property

    Public Property ConsigneeCustNo() As Integer
        Get
            ConsigneeCustNo = mvarConsigneeCustNo
        End Get
        Set(value As Integer)
            mvarConsigneeCustNo = value
        End Set
    End Property

    Public Property ConsigneeName() As String
        Get
            ConsigneeName = mvarConsigneeName
        End Get
        Set(value As String)
            mvarConsigneeName = value
        End Set
    End Property

    Public Property ConsigneeAdd1() As String
        Get
            ConsigneeAdd1 = mvarConsigneeAdd1
        End Get
        Set(value As String)
            mvarConsigneeAdd1 = value
        End Set
    End Property

    Public Property ConsigneeAdd2() As String
        Get
            ConsigneeAdd2 = mvarConsigneeAdd2
        End Get
        Set(value As String)
            mvarConsigneeAdd2 = value
        End Set
    End Property

    Public Property ConsigneeCity() As String
        Get
            ConsigneeCity = mvarConsigneeCity
        End Get
        Set(value As String)
            mvarConsigneeCity = value
        End Set
    End Property

    Public Property ConsigneePin() As String
        Get
            ConsigneePin = mvarConsigneePin
        End Get
        Set(value As String)
            mvarConsigneePin = value
        End Set
    End Property

    Public Property BookedBy() As String
        Get
            BookedBy = mvarBookedBy
        End Get
        Set(value As String)
            mvarBookedBy = value
        End Set
    End Property

    Public Property Couriertype() As Short
        Get
            Couriertype = mvarCouriertype
        End Get
        Set(value As Short)
            mvarCouriertype = value
        End Set
    End Property

    Public Property NoOfPcs() As Integer
        Get
            NoOfPcs = mvarNoOfPcs
        End Get
        Set(value As Integer)
            mvarNoOfPcs = value
        End Set
    End Property

    Public Property KGS() As Decimal
        Get
            KGS = mvarKGS
        End Get
        Set(value As Decimal)
            mvarKGS = value
        End Set
    End Property

    Public Property Gms() As Decimal
        Get
            Gms = mvarGms
        End Get
        Set(value As Decimal)
            mvarGms = value
        End Set
    End Property

    Public Property Insurance() As Boolean
        Get
            Insurance = mvarInsurance
        End Get
        Set(value As Boolean)
            mvarInsurance = value
        End Set
    End Property

    Public Property CourierChrges() As Decimal
        Get
            CourierChrges = mvarCourierChrges
        End Get
        Set(value As Decimal)
            mvarCourierChrges = value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(value As Integer)
            mvarEntryOpr = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(value As Short)
            mvarStatus = value
        End Set
    End Property

    Public Property ReceivedDate() As Object
        Get
            ReceivedDate = mvarReceivedDate
        End Get
        Set(value As Object)
            mvarReceivedDate = value
        End Set
    End Property

    Public Property ReceivedBy() As String
        Get
            ReceivedBy = mvarReceivedBy
        End Get
        Set(value As String)
            mvarReceivedBy = value
        End Set
    End Property

    Public Property ReturnDate() As Object
        Get
            ReturnDate = mvarReturnDate
        End Get
        Set(value As Object)
            mvarReturnDate = value
        End Set
    End Property

    Public Property ReturnReason() As String
        Get
            ReturnReason = mvarReturnReason
        End Get
        Set(value As String)
            mvarReturnReason = value
        End Set
    End Property

    Public Property CorrDate() As Object
        Get
            CorrDate = mvarCorrDate
        End Get
        Set(value As Object)
            mvarCorrDate = value
        End Set
    End Property

    Public Property CorrOpr() As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(value As Integer)
            mvarCorrOpr = value
        End Set
    End Property

    Public Property CorrNode() As Integer
        Get
            CorrNode = mvarCorrNode
        End Get
        Set(value As Integer)
            mvarCorrNode = value
        End Set
    End Property

    Private Sub FillProperties()
        Try

            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Assigns through the public properties rather than the fields, with the same effect, since
    ''' the setters only store the value.
    ''' </summary>
    Private Sub FillProperties(dr As DataRow)
        Try

            If IsNothing(dr) = True Then Exit Sub
            ' The key and branch columns and ConsigneeCustNo are read without a null check. A
            ' DBNull in any of them makes the implicit numeric conversion throw, and the failure
            ' is rethrown through LANVOVEXError.
            CourierCode = dr("CourierCode")
            PODNo = dr("PODNo")
            BrCode = dr("BrCode")
            BranchCode = dr("BranchCode")
            BookingDate = GetDateFromDB(dr("BookingDate"))
            ' Text columns go through ToString, so a DBNull arrives as an empty string. FillRs
            ' turns that back into DBNull, so a null column stays null across a load and a save.
            Origin = dr("Origin").ToString
            Destination = dr("Destination").ToString
            ConsigneeCustNo = dr("ConsigneeCustNo")
            ConsigneeName = dr("ConsigneeName").ToString
            ConsigneeAdd1 = dr("ConsigneeAdd1").ToString
            ConsigneeAdd2 = dr("ConsigneeAdd2").ToString
            ConsigneeCity = dr("ConsigneeCity").ToString
            ConsigneePin = dr("ConsigneePin").ToString
            BookedBy = dr("BookedBy").ToString
            ' Each nullable number reads as 0, and Insurance as False, when its column is null.
            ' For example, a null KGS loads as 0, and because FillRs stores 0 or less as DBNull,
            ' it saves back as null rather than 0.
            If dr.IsNull("Couriertype") = True Then
                Couriertype = 0
            Else
                Couriertype = CInt(dr("Couriertype"))
            End If
            If dr.IsNull("NoOfPcs") = True Then
                NoOfPcs = 0
            Else
                NoOfPcs = dr("NoOfPcs")
            End If
            If dr.IsNull("KGS") = True Then
                KGS = 0
            Else
                KGS = dr("KGS")
            End If
            If dr.IsNull("Gms") = True Then
                Gms = 0
            Else
                Gms = dr("Gms")
            End If
            If dr.IsNull("Insurance") = True Then
                Insurance = False
            Else
                Insurance = dr("Insurance")
            End If
            If dr.IsNull("CourierChrges") = True Then
                CourierChrges = 0
            Else
                CourierChrges = dr("CourierChrges")
            End If
            If dr.IsNull("EntryOpr") = True Then
                EntryOpr = 0
            Else
                EntryOpr = dr("EntryOpr")
            End If
            If dr.IsNull("EntryNode") = True Then
                EntryNode = 0
            Else
                EntryNode = dr("EntryNode")
            End If
            EntryDate = GetDateFromDB(dr("EntryDate"))
            If dr.IsNull("Status") = True Then
                Status = 0
            Else
                Status = CInt(dr("Status"))
            End If
            ReceivedDate = GetDateFromDB(dr("ReceivedDate"))
            ReceivedBy = dr("ReceivedBy").ToString
            ReturnDate = GetDateFromDB(dr("ReturnDate"))
            ReturnReason = dr("ReturnReason").ToString
            CorrDate = GetDateFromDB(dr("CorrDate"))
            If dr.IsNull("CorrOpr") = True Then
                CorrOpr = 0
            Else
                CorrOpr = dr("CorrOpr")
            End If
            If dr.IsNull("CorrNode") = True Then
                CorrNode = 0
            Else
                CorrNode = dr("CorrNode")
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the inverse of FillProperties, with one rule added: absent values are written as
    ''' DBNull. Text counts as absent when it is Nothing or only whitespace. Numbers count as absent
    ''' when they are zero or negative.
    ''' </summary>
    Private Sub FillRs(dr As DataRow)
        Try

            If IsNothing(dr) = True Then Exit Sub
            ' The key columns, BrCode, BranchCode and ConsigneeCustNo are written as they stand.
            ' Zero or negative values reach the row without the DBNull rule used below.
            dr("CourierCode") = CourierCode
            dr("PODNo") = PODNo
            dr("BrCode") = BrCode
            dr("BranchCode") = BranchCode
            dr("BookingDate") = GetDateForDB(BookingDate)
            ' OrElse short-circuits, so Trim is only called on a string that is not Nothing. For
            ' example, an Origin of three spaces is written as DBNull, while ' A1 ' is stored with
            ' its spaces kept.
            If IsNothing(Origin) = True OrElse Origin.Trim.Length = 0 Then
                dr("Origin") = DBNull.Value
            Else
                dr("Origin") = Origin
            End If
            If IsNothing(Destination) = True OrElse Destination.Trim.Length = 0 Then
                dr("Destination") = DBNull.Value
            Else
                dr("Destination") = Destination
            End If
            dr("ConsigneeCustNo") = ConsigneeCustNo
            If IsNothing(ConsigneeName) = True OrElse ConsigneeName.Trim.Length = 0 Then
                dr("ConsigneeName") = DBNull.Value
            Else
                dr("ConsigneeName") = ConsigneeName
            End If
            If IsNothing(ConsigneeAdd1) = True OrElse ConsigneeAdd1.Trim.Length = 0 Then
                dr("ConsigneeAdd1") = DBNull.Value
            Else
                dr("ConsigneeAdd1") = ConsigneeAdd1
            End If
            If IsNothing(ConsigneeAdd2) = True OrElse ConsigneeAdd2.Trim.Length = 0 Then
                dr("ConsigneeAdd2") = DBNull.Value
            Else
                dr("ConsigneeAdd2") = ConsigneeAdd2
            End If
            If IsNothing(ConsigneeCity) = True OrElse ConsigneeCity.Trim.Length = 0 Then
                dr("ConsigneeCity") = DBNull.Value
            Else
                dr("ConsigneeCity") = ConsigneeCity
            End If
            If IsNothing(ConsigneePin) = True OrElse ConsigneePin.Trim.Length = 0 Then
                dr("ConsigneePin") = DBNull.Value
            Else
                dr("ConsigneePin") = ConsigneePin
            End If
            If IsNothing(BookedBy) = True OrElse BookedBy.Trim.Length = 0 Then
                dr("BookedBy") = DBNull.Value
            Else
                dr("BookedBy") = BookedBy
            End If
            ' A negative Couriertype such as -1 is stored as DBNull, just like 0, so it loads back
            ' as 0 rather than -1. A value of 2 is stored as 2.
            If Couriertype <= 0 Then
                dr("Couriertype") = DBNull.Value
            Else
                dr("Couriertype") = Couriertype
            End If
            If NoOfPcs <= 0 Then
                dr("NoOfPcs") = DBNull.Value
            Else
                dr("NoOfPcs") = NoOfPcs
            End If
            If KGS <= 0 Then
                dr("KGS") = DBNull.Value
            Else
                dr("KGS") = KGS
            End If
            If Gms <= 0 Then
                dr("Gms") = DBNull.Value
            Else
                dr("Gms") = Gms
            End If
            ' Insurance is the one Boolean and is never written as DBNull. True becomes 1 and
            ' False becomes 0, so a null Insurance column that loaded as False saves back as 0.
            If Insurance = True Then
                dr("Insurance") = 1
            Else
                dr("Insurance") = 0
            End If
            If CourierChrges <= 0 Then
                dr("CourierChrges") = DBNull.Value
            Else
                dr("CourierChrges") = CourierChrges
            End If
            If EntryOpr <= 0 Then
                dr("EntryOpr") = DBNull.Value
            Else
                dr("EntryOpr") = EntryOpr
            End If
            If EntryNode <= 0 Then
                dr("EntryNode") = DBNull.Value
            Else
                dr("EntryNode") = EntryNode
            End If
            dr("EntryDate") = GetDateForDB(EntryDate)
            ' InsertUpdateRecord sets Status to 0 before FillRs on insert, so an inserted row
            ' takes this branch.
            If Status <= 0 Then
                dr("Status") = DBNull.Value
            Else
                dr("Status") = Status
            End If
            dr("ReceivedDate") = GetDateForDB(ReceivedDate)
            If IsNothing(ReceivedBy) = True OrElse ReceivedBy.Trim.Length = 0 Then
                dr("ReceivedBy") = DBNull.Value
            Else
                dr("ReceivedBy") = ReceivedBy
            End If
            dr("ReturnDate") = GetDateForDB(ReturnDate)
            If IsNothing(ReturnReason) = True OrElse ReturnReason.Trim.Length = 0 Then
                dr("ReturnReason") = DBNull.Value
            Else
                dr("ReturnReason") = ReturnReason
            End If
            dr("CorrDate") = GetDateForDB(CorrDate)
            If CorrOpr <= 0 Then
                dr("CorrOpr") = DBNull.Value
            Else
                dr("CorrOpr") = CorrOpr
            End If
            If CorrNode <= 0 Then
                dr("CorrNode") = DBNull.Value
            Else
                dr("CorrNode") = CorrNode
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Resets ErrorStr, then runs every check without stopping at the first failure, appending each
    ''' failure message followed by '|'. A separator is appended with every message, so ErrorStr is
    ''' non-empty whenever any check fails, and the result is True only when none did. For example,
    ''' with PODNo 0, NoOfPcs 0 and everything else valid, ErrorStr holds two messages, each ending
    ''' in '|', and the result is False.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objCourierBranchMaster As bCourierBranchMaster
        Dim objCourierMaster As bCourierMaster
        Dim objCustomer As bCustomer
        IsValid = False
        Try

            ErrorStr = ""
            objCourierMaster = New bCourierMaster
            ' The courier-branch lookup runs only after the courier itself is found, so an unknown
            ' CourierCode yields one message, not two.
            If objCourierMaster.GetRecord(CourierCode) = False Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0600") & "|"
            Else
                objCourierBranchMaster = New bCourierBranchMaster
                If objCourierBranchMaster.GetRecord(BrCode, CourierCode, Nothing) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0601") & "|"
                End If
            End If
            If PODNo <= 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0602") & "|"
            If IsDateNull(BookingDate) = True Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0603") & "|"
            If IsNothing(Origin) = True OrElse Origin.Trim.Length = 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0604") & "|"
            If IsNothing(Destination) = True OrElse Destination.Trim.Length = 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0605") & "|"
            ' The customer lookup is skipped for a zero or negative number, which already gets its
            ' own message.
            If ConsigneeCustNo <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0606") & "|"
            Else
                objCustomer = New bCustomer
                If objCustomer.GetRecord(ConsigneeCustNo) = False Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0607") & "|"
                End If
            End If
            If IsNothing(ConsigneeName) = True OrElse ConsigneeName.Trim.Length = 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0608") & "|"
            If NoOfPcs <= 0 Then ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0609") & "|"

            If ErrorStr.Trim.Length = 0 Then IsValid = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            ' Run in Finally, so the master objects are released whether the checks finished or
            ' threw.
            objCourierMaster = Nothing
            objCourierBranchMaster = Nothing
            objCustomer = Nothing
        End Try
    End Function

    ''' <summary>
    ''' On success, every property is overwritten from row 0 of the result. On a missing or empty
    ''' result, the properties keep their earlier values, ErrorStr gets the not-found message and
    ''' the result is False.
    ''' </summary>
    Public Function GetRecord(pCourierCode As Integer, pPODNo As Integer) As Boolean
        Try

            rsMain = objData.GetRecord(pCourierCode, pPODNo)
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                GetRecord = False
            Else
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(UpdateMode As DataUpdateEnum) As Boolean
        Try

            ' In update mode without an earlier GetRecord, the code works on this empty table.
            ' FillRs finds no row and writes nothing, so the data layer receives a table with no
            ' rows.
            If IsNothing(rsMain) = True Then rsMain = New DataTable()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' An existing pair of courier code and POD number stops the insert with a message.
                ' Exit Function leaves the result at its default of False.
                If RecordExists(CourierCode, PODNo) = True Then
                    ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0610")
                    Exit Function
                Else
                    ' Replaces rsMain with the lookup for key (0, 0) and leaves ErrorStr holding
                    ' the not-found message when nothing matches. In that case the row added next
                    ' is row 0, the one FillRs fills from the properties. If the lookup returns
                    ' Nothing, the next line throws and the failure is rethrown through
                    ' LANVOVEXError.
                    GetRecord(0, 0)
                    rsMain.Rows.Add(rsMain.NewRow())
                    ' Set after GetRecord, overriding any value the caller gave, so FillRs saves a
                    ' new consignment with a null Status.
                    Status = 0
                End If
            End If
            FillRs()
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer directly and leaves rsMain, the properties and ErrorStr untouched.
    ''' </summary>
    Public Function RecordExists(pCourierCode As Integer, pPODNo As Integer) As Boolean
        RecordExists = False
        Try

            RecordExists = objData.RecordExists(pCourierCode, pPODNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordExists", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the given key through the data layer only. rsMain and the properties keep
    ''' whatever was loaded before.
    ''' </summary>
    Public Function DeleteRecord(pCourierCode As Integer, pPODNo As Integer) As Boolean
        DeleteRecord = False
        Try

            DeleteRecord = objData.DeleteRecord(pCourierCode, pPODNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function

End Class
