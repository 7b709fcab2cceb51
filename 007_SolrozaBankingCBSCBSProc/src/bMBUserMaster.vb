' Keeps one mobile-banking user record in memory. GetRecord or GetRecordByCellAndPin loads a
' DataTable from CBSData.dMBUserMaster into rsMain, and FillProperties copies its first row into
' the properties, decrypting the stored PIN with 3DES. InsertUpdateRecord takes the reverse path:
' FillRs writes the properties back into that first row, encrypting the PIN and stamping dates,
' and then the table goes to the data layer. If update mode detects a PIN change, a history entry
' is also written. rsMain and dr are shared between these calls, so an update expects the same
' record to have been loaded first. The other public methods forward to the data layer, and
' GeneratePin builds a short numeric PIN from cryptographic random bytes.
Option Explicit On

Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Public Class bMBUserMaster
    Inherits BusinessCommon
    ''' <summary>
    ''' Every Catch block passes this module name, with its method name, to LANVOVEXError, so a
    ''' wrapped error shows where it was raised.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bMBUserMaster"
#Region "PartySignature Properties"
    Private mvarCustID As Integer
    Public Property CustID() As Integer
        Get
            CustID = mvarCustID
        End Get
        Set(ByVal Value As Integer)
            mvarCustID = Value
        End Set
    End Property
    Private mvarPin As String
    ''' <summary>
    ''' Holds the plain PIN: FillProperties decrypts into it and FillRs encrypts it on save. A blank
    ''' value means no PIN and is stored as NULL.
    ''' </summary>
    Public Property Pin() As String
        Get
            Pin = mvarPin
        End Get
        Set(ByVal Value As String)
            mvarPin = Value
        End Set
    End Property
    Private mvarIsPinGenerated As Short
    Public Property IsPinGenerated() As Short
        Get
            IsPinGenerated = mvarIsPinGenerated
        End Get
        Set(ByVal Value As Short)
            mvarIsPinGenerated = Value
        End Set
    End Property
    Private mvarIsPinPrinted As Short
    Public Property IsPinPrinted() As Short
        Get
            IsPinPrinted = mvarIsPinPrinted
        End Get
        Set(ByVal Value As Short)
            mvarIsPinPrinted = Value
        End Set
    End Property
    Private mvarNoofTimesPinPrinted As Short
    Public Property NoofTimesPinPrinted() As Short
        Get
            NoofTimesPinPrinted = mvarNoofTimesPinPrinted
        End Get
        Set(ByVal Value As Short)
            mvarNoofTimesPinPrinted = Value
        End Set
    End Property
    Private mvarNoofTimesPinChanged As Short
    Public Property NoofTimesPinChanged() As Short
        Get
            NoofTimesPinChanged = mvarNoofTimesPinChanged
        End Get
        Set(ByVal Value As Short)
            mvarNoofTimesPinChanged = Value
        End Set
    End Property
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Private mvarAuthorised As Short
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Private mvarPinGeneratedOpr As Integer
    Public Property PinGeneratedOpr() As Integer
        Get
            PinGeneratedOpr = mvarPinGeneratedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarPinGeneratedOpr = Value
        End Set
    End Property
    ''' <summary>
    ''' Held as Object so it can carry DBNull.Value when the column is NULL. FillRs never writes
    ''' this property back; it only stamps the column with the current time when a PIN is newly set
    ''' or changed.
    ''' </summary>
    Private mvarPinGeneratedDateTime As Object
    Public Property PinGeneratedDateTime() As Object
        Get
            PinGeneratedDateTime = mvarPinGeneratedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarPinGeneratedDateTime = Value
        End Set
    End Property
    Private mvarPinPrintedOpr As Integer
    Public Property PinPrintedOpr() As Integer
        Get
            PinPrintedOpr = mvarPinPrintedOpr
        End Get
        Set(ByVal Value As Integer)
            mvarPinPrintedOpr = Value
        End Set
    End Property
    Private mvarPinPrintedDateTime As Object
    Public Property PinPrintedDateTime() As Object
        Get
            PinPrintedDateTime = mvarPinPrintedDateTime
        End Get
        Set(ByVal Value As Object)
            mvarPinPrintedDateTime = Value
        End Set
    End Property
    Private mvarPinChangeDateTime As Object
    Public Property PinChangeDateTime() As Object
        Get
            PinChangeDateTime = mvarPinChangeDateTime
        End Get
        Set(ByVal Value As Object)
            mvarPinChangeDateTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by InsertUpdateRecord during an update with a PIN. They hold the stored ciphertext and
    ''' the encrypted new PIN, are compared to detect a change, and are then passed to the history
    ''' entry.
    ''' </summary>
    Private strOldPin As String
    Private strNewPin As String
    Private mvarClientIP As String
    ''' <summary>
    ''' ClientIP, TerminalID and WorkingDate are read only when InsertUpdateRecord writes a PIN
    ''' history entry, so they must be set before that call.
    ''' </summary>
    Public WriteOnly Property ClientIP() As String
        Set(ByVal Value As String)
            mvarClientIP = Value
        End Set
    End Property
    Private mvarTerminalID As Integer
    Public WriteOnly Property TerminalID() As Integer
        Set(ByVal Value As Integer)
            mvarTerminalID = Value
        End Set
    End Property

    Private mvarWorkingDate As Date
    Public WriteOnly Property WorkingDate() As Date
        Set(ByVal Value As Date)
            mvarWorkingDate = Value
        End Set
    End Property
    Private mvarGroupTrfAllow As Short
    Public Property GroupTrfAllow() As Short
        Get
            GroupTrfAllow = mvarGroupTrfAllow
        End Get
        Set(ByVal Value As Short)
            mvarGroupTrfAllow = Value
        End Set
    End Property
    Private mvarThirdPartyTrfAllow As Short
    Public Property ThirdPartyTrfAllow() As Short
        Get
            ThirdPartyTrfAllow = mvarThirdPartyTrfAllow
        End Get
        Set(ByVal Value As Short)
            mvarThirdPartyTrfAllow = Value
        End Set
    End Property
    Private mvarUtilityPayAllow As Short
    Public Property UtilityPayAllow() As Short
        Get
            UtilityPayAllow = mvarUtilityPayAllow
        End Get
        Set(ByVal Value As Short)
            mvarUtilityPayAllow = Value
        End Set
    End Property

    ''' <summary>
    ''' rsMain holds the last table loaded and dr the row FillRs writes into; both persist between
    ''' calls.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, and callers run it only after checking that the
    ''' table has rows. NULL numeric columns become 0 and NULL date columns stay DBNull.Value, which
    ''' matches FillRs writing 0 back as NULL.
    ''' </summary>
    Private Sub FillProperties()
        Dim objFunctions As New General.clsFunctions
        Try
            CustID = IIf(IsDBNull(rsMain.Rows(0)("CustID")), 0, rsMain.Rows(0)("CustID"))
            IsPinGenerated = IIf(IsDBNull(rsMain.Rows(0)("IsPinGenerated")), 0, rsMain.Rows(0)("IsPinGenerated"))
            IsPinPrinted = IIf(IsDBNull(rsMain.Rows(0)("IsPinPrinted")), 0, rsMain.Rows(0)("IsPinPrinted"))
            NoofTimesPinPrinted = IIf(IsDBNull(rsMain.Rows(0)("NoofTimesPinPrinted")), 0, rsMain.Rows(0)("NoofTimesPinPrinted"))
            NoofTimesPinChanged = IIf(IsDBNull(rsMain.Rows(0)("NoofTimesPinChanged")), 0, rsMain.Rows(0)("NoofTimesPinChanged"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
            Authorised = IIf(IsDBNull(rsMain.Rows(0)("Authorised")), 0, rsMain.Rows(0)("Authorised"))
            PinGeneratedOpr = IIf(IsDBNull(rsMain.Rows(0)("PinGeneratedOpr")), 0, rsMain.Rows(0)("PinGeneratedOpr"))
            PinGeneratedDateTime = IIf(IsDBNull(rsMain.Rows(0)("PinGeneratedDateTime")), DBNull.Value, rsMain.Rows(0)("PinGeneratedDateTime"))
            PinPrintedOpr = IIf(IsDBNull(rsMain.Rows(0)("PinPrintedOpr")), 0, rsMain.Rows(0)("PinPrintedOpr"))
            PinPrintedDateTime = IIf(IsDBNull(rsMain.Rows(0)("PinPrintedDateTime")), DBNull.Value, rsMain.Rows(0)("PinPrintedDateTime"))
            PinChangeDateTime = IIf(IsDBNull(rsMain.Rows(0)("PinChangeDateTime")), DBNull.Value, rsMain.Rows(0)("PinChangeDateTime"))

            ' A NULL or whitespace-only stored PIN gives an empty Pin without calling Decrypt3Des.
            ' Otherwise the stored ciphertext is decrypted with the swMobileBanking option.
            If IsDBNull(rsMain.Rows(0)("Pin")) = True OrElse Trim(rsMain.Rows(0)("Pin")) = "" Then
                Pin = ""
            Else
                Pin = IIf(IsDBNull(rsMain.Rows(0)("Pin")), "", objFunctions.Decrypt3Des(rsMain.Rows(0)("Pin"), General.clsFunctions.eSoftware.swMobileBanking))
            End If
            GroupTrfAllow = IIf(IsDBNull(rsMain.Rows(0)("GroupTrfAllow")), 0, rsMain.Rows(0)("GroupTrfAllow"))
            ThirdPartyTrfAllow = IIf(IsDBNull(rsMain.Rows(0)("ThirdPartyTrfAllow")), 0, rsMain.Rows(0)("ThirdPartyTrfAllow"))
            UtilityPayAllow = IIf(IsDBNull(rsMain.Rows(0)("UtilityPayAllow")), 0, rsMain.Rows(0)("UtilityPayAllow"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        Finally
            objFunctions = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties into row 0 of rsMain, mapping 0 and blank values to NULL, and decides
    ''' whether the PIN changed by comparing ciphertexts. It must run only after the target row sits
    ''' at row 0 of rsMain.
    ''' </summary>
    Private Sub FillRs()
        Dim IsPinChanged As Boolean
        Dim objFunctions As New General.clsFunctions
        Try
            dr = rsMain.Rows(0)
            ' The PIN is stored encrypted, so it is encrypted once for the comparison and the save.
            Dim strEncPin As String = ""
            If Pin <> "" Then strEncPin = objFunctions.Encrypt3Des(Pin, General.clsFunctions.eSoftware.swMobileBanking)
            ' A change counts only for an existing row that already had a PIN, when Pin is now
            ' blank or its ciphertext differs from the stored one. A newly added row, or one whose
            ' PIN is NULL, is never a change.
            If dr.RowState <> DataRowState.Added AndAlso IsDBNull(dr("Pin")) = False AndAlso (Pin = "" OrElse dr("Pin") <> strEncPin) Then IsPinChanged = True
            ' The generation time is stamped when a non-blank PIN is set for the first time or
            ' replaced, but not when the PIN is cleared.
            Dim IsPinStamped As Boolean = Pin <> "" AndAlso (IsPinChanged OrElse IsDBNull(dr("Pin")))

            dr("CustID") = IIf(CustID = 0, DBNull.Value, CustID)
            ' This value is temporary; the Pin column is reassigned further down to the ciphertext
            ' or NULL.
            dr("Pin") = IIf(Pin = "", DBNull.Value, Pin)
            dr("IsPinGenerated") = IIf(IsPinGenerated = 0, DBNull.Value, IsPinGenerated)
            dr("IsPinPrinted") = IIf(IsPinPrinted = 0, DBNull.Value, IsPinPrinted)
            dr("NoofTimesPinPrinted") = IIf(NoofTimesPinPrinted = 0, DBNull.Value, NoofTimesPinPrinted)
            ' Unlike the other numeric columns, this one is never turned into NULL. On a change a
            ' stored count of 2 becomes 3; otherwise the property value is written unchanged.
            dr("NoofTimesPinChanged") = IIf(IsPinChanged = True, Val(CInt(NoofTimesPinChanged) & "") + 1, NoofTimesPinChanged)
            ' The column gets text rather than a Date: day, three-letter month name and four-digit
            ' year, followed by 24-hour time with seconds.
            If IsPinStamped Then dr("PinGeneratedDateTime") = VB6.Format(Now, "dd-MMM-yyyy HH:mm:ss")
            dr("Status") = IIf(Status = 0, DBNull.Value, Status)
            dr("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            dr("PinGeneratedOpr") = IIf(PinGeneratedOpr = 0, DBNull.Value, PinGeneratedOpr)
            dr("PinPrintedOpr") = IIf(PinPrintedOpr = 0, DBNull.Value, PinPrintedOpr)
            ' Nothing, DBNull.Value or any value IsDate rejects is saved as NULL, so a DBNull
            ' loaded by FillProperties round-trips unchanged.
            If IsNothing(PinPrintedDateTime) = True OrElse IsDate(PinPrintedDateTime) = False Then
                dr("PinPrintedDateTime") = DBNull.Value
            Else
                dr("PinPrintedDateTime") = PinPrintedDateTime
            End If
            ' Same rule as the printed time: the property is saved as given when it is a date,
            ' otherwise as NULL.
            If IsNothing(PinChangeDateTime) = True OrElse IsDate(PinChangeDateTime) = False Then
                dr("PinChangeDateTime") = DBNull.Value
            Else
                dr("PinChangeDateTime") = PinChangeDateTime
            End If

            ' This is the final Pin value, either the ciphertext computed above or NULL for a
            ' blank PIN.
            If IsDBNull(Pin) OrElse Pin = "" Then
                dr("Pin") = DBNull.Value
            Else
                dr("Pin") = strEncPin
            End If

            ' The three permission flags follow the zero-as-NULL rule, and FillProperties reads
            ' NULL back as 0.
            dr("GroupTrfAllow") = IIf(GroupTrfAllow = 0, DBNull.Value, GroupTrfAllow)
            dr("ThirdPartyTrfAllow") = IIf(ThirdPartyTrfAllow = 0, DBNull.Value, ThirdPartyTrfAllow)
            dr("UtilityPayAllow") = IIf(UtilityPayAllow = 0, DBNull.Value, UtilityPayAllow)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally
            objFunctions = Nothing
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pCustId and fills the properties from its
    ''' first row. With no row it returns False and leaves the properties untouched, although rsMain
    ''' then holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByRef pCustId As Integer) As Boolean
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            rsMain = objData.GetRecord(pCustId, Nothing)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Loads the same way as GetRecord, but looks the row up by cell number, its length and the PIN
    ''' exactly as passed.
    ''' </summary>
    Public Function GetRecordByCellAndPin(ByVal pCellNo As String, ByVal pCellNoLength As Short, ByVal pPin As String) As Boolean
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            rsMain = objData.GetRecordByCellAndPin(pCellNo, pCellNoLength, pPin)
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecordByCellAndPin = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCellAndPin", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Saves the current properties through the data layer and returns its result. For Insert, or
    ''' when nothing has been loaded, GetRecord(0) supplies a table and a new row is appended.
    ''' Because FillRs writes to row 0, this relies on that call returning no rows.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As CBSData.dMBUserMaster
        Dim blnResult As Boolean
        Dim mblnIsPinChanged As Boolean
        Dim objFunctions As General.clsFunctions
        Try
            objData = New CBSData.dMBUserMaster
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                Call GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            ' The change check must read the stored ciphertext before FillRs overwrites row 0. A
            ' blank Pin skips the check, so clearing a PIN writes no history entry.
            If UpdateMode = EnumClass.DataUpdateEnum.Update And Not Pin = "" Then
                objFunctions = New General.clsFunctions
                strOldPin = IIf(IsDBNull(rsMain.Rows(0)("Pin")), "", rsMain.Rows(0)("Pin"))
                strNewPin = objFunctions.Encrypt3Des(Pin, General.clsFunctions.eSoftware.swMobileBanking)
                objFunctions = Nothing
                If strOldPin <> strNewPin Then mblnIsPinChanged = True
            End If
            Call FillRs()
            blnResult = objData.InsertUpdateRecord(rsMain)
            If blnResult = True Then
                If mblnIsPinChanged = True Then
                    ' History type 3 is written only after a successful save. It uses the
                    ' generation time FillRs just stamped into the row and the write-only context
                    ' properties.
                    Call objData.AddInIBPinGenerateHistory(3, CustID, "", strOldPin, strNewPin, dr("PinGeneratedDateTime"), mvarWorkingDate, PinGeneratedOpr, mvarTerminalID, mvarClientIP)
                End If
            End If
            InsertUpdateRecord = blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the branch, the customer id range and the mode straight to the data layer and returns
    ''' its table.
    ''' </summary>
    Public Function GetRsForPinGenerate(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, ByVal pGenMode As Short) As DataTable
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            GetRsForPinGenerate = objData.GetRsForPinGenerate(pBranch, pFromCustId, pToCustId, pGenMode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPinGenerate", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' pCustIds and pGenMode are optional and are forwarded with their defaults, an empty string
    ''' and 0, when omitted.
    ''' </summary>
    Public Function GetRsForPinPrinting(ByVal pBranch As String, ByVal pFromCustId As Integer, ByVal pToCustId As Integer, Optional ByVal pCustIds As String = "", Optional ByVal pGenMode As Short = 0) As DataTable
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            GetRsForPinPrinting = objData.GetRsForPinPrinting(pBranch, pFromCustId, pToCustId, pCustIds, pGenMode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRsForPinPrinting", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Passes the id list text unchanged to the data layer and returns its Boolean result.
    ''' </summary>
    Public Function DeActivatePins(ByVal pCustIds As String) As Boolean
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            DeActivatePins = objData.DeActivatePins(pCustIds)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeActivatePins", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Forwards the customer, user and working date to the data layer and returns its result; no
    ''' state in this object is read or changed.
    ''' </summary>
    Public Function UpdateCmdByExc(ByVal pCustId As Integer, ByVal pUserID As Integer, pWorkingDate As Date) As Boolean
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            UpdateCmdByExc = objData.UpdateCmdByExc(pCustId, pUserID, pWorkingDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateCmdByExc", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Draws 4 random bytes as an unsigned 32-bit number, reduces it modulo 100000001 to the range
    ''' 0 to 100000000, and returns the first four digits of its decimal text. For example,
    ''' 305419896 mod 100000001 is 5419893, which gives "5419". A result below 1000, such as 42,
    ''' gives only "42".
    ''' </summary>
    Public Function GeneratePin() As String
        Dim objFunctions As New General.clsFunctions
        Try
            Dim lngRand As Integer
            Dim bytRand(3) As Byte
            Using objRng As New System.Security.Cryptography.RNGCryptoServiceProvider
                objRng.GetBytes(bytRand)
            End Using
            lngRand = CInt(BitConverter.ToUInt32(bytRand, 0) Mod 100000001UI)
            GeneratePin = Left(lngRand, 4)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GeneratePin", g_modName)
        Finally
            objFunctions = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Records a print event by passing every argument unchanged to the data layer and returning
    ''' its result.
    ''' </summary>
    Public Function AddInIBPinPrintHistory(ByVal pPinType As String, ByVal pCustId As Integer, ByVal pUserID As String, _
    ByVal pPrintDateTime As Date, ByVal pWorkingDate As Date, ByVal pOpr As Integer, ByVal pNode As Integer, ByVal pClientIP As String) As Boolean
        Dim objData As CBSData.dMBUserMaster
        Try
            objData = New CBSData.dMBUserMaster
            AddInIBPinPrintHistory = objData.AddInIBPinPrintHistory(pPinType, pCustId, pUserID, pPrintDateTime, _
            pWorkingDate, pOpr, pNode, pClientIP)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AddInIBPinPrintHistory", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

End Class
