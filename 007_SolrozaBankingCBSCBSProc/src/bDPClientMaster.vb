' Holds one client master record, keyed by DPID and ClientID, as a set of properties, and moves it
' to and from a DataTable that dDPClientMaster supplies and saves. The loaded table in rsMain is
' shared state: a GetRecord method fills it and the properties, and InsertUpdateRecord later
' copies the properties back into its first row through FillRs before the save. An update first
' logs each changed field to bChangeHistory under a new batch number. The Authorised column then
' records which step is waiting: 0 after an insert, 2 after a logged update and 3 after a close
' request. Pass and Reject re-read the row by AutoNo to finish that step, and Reject also writes
' the logged old values back into a rejected correction.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


''' <summary>
''' Holds a single record at a time. The same instance must be used to load, edit and save, because
''' InsertUpdateRecord in Update mode writes into the row that an earlier GetRecord call left in
''' rsMain, and RecordChanges compares the edited properties against that same row.
''' </summary>
Public Class bDPClientMaster
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed with the method name to LANVOVEXError in each Catch block below, so a
    ''' rethrown error carries this class and the method it came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bDPClientMaster"

    ''' <summary>
    ''' Last table returned by the data layer. The four lookup methods replace it, FillProperties
    ''' reads its first row, FillRs writes into that row, and InsertUpdateRecord hands the whole
    ''' table back to dDPClientMaster. RecordChanges treats this row as the stored version of the
    ''' record, so it must not be reloaded between the load and the save of an edit.
    ''' </summary>
    Dim rsMain As DataTable

    ''' <summary>
    ''' Message text for the caller when a method returns False. IsValid builds it as a list with a
    ''' pipe after each message, e.g. two failed checks give "msgA|msgB|"; the lookups, Pass and
    ''' Reject set a single message instead.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Row number read from the Auto column. Pass, Reject, every change-history entry and the
    ''' correction-batch lookup find the record by this number rather than by DPID and ClientID.
    ''' </summary>
    Private mvarAutoNo As Integer
    Private mvarDPID As String
    Private mvarClientID As Long
    Private mvarClientType As Short
    Private mvarClientSubType As Short
    Private mvarClientName As String
    ''' <summary>
    ''' Dates are held as Object so that Nothing can stand for a null column; FillProperties stores
    ''' Nothing for DBNull and a Date otherwise, and FillRs passes each date through GetDateForDB on
    ''' the way back.
    ''' </summary>
    Private mvarActivationDate As Object
    Private mvarCategory As Integer
    Private mvarFatherName As String
    Private mvarShortName As String
    Private mvarAdd1 As String
    Private mvarAdd2 As String
    Private mvarAdd3 As String
    Private mvarCity As String
    Private mvarPin As String
    Private mvarGender As Short
    Private mvarPhone1 As String
    Private mvarPhone2 As String
    Private mvarCellPhone As String
    Private mvarFaxNo As String
    Private mvarEmailID As String
    Private mvarPAN As String
    Private mvarBirthDate As Object
    Private mvarSMSAlert As Boolean
    Private mvarOAdd1 As String
    Private mvarOAdd2 As String
    Private mvarOAdd3 As String
    Private mvarOCity As String
    Private mvarOPin As String
    Private mvarOPhone As String
    Private mvarOFax As String
    Private mvarOccupation As Integer
    Private mvarIsJoint As Boolean
    Private mvarJointName1 As String
    Private mvarJointBirthDate1 As Object
    Private mvarJointName2 As String
    Private mvarJointBirthDate2 As Object
    Private mvarIsNominee As Boolean
    Private mvarNomName As String
    Private mvarNomBirthDate As Object
    Private mvarNomRelation As Short
    Private mvarNAdd1 As String
    Private mvarNAdd2 As String
    Private mvarNAdd3 As String
    Private mvarNCity As String
    Private mvarNPin As String
    Private mvarPOAGiven As Boolean
    ''' <summary>
    ''' FillProperties assigns this field directly instead of going through the Password property;
    ''' FillRs writes the trimmed value back and stores DBNull when it is blank.
    ''' </summary>
    Private mvarPassword As String
    Private mvarBankAcType As Short
    Private mvarBankAcNo As String
    Private mvarBankName As String
    Private mvarBAdd1 As String
    Private mvarBAdd2 As String
    Private mvarBAdd3 As String
    Private mvarBCity As String
    Private mvarBPin As String
    Private mvarMICRCode As String
    Private mvarRBIRefNo As String
    Private mvarRBIApprovalDate As Object
    Private mvarSEBIRegNo As String
    Private mvarDocument1 As Integer
    Private mvarDocument2 As Integer
    Private mvarDocument3 As Integer
    ''' <summary>
    ''' Read as Short with 0 for a null column. FillRs stores DBNull for 0 or less; Pass sets the
    ''' row to 9 when it approves a closing step and Reject does so when it rejects a new entry.
    ''' </summary>
    Private mvarStatus As Short
    ''' <summary>
    ''' Step the record is waiting on. InsertUpdateRecord sets 0 on insert and 2 on a logged update,
    ''' CloseDPClientMaster sets 3, and Pass or Reject set 1 in the row; both refuse a record
    ''' already at 1.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarEntryOpr As Short
    Private mvarEntrySpr As Short
    Private mvarEntryNode As Short
    Private mvarEntryDate As Object
    Private mvarEntryAuthoNode As Short
    Private mvarEntryAuthoDate As Object
    Private mvarCorrOpr As Short
    Private mvarCorrSpr As Short
    Private mvarCorrNode As Short
    Private mvarCorrDate As Object
    Private mvarCorrAuthoNode As Short
    Private mvarCorrAuthoDate As Object
    Private mvarClosingOpr As Short
    Private mvarClosingSpr As Short
    Private mvarClosingNode As Short
    Private mvarClosingDate As Object
    Private mvarClosingAuthoNode As Short
    Private mvarClosingAuthoDate As Object
    Private mvarStatusReason As Integer
    Private mvarStatusChangeDate As Object

    ''' <summary>
    ''' Set by RecordChanges whenever a comparison logs an entry. If it is still False after all
    ''' comparisons, a ClientName entry is logged anyway, so a batch created there always holds at
    ''' least one entry.
    ''' </summary>
    Private bFieldsUpdated As Boolean
    ''' <summary>
    ''' Change-history batch number. RecordChanges draws a new one from bRunningNumbers for each
    ''' logged update; Pass and Reject replace it with the BatchId of the first row in the
    ''' correction list for this AutoNo before calling UpdateCorrectionBatch.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' When True, an Update runs RecordChanges first and sets Authorised to 2. CloseDPClientMaster
    ''' sets it to False and nothing in this class sets it back, so any later update through the
    ''' same instance also skips logging and keeps whatever Authorised value the caller holds.
    ''' </summary>
    Private blnRecordChanges As Boolean = True

    ''' <summary>
    ''' The description fields are written only by GetStatasticCodesDesc. Before it runs they are
    ''' Nothing; after it they are "" whenever the code is 0 or less or the lookup does not find the
    ''' code.
    ''' </summary>
    Private mvarClientTypeDesc As String
    Private mvarClientSubTypeDesc As String
    Private mvarCategoryDesc As String
    Private mvarOccupationDesc As String
    Private mvarNomRelationDesc As String
    Private mvarBankAcTypeDesc As String
    Private mvarDocument1Desc As String
    Private mvarDocument2Desc As String
    Private mvarDocument3Desc As String
    ''' <summary>
    ''' Customer number where 0 means none. FillProperties turns a null column into 0 and FillRs
    ''' turns 0 back into DBNull, so a record without one keeps its null through a load and save.
    ''' </summary>
    Private mvarCustNo As Integer
    ''' <summary>
    ''' Joint customer numbers are read and written only while IsJoint is True; otherwise
    ''' FillProperties sets them to 0 and FillRs stores DBNull in both columns.
    ''' </summary>
    Private mvarJointCust1 As Long
    Private mvarJointCust2 As Long
    ''' <summary>
    ''' Created in the constructor and exposed read-only through DPMaster. GetOtherDetails loads it
    ''' from DPID, so its contents reflect the DPID at the time of the last GetOtherDetails call,
    ''' not later changes to DPID.
    ''' </summary>
    Private mvarDPMaster As bDPMaster


    ''' <summary>
    ''' Settable so that Pass and Reject, which re-read the row by this number, can run on an
    ''' instance that holds only AutoNo and the supervisor fields. Each successful load overwrites
    ''' it from the Auto column.
    ''' </summary>
    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarAutoNo = value
        End Set
    End Property

    ''' <summary>
    ''' FillProperties upper-cases the stored value and FillRs trims and upper-cases it, so " ab12 "
    ''' is saved and reloaded as "AB12". FillRs calls Trim without a null test, so it must not be
    ''' Nothing at save time.
    ''' </summary>
    Public Property DPID() As String
        Get
            DPID = mvarDPID
        End Get
        Set(ByVal value As String)
            mvarDPID = value
        End Set
    End Property

    ''' <summary>
    ''' Together with DPID it is the key that GetRecord, RecordExists, CustRecordExists and
    ''' GetAutoNo look records up by; IsValid requires it to be above 0.
    ''' </summary>
    Public Property ClientID() As Long
        Get
            ClientID = mvarClientID
        End Get
        Set(ByVal value As Long)
            mvarClientID = value
        End Set
    End Property

    ''' <summary>
    ''' Required by IsValid to be above 0; a null column cannot be loaded because FillProperties
    ''' converts it with CShort without a null test.
    ''' </summary>
    Public Property ClientType() As Short
        Get
            ClientType = mvarClientType
        End Get
        Set(ByVal value As Short)
            mvarClientType = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike other codes, 0 or less is saved as 0 rather than DBNull, and a null column reads back
    ''' as 0.
    ''' </summary>
    Public Property ClientSubType() As Short
        Get
            ClientSubType = mvarClientSubType
        End Get
        Set(ByVal value As Short)
            mvarClientSubType = value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on save without a null test, so it must not be Nothing; IsValid rejects a blank
    ''' value. RecordChanges uses it for the fallback entry when no field changed.
    ''' </summary>
    Public Property ClientName() As String
        Get
            ClientName = mvarClientName
        End Get
        Set(ByVal value As String)
            mvarClientName = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing when the column is null. RecordChanges does not compare it, so a new activation date
    ''' is saved without a history entry.
    ''' </summary>
    Public Property ActivationDate() As Object
        Get
            ActivationDate = mvarActivationDate
        End Get
        Set(ByVal value As Object)
            mvarActivationDate = value
        End Set
    End Property

    ''' <summary>
    ''' Written to the row as it is, so 0 is stored as 0 rather than DBNull, unlike Occupation and
    ''' the document codes; a null column reads back as 0.
    ''' </summary>
    Public Property Category() As Integer
        Get
            Category = mvarCategory
        End Get
        Set(ByVal value As Integer)
            mvarCategory = value
        End Set
    End Property

    ''' <summary>
    ''' Optional strings like this one are trimmed and stored as DBNull when blank; RecordChanges
    ''' compares them ignoring case and surrounding spaces.
    ''' </summary>
    Public Property FatherName() As String
        Get
            FatherName = mvarFatherName
        End Get
        Set(ByVal value As String)
            mvarFatherName = value
        End Set
    End Property

    Public Property ShortName() As String
        Get
            ShortName = mvarShortName
        End Get
        Set(ByVal value As String)
            mvarShortName = value
        End Set
    End Property

    ''' <summary>
    ''' Because a blank value is stored as DBNull and DBNull reads back through ToString as "", a
    ''' value of "   " reloads as an empty string.
    ''' </summary>
    Public Property Add1() As String
        Get
            Add1 = mvarAdd1
        End Get
        Set(ByVal value As String)
            mvarAdd1 = value
        End Set
    End Property

    Public Property Add2() As String
        Get
            Add2 = mvarAdd2
        End Get
        Set(ByVal value As String)
            mvarAdd2 = value
        End Set
    End Property

    Public Property Add3() As String
        Get
            Add3 = mvarAdd3
        End Get
        Set(ByVal value As String)
            mvarAdd3 = value
        End Set
    End Property

    Public Property City() As String
        Get
            City = mvarCity
        End Get
        Set(ByVal value As String)
            mvarCity = value
        End Set
    End Property

    ''' <summary>
    ''' Held as text, so leading zeros survive; comparisons in RecordChanges are text comparisons
    ''' after Trim and ToUpper.
    ''' </summary>
    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal value As String)
            mvarPin = value
        End Set
    End Property

    ''' <summary>
    ''' FillRs stores 1 only for a value of 1 and 0 for anything else, so 2 would be saved as 0;
    ''' RecordChanges labels 0 as "Male" and any other value as "Female" in its log text.
    ''' </summary>
    Public Property Gender() As Short
        Get
            Gender = mvarGender
        End Get
        Set(ByVal value As Short)
            mvarGender = value
        End Set
    End Property

    Public Property Phone1() As String
        Get
            Phone1 = mvarPhone1
        End Get
        Set(ByVal value As String)
            mvarPhone1 = value
        End Set
    End Property

    Public Property Phone2() As String
        Get
            Phone2 = mvarPhone2
        End Get
        Set(ByVal value As String)
            mvarPhone2 = value
        End Set
    End Property

    ''' <summary>
    ''' IsValid requires this to be non-blank whenever SMSAlert is True.
    ''' </summary>
    Public Property CellPhone() As String
        Get
            CellPhone = mvarCellPhone
        End Get
        Set(ByVal value As String)
            mvarCellPhone = value
        End Set
    End Property

    Public Property FaxNo() As String
        Get
            FaxNo = mvarFaxNo
        End Get
        Set(ByVal value As String)
            mvarFaxNo = value
        End Set
    End Property

    Public Property EmailID() As String
        Get
            EmailID = mvarEmailID
        End Get
        Set(ByVal value As String)
            mvarEmailID = value
        End Set
    End Property

    ''' <summary>
    ''' Trimmed on save and blank becomes DBNull; no format check is made on it in this class.
    ''' </summary>
    Public Property PAN() As String
        Get
            PAN = mvarPAN
        End Get
        Set(ByVal value As String)
            mvarPAN = value
        End Set
    End Property

    ''' <summary>
    ''' Compared in RecordChanges through AreOldDateNewDateDiffer rather than directly, since either
    ''' side may be Nothing.
    ''' </summary>
    Public Property BirthDate() As Object
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal value As Object)
            mvarBirthDate = value
        End Set
    End Property

    ''' <summary>
    ''' Saved as 1 or 0, and a null column reads back as False.
    ''' </summary>
    Public Property SMSAlert() As Boolean
        Get
            SMSAlert = mvarSMSAlert
        End Get
        Set(ByVal value As Boolean)
            mvarSMSAlert = value
        End Set
    End Property

    ''' <summary>
    ''' The O-prefixed address and contact fields follow the same blank-to-DBNull rule as the main
    ''' address and are each logged separately when changed.
    ''' </summary>
    Public Property OAdd1() As String
        Get
            OAdd1 = mvarOAdd1
        End Get
        Set(ByVal value As String)
            mvarOAdd1 = value
        End Set
    End Property

    Public Property OAdd2() As String
        Get
            OAdd2 = mvarOAdd2
        End Get
        Set(ByVal value As String)
            mvarOAdd2 = value
        End Set
    End Property

    Public Property OAdd3() As String
        Get
            OAdd3 = mvarOAdd3
        End Get
        Set(ByVal value As String)
            mvarOAdd3 = value
        End Set
    End Property

    Public Property OCity() As String
        Get
            OCity = mvarOCity
        End Get
        Set(ByVal value As String)
            mvarOCity = value
        End Set
    End Property

    Public Property OPin() As String
        Get
            OPin = mvarOPin
        End Get
        Set(ByVal value As String)
            mvarOPin = value
        End Set
    End Property

    Public Property OPhone() As String
        Get
            OPhone = mvarOPhone
        End Get
        Set(ByVal value As String)
            mvarOPhone = value
        End Set
    End Property

    Public Property OFax() As String
        Get
            OFax = mvarOFax
        End Get
        Set(ByVal value As String)
            mvarOFax = value
        End Set
    End Property

    ''' <summary>
    ''' Codes of 0 or less mean not set: FillRs stores DBNull and FillProperties turns the null back
    ''' into 0. Its text comes from the statistics lookup in GetStatasticCodesDesc.
    ''' </summary>
    Public Property Occupation() As Integer
        Get
            Occupation = mvarOccupation
        End Get
        Set(ByVal value As Integer)
            mvarOccupation = value
        End Set
    End Property

    ''' <summary>
    ''' Controls all joint-holder fields: when False, FillRs nulls the joint columns whatever the
    ''' properties hold and FillProperties clears them on load. IsValid then requires only
    ''' JointName1.
    ''' </summary>
    Public Property IsJoint() As Boolean
        Get
            IsJoint = mvarIsJoint
        End Get
        Set(ByVal value As Boolean)
            mvarIsJoint = value
        End Set
    End Property

    ''' <summary>
    ''' Kept only while IsJoint is True; clearing IsJoint and saving erases the stored name.
    ''' </summary>
    Public Property JointName1() As String
        Get
            JointName1 = mvarJointName1
        End Get
        Set(ByVal value As String)
            mvarJointName1 = value
        End Set
    End Property

    ''' <summary>
    ''' Written through GetDateForDB only for joint records; otherwise the column is set to DBNull
    ''' directly.
    ''' </summary>
    Public Property JointBirthDate1() As Object
        Get
            JointBirthDate1 = mvarJointBirthDate1
        End Get
        Set(ByVal value As Object)
            mvarJointBirthDate1 = value
        End Set
    End Property

    Public Property JointName2() As String
        Get
            JointName2 = mvarJointName2
        End Get
        Set(ByVal value As String)
            mvarJointName2 = value
        End Set
    End Property

    Public Property JointBirthDate2() As Object
        Get
            JointBirthDate2 = mvarJointBirthDate2
        End Get
        Set(ByVal value As Object)
            mvarJointBirthDate2 = value
        End Set
    End Property

    ''' <summary>
    ''' Controls the nominee fields the same way IsJoint controls the joint ones. When True, IsValid
    ''' requires name, birth date, relation, first address line, city and pin.
    ''' </summary>
    Public Property IsNominee() As Boolean
        Get
            IsNominee = mvarIsNominee
        End Get
        Set(ByVal value As Boolean)
            mvarIsNominee = value
        End Set
    End Property

    ''' <summary>
    ''' Nominee string fields are trimmed on save and nulled together when IsNominee is False.
    ''' </summary>
    Public Property NomName() As String
        Get
            NomName = mvarNomName
        End Get
        Set(ByVal value As String)
            mvarNomName = value
        End Set
    End Property

    ''' <summary>
    ''' IsValid tests this with IsDateNull, so whatever that helper treats as empty counts as
    ''' missing.
    ''' </summary>
    Public Property NomBirthDate() As Object
        Get
            NomBirthDate = mvarNomBirthDate
        End Get
        Set(ByVal value As Object)
            mvarNomBirthDate = value
        End Set
    End Property

    ''' <summary>
    ''' Exposed as Integer over a Short field; with Option Strict Off a value outside the Short
    ''' range raises an overflow when it is assigned.
    ''' </summary>
    Public Property NomRelation() As Integer
        Get
            NomRelation = mvarNomRelation
        End Get
        Set(ByVal value As Integer)
            mvarNomRelation = value
        End Set
    End Property

    Public Property NAdd1() As String
        Get
            NAdd1 = mvarNAdd1
        End Get
        Set(ByVal value As String)
            mvarNAdd1 = value
        End Set
    End Property

    Public Property NAdd2() As String
        Get
            NAdd2 = mvarNAdd2
        End Get
        Set(ByVal value As String)
            mvarNAdd2 = value
        End Set
    End Property

    Public Property NAdd3() As String
        Get
            NAdd3 = mvarNAdd3
        End Get
        Set(ByVal value As String)
            mvarNAdd3 = value
        End Set
    End Property

    Public Property NCity() As String
        Get
            NCity = mvarNCity
        End Get
        Set(ByVal value As String)
            mvarNCity = value
        End Set
    End Property

    Public Property NPin() As String
        Get
            NPin = mvarNPin
        End Get
        Set(ByVal value As String)
            mvarNPin = value
        End Set
    End Property

    ''' <summary>
    ''' Saved as 1 or 0; RecordChanges logs a change with Yes or No in the description.
    ''' </summary>
    Public Property POAGiven() As Boolean
        Get
            POAGiven = mvarPOAGiven
        End Get
        Set(ByVal value As Boolean)
            mvarPOAGiven = value
        End Set
    End Property

    ''' <summary>
    ''' Read and written like any other optional string column; RecordChanges does not compare it,
    ''' so a new value is saved without a history entry.
    ''' </summary>
    Public Property Password() As String
        Get
            Password = mvarPassword
        End Get
        Set(ByVal value As String)
            mvarPassword = value
        End Set
    End Property

    ''' <summary>
    ''' GetStatasticCodesDesc names 1 "Saving" and 2 "Current"; FillRs stores DBNull for 0 or less,
    ''' and IsValid rejects those values.
    ''' </summary>
    Public Property BankAcType() As Short
        Get
            BankAcType = mvarBankAcType
        End Get
        Set(ByVal value As Short)
            mvarBankAcType = value
        End Set
    End Property

    ''' <summary>
    ''' Required by IsValid together with account type, bank name and MICRCode.
    ''' </summary>
    Public Property BankAcNo() As String
        Get
            BankAcNo = mvarBankAcNo
        End Get
        Set(ByVal value As String)
            mvarBankAcNo = value
        End Set
    End Property

    Public Property BankName() As String
        Get
            BankName = mvarBankName
        End Get
        Set(ByVal value As String)
            mvarBankName = value
        End Set
    End Property

    Public Property BAdd1() As String
        Get
            BAdd1 = mvarBAdd1
        End Get
        Set(ByVal value As String)
            mvarBAdd1 = value
        End Set
    End Property

    Public Property BAdd2() As String
        Get
            BAdd2 = mvarBAdd2
        End Get
        Set(ByVal value As String)
            mvarBAdd2 = value
        End Set
    End Property

    Public Property BAdd3() As String
        Get
            BAdd3 = mvarBAdd3
        End Get
        Set(ByVal value As String)
            mvarBAdd3 = value
        End Set
    End Property

    Public Property BCity() As String
        Get
            BCity = mvarBCity
        End Get
        Set(ByVal value As String)
            mvarBCity = value
        End Set
    End Property

    Public Property BPin() As String
        Get
            BPin = mvarBPin
        End Get
        Set(ByVal value As String)
            mvarBPin = value
        End Set
    End Property

    ''' <summary>
    ''' Required by IsValid; trimmed on save like the other bank fields.
    ''' </summary>
    Public Property MICRCode() As String
        Get
            MICRCode = mvarMICRCode
        End Get
        Set(ByVal value As String)
            mvarMICRCode = value
        End Set
    End Property

    ''' <summary>
    ''' Optional text, logged by RecordChanges when it changes ignoring case and spaces.
    ''' </summary>
    Public Property RBIRefNo() As String
        Get
            RBIRefNo = mvarRBIRefNo
        End Get
        Set(ByVal value As String)
            mvarRBIRefNo = value
        End Set
    End Property

    ''' <summary>
    ''' Written through GetDateForDB and compared with AreOldDateNewDateDiffer like the other dates.
    ''' </summary>
    Public Property RBIApprovalDate() As Object
        Get
            RBIApprovalDate = mvarRBIApprovalDate
        End Get
        Set(ByVal value As Object)
            mvarRBIApprovalDate = value
        End Set
    End Property

    ''' <summary>
    ''' Optional text; blank is stored as DBNull.
    ''' </summary>
    Public Property SEBIRegNo() As String
        Get
            SEBIRegNo = mvarSEBIRegNo
        End Get
        Set(ByVal value As String)
            mvarSEBIRegNo = value
        End Set
    End Property

    ''' <summary>
    ''' Document code turned into text by bDocumentMaster.GetDescription; 0 or less is saved as
    ''' DBNull and read back as 0.
    ''' </summary>
    Public Property Document1() As Integer
        Get
            Document1 = mvarDocument1
        End Get
        Set(ByVal value As Integer)
            mvarDocument1 = value
        End Set
    End Property

    Public Property Document2() As Integer
        Get
            Document2 = mvarDocument2
        End Get
        Set(ByVal value As Integer)
            mvarDocument2 = value
        End Set
    End Property

    Public Property Document3() As Integer
        Get
            Document3 = mvarDocument3
        End Get
        Set(ByVal value As Integer)
            mvarDocument3 = value
        End Set
    End Property

    ''' <summary>
    ''' A value of 9 is written by Pass and Reject into the row, not into this property, so it
    ''' appears here only after the record is loaded again.
    ''' </summary>
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Set by InsertUpdateRecord and CloseDPClientMaster before the save; Pass and Reject read the
    ''' stored column instead of this property.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property

    ''' <summary>
    ''' Operator and node columns are read with CInt and narrowed into Short properties, so a stored
    ''' value above 32767 raises an overflow that FillProperties rethrows.
    ''' </summary>
    Public Property EntryOpr() As Short
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal value As Short)
            mvarEntryOpr = value
        End Set
    End Property

    ''' <summary>
    ''' Pass refuses when this equals the stored EntryOpr, and both Pass and Reject copy it into the
    ''' row for the entry step.
    ''' </summary>
    Public Property EntrySpr() As Short
        Get
            EntrySpr = mvarEntrySpr
        End Get
        Set(ByVal value As Short)
            mvarEntrySpr = value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal value As Short)
            mvarEntryNode = value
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

    ''' <summary>
    ''' Copied into the row with EntryAuthoDate when an entry step is passed or rejected.
    ''' </summary>
    Public Property EntryAuthoNode() As Short
        Get
            EntryAuthoNode = mvarEntryAuthoNode
        End Get
        Set(ByVal value As Short)
            mvarEntryAuthoNode = value
        End Set
    End Property

    Public Property EntryAuthoDate() As Object
        Get
            EntryAuthoDate = mvarEntryAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarEntryAuthoDate = value
        End Set
    End Property

    ''' <summary>
    ''' RecordChanges logs CorrOpr and CorrNode as the operator and node of every change entry, so
    ''' they should hold the correcting operator before an Update; otherwise the values loaded with
    ''' the record are logged.
    ''' </summary>
    Public Property CorrOpr() As Short
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal value As Short)
            mvarCorrOpr = value
        End Set
    End Property

    Public Property CorrSpr() As Short
        Get
            CorrSpr = mvarCorrSpr
        End Get
        Set(ByVal value As Short)
            mvarCorrSpr = value
        End Set
    End Property

    Public Property CorrNode() As Short
        Get
            CorrNode = mvarCorrNode
        End Get
        Set(ByVal value As Short)
            mvarCorrNode = value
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

    Public Property CorrAuthoNode() As Short
        Get
            CorrAuthoNode = mvarCorrAuthoNode
        End Get
        Set(ByVal value As Short)
            mvarCorrAuthoNode = value
        End Set
    End Property

    Public Property CorrAuthoDate() As Object
        Get
            CorrAuthoDate = mvarCorrAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarCorrAuthoDate = value
        End Set
    End Property

    ''' <summary>
    ''' Pass compares the stored ClosingOpr with ClosingSpr on this instance during the closing step
    ''' and refuses when they are equal.
    ''' </summary>
    Public Property ClosingOpr() As Short
        Get
            ClosingOpr = mvarClosingOpr
        End Get
        Set(ByVal value As Short)
            mvarClosingOpr = value
        End Set
    End Property

    Public Property ClosingSpr() As Short
        Get
            ClosingSpr = mvarClosingSpr
        End Get
        Set(ByVal value As Short)
            mvarClosingSpr = value
        End Set
    End Property

    Public Property ClosingNode() As Short
        Get
            ClosingNode = mvarClosingNode
        End Get
        Set(ByVal value As Short)
            mvarClosingNode = value
        End Set
    End Property

    Public Property ClosingDate() As Object
        Get
            ClosingDate = mvarClosingDate
        End Get
        Set(ByVal value As Object)
            mvarClosingDate = value
        End Set
    End Property

    Public Property ClosingAuthoNode() As Short
        Get
            ClosingAuthoNode = mvarClosingAuthoNode
        End Get
        Set(ByVal value As Short)
            mvarClosingAuthoNode = value
        End Set
    End Property

    Public Property ClosingAuthoDate() As Object
        Get
            ClosingAuthoDate = mvarClosingAuthoDate
        End Get
        Set(ByVal value As Object)
            mvarClosingAuthoDate = value
        End Set
    End Property

    ''' <summary>
    ''' Logged by RecordChanges as a bare code, since no description is looked up for it; 0 or less
    ''' is saved as DBNull.
    ''' </summary>
    Public Property StatusReason() As Integer
        Get
            StatusReason = mvarStatusReason
        End Get
        Set(ByVal value As Integer)
            mvarStatusReason = value
        End Set
    End Property

    ''' <summary>
    ''' Saved through GetDateForDB but not compared by RecordChanges.
    ''' </summary>
    Public Property StatusChangeDate() As Object
        Get
            StatusChangeDate = mvarStatusChangeDate
        End Get
        Set(ByVal value As Object)
            mvarStatusChangeDate = value
        End Set
    End Property

    ''' <summary>
    ''' GetRecordByCustNo finds records by this number.
    ''' </summary>
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only; empty until GetStatasticCodesDesc or GetOtherDetails runs. RecordChanges
    ''' refreshes it on both the old and new side before building its log text.
    ''' </summary>
    Public ReadOnly Property ClientTypeDesc() As String
        Get
            ClientTypeDesc = mvarClientTypeDesc
        End Get
    End Property

    Public ReadOnly Property ClientSubTypeDesc() As String
        Get
            ClientSubTypeDesc = mvarClientSubTypeDesc
        End Get
    End Property

    ''' <summary>
    ''' Filled from the statistics lookup for the category code, or "" when the code is 0 or less or
    ''' not found.
    ''' </summary>
    Public ReadOnly Property CategoryDesc() As String
        Get
            CategoryDesc = mvarCategoryDesc
        End Get
    End Property

    Public ReadOnly Property OccupationDesc() As String
        Get
            OccupationDesc = mvarOccupationDesc
        End Get
    End Property

    Public ReadOnly Property NomRelationDesc() As String
        Get
            NomRelationDesc = mvarNomRelationDesc
        End Get
    End Property

    ''' <summary>
    ''' Returns the object created in the constructor, so it is not Nothing, but it holds data only
    ''' after GetOtherDetails has loaded it.
    ''' </summary>
    Public ReadOnly Property DPMaster() As bDPMaster
        Get
            DPMaster = mvarDPMaster
        End Get
    End Property

    Public ReadOnly Property BankAcTypeDesc() As String
        Get
            BankAcTypeDesc = mvarBankAcTypeDesc
        End Get
    End Property

    ''' <summary>
    ''' Text from bDocumentMaster for Document1, used in the change-history description.
    ''' </summary>
    Public ReadOnly Property Document1Desc() As String
        Get
            Document1Desc = mvarDocument1Desc
        End Get
    End Property

    Public ReadOnly Property Document2Desc() As String
        Get
            Document2Desc = mvarDocument2Desc
        End Get
    End Property

    Public ReadOnly Property Document3Desc() As String
        Get
            Document3Desc = mvarDocument3Desc
        End Get
    End Property

    ''' <summary>
    ''' Stored in the JointCust1 column; 0 is written as DBNull and the column is read only for
    ''' joint records.
    ''' </summary>
    Public Property JointCustNo1() As Long
        Get
            JointCustNo1 = mvarJointCust1
        End Get
        Set(ByVal value As Long)
            mvarJointCust1 = value
        End Set
    End Property

    Public Property JointCustNo2() As Long
        Get
            JointCustNo2 = mvarJointCust2
        End Get
        Set(ByVal value As Long)
            mvarJointCust2 = value
        End Set
    End Property

    ''' <summary>
    ''' Creates the DP master object up front, so DPMaster can be used right after construction.
    ''' </summary>
    Public Sub New()
        mvarDPMaster = New bDPMaster
    End Sub

    ''' <summary>
    ''' Loads the first row of rsMain into the properties. An absent or empty table returns without
    ''' touching any property, so values from an earlier record stay in place.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies one row into the properties, turning DBNull into 0, False, "" or Nothing by type.
    ''' RecordChanges also calls it on a fresh instance to rebuild the stored version, so every
    ''' column read here is available for comparison there. A missing column or a value that cannot
    ''' be converted throws, and the error is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            ' Read without a null test, so the row must hold an Auto value; it is converted
            ' implicitly because Option Strict is Off.
            mvarAutoNo = dr("Auto")

            Me.DPID = dr("DPID").ToString.ToUpper

            ' ClientID and ClientType are converted without a null test, so a DBNull in either
            ' makes CLng or CShort throw.
            Me.ClientID = CLng(dr("ClientID"))
            Me.ClientType = CShort(dr("ClientType"))

            ' Nullable codes default to 0, the same value FillRs and IsValid treat as not set.
            If dr.IsNull("ClientSubType") = True Then
                Me.ClientSubType = 0
            Else
                Me.ClientSubType = CShort(dr("ClientSubType"))
            End If

            Me.ClientName = dr("ClientName").ToString

            ' Dates become Nothing for a null column so that GetDateForDB and
            ' AreOldDateNewDateDiffer see the same empty marker for every date field.
            If dr.IsNull("ActivationDate") = True Then
                Me.ActivationDate = Nothing
            Else
                Me.ActivationDate = CDate(dr("ActivationDate"))
            End If

            If dr.IsNull("Category") = True Then
                Me.Category = 0
            Else
                Me.Category = CInt(dr("Category"))
            End If

            Me.FatherName = dr("FatherName").ToString
            Me.ShortName = dr("ShortName").ToString
            Me.Add1 = dr("Add1").ToString
            Me.Add2 = dr("Add2").ToString
            Me.Add3 = dr("Add3").ToString
            Me.City = dr("City").ToString
            Me.Pin = dr("Pin").ToString

            If dr.IsNull("Gender") = True Then
                Me.Gender = 0
            Else
                Me.Gender = CShort(dr("Gender"))
            End If

            Me.Phone1 = dr("Phone1").ToString
            Me.Phone2 = dr("Phone2").ToString
            Me.CellPhone = dr("CellPhone").ToString
            Me.FaxNo = dr("FaxNo").ToString
            Me.EmailID = dr("EmailID").ToString
            Me.PAN = dr("PAN").ToString

            If dr.IsNull("BirthDate") = True Then
                Me.BirthDate = Nothing
            Else
                Me.BirthDate = CDate(dr("BirthDate"))
            End If

            ' Flags default to False on null, matching the 0 that FillRs writes for False.
            If dr.IsNull("SMSAlert") = True Then
                Me.SMSAlert = False
            Else
                Me.SMSAlert = CBool(dr("SMSAlert"))
            End If

            Me.OAdd1 = dr("OAdd1").ToString
            Me.OAdd2 = dr("OAdd2").ToString
            Me.OAdd3 = dr("OAdd3").ToString
            Me.OCity = dr("OCity").ToString
            Me.OPin = dr("OPin").ToString
            Me.OPhone = dr("OPhone").ToString
            Me.OFax = dr("OFax").ToString

            If dr.IsNull("Occupation") = True Then
                Me.Occupation = 0
            Else
                Me.Occupation = CInt(dr("Occupation"))
            End If

            ' IsJoint must be read before the joint block below, because that block is chosen by
            ' its value.
            If dr.IsNull("IsJoint") = True Then
                Me.IsJoint = False
            Else
                Me.IsJoint = CBool(dr("IsJoint"))
            End If

            ' Joint columns are read only for joint records; for others the properties are cleared
            ' so values from a record loaded earlier on this instance do not survive the reload.
            If Me.IsJoint = True Then

                JointCustNo1 = GetLongValue(dr("JointCust1"))
                JointCustNo2 = GetLongValue(dr("JointCust2"))

                Me.JointName1 = dr("JointName1").ToString
                If dr.IsNull("JointBirthDate1") = True Then
                    Me.JointBirthDate1 = Nothing
                Else
                    Me.JointBirthDate1 = CDate(dr("JointBirthDate1"))
                End If

                Me.JointName2 = dr("JointName2").ToString
                If dr.IsNull("JointBirthDate2") = True Then
                    Me.JointBirthDate2 = Nothing
                Else
                    Me.JointBirthDate2 = CDate(dr("JointBirthDate2"))
                End If

            Else

                Me.JointName1 = ""
                Me.JointBirthDate1 = Nothing
                Me.JointName2 = ""
                Me.JointBirthDate2 = Nothing

                JointCustNo1 = 0
                JointCustNo2 = 0
            End If

            If dr.IsNull("IsNominee") = True Then
                Me.IsNominee = False
            Else
                Me.IsNominee = CBool(dr("IsNominee"))
            End If

            ' Same rule for the nominee: the fields are read only when IsNominee is True and
            ' cleared otherwise, matching FillRs, which nulls them for non-nominee records.
            If Me.IsNominee = True Then

                Me.NomName = dr("NomName").ToString

                If dr.IsNull("NomBirthDate") = True Then
                    Me.NomBirthDate = Nothing
                Else
                    Me.NomBirthDate = CDate(dr("NomBirthDate"))
                End If

                If dr.IsNull("NomRelation") = True Then
                    Me.NomRelation = 0
                Else
                    Me.NomRelation = CInt(dr("NomRelation"))
                End If

                Me.NAdd1 = dr("NAdd1").ToString
                Me.NAdd2 = dr("NAdd2").ToString
                Me.NAdd3 = dr("NAdd3").ToString
                Me.NCity = dr("NCity").ToString
                Me.NPin = dr("NPin").ToString
            Else

                Me.NomName = ""
                Me.NomBirthDate = Nothing
                Me.NomRelation = 0
                Me.NAdd1 = ""
                Me.NAdd2 = ""
                Me.NAdd3 = ""
                Me.NCity = ""
                Me.NPin = ""

            End If

            If dr.IsNull("POAGiven") = True Then
                Me.POAGiven = False
            Else
                Me.POAGiven = CBool(dr("POAGiven"))
            End If

            ' Goes to the field directly; ToString turns DBNull into "".
            Me.mvarPassword = dr("Password").ToString
            If dr.IsNull("BankAcType") = True Then
                Me.BankAcType = 0
            Else
                Me.BankAcType = CShort(dr("BankAcType"))
            End If

            Me.BankAcNo = dr("BankAcNo").ToString
            Me.BankName = dr("BankName").ToString
            Me.BAdd1 = dr("BAdd1").ToString
            Me.BAdd2 = dr("BAdd2").ToString
            Me.BAdd3 = dr("BAdd3").ToString
            Me.BCity = dr("BCity").ToString
            Me.BPin = dr("BPin").ToString
            Me.MICRCode = dr("MICRCode").ToString
            Me.RBIRefNo = dr("RBIRefNo").ToString

            If dr.IsNull("RBIApprovalDate") = True Then
                Me.RBIApprovalDate = Nothing
            Else
                Me.RBIApprovalDate = CDate(dr("RBIApprovalDate"))
            End If

            Me.SEBIRegNo = dr("SEBIRegNo").ToString

            If dr.IsNull("Document1") = True Then
                Me.Document1 = 0
            Else
                Me.Document1 = CInt(dr("Document1"))
            End If

            If dr.IsNull("Document2") = True Then
                Me.Document2 = 0
            Else
                Me.Document2 = CInt(dr("Document2"))
            End If

            If dr.IsNull("Document3") = True Then
                Me.Document3 = 0
            Else
                Me.Document3 = CInt(dr("Document3"))
            End If

            If dr.IsNull("Status") = True Then
                Me.Status = 0
            Else
                Me.Status = CShort(dr("Status"))
            End If

            If dr.IsNull("Authorised") = True Then
                Me.Authorised = 0
            Else
                Me.Authorised = CShort(dr("Authorised"))
            End If

            ' The entry, correction and closing audit columns follow one pattern: a null code
            ' reads as 0 and a null date as Nothing, which is what FillRs writes back as DBNull.
            If dr.IsNull("EntryOpr") = True Then
                Me.EntryOpr = 0
            Else
                Me.EntryOpr = CInt(dr("EntryOpr"))
            End If

            If dr.IsNull("EntrySpr") = True Then
                Me.EntrySpr = 0
            Else
                Me.EntrySpr = CInt(dr("EntrySpr"))
            End If

            If dr.IsNull("EntryNode") = True Then
                Me.EntryNode = 0
            Else
                Me.EntryNode = CInt(dr("EntryNode"))
            End If

            If dr.IsNull("EntryDate") = True Then
                Me.EntryDate = Nothing
            Else
                Me.EntryDate = CDate(dr("EntryDate"))
            End If

            If dr.IsNull("EntryAuthoNode") = True Then
                Me.EntryAuthoNode = 0
            Else
                Me.EntryAuthoNode = CInt(dr("EntryAuthoNode"))
            End If

            If dr.IsNull("EntryAuthoDate") = True Then
                Me.EntryAuthoDate = Nothing
            Else
                Me.EntryAuthoDate = CDate(dr("EntryAuthoDate"))
            End If

            If dr.IsNull("CorrOpr") = True Then
                Me.CorrOpr = 0
            Else
                Me.CorrOpr = CInt(dr("CorrOpr"))
            End If

            If dr.IsNull("CorrSpr") = True Then
                Me.CorrSpr = 0
            Else
                Me.CorrSpr = CInt(dr("CorrSpr"))
            End If

            If dr.IsNull("CorrNode") = True Then
                Me.CorrNode = 0
            Else
                Me.CorrNode = CInt(dr("CorrNode"))
            End If

            If dr.IsNull("CorrDate") = True Then
                Me.CorrDate = Nothing
            Else
                Me.CorrDate = CDate(dr("CorrDate"))
            End If

            If dr.IsNull("CorrAuthoNode") = True Then
                Me.CorrAuthoNode = 0
            Else
                Me.CorrAuthoNode = CInt(dr("CorrAuthoNode"))
            End If

            If dr.IsNull("CorrAuthoDate") = True Then
                Me.CorrAuthoDate = Nothing
            Else
                Me.CorrAuthoDate = CDate(dr("CorrAuthoDate"))
            End If

            If dr.IsNull("ClosingOpr") = True Then
                Me.ClosingOpr = 0
            Else
                Me.ClosingOpr = CInt(dr("ClosingOpr"))
            End If

            If dr.IsNull("ClosingSpr") = True Then
                Me.ClosingSpr = 0
            Else
                Me.ClosingSpr = CInt(dr("ClosingSpr"))
            End If

            If dr.IsNull("ClosingNode") = True Then
                Me.ClosingNode = 0
            Else
                Me.ClosingNode = CInt(dr("ClosingNode"))
            End If

            If dr.IsNull("ClosingDate") = True Then
                Me.ClosingDate = Nothing
            Else
                Me.ClosingDate = CDate(dr("ClosingDate"))
            End If

            If dr.IsNull("ClosingAuthoNode") = True Then
                Me.ClosingAuthoNode = 0
            Else
                Me.ClosingAuthoNode = CInt(dr("ClosingAuthoNode"))
            End If

            If dr.IsNull("ClosingAuthoDate") = True Then
                Me.ClosingAuthoDate = Nothing
            Else
                Me.ClosingAuthoDate = CDate(dr("ClosingAuthoDate"))
            End If

            If dr.IsNull("StatusReason") = True Then
                Me.StatusReason = 0
            Else
                Me.StatusReason = CInt(dr("StatusReason"))
            End If

            If dr.IsNull("StatusChangeDate") = True Then
                Me.StatusChangeDate = Nothing
            Else
                Me.StatusChangeDate = CDate(dr("StatusChangeDate"))
            End If

            ' IIf evaluates both arguments, so dr("CustNo") is read even when null, but a null
            ' still yields 0 because IIf returns its first branch; a stored 57 loads as 57.
            CustNo = IIf(dr.IsNull("CustNo") = True, 0, dr("CustNo"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain; it does nothing when the table is absent
    ''' or empty, so the data layer then receives a table with no filled row.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Copies each property into its column, trimming strings and turning blank strings and codes
    ''' of 0 or less into DBNull. ClientSubType, Category, Gender and the flags always get a value
    ''' instead. DPID and ClientName are trimmed without a null test, so they must not be Nothing
    ''' here.
    ''' </summary>
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub

            dr("DPID") = Me.DPID.Trim.ToUpper
            dr("ClientID") = Me.ClientID
            ' GetDateForDB prepares the Object date for the column; every date field below goes
            ' through it except joint and nominee dates of records whose flag is off, which are
            ' set to DBNull directly.
            dr("ActivationDate") = GetDateForDB(Me.ActivationDate)

            dr("ClientType") = Me.ClientType
            ' Zero or negative subtypes are stored as 0, not DBNull, so -1 is saved as 0 and
            ' reloads as 0.
            If Me.ClientSubType <= 0 Then
                dr("ClientSubType") = 0
            Else
                dr("ClientSubType") = Me.ClientSubType
            End If

            dr("ClientName") = Me.ClientName.Trim

            ' Pattern used for each optional string: Nothing, "" or whitespace becomes DBNull,
            ' otherwise the trimmed text is stored, e.g. "  Main Rd " is saved as "Main Rd".
            If String.IsNullOrEmpty(Me.FatherName) OrElse Me.FatherName.Trim = "" Then
                dr("FatherName") = DBNull.Value
            Else
                dr("FatherName") = Me.FatherName.Trim
            End If

            If String.IsNullOrEmpty(Me.ShortName) OrElse Me.ShortName.Trim = "" Then
                dr("ShortName") = DBNull.Value
            Else
                dr("ShortName") = Me.ShortName.Trim
            End If

            If String.IsNullOrEmpty(Me.Add1) OrElse Me.Add1.Trim = "" Then
                dr("Add1") = DBNull.Value
            Else
                dr("Add1") = Me.Add1.Trim
            End If

            If String.IsNullOrEmpty(Me.Add2) OrElse Me.Add2.Trim = "" Then
                dr("Add2") = DBNull.Value
            Else
                dr("Add2") = Me.Add2.Trim
            End If

            If String.IsNullOrEmpty(Me.Add3) OrElse Me.Add3.Trim = "" Then
                dr("Add3") = DBNull.Value
            Else
                dr("Add3") = Me.Add3.Trim
            End If

            If String.IsNullOrEmpty(Me.City) OrElse Me.City.Trim = "" Then
                dr("City") = DBNull.Value
            Else
                dr("City") = Me.City.Trim
            End If

            If String.IsNullOrEmpty(Me.Pin) OrElse Me.Pin.Trim = "" Then
                dr("Pin") = DBNull.Value
            Else
                dr("Pin") = Me.Pin.Trim
            End If

            If Me.Gender = 1 Then
                dr("Gender") = 1
            Else
                dr("Gender") = 0
            End If

            If String.IsNullOrEmpty(Me.Phone1) OrElse Me.Phone1.Trim = "" Then
                dr("Phone1") = DBNull.Value
            Else
                dr("Phone1") = Me.Phone1.Trim
            End If

            If String.IsNullOrEmpty(Me.Phone2) OrElse Me.Phone2.Trim = "" Then
                dr("Phone2") = DBNull.Value
            Else
                dr("Phone2") = Me.Phone2.Trim
            End If

            If String.IsNullOrEmpty(Me.CellPhone) OrElse Me.CellPhone.Trim = "" Then
                dr("CellPhone") = DBNull.Value
            Else
                dr("CellPhone") = Me.CellPhone.Trim
            End If

            If String.IsNullOrEmpty(Me.FaxNo) OrElse Me.FaxNo.Trim = "" Then
                dr("FaxNo") = DBNull.Value
            Else
                dr("FaxNo") = Me.FaxNo.Trim
            End If

            If String.IsNullOrEmpty(Me.EmailID) OrElse Me.EmailID.Trim = "" Then
                dr("EmailID") = DBNull.Value
            Else
                dr("EmailID") = Me.EmailID.Trim
            End If

            If String.IsNullOrEmpty(Me.PAN) OrElse Me.PAN.Trim = "" Then
                dr("PAN") = DBNull.Value
            Else
                dr("PAN") = Me.PAN.Trim
            End If

            ' BirthDate is not checked by IsValid, so Nothing is accepted and stored through
            ' GetDateForDB.
            dr("BirthDate") = GetDateForDB(Me.BirthDate)

            ' Flags are stored as 1 or 0, the encoding Reject expects when it restores a Boolean
            ' column from change history.
            If Me.SMSAlert = True Then
                dr("SMSAlert") = 1
            Else
                dr("SMSAlert") = 0
            End If

            If String.IsNullOrEmpty(Me.OAdd1) OrElse Me.OAdd1.Trim = "" Then
                dr("OAdd1") = DBNull.Value
            Else
                dr("OAdd1") = Me.OAdd1.Trim
            End If

            If String.IsNullOrEmpty(Me.OAdd2) OrElse Me.OAdd2.Trim = "" Then
                dr("OAdd2") = DBNull.Value
            Else
                dr("OAdd2") = Me.OAdd2.Trim
            End If

            If String.IsNullOrEmpty(Me.OAdd3) OrElse Me.OAdd3.Trim = "" Then
                dr("OAdd3") = DBNull.Value
            Else
                dr("OAdd3") = Me.OAdd3.Trim
            End If

            If String.IsNullOrEmpty(Me.OCity) OrElse Me.OCity.Trim = "" Then
                dr("OCity") = DBNull.Value
            Else
                dr("OCity") = Me.OCity.Trim
            End If

            If String.IsNullOrEmpty(Me.OPin) OrElse Me.OPin.Trim = "" Then
                dr("OPin") = DBNull.Value
            Else
                dr("OPin") = Me.OPin.Trim
            End If

            If String.IsNullOrEmpty(Me.OPhone) OrElse Me.OPhone.Trim = "" Then
                dr("OPhone") = DBNull.Value
            Else
                dr("OPhone") = Me.OPhone.Trim
            End If

            If String.IsNullOrEmpty(Me.OFax) OrElse Me.OFax.Trim = "" Then
                dr("OFax") = DBNull.Value
            Else
                dr("OFax") = Me.OFax.Trim
            End If

            ' Codes of 0 or less mean not set and are stored as DBNull; FillProperties turns the
            ' null back into 0.
            If Me.Occupation <= 0 Then
                dr("Occupation") = DBNull.Value
            Else
                dr("Occupation") = Me.Occupation
            End If

            ' For a joint record each joint column is written from its property; otherwise all six
            ' are nulled whatever the properties hold, so clearing IsJoint erases the stored joint
            ' holders on the next save.
            If Me.IsJoint = True Then
                dr("IsJoint") = 1

                ' A joint customer number of 0 means none and is stored as DBNull.
                If JointCustNo1 = 0 Then
                    dr("JointCust1") = DBNull.Value
                Else
                    dr("JointCust1") = JointCustNo1
                End If

                If JointCustNo2 = 0 Then
                    dr("JointCust2") = DBNull.Value
                Else
                    dr("JointCust2") = JointCustNo2
                End If

                If String.IsNullOrEmpty(Me.JointName1) OrElse Me.JointName1.Trim = "" Then
                    dr("JointName1") = DBNull.Value
                Else
                    dr("JointName1") = Me.JointName1.Trim
                End If

                dr("JointBirthDate1") = GetDateForDB(Me.JointBirthDate1)

                If String.IsNullOrEmpty(Me.JointName2) OrElse Me.JointName2.Trim = "" Then
                    dr("JointName2") = DBNull.Value
                Else
                    dr("JointName2") = Me.JointName2.Trim
                End If

                dr("JointBirthDate2") = GetDateForDB(Me.JointBirthDate2)
            Else
                dr("IsJoint") = 0
                dr("JointCust1") = DBNull.Value
                dr("JointCust2") = DBNull.Value
                dr("JointName1") = DBNull.Value
                dr("JointName2") = DBNull.Value
                dr("JointBirthDate1") = DBNull.Value
                dr("JointBirthDate2") = DBNull.Value
            End If

            ' Nominee columns follow the same rule as the joint ones: written from the properties
            ' only while IsNominee is True.
            If Me.IsNominee = True Then

                dr("IsNominee") = 1

                If String.IsNullOrEmpty(Me.NomName) OrElse Me.NomName.Trim = "" Then
                    dr("NomName") = DBNull.Value
                Else
                    dr("NomName") = Me.NomName.Trim
                End If

                dr("NomBirthDate") = GetDateForDB(Me.NomBirthDate)

                ' Relation codes of 0 or less are stored as DBNull, and IsValid requires a
                ' positive code for nominee records.
                If Me.NomRelation <= 0 Then
                    dr("NomRelation") = DBNull.Value
                Else
                    dr("NomRelation") = Me.NomRelation
                End If

                If String.IsNullOrEmpty(Me.NAdd1) OrElse Me.NAdd1.Trim = "" Then
                    dr("NAdd1") = DBNull.Value
                Else
                    dr("NAdd1") = Me.NAdd1.Trim
                End If

                If String.IsNullOrEmpty(Me.NAdd2) OrElse Me.NAdd2.Trim = "" Then
                    dr("NAdd2") = DBNull.Value
                Else
                    dr("NAdd2") = Me.NAdd2.Trim
                End If

                If String.IsNullOrEmpty(Me.NAdd3) OrElse Me.NAdd3.Trim = "" Then
                    dr("NAdd3") = DBNull.Value
                Else
                    dr("NAdd3") = Me.NAdd3.Trim
                End If

                If String.IsNullOrEmpty(Me.NCity) OrElse Me.NCity.Trim = "" Then
                    dr("NCity") = DBNull.Value
                Else
                    dr("NCity") = Me.NCity.Trim
                End If

                If String.IsNullOrEmpty(Me.NPin) OrElse Me.NPin.Trim = "" Then
                    dr("NPin") = DBNull.Value
                Else
                    dr("NPin") = Me.NPin.Trim
                End If

            Else
                dr("IsNominee") = 0
                dr("NomName") = DBNull.Value
                dr("NomBirthDate") = DBNull.Value
                dr("NomRelation") = DBNull.Value
                dr("NAdd1") = DBNull.Value
                dr("NAdd2") = DBNull.Value
                dr("NAdd3") = DBNull.Value
                dr("NCity") = DBNull.Value
                dr("NPin") = DBNull.Value
            End If

            ' Stored as 1 or 0 like the other flags.
            If Me.POAGiven = True Then
                dr("POAGiven") = 1
            Else
                dr("POAGiven") = 0
            End If

            If String.IsNullOrEmpty(Password) OrElse Password.Trim = "" Then
                dr("Password") = DBNull.Value
            Else
                dr("Password") = Password.Trim
            End If

            If Me.BankAcType <= 0 Then
                dr("BankAcType") = DBNull.Value
            Else
                dr("BankAcType") = Me.BankAcType
            End If

            If String.IsNullOrEmpty(Me.BankAcNo) OrElse Me.BankAcNo.Trim = "" Then
                dr("BankAcNo") = DBNull.Value
            Else
                dr("BankAcNo") = Me.BankAcNo.Trim
            End If

            If String.IsNullOrEmpty(Me.BankName) OrElse Me.BankName.Trim = "" Then
                dr("BankName") = DBNull.Value
            Else
                dr("BankName") = Me.BankName.Trim
            End If

            If String.IsNullOrEmpty(Me.BAdd1) OrElse Me.BAdd1.Trim = "" Then
                dr("BAdd1") = DBNull.Value
            Else
                dr("BAdd1") = Me.BAdd1.Trim
            End If

            If String.IsNullOrEmpty(Me.BAdd2) OrElse Me.BAdd2.Trim = "" Then
                dr("BAdd2") = DBNull.Value
            Else
                dr("BAdd2") = Me.BAdd2.Trim
            End If

            If String.IsNullOrEmpty(Me.BAdd3) OrElse Me.BAdd3.Trim = "" Then
                dr("BAdd3") = DBNull.Value
            Else
                dr("BAdd3") = Me.BAdd3.Trim
            End If

            If String.IsNullOrEmpty(Me.BCity) OrElse Me.BCity.Trim = "" Then
                dr("BCity") = DBNull.Value
            Else
                dr("BCity") = Me.BCity.Trim
            End If

            If String.IsNullOrEmpty(Me.BPin) OrElse Me.BPin.Trim = "" Then
                dr("BPin") = DBNull.Value
            Else
                dr("BPin") = Me.BPin.Trim
            End If

            If String.IsNullOrEmpty(Me.MICRCode) OrElse Me.MICRCode.Trim = "" Then
                dr("MICRCode") = DBNull.Value
            Else
                dr("MICRCode") = Me.MICRCode.Trim
            End If

            If String.IsNullOrEmpty(Me.RBIRefNo) OrElse Me.RBIRefNo.Trim = "" Then
                dr("RBIRefNo") = DBNull.Value
            Else
                dr("RBIRefNo") = Me.RBIRefNo.Trim
            End If

            dr("RBIApprovalDate") = GetDateForDB(Me.RBIApprovalDate)

            If String.IsNullOrEmpty(Me.SEBIRegNo) OrElse Me.SEBIRegNo.Trim = "" Then
                dr("SEBIRegNo") = DBNull.Value
            Else
                dr("SEBIRegNo") = Me.SEBIRegNo.Trim
            End If

            ' Category goes in without a null check, so a value of 0 is saved as 0.
            dr("Category") = Me.Category

            If Me.Document1 <= 0 Then
                dr("Document1") = DBNull.Value
            Else
                dr("Document1") = Me.Document1
            End If

            If Me.Document2 <= 0 Then
                dr("Document2") = DBNull.Value
            Else
                dr("Document2") = Me.Document2
            End If

            If Me.Document3 <= 0 Then
                dr("Document3") = DBNull.Value
            Else
                dr("Document3") = Me.Document3
            End If

            ' Status 0 is stored as DBNull and reads back as 0, so the two mean the same.
            If Me.Status <= 0 Then
                dr("Status") = DBNull.Value
            Else
                dr("Status") = Me.Status
            End If

            ' The 0 set for inserts is stored as DBNull here; Pass and Reject read a null
            ' Authorised as 0, so both mean the entry step.
            If Me.Authorised <= 0 Then
                dr("Authorised") = DBNull.Value
            Else
                dr("Authorised") = Me.Authorised
            End If

            If Me.EntryOpr <= 0 Then
                dr("EntryOpr") = DBNull.Value
            Else
                dr("EntryOpr") = Me.EntryOpr
            End If

            If Me.EntrySpr <= 0 Then
                dr("EntrySpr") = DBNull.Value
            Else
                dr("EntrySpr") = Me.EntrySpr
            End If

            If Me.EntryNode <= 0 Then
                dr("EntryNode") = DBNull.Value
            Else
                dr("EntryNode") = Me.EntryNode
            End If

            ' The audit dates are written back as they were loaded unless the caller changed them.
            dr("EntryDate") = GetDateForDB(Me.EntryDate)

            If Me.EntryAuthoNode <= 0 Then
                dr("EntryAuthoNode") = DBNull.Value
            Else
                dr("EntryAuthoNode") = Me.EntryAuthoNode
            End If

            dr("EntryAuthoDate") = GetDateForDB(Me.EntryAuthoDate)

            If Me.CorrOpr <= 0 Then
                dr("CorrOpr") = DBNull.Value
            Else
                dr("CorrOpr") = Me.CorrOpr
            End If

            If Me.CorrSpr <= 0 Then
                dr("CorrSpr") = DBNull.Value
            Else
                dr("CorrSpr") = Me.CorrSpr
            End If

            If Me.CorrNode <= 0 Then
                dr("CorrNode") = DBNull.Value
            Else
                dr("CorrNode") = Me.CorrNode
            End If

            dr("CorrDate") = GetDateForDB(Me.CorrDate)

            If Me.CorrAuthoNode <= 0 Then
                dr("CorrAuthoNode") = DBNull.Value
            Else
                dr("CorrAuthoNode") = Me.CorrAuthoNode
            End If

            dr("CorrAuthoDate") = GetDateForDB(Me.CorrAuthoDate)

            If Me.ClosingOpr <= 0 Then
                dr("ClosingOpr") = DBNull.Value
            Else
                dr("ClosingOpr") = Me.ClosingOpr
            End If

            If Me.ClosingSpr <= 0 Then
                dr("ClosingSpr") = DBNull.Value
            Else
                dr("ClosingSpr") = Me.ClosingSpr
            End If

            If Me.ClosingNode <= 0 Then
                dr("ClosingNode") = DBNull.Value
            Else
                dr("ClosingNode") = Me.ClosingNode
            End If

            dr("ClosingDate") = GetDateForDB(Me.ClosingDate)

            If Me.ClosingAuthoNode <= 0 Then
                dr("ClosingAuthoNode") = DBNull.Value
            Else
                dr("ClosingAuthoNode") = Me.ClosingAuthoNode
            End If

            dr("ClosingAuthoDate") = GetDateForDB(Me.ClosingAuthoDate)

            If Me.StatusReason <= 0 Then
                dr("StatusReason") = DBNull.Value
            Else
                dr("StatusReason") = Me.StatusReason
            End If

            dr("StatusChangeDate") = GetDateForDB(Me.StatusChangeDate)
            ' IIf picks DBNull for 0 and the number otherwise; the chosen value goes into the
            ' column as Object.
            dr("CustNo") = IIf(CustNo = 0, DBNull.Value, CustNo)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the record for a DPID and ClientID into rsMain and the properties. Returns False with
    ''' a resource message when no row comes back; rsMain then holds the empty or absent result, so
    ''' a following Update has no row to write into.
    ''' </summary>
    Public Function GetRecord(ByVal DPID As String, ByVal ClientID As Long) As Boolean
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            rsMain = objData.GetRecord(DPID, ClientID)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ' Runs on every exit, including the early False return.
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord but keyed by ClientID alone; if several rows come back, rsMain keeps
    ''' them all while FillProperties and FillRs use only the first.
    ''' </summary>
    Public Function GetRecordByClientId(ByVal pClientID As Long) As Boolean
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            rsMain = objData.GetRecordByClientId(pClientID)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByClientId", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keyed by customer number, with the same first-row rule as GetRecordByClientId.
    ''' </summary>
    Public Function GetRecordByCustNo(ByVal pCustNo As Integer) As Boolean
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            rsMain = objData.GetRecordByCustNo(pCustNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustNo", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Keyed by row number. InsertUpdateRecord calls it with 0 so that rsMain gets a table with the
    ''' right columns for a new row. Its failure message ends with a pipe, like the entries IsValid
    ''' builds.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            rsMain = objData.GetRecord(AutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551") & "|"
                Return False
            End If
            FillProperties()
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Delegates the existence test for a DPID and ClientID pair to dDPClientMaster; rsMain and the
    ''' properties are left unchanged.
    ''' </summary>
    Public Function RecordExists(ByVal DPID As String, ByVal ClientID As Long) As Boolean
        Dim objData As dDPClientMaster
        Dim blnExists As Boolean = False
        Try
            objData = New dDPClientMaster
            blnExists = objData.RecordExists(DPID, ClientID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return blnExists

    End Function

    ''' <summary>
    ''' Saves the current properties. Insert fetches a table through GetRecord(0), appends a new row
    ''' and sets Authorised to 0; Update keeps the row loaded earlier, logs changes first when
    ''' blnRecordChanges is True and sets Authorised to 2. FillRs then copies the properties into
    ''' the first row, the table goes to dDPClientMaster, and on success the row is read back into
    ''' the properties.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster

            ' Ensures a table exists before either branch, though an Update on this new empty
            ' table leaves FillRs nothing to fill.
            If IsNothing(rsMain) Then rsMain = New DataTable

            If UpdateMode = DataUpdateEnum.Insert Then
                ' Replaces rsMain with the result for AutoNo 0 so the appended row gets that
                ' query's columns; FillRs writes into Rows(0), which is the appended row when this
                ' lookup returns no rows.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
                Me.Authorised = 0
            ElseIf UpdateMode = DataUpdateEnum.Update Then
                ' RecordChanges must run before FillRs: it reads the stored values from rsMain's
                ' row, and once FillRs has copied the edited properties into that row there is
                ' nothing left to compare against.
                If blnRecordChanges = True Then
                    If RecordChanges() = False Then
                        ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0550")
                        Exit Function
                    Else
                        ' 2 marks a correction step; Pass and Reject use it to choose the
                        ' correction branch and to close the change-history batch.
                        Me.Authorised = 2
                    End If
                End If
            End If

            FillRs()

            ' The function's result is whatever the data layer reports for the save.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            ' Reloading after a successful save makes the properties match what the row now holds,
            ' e.g. a blank Add2 becomes "" and DPID becomes upper case, and takes AutoNo from the
            ' row's Auto column.
            If InsertUpdateRecord Then FillProperties()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks the required fields and collects every failure instead of stopping at the first,
    ''' returning True only when ErrorStr is still blank. Example: ClientID 0 and a blank ClientName
    ''' with all else valid give two messages, each followed by "|", and False. Uniqueness of the
    ''' DPID and ClientID pair is not part of it; RecordExists answers that.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim bIsValid As Boolean = False

        Try
            ' Cleared first so messages from an earlier call or a failed lookup do not make this
            ' record look invalid.
            ErrorStr = ""

            If Me.ClientID <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0552") & "|"
            End If

            If String.IsNullOrEmpty(Me.DPID) OrElse Me.DPID.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0553") & "|"
            End If

            If Me.ClientType <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0554") & "|"
            End If

            If String.IsNullOrEmpty(Me.ClientName) OrElse Me.ClientName.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0555") & "|"
            End If

            ' CellPhone is checked only while SMSAlert is True.
            If Me.SMSAlert = True Then
                If String.IsNullOrEmpty(Me.CellPhone) OrElse Me.CellPhone.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0572") & "|"
                End If
            End If

            ' Only the first joint holder's name is required; JointName2 may stay blank.
            If Me.IsJoint = True Then
                If String.IsNullOrEmpty(Me.JointName1) OrElse Me.JointName1.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0560") & "|"
                End If
            End If

            ' Nominee checks run only for nominee records, and NAdd2 and NAdd3 stay optional.
            If Me.IsNominee = True Then
                If String.IsNullOrEmpty(Me.NomName) OrElse Me.NomName.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0562") & "|"
                End If
                If IsDateNull(Me.NomBirthDate) = True Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0563") & "|"
                End If
                If Me.NomRelation <= 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0564") & "|"
                End If
                If String.IsNullOrEmpty(Me.NAdd1) OrElse Me.NAdd1.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0573") & "|"
                End If
                If String.IsNullOrEmpty(Me.NCity) OrElse Me.NCity.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0574") & "|"
                End If
                If String.IsNullOrEmpty(Me.NPin) OrElse Me.NPin.Trim.Length = 0 Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0575") & "|"
                End If
            End If

            ' Bank details are required for every record, whatever its client type.
            If Me.BankAcType <= 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0565") & "|"
            End If

            If String.IsNullOrEmpty(Me.BankAcNo) OrElse Me.BankAcNo.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0566") & "|"
            End If

            If String.IsNullOrEmpty(Me.BankName) OrElse Me.BankName.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0567") & "|"
            End If

            If String.IsNullOrEmpty(Me.MICRCode) OrElse Me.MICRCode.Trim.Length = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.TransResource, "Trn0568") & "|"
            End If

            ' Any appended message makes the record invalid, since each message is followed by a
            ' pipe.
            If ErrorStr.Trim.Length = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Logs each field whose edited value differs from the stored row to bChangeHistory under a new
    ''' batch number. It rebuilds the stored version as a second bDPClientMaster from rsMain's first
    ''' row, resolves code texts for both sides, then compares field by field. Fields not compared
    ''' here, such as DPID, ClientID, ActivationDate, Password, Status and CustNo, are saved by
    ''' FillRs without a history entry, so a new field needs its own block if its changes must be
    ''' recorded.
    ''' </summary>
    Private Function RecordChanges() As Boolean

        Dim objOldData As bDPClientMaster
        Dim objChangeHistory As bChangeHistory
        Dim dtmEntrynode As Object
        Dim iBranchCode As Integer

        Dim strTableName As String, strFieldName As String
        Dim strOldValue As String, strOldDescription As String
        Dim strNewValue As String, strNewDescription As String

        Try
            bFieldsUpdated = False
            ' With no loaded row there is nothing to compare; True lets the update go on without a
            ' batch number or history.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Return True

            strTableName = "DPClientMaster"
            ' A fresh number for each logged update; every entry of this call shares it, and it
            ' stays in the public iBatchID afterwards.
            iBatchID = (New bRunningNumbers).NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            ' Date returned by gWorkingDateOfHO, passed as the date of every change entry of this
            ' batch.
            dtmEntrynode = gWorkingDateOfHO()
            objChangeHistory = New bChangeHistory
            objOldData = New bDPClientMaster
            ' Builds the stored version from the untouched row; this works only because FillRs has
            ' not yet written the edited values into it.
            objOldData.FillProperties(rsMain.Rows(0))

            ' Texts are resolved for both sides so each entry can show the code with its text,
            ' e.g. "Old Category : 3 (text)".
            Call Me.GetStatasticCodesDesc()
            Call objOldData.GetStatasticCodesDesc()

            ' Branch code 0 is passed for every entry of this table.
            iBranchCode = 0

            ' Numeric codes compare exactly; the strings below are compared after Trim and
            ' ToUpper.
            If Me.ClientType <> objOldData.ClientType Then
                strFieldName = "ClientType"
                strOldValue = CStr(objOldData.ClientType)
                strOldDescription = "Old Client Type : " & CStr(objOldData.ClientType) & " (" & objOldData.ClientTypeDesc & ")"
                strNewValue = CStr(Me.ClientType)
                strNewDescription = "New Client Type : " & CStr(Me.ClientType) & " (" & Me.ClientTypeDesc & ")"
                ' Every entry carries CorrOpr and CorrNode from this instance and AutoNo as the
                ' record reference, so all three should be set before the update.
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' A subtype change from 0 to a real code is logged with an empty text on the old side,
            ' since no text is looked up for 0.
            If Me.ClientSubType <> objOldData.ClientSubType Then
                strFieldName = "ClientSubType"
                strOldValue = CStr(objOldData.ClientSubType)
                strOldDescription = "Old Client SubType : " & CStr(objOldData.ClientSubType) & " (" & objOldData.ClientSubTypeDesc & ")"
                strNewValue = CStr(Me.ClientSubType)
                strNewDescription = "New Client SubType : " & CStr(Me.ClientSubType) & " (" & Me.ClientSubTypeDesc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            ' Case and surrounding spaces are ignored: "main rd " against "MAIN RD" logs nothing,
            ' though FillRs still saves the new spelling. Both sides must be non-Nothing; the
            ' stored side always is, because FillProperties fills strings with ToString.
            If Me.ClientName.Trim.ToUpper <> objOldData.ClientName.Trim.ToUpper Then
                strFieldName = "ClientName"
                strOldValue = objOldData.ClientName.Trim
                strOldDescription = "Old Client Name : " & objOldData.ClientName.Trim
                strNewValue = Me.ClientName.Trim
                strNewDescription = "New Client Name : " & Me.ClientName.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            ' The category code is compared as a number and logged together with CategoryDesc from
            ' both instances.
            If Me.Category <> objOldData.Category Then
                strFieldName = "Category"
                strOldValue = CStr(objOldData.Category)
                strOldDescription = "Old Category : " & CStr(objOldData.Category) & " (" & objOldData.CategoryDesc & ")"
                strNewValue = CStr(Me.Category)
                strNewDescription = "New Category : " & CStr(Me.Category) & "(" & Me.CategoryDesc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.FatherName.Trim.ToUpper <> objOldData.FatherName.Trim.ToUpper Then
                strFieldName = "FatherName"
                strOldValue = objOldData.FatherName.Trim
                strOldDescription = "Old Father/Husband Name : " & objOldData.FatherName.Trim
                strNewValue = Me.FatherName.Trim
                strNewDescription = "New Father/Husband Name : " & Me.FatherName.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.ShortName.Trim.ToUpper <> objOldData.ShortName.Trim.ToUpper Then
                strFieldName = "ShortName"
                strOldValue = objOldData.ShortName.Trim
                strOldDescription = "Old Short Name : " & objOldData.ShortName.Trim
                strNewValue = Me.ShortName.Trim
                strNewDescription = "New Short Name : " & Me.ShortName.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            If Me.Add1.Trim.ToUpper <> objOldData.Add1.Trim.ToUpper Then
                strFieldName = "Add1"
                strOldValue = objOldData.Add1.Trim
                strOldDescription = "Old Address1 : " & objOldData.Add1.Trim
                strNewValue = Me.Add1.Trim
                strNewDescription = "New Address1 : " & Me.Add1.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Add2.Trim.ToUpper <> objOldData.Add2.Trim.ToUpper Then
                strFieldName = "Add2"
                strOldValue = objOldData.Add2.Trim
                strOldDescription = "Old Address2 : " & objOldData.Add2.Trim
                strNewValue = Me.Add2.Trim
                strNewDescription = "New Address2 : " & Me.Add2.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Add3.Trim.ToUpper <> objOldData.Add3.Trim.ToUpper Then
                strFieldName = "Add3"
                strOldValue = objOldData.Add3.Trim
                strOldDescription = "Old Address3 : " & objOldData.Add3.Trim
                strNewValue = Me.Add3.Trim
                strNewDescription = "New Address3 : " & Me.Add3.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.City.Trim.ToUpper <> objOldData.City.Trim.ToUpper Then
                strFieldName = "City"
                strOldValue = objOldData.City.Trim
                strOldDescription = "Old City : " & objOldData.City.Trim
                strNewValue = Me.City.Trim
                strNewDescription = "New City : " & Me.City.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Pin.Trim.ToUpper <> objOldData.Pin.Trim.ToUpper Then
                strFieldName = "Pin"
                strOldValue = objOldData.Pin.Trim
                strOldDescription = "Old Pin : " & objOldData.Pin.Trim
                strNewValue = Me.Pin.Trim
                strNewDescription = "New Pin : " & Me.Pin.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' The log text maps 0 to "Male" and any other value to "Female", matching FillRs,
            ' which stores only 1 or 0.
            If Me.Gender <> objOldData.Gender Then
                strFieldName = "Gender"
                strOldValue = CStr(objOldData.Gender)
                strOldDescription = "Old Gender : " & IIf(objOldData.Gender = 0, "Male", "Female")
                strNewValue = CStr(Me.Gender)
                strNewDescription = "New Gender : " & IIf(Me.Gender = 0, "Male", "Female")
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Phone1.Trim.ToUpper <> objOldData.Phone1.Trim.ToUpper Then
                strFieldName = "Phone1"
                strOldValue = objOldData.Phone1.Trim
                strOldDescription = "Old Phone1 : " & objOldData.Phone1.Trim
                strNewValue = Me.Phone1.Trim
                strNewDescription = "New Phone1 : " & Me.Phone1.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Phone2.Trim.ToUpper <> objOldData.Phone2.Trim.ToUpper Then
                strFieldName = "Phone2"
                strOldValue = objOldData.Phone2.Trim
                strOldDescription = "Old Phone2 : " & objOldData.Phone2.Trim
                strNewValue = Me.Phone2.Trim
                strNewDescription = "New Phone2 : " & Me.Phone2.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.CellPhone.Trim.ToUpper <> objOldData.CellPhone.Trim.ToUpper Then
                strFieldName = "CellPhone"
                strOldValue = objOldData.CellPhone.Trim
                strOldDescription = "Old CellPhone : " & objOldData.CellPhone.Trim
                strNewValue = Me.CellPhone.Trim
                strNewDescription = "New CellPhone : " & Me.CellPhone.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.FaxNo.Trim.ToUpper <> objOldData.FaxNo.Trim.ToUpper Then
                strFieldName = "FaxNo"
                strOldValue = objOldData.FaxNo.Trim
                strOldDescription = "Old FaxNo : " & objOldData.FaxNo.Trim
                strNewValue = Me.FaxNo.Trim
                strNewDescription = "New FaxNo : " & Me.FaxNo.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.EmailID.Trim.ToUpper <> objOldData.EmailID.Trim.ToUpper Then
                strFieldName = "EmailID"
                strOldValue = objOldData.EmailID.Trim
                strOldDescription = "Old EmailID : " & objOldData.EmailID.Trim
                strNewValue = Me.EmailID.Trim
                strNewDescription = "New EmailID : " & Me.EmailID.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            If Me.PAN.Trim.ToUpper <> objOldData.PAN.Trim.ToUpper Then
                strFieldName = "PAN"
                strOldValue = objOldData.PAN.Trim
                strOldDescription = "Old PAN : " & objOldData.PAN.Trim
                strNewValue = Me.PAN.Trim
                strNewDescription = "New PAN : " & Me.PAN.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' For dates, AreOldDateNewDateDiffer decides whether they differ; the logged values
            ' are whatever strOldValue and strNewValue hold after that call, not the raw dates.
            If AreOldDateNewDateDiffer(objOldData.BirthDate, Me.BirthDate, strOldValue, strNewValue) Then
                strFieldName = "BirthDate"
                strOldDescription = "Old BirthDate : " & strOldValue
                strNewDescription = "New BirthDate : " & strNewValue
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Flags are logged as 1 or 0 with Yes or No in the description, the same encoding
            ' FillRs stores and Reject reads back.
            If Me.SMSAlert <> objOldData.SMSAlert Then
                strFieldName = "SMSAlert"
                strOldValue = CStr(IIf(objOldData.SMSAlert = True, 1, 0))
                strOldDescription = "Old SMSAlert : " & IIf(objOldData.SMSAlert = True, "Yes", "No")
                strNewValue = CStr(IIf(Me.SMSAlert = True, 1, 0))
                strNewDescription = "New SMSAlert : " & IIf(Me.SMSAlert = True, "Yes", "No")
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OAdd1.Trim.ToUpper <> objOldData.OAdd1.Trim.ToUpper Then
                strFieldName = "OAdd1"
                strOldValue = objOldData.OAdd1.Trim
                strOldDescription = "Old Other Address1 : " & objOldData.OAdd1.Trim
                strNewValue = Me.OAdd1.Trim
                strNewDescription = "New Other Address1 : " & Me.OAdd1.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OAdd2.Trim.ToUpper <> objOldData.OAdd2.Trim.ToUpper Then
                strFieldName = "OAdd2"
                strOldValue = objOldData.OAdd2.Trim
                strOldDescription = "Old Other Address2 : " & objOldData.OAdd2.Trim
                strNewValue = Me.OAdd2.Trim
                strNewDescription = "New Other Address2 : " & Me.OAdd2.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OAdd3.Trim.ToUpper <> objOldData.OAdd3.Trim.ToUpper Then
                strFieldName = "OAdd3"
                strOldValue = objOldData.OAdd3.Trim
                strOldDescription = "Old Other Address3 : " & objOldData.OAdd3.Trim
                strNewValue = Me.OAdd3.Trim
                strNewDescription = "New Other Address3 : " & Me.OAdd3.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OCity.Trim.ToUpper <> objOldData.OCity.Trim.ToUpper Then
                strFieldName = "OCity"
                strOldValue = objOldData.OCity.Trim
                strOldDescription = "Old Other City : " & objOldData.OCity.Trim
                strNewValue = Me.OCity.Trim
                strNewDescription = "New Other City : " & Me.OCity.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OPin.Trim.ToUpper <> objOldData.OPin.Trim.ToUpper Then
                strFieldName = "OPin"
                strOldValue = objOldData.OPin.Trim
                strOldDescription = "Old Other Pin : " & objOldData.OPin.Trim
                strNewValue = Me.OPin.Trim
                strNewDescription = "New Other Pin : " & Me.OPin.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OPhone.Trim.ToUpper <> objOldData.OPhone.Trim.ToUpper Then
                strFieldName = "OPhone"
                strOldValue = objOldData.OPhone.Trim
                strOldDescription = "Old Other Phone : " & objOldData.OPhone.Trim
                strNewValue = Me.OPhone.Trim
                strNewDescription = "New Other Phone : " & Me.OPhone.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.OFax.Trim.ToUpper <> objOldData.OFax.Trim.ToUpper Then
                strFieldName = "OFax"
                strOldValue = objOldData.OFax.Trim
                strOldDescription = "Old Other Fax : " & objOldData.OFax.Trim
                strNewValue = Me.OFax.Trim
                strNewDescription = "New Other Fax : " & Me.OFax.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            ' Occupation changes are logged with the OccupationDesc text of each side.
            If Me.Occupation <> objOldData.Occupation Then
                strFieldName = "Occupation"
                strOldValue = CStr(objOldData.Occupation)
                strOldDescription = "Old Occupation : " & CStr(objOldData.Occupation) & "(" & objOldData.OccupationDesc & ")"
                strNewValue = CStr(Me.Occupation)
                strNewDescription = "New Occupation : " & CStr(Me.Occupation) & " (" & Me.OccupationDesc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.IsJoint <> objOldData.IsJoint Then
                strFieldName = "IsJoint"
                strOldValue = CStr(IIf(objOldData.IsJoint = True, 1, 0))
                strOldDescription = "Old Is Joint? : " & IIf(objOldData.IsJoint = True, "Yes", "No")
                strNewValue = CStr(IIf(Me.IsJoint = True, 1, 0))
                strNewDescription = "New Is Joint? : " & IIf(Me.IsJoint = True, "Yes", "No")
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Joint and nominee names are compared even when the flag is off; for a stored
            ' non-joint record the old side is "" because FillProperties cleared it.
            If Me.JointName1.Trim.ToUpper <> objOldData.JointName1.Trim.ToUpper Then
                strFieldName = "JointName1"
                strOldValue = objOldData.JointName1.Trim
                strOldDescription = "Old JointName1 : " & objOldData.JointName1.Trim
                strNewValue = Me.JointName1.Trim
                strNewDescription = "New JointName1 : " & Me.JointName1.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(objOldData.JointBirthDate1, Me.JointBirthDate1, strOldValue, strNewValue) Then
                strFieldName = "JointBirthDate1"
                strOldDescription = "Old Joint BirthDate1 : " & strOldValue
                strNewDescription = "New Joint BirthDate1 : " & strNewValue
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.JointName2.Trim.ToUpper <> objOldData.JointName2.Trim.ToUpper Then
                strFieldName = "JointName2"
                strOldValue = objOldData.JointName2.Trim
                strOldDescription = "Old JointName2 : " & objOldData.JointName2.Trim
                strNewValue = Me.JointName2.Trim
                strNewDescription = "New JointName2 : " & Me.JointName2.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(objOldData.JointBirthDate2, Me.JointBirthDate2, strOldValue, strNewValue) Then
                strFieldName = "JointBirthDate2"
                strOldDescription = "Old Joint BirthDate2 : " & strOldValue
                strNewDescription = "New Joint BirthDate2 : " & strNewValue
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' A change of the nominee flag is logged on its own line, in addition to any nominee
            ' fields it clears.
            If Me.IsNominee <> objOldData.IsNominee Then
                strFieldName = "IsNominee"
                strOldValue = CStr(IIf(objOldData.IsNominee = True, 1, 0))
                strOldDescription = "Old IsNominee? : " & IIf(objOldData.IsNominee = True, "Yes", "No")
                strNewValue = CStr(IIf(Me.IsNominee = True, 1, 0))
                strNewDescription = "New IsNominee? : " & IIf(Me.IsNominee = True, "Yes", "No")
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.NomName.Trim.ToUpper <> objOldData.NomName.Trim.ToUpper Then
                strFieldName = "NomName"
                strOldValue = objOldData.NomName.Trim
                strOldDescription = "Old Nominee Name : " & objOldData.NomName.Trim
                strNewValue = Me.NomName.Trim
                strNewDescription = "New Nominee Name : " & Me.NomName.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            ' The relation code is compared as a number, and the text comes from the Relation
            ' statistics lookup.
            If Me.NomRelation <> objOldData.NomRelation Then
                strFieldName = "NomRelation"
                strOldValue = CStr(objOldData.NomRelation)
                strOldDescription = "Old Nominee Relation : " & CStr(objOldData.NomRelation) & " (" & objOldData.NomRelationDesc & ")"
                strNewValue = CStr(Me.NomRelation)
                strNewDescription = "New Nominee Relation : " & CStr(Me.NomRelation) & " (" & Me.NomRelationDesc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If AreOldDateNewDateDiffer(objOldData.NomBirthDate, Me.NomBirthDate, strOldValue, strNewValue) Then
                strFieldName = "NomBirthDate"
                strOldDescription = "Old Nominee DateOfBirth : " & strOldValue
                strNewDescription = "New Nominee DateOfBirth : " & strNewValue
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.NAdd1.Trim.ToUpper <> objOldData.NAdd1.Trim.ToUpper Then
                strFieldName = "NAdd1"
                strOldValue = objOldData.NAdd1.Trim
                strOldDescription = "Old Nominee Address1 : " & objOldData.NAdd1.Trim
                strNewValue = Me.NAdd1.Trim
                strNewDescription = "New Nominee Address1 : " & Me.NAdd1.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.NAdd2.Trim.ToUpper <> objOldData.NAdd2.Trim.ToUpper Then
                strFieldName = "NAdd2"
                strOldValue = objOldData.NAdd2.Trim
                strOldDescription = "Old Nominee Address2 : " & objOldData.NAdd2.Trim
                strNewValue = Me.NAdd2.Trim
                strNewDescription = "New Nominee Address2 : " & Me.NAdd2.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.NAdd3.Trim.ToUpper <> objOldData.NAdd3.Trim.ToUpper Then
                strFieldName = "NAdd3"
                strOldValue = objOldData.NAdd3.Trim
                strOldDescription = "Old Nominee Address3 : " & objOldData.NAdd3.Trim
                strNewValue = Me.NAdd3.Trim
                strNewDescription = "New Nominee Address3 : " & Me.NAdd3.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.NCity.Trim.ToUpper <> objOldData.NCity.Trim.ToUpper Then
                strFieldName = "NCity"
                strOldValue = objOldData.NCity.Trim
                strOldDescription = "Old Nominee City : " & objOldData.NCity.Trim
                strNewValue = Me.NCity.Trim
                strNewDescription = "New Nominee City : " & Me.NCity.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.NPin.Trim.ToUpper <> objOldData.NPin.Trim.ToUpper Then
                strFieldName = "NPin"
                strOldValue = objOldData.NPin.Trim
                strOldDescription = "Old Nominee Pin : " & objOldData.NPin.Trim
                strNewValue = Me.NPin.Trim
                strNewDescription = "New Nominee Pin : " & Me.NPin.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Logged with Yes or No in the description and 1 or 0 as the value.
            If Me.POAGiven <> objOldData.POAGiven Then
                strFieldName = "POAGiven"
                strOldValue = CStr(IIf(objOldData.POAGiven = True, 1, 0))
                strOldDescription = "Old Power Of Attorney given? : " & IIf(objOldData.POAGiven = True, "Yes", "No")
                strNewValue = CStr(IIf(Me.POAGiven = True, 1, 0))
                strNewDescription = "New Power Of Attorney given? : " & IIf(Me.POAGiven = True, "Yes", "No")
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BankAcType <> objOldData.BankAcType Then
                strFieldName = "BankActype"
                strOldValue = CStr(objOldData.BankAcType)
                strOldDescription = "Old Bank A/c Type : " & CStr(objOldData.BankAcType) & " (" & objOldData.BankAcTypeDesc & ")"
                strNewValue = CStr(Me.BankAcType)
                strNewDescription = "New Bank A/c Type : " & CStr(Me.BankAcType) & " (" & Me.BankAcTypeDesc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Bank fields are compared ignoring case and spaces like the other strings.
            If Me.BankAcNo.Trim.ToUpper <> objOldData.BankAcNo.Trim.ToUpper Then
                strFieldName = "BankAcNo"
                strOldValue = objOldData.BankAcNo.Trim
                strOldDescription = "Old Bank A/c No : " & objOldData.BankAcNo.Trim
                strNewValue = Me.BankAcNo.Trim
                strNewDescription = "New Bank A/c No : " & Me.BankAcNo.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BankName.Trim.ToUpper <> objOldData.BankName.Trim.ToUpper Then
                strFieldName = "BankName"
                strOldValue = objOldData.BankName.Trim
                strOldDescription = "Old Bank Name : " & objOldData.BankName.Trim
                strNewValue = Me.BankName.Trim
                strNewDescription = "New Bank Name : " & Me.BankName.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BAdd1.Trim.ToUpper <> objOldData.BAdd1.Trim.ToUpper Then
                strFieldName = "BAdd1"
                strOldValue = objOldData.BAdd1.Trim
                strOldDescription = "Old Bank Address1 : " & objOldData.BAdd1.Trim
                strNewValue = Me.BAdd1.Trim
                strNewDescription = "New Bank Address1 : " & Me.BAdd1.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BAdd2.Trim.ToUpper <> objOldData.BAdd2.Trim.ToUpper Then
                strFieldName = "BAdd2"
                strOldValue = objOldData.BAdd2.Trim
                strOldDescription = "Old Bank Address2 : " & objOldData.BAdd2.Trim
                strNewValue = Me.BAdd2.Trim
                strNewDescription = "New Bank Address2 : " & Me.BAdd2.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BAdd3.Trim.ToUpper <> objOldData.BAdd3.Trim.ToUpper Then
                strFieldName = "BAdd3"
                strOldValue = objOldData.BAdd3.Trim
                strOldDescription = "Old Bank Address3 : " & objOldData.BAdd3.Trim
                strNewValue = Me.BAdd3.Trim
                strNewDescription = "New Bank Address3 : " & Me.BAdd3.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BCity.Trim.ToUpper <> objOldData.BCity.Trim.ToUpper Then
                strFieldName = "BCity"
                strOldValue = objOldData.BCity.Trim
                strOldDescription = "Old Bank City : " & objOldData.BCity.Trim
                strNewValue = Me.BCity.Trim
                strNewDescription = "New Bank City : " & Me.BCity.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.BPin.Trim.ToUpper <> objOldData.BPin.Trim.ToUpper Then
                strFieldName = "BPin"
                strOldValue = objOldData.BPin.Trim
                strOldDescription = "Old Bank Pin : " & objOldData.BPin.Trim
                strNewValue = Me.BPin.Trim
                strNewDescription = "New Bank Pin : " & Me.BPin.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.MICRCode.Trim.ToUpper <> objOldData.MICRCode.Trim.ToUpper Then
                strFieldName = "MICRCode"
                strOldValue = objOldData.MICRCode.Trim
                strOldDescription = "Old MICRCode : " & objOldData.MICRCode.Trim
                strNewValue = Me.MICRCode.Trim
                strNewDescription = "New MICRCode : " & Me.MICRCode.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.RBIRefNo.Trim.ToUpper <> objOldData.RBIRefNo.Trim.ToUpper Then
                strFieldName = "RBIRefNo"
                strOldValue = objOldData.RBIRefNo.Trim
                strOldDescription = "Old RBI Referance No : " & objOldData.RBIRefNo.Trim
                strNewValue = Me.RBIRefNo.Trim
                strNewDescription = "New RBI Referance No : " & Me.RBIRefNo.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            ' The approval date uses the same date helper as the birth dates, so a date added or
            ' removed is handled by that helper.
            If AreOldDateNewDateDiffer(objOldData.RBIApprovalDate, Me.RBIApprovalDate, strOldValue, strNewValue) Then
                strFieldName = "RBIApprovalDate"
                strOldDescription = "Old RBI Approval Date : " & strOldValue
                strNewDescription = "New RBI Approval Date : " & strNewValue
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.SEBIRegNo.Trim.ToUpper <> objOldData.SEBIRegNo.Trim.ToUpper Then
                strFieldName = "SEBIRegNo"
                strOldValue = objOldData.SEBIRegNo.Trim
                strOldDescription = "Old SEBI Registration No : " & objOldData.SEBIRegNo.Trim
                strNewValue = Me.SEBIRegNo.Trim
                strNewDescription = "New SEBI Registration No : " & Me.SEBIRegNo.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If


            ' Document codes are compared as numbers and logged with the text from
            ' bDocumentMaster.
            If Me.Document1 <> objOldData.Document1 Then
                strFieldName = "Document1"
                strOldValue = CStr(objOldData.Document1)
                strOldDescription = "Old Document1 : " & CStr(objOldData.Document1) & " (" & objOldData.Document1Desc & ")"
                strNewValue = CStr(Me.Document1)
                strNewDescription = "New Document1 : " & CStr(Me.Document1) & " (" & Me.Document1Desc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Document2 <> objOldData.Document2 Then
                strFieldName = "Document2"
                strOldValue = CStr(objOldData.Document2)
                strOldDescription = "Old Document2 : " & CStr(objOldData.Document2) & " (" & objOldData.Document2Desc & ")"
                strNewValue = CStr(Me.Document2)
                strNewDescription = "New Document2 : " & CStr(Me.Document2) & " (" & Me.Document2Desc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            If Me.Document3 <> objOldData.Document3 Then
                strFieldName = "Document3"
                strOldValue = CStr(objOldData.Document3)
                strOldDescription = "Old Document3 : " & CStr(objOldData.Document3) & " (" & objOldData.Document3Desc & ")"
                strNewValue = CStr(Me.Document3)
                strNewDescription = "New Document3 : " & CStr(Me.Document3) & " (" & Me.Document3Desc & ")"
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' StatusReason has no text lookup, so its entries show the code only.
            If Me.StatusReason <> objOldData.StatusReason Then
                strFieldName = "StatusReason"
                strOldValue = CStr(objOldData.StatusReason)
                strOldDescription = "Old Status Reason : " & CStr(objOldData.StatusReason)
                strNewValue = CStr(Me.StatusReason)
                strNewDescription = "New Status Reason : " & CStr(Me.StatusReason)
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' When nothing differed, a ClientName entry with identical old and new values is still
            ' logged, so the batch drawn above always holds at least one entry.
            If bFieldsUpdated = False Then
                strFieldName = "ClientName"
                strOldValue = objOldData.ClientName.Trim
                strOldDescription = "Old Client Name : " & objOldData.ClientName.Trim
                strNewValue = Me.ClientName.Trim
                strNewDescription = "New Client Name : " & Me.ClientName.Trim
                objChangeHistory.AddChanges(iBranchCode, iBatchID, strTableName, strFieldName, strOldValue, strOldDescription, _
                                            strNewValue, strNewDescription, 0, 0, _
                                            dtmEntrynode, Me.CorrOpr, 0, 0, Me.CorrNode, Nothing, Me.AutoNo, 0, Nothing, Nothing)
                bFieldsUpdated = True
            End If

            ' Returns True on every completed path; failures surface as exceptions, which
            ' InsertUpdateRecord rethrows.
            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        Finally
            objChangeHistory = Nothing
            objOldData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Approves the waiting step of the record named by AutoNo. It re-reads the row from the data
    ''' layer instead of using rsMain, checks that the supervisor on this instance differs from the
    ''' operator stored for that step, stamps supervisor, node and date, sets Authorised to 1 and
    ''' saves. A closing step also sets Status to 9, and a correction closes its change-history
    ''' batch afterwards.
    ''' </summary>
    Public Function Pass() As Boolean
        Dim objData As dDPClientMaster
        Dim objCorrection As dChangeHistory
        Dim BatchTable As DataTable
        Dim objRow As DataRow
        Dim iAuthorised As Integer
        Dim iEntryOpr As Integer
        Dim iCorrOpr As Integer
        Dim iClosingOpr As Integer

        Try
            objData = New dDPClientMaster
            BatchTable = objData.GetRecord(Me.AutoNo)
            ' Messages in Pass and Reject are fixed English text rather than resource lookups.
            If IsNothing(BatchTable) OrElse BatchTable.Rows.Count = 0 Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If

            objRow = BatchTable.Rows(0)

            ' A null Authorised column counts as 0, the state an insert leaves behind.
            iAuthorised = IIf(IsDBNull(objRow.Item("Authorised")) = True, 0, objRow.Item("Authorised"))

            ' 1 means already approved. An Authorised value other than 0 to 3 matches no branch,
            ' so the row is saved back unchanged and Pass returns True.
            If iAuthorised = 1 Then
                ErrorStr = "Record is already authorised."
                Return False

            ElseIf iAuthorised = 0 Then 'Operator Supervisor
                iEntryOpr = IIf(IsDBNull(objRow.Item("EntryOpr")) = True, 0, objRow.Item("EntryOpr"))
                ' Operator and supervisor must differ: a stored EntryOpr of 12 with EntrySpr 12 on
                ' this instance is refused, while EntrySpr 15 passes.
                If Me.EntrySpr = iEntryOpr Then
                    ErrorStr = "Entry Operator and supervisor can not be same."
                    Return False
                End If
                ' The supervisor stamp comes from this instance, so EntrySpr, EntryAuthoNode and
                ' EntryAuthoDate must be set before calling Pass.
                objRow.Item("EntrySpr") = Me.EntrySpr
                objRow.Item("EntryAuthoNode") = Me.EntryAuthoNode
                objRow.Item("EntryAuthoDate") = Me.EntryAuthoDate
                objRow.Item("Authorised") = 1

            ElseIf iAuthorised = 2 Then 'Correction by supervisor
                iCorrOpr = IIf(IsDBNull(objRow.Item("CorrOpr")) = True, 0, objRow.Item("CorrOpr"))
                ' The same rule for corrections compares the stored CorrOpr with CorrSpr on this
                ' instance.
                If Me.CorrSpr = iCorrOpr Then
                    ErrorStr = "Correction operator and supervisor can not be same."
                    Return False
                End If
                objRow.Item("CorrSpr") = Me.CorrSpr
                objRow.Item("CorrAuthoNode") = Me.CorrAuthoNode
                objRow.Item("CorrAuthoDate") = Me.CorrAuthoDate
                objRow.Item("Authorised") = 1

            ElseIf iAuthorised = 3 Then 'Closing Supervisor
                iClosingOpr = IIf(IsDBNull(objRow.Item("ClosingOpr")) = True, 0, objRow.Item("ClosingOpr"))
                If Me.ClosingSpr = iClosingOpr Then
                    ErrorStr = "Closing operator and supervisor can not be same."
                    Return False
                End If
                objRow.Item("ClosingSpr") = Me.ClosingSpr
                objRow.Item("ClosingAuthoNode") = Me.ClosingAuthoNode
                objRow.Item("ClosingAuthoDate") = Me.ClosingAuthoDate
                objRow.Item("Authorised") = 1
                objRow.Item("Status") = 9 'Closed(After passing)
            End If

            ' The row is saved before the change history is updated, so an exception in
            ' UpdateCorrectionBatch leaves the record approved and is rethrown.
            If objData.InsertUpdateRecord(BatchTable) = False Then
                ErrorStr = "Error occured while passing record"
                Return False
            End If

            If iAuthorised = 2 Then 'Correction by supervisor
                objCorrection = New dChangeHistory
                Dim dt As DataTable = objCorrection.GetListForDPClientMasterCorrection(Me.AutoNo)
                ' The batch number comes from the first row of the correction list for this
                ' AutoNo; when the list is empty iBatchID keeps its current value, e.g. the number
                ' RecordChanges drew on this instance, or 0.
                If Not dt Is Nothing AndAlso dt.Rows.Count > 0 Then Me.iBatchID = dt.Rows(0)("BatchId")
                objCorrection.UpdateCorrectionBatch(Me.iBatchID, 0, Me.CorrSpr, "", False)
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            objData = Nothing
            objCorrection = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Rejects the waiting step of the record named by AutoNo, stamping the supervisor and setting
    ''' Authorised to 1 as Pass does, with a different effect per step: a new entry is closed with
    ''' Status 9, a correction is rolled back to the old values in its change history, and a closing
    ''' request is cleared without changing Status.
    ''' </summary>
    Public Function Reject() As Boolean
        Dim objData As dDPClientMaster
        Dim BatchTable As DataTable
        Dim objRow As DataRow
        Dim iAuthorised As Integer
        Dim objCorrection As dChangeHistory = Nothing

        Try
            objData = New dDPClientMaster
            BatchTable = objData.GetRecord(Me.AutoNo)
            If IsNothing(BatchTable) OrElse BatchTable.Rows.Count = 0 Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If

            objRow = BatchTable.Rows(0)

            ' A null Authorised column is treated as 0, and a record already at 1 is refused.
            iAuthorised = IIf(IsDBNull(objRow.Item("Authorised")) = True, 0, objRow.Item("Authorised"))
            If iAuthorised = 1 Then
                ErrorStr = "Record is already authorised."
                Return False

            ElseIf iAuthorised = 0 Then 'Operator Supervisor
                objRow.Item("EntrySpr") = Me.EntrySpr
                objRow.Item("EntryAuthoNode") = Me.EntryAuthoNode
                objRow.Item("EntryAuthoDate") = Me.EntryAuthoDate
                objRow.Item("Authorised") = 1
                ' Rejecting a new entry keeps the row but marks it closed.
                objRow.Item("Status") = 9 'Closed(Rejected)

            ElseIf iAuthorised = 2 Then 'Correction by supervisor
                objRow.Item("CorrSpr") = Me.CorrSpr
                objRow.Item("CorrAuthoNode") = Me.CorrAuthoNode
                objRow.Item("CorrAuthoDate") = Me.CorrAuthoDate
                objRow.Item("Authorised") = 1

            ElseIf iAuthorised = 3 Then 'Closing Supervisor
                objRow.Item("ClosingSpr") = Me.ClosingSpr
                objRow.Item("ClosingAuthoNode") = Me.ClosingAuthoNode
                objRow.Item("ClosingAuthoDate") = Me.ClosingAuthoDate
                objRow.Item("Authorised") = 1
            End If

            ' Correction rollback: each history entry names a column by its position in FieldCode
            ' and holds the value before the change in OldValue, which is written back into the
            ' row.
            If iAuthorised = 2 Then
                objCorrection = New dChangeHistory
                Dim dt As DataTable = objCorrection.GetListForDPClientMasterCorrection(Me.AutoNo)

                If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then
                    Me.iBatchID = dt.Rows(0)("BatchId")
                    ' Every entry is matched against every column index, so the work grows with
                    ' entries times columns; an entry whose FieldCode matches no index changes
                    ' nothing.
                    For Each dr As DataRow In dt.Rows
                        For iCount As Integer = 0 To BatchTable.Columns.Count - 1
                            If iCount = dr("FieldCode") Then
                                ' OldValue is parsed with the exact format "dd/MM/yyyy", so
                                ' "05/03/1990" becomes 5 March 1990; text that does not parse
                                ' leaves MinValue, which is written as DBNull, as is a null
                                ' OldValue.
                                If BatchTable.Columns(iCount).DataType.ToString = "System.DateTime" Then

                                    If Not IsDBNull(dr("OldValue")) Then
                                        Dim dtValue As DateTime = DateTime.MinValue
                                        DateTime.TryParseExact(dr("OldValue").ToString, "dd/MM/yyyy", New System.Globalization.CultureInfo("en-US"), System.Globalization.DateTimeStyles.None, dtValue)

                                        If DateTime.Compare(dtValue, DateTime.MinValue) = 0 Then
                                            objRow.Item(iCount) = DBNull.Value
                                        Else
                                            objRow.Item(iCount) = dtValue
                                        End If
                                    Else
                                        objRow.Item(iCount) = DBNull.Value
                                    End If

                                ElseIf BatchTable.Columns(iCount).DataType.ToString = "System.Boolean" Then
                                    ' Flags come back True only for 1; any other number or a null
                                    ' gives False, and text that is not a number makes CShort
                                    ' throw.
                                    If dr.IsNull("OldValue") = True Then
                                        objRow.Item(iCount) = False
                                    Else
                                        If CShort(dr("OldValue")) = 1 Then
                                            objRow.Item(iCount) = True
                                        Else
                                            objRow.Item(iCount) = False
                                        End If
                                    End If
                                Else
                                    ' Other column types receive OldValue as it is and rely on the
                                    ' column to convert it.
                                    objRow.Item(iCount) = dr("OldValue")
                                End If
                            End If
                        Next
                    Next
                End If
            End If

            ' The restored row is saved before the batch is updated.
            If objData.InsertUpdateRecord(BatchTable) = False Then
                ErrorStr = "Error occured while rejecting record"
                Return False
            End If

            ' objCorrection was created in the correction branch above and iBatchID came from the
            ' same list; an empty list leaves iBatchID at its current value.
            If iAuthorised = 2 Then
                objCorrection.UpdateCorrectionBatch(Me.iBatchID, 0, Me.CorrSpr, "", False)
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Turns a DPID and ClientID pair into the record's row number without loading the record.
    ''' </summary>
    Public Function GetAutoNo(ByVal DPID As String, ByVal ClientID As Long) As Long
        Dim objData As dDPClientMaster
        Dim lngAutoNo As Long
        Try
            objData = New dDPClientMaster
            lngAutoNo = objData.GetAutoNo(DPID, ClientID)
            Return lngAutoNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAutoNo", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Requests closure: Authorised 3 marks a closing step for Pass or Reject, and turning off
    ''' blnRecordChanges keeps the update from logging changes and from replacing 3 with 2. The
    ''' record must already be loaded into rsMain by a GetRecord call, because the update writes
    ''' into that row.
    ''' </summary>
    Public Function CloseDPClientMaster() As Boolean

        Try
            Me.Authorised = 3
            blnRecordChanges = False
            Return Me.InsertUpdateRecord(DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "CloseDPClientMaster", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Fetches DPID and ClientID for an AutoNo through the ByRef parameters and returns the data
    ''' layer's Boolean result; rsMain and the properties are not touched.
    ''' </summary>
    Public Function GetDPIDClienID(ByVal AutoNo As Integer, ByRef DPID As String, ByRef ClientID As Long) As Boolean
        Dim blnSuccess As Boolean = False
        Dim objData As dDPClientMaster

        Try
            objData = New dDPClientMaster
            blnSuccess = objData.GetDPIDClienID(AutoNo, DPID, ClientID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDPIDClienID", gModuleName)
        End Try
        Return blnSuccess

    End Function

    ''' <summary>
    ''' The three list methods pass the branch code and pSpr, which defaults to 0, unchanged to the
    ''' matching dDPClientMaster query and return its table.
    ''' </summary>
    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer, _
            Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            GetUnAuthorisedEntryList = objData.GetUnAuthorisedEntryList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedCloseList(ByVal pBranchCode As Integer, _
            Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            GetUnAuthorisedCloseList = objData.GetUnAuthorisedCloseList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCloseList", gModuleName)
        End Try
    End Function

    Public Function GetUnAuthorisedCorrectionList(ByVal pBranchCode As Integer, _
            Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            GetUnAuthorisedCorrectionList = objData.GetUnAuthorisedCorrectionList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedCorrectionList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Turns the stored codes into display text. Each text is reset to "" first and filled only
    ''' when its code is above 0 and the lookup succeeds, so no text from an earlier record remains.
    ''' One bStatistics object serves all five lookups, and Descr is read right after each
    ''' successful GetRecord before the next call replaces it. Returns True once all lookups have
    ''' run; errors are rethrown.
    ''' </summary>
    Public Function GetStatasticCodesDesc() As Boolean
        Dim blnSuccess As Boolean = False
        Dim objStatistic As bStatistics
        Dim objDocMaster As bDocumentMaster

        Try
            objStatistic = New bStatistics

            mvarCategoryDesc = ""
            If Me.Category > 0 AndAlso objStatistic.GetRecord(Enums.iEnumClass.spStatictics.spCDSL_Category, Me.Category, Nothing, "") = True Then
                mvarCategoryDesc = objStatistic.Descr
            End If

            mvarClientTypeDesc = ""
            If Me.ClientType > 0 AndAlso objStatistic.GetRecord(Enums.iEnumClass.spStatictics.ClientType, Me.ClientType, Nothing, "") = True Then
                mvarClientTypeDesc = objStatistic.Descr
            End If

            mvarClientSubTypeDesc = ""
            If Me.ClientSubType > 0 AndAlso objStatistic.GetRecord(Enums.iEnumClass.spStatictics.ClientSubType, Me.ClientSubType, Nothing, "") = True Then
                mvarClientSubTypeDesc = objStatistic.Descr
            End If

            mvarOccupationDesc = ""
            If Me.Occupation > 0 AndAlso objStatistic.GetRecord(Enums.iEnumClass.spStatictics.Occupation, Me.Occupation, Nothing, "") = True Then
                mvarOccupationDesc = objStatistic.Descr
            End If

            mvarNomRelationDesc = ""
            If Me.NomRelation > 0 AndAlso objStatistic.GetRecord(Enums.iEnumClass.spStatictics.Relation, Me.NomRelation, Nothing, "") = True Then
                mvarNomRelationDesc = objStatistic.Descr
            End If

            ' Only 1 and 2 have names; any other account type leaves the text empty.
            Select Case Me.BankAcType
                Case 1
                    mvarBankAcTypeDesc = "Saving"
                Case 2
                    mvarBankAcTypeDesc = "Current"
                Case Else
                    mvarBankAcTypeDesc = ""
            End Select

            ' Document texts come from bDocumentMaster instead of the statistics table, and are
            ' looked up only for codes above 0.
            objDocMaster = New bDocumentMaster

            mvarDocument1Desc = ""
            If Me.Document1 > 0 Then mvarDocument1Desc = objDocMaster.GetDescription(Me.Document1)

            mvarDocument2Desc = ""
            If Me.Document2 > 0 Then mvarDocument2Desc = objDocMaster.GetDescription(Me.Document2)

            mvarDocument3Desc = ""
            If Me.Document3 > 0 Then mvarDocument3Desc = objDocMaster.GetDescription(Me.Document3)

            blnSuccess = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStatasticCodesDesc", gModuleName)
        Finally
            objStatistic = Nothing
            objDocMaster = Nothing
        End Try
        Return blnSuccess

    End Function

    ''' <summary>
    ''' Loads the DP master for a non-blank DPID, ignoring whether it was found, then resolves the
    ''' code texts; the result is that of GetStatasticCodesDesc. DPID should be set first, e.g. by a
    ''' GetRecord call.
    ''' </summary>
    Public Function GetOtherDetails() As Boolean
        Dim blnSuccess As Boolean = False

        Try
            If Not Me.DPID Is Nothing AndAlso Me.DPID.Trim.Length > 0 Then
                Call Me.DPMaster.GetRecord(Me.DPID.Trim, Nothing)
            End If
            blnSuccess = Me.GetStatasticCodesDesc()

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOtherDetails", gModuleName)
        End Try
        Return blnSuccess
    End Function


    ''' <summary>
    ''' Returns the data layer's client list for a DPID without changing rsMain or the properties.
    ''' </summary>
    Public Function GetClientList(ByVal DPID As String) As DataTable
        Dim table As DataTable = Nothing
        Try
            table = (New dDPClientMaster).GetClientList(DPID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetClientList", gModuleName)
        End Try
        Return table
    End Function

    ''' <summary>
    ''' Existence test for a DPID and ClientID pair answered by the data layer's CustRecordExists
    ''' query rather than RecordExists; rsMain and the properties are left unchanged.
    ''' </summary>
    Public Function CustRecordExists(ByVal DPID As String, ByVal ClientID As Long) As Boolean
        Dim blnExists As Boolean = False
        Dim objData As dDPClientMaster
        Try
            objData = New dDPClientMaster
            blnExists = objData.CustRecordExists(DPID, ClientID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CustRecordExists", gModuleName)
        End Try
        Return blnExists
    End Function


End Class
