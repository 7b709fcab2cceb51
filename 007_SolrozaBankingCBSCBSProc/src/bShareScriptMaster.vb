' Holds one share script master record as properties and moves it between those properties and row
' 0 of a DataTable that the dShareScriptMaster data class supplies and saves. GetRecord or
' GetRecordByScriptCode loads rsMain and fills the properties. InsertUpdateRecord then logs field
' differences to change history (for updates of unauthorised records only), copies the properties
' into the row, saves it, and reloads the properties. PassReject stamps a supervisor decision onto
' a freshly loaded row and, when a correction batch is rejected, restores the old values recorded
' in that batch before saving. Database nulls become 0 or "" on load and turn back into null on
' save, so for most fields zero and empty mean null.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Implements IDisposable so callers can release the cached rsMain table through Dispose once they
''' are done with the record.
''' </summary>
Public Class bShareScriptMaster
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon
    Implements IDisposable
    ''' <summary>
    ''' Set on the first Dispose call, so later calls release nothing a second time.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Passed as the module argument to LANVOVEXError in the catch blocks, so a wrapped error names
    ''' this class together with the failing method.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bShareScriptMaster"



    ''' <summary>
    ''' Key of the record. GetRecord and PassReject look records up by it, and RecordChanges tags
    ''' every history entry with it. FillRs never writes it back, so its stored value comes from the
    ''' row itself.
    ''' </summary>
    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property ScriptCode() As String
        Get
            Return mvarScriptCode
        End Get
        Set(ByVal Value As String)
            mvarScriptCode = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            Return mvarCompanyName
        End Get
        Set(ByVal Value As String)
            mvarCompanyName = Value
        End Set
    End Property

    Public Property ShareNature() As String
        Get
            Return mvarShareNature
        End Get
        Set(ByVal Value As String)
            mvarShareNature = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded and saved as a Short. A value of 0 is stored as a database null and read back as 0.
    ''' </summary>
    Public Property StockExchg() As Short
        Get
            Return mvarStockExchg
        End Get
        Set(ByVal Value As Short)
            mvarStockExchg = Value
        End Set
    End Property

    Public Property LastPrice() As Decimal
        Get
            Return mvarLastPrice
        End Get
        Set(ByVal Value As Decimal)
            mvarLastPrice = Value
        End Set
    End Property

    Public Property LastPriceDate() As Date
        Get
            Return mvarLastPriceDate
        End Get
        Set(ByVal Value As Date)
            mvarLastPriceDate = Value
        End Set
    End Property

    Public Property FaceValue() As Decimal
        Get
            Return mvarFaceValue
        End Get
        Set(ByVal Value As Decimal)
            mvarFaceValue = Value
        End Set
    End Property

    Public Property Margin() As Decimal
        Get
            Return mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property

    ''' <summary>
    ''' Maps to the database column "Operator" in FillProperties, FillRs and RecordChanges. A value
    ''' of 0 is saved as null.
    ''' </summary>
    Public Property Operator_Renamed() As Integer
        Get
            Return mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    ''' <summary>
    ''' PassReject writes the approving supervisor straight into the row, not through this property.
    ''' After PassReject, this property therefore still holds the value that GetRecord read.
    ''' </summary>
    Public Property Supervisor() As Integer
        Get
            Return mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as is, including 0, unlike most numeric properties. InsertUpdateRecord records change
    ''' history in Update mode only while this property is 0. PassReject sets the column to 1.
    ''' </summary>
    Public Property Authorised() As Short
        Get
            Return mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Also saved as is, including 0. PassReject sets it to 9 when a record is rejected without a
    ''' correction batch, and to 0 when a correction batch is passed or rejected.
    ''' </summary>
    Public Property Status() As Short
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property PaidCapital() As Decimal
        Get
            Return mvarPaidCapital
        End Get
        Set(ByVal Value As Decimal)
            mvarPaidCapital = Value
        End Set
    End Property

    Public Property FIIWarning() As Decimal
        Get
            Return mvarFIIWarning
        End Get
        Set(ByVal Value As Decimal)
            mvarFIIWarning = Value
        End Set
    End Property

    Public Property NRIwarning() As Decimal
        Get
            Return mvarNRIwarning
        End Get
        Set(ByVal Value As Decimal)
            mvarNRIwarning = Value
        End Set
    End Property

    Public Property FIIOver() As Decimal
        Get
            Return mvarFIIOver
        End Get
        Set(ByVal Value As Decimal)
            mvarFIIOver = Value
        End Set
    End Property

    Public Property NRIOver() As Decimal
        Get
            Return mvarNRIOver
        End Get
        Set(ByVal Value As Decimal)
            mvarNRIOver = Value
        End Set
    End Property

    Public Property Contact() As String
        Get
            Return mvarContact
        End Get
        Set(ByVal Value As String)
            mvarContact = Value
        End Set
    End Property

    Public Property ISIMCode() As String
        Get
            Return mvarISIMCode
        End Get
        Set(ByVal Value As String)
            mvarISIMCode = Value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return mvarAddress1
        End Get
        Set(ByVal Value As String)
            mvarAddress1 = Value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return mvarAddress2
        End Get
        Set(ByVal Value As String)
            mvarAddress2 = Value
        End Set
    End Property

    Public Property Address3() As String
        Get
            Return mvarAddress3
        End Get
        Set(ByVal Value As String)
            mvarAddress3 = Value
        End Set
    End Property

    Public Property City() As Integer
        Get
            Return mvarCity
        End Get
        Set(ByVal Value As Integer)
            mvarCity = Value
        End Set
    End Property

    Public Property Pin() As String
        Get
            Return mvarPin
        End Get
        Set(ByVal Value As String)
            mvarPin = Value
        End Set
    End Property

    Public Property SecNature() As Integer
        Get
            Return mvarSecNature
        End Get
        Set(ByVal Value As Integer)
            mvarSecNature = Value
        End Set
    End Property

    Public Property CorrectionOpr() As Integer
        Get
            Return mvarCorrectionOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionOpr = Value
        End Set
    End Property

    Public Property CorrectionSpr() As Integer
        Get
            Return mvarCorrectionSpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrectionSpr = Value
        End Set
    End Property

    ''' <summary>
    ''' Typed Object, and never read from or written to the row. It is only handed to each
    ''' change-history entry that RecordChanges adds, so its value at the time of an update is what
    ''' those entries receive.
    ''' </summary>
    Public Property WorkingDate() As Object
        Get
            Return mvarWorkingDate
        End Get
        Set(ByVal objData As Object)
            mvarWorkingDate = objData
        End Set
    End Property
    Public Property TrnBase() As Integer
        Get
            Return mvarTrnBase
        End Get
        Set(ByVal Value As Integer)
            mvarTrnBase = Value
        End Set
    End Property
    Public Property TrnNature() As Integer
        Get
            Return mvarTrnNature
        End Get
        Set(ByVal Value As Integer)
            mvarTrnNature = Value
        End Set
    End Property
    ''' <summary>
    ''' A Double, unlike Margin, which is Decimal. A value of exactly 0 is saved as null by FillRs.
    ''' </summary>
    Public Property BuyingMargin() As Double
        Get
            Return mvarBuyingMargin
        End Get
        Set(ByVal Value As Double)
            mvarBuyingMargin = Value
        End Set
    End Property
    Public Property SellingMargin() As Double
        Get
            Return mvarSellingMargin
        End Get
        Set(ByVal Value As Double)
            mvarSellingMargin = Value
        End Set
    End Property


    ''' <summary>
    ''' Backing fields for the properties above. They hold the type defaults (0, Nothing,
    ''' Date.MinValue) until FillProperties or a setter assigns them.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarScriptCode As String
    Private mvarCompanyName As String
    Private mvarShareNature As String
    Private mvarStockExchg As Short
    Private mvarLastPrice As Decimal
    Private mvarLastPriceDate As Date
    Private mvarFaceValue As Decimal
    Private mvarMargin As Decimal
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarPaidCapital As Decimal
    Private mvarFIIWarning As Decimal
    Private mvarNRIwarning As Decimal
    Private mvarFIIOver As Decimal
    Private mvarNRIOver As Decimal
    Private mvarContact As String
    Private mvarISIMCode As String
    Private mvarAddress1 As String
    Private mvarAddress2 As String
    Private mvarAddress3 As String
    Private mvarCity As Integer
    Private mvarPin As String
    Private mvarSecNature As Integer
    Private mvarCorrectionSpr As Integer
    Private mvarCorrectionOpr As Integer
    Private mvarWorkingDate As Object
    Private strCorrection As Integer
    Private mvarTrnBase As Integer
    Private mvarTrnNature As Integer
    Private mvarBuyingMargin As Double
    Private mvarSellingMargin As Double


    ''' <summary>
    ''' Row 0 of this table is the record every method works on. GetRecord and GetRecordByScriptCode
    ''' replace the table, InsertUpdateRecord and PassReject hand the whole table to the data layer
    ''' for saving, and Dispose releases it.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Points at the row that FillProperties reads or FillRs writes; InsertUpdateRecord sets it to
    ''' a new row on insert.
    ''' </summary>
    Private dr As DataRow


    ''' <summary>
    ''' Copies row 0 into the properties and turns each DBNull into 0 for numbers and "" for
    ''' strings, so property values are never null. IIf returns Object, so each assignment relies on
    ''' late-bound conversion to the property type. A missing column or a value that does not
    ''' convert raises an error, which is rethrown. This method is the inverse of FillRs: for
    ''' example, a null Margin is read as 0, and FillRs saves that 0 back as null.
    ''' </summary>
    Private Sub FillProperties()
        Try


            ' rsMain must hold at least one row. GetRecord and GetRecordByScriptCode check
            ' Rows.Count first, and InsertUpdateRecord calls this only after a row has been saved.
            dr = rsMain.Rows(0)


            Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))

            ScriptCode = IIf(IsDBNull(dr("ScriptCode")), "", dr("ScriptCode"))

            CompanyName = IIf(IsDBNull(dr("CompanyName")), "", dr("CompanyName"))

            ShareNature = IIf(IsDBNull(dr("ShareNature")), "", dr("ShareNature"))

            StockExchg = IIf(IsDBNull(dr("StockExchg")), 0, dr("StockExchg"))

            LastPrice = IIf(IsDBNull(dr("LastPrice")), 0, dr("LastPrice"))

            ' LastPriceDate is converted through GetDateFromDB rather than IIf; FillRs uses
            ' GetDateForDB for the reverse step.
            LastPriceDate = GetDateFromDB(dr("LastPriceDate"))

            FaceValue = IIf(IsDBNull(dr("FaceValue")), 0, dr("FaceValue"))

            Margin = IIf(IsDBNull(dr("Margin")), 0, dr("Margin"))

            Operator_Renamed = IIf(IsDBNull(dr("Operator")), 0, dr("Operator"))

            Supervisor = IIf(IsDBNull(dr("Supervisor")), 0, dr("Supervisor"))

            Authorised = IIf(IsDBNull(dr("Authorised")), 0, dr("Authorised"))

            Status = IIf(IsDBNull(dr("Status")), 0, dr("Status"))

            PaidCapital = IIf(IsDBNull(dr("PaidCapital")), 0, dr("PaidCapital"))

            FIIWarning = IIf(IsDBNull(dr("FIIWarning")), 0, dr("FIIWarning"))

            NRIwarning = IIf(IsDBNull(dr("NRIwarning")), 0, dr("NRIwarning"))

            FIIOver = IIf(IsDBNull(dr("FIIOver")), 0, dr("FIIOver"))

            NRIOver = IIf(IsDBNull(dr("NRIOver")), 0, dr("NRIOver"))

            Contact = IIf(IsDBNull(dr("Contact")), "", dr("Contact"))

            ISIMCode = IIf(IsDBNull(dr("ISIMCode")), "", dr("ISIMCode"))

            Address1 = IIf(IsDBNull(dr("Address1")), "", dr("Address1"))

            Address2 = IIf(IsDBNull(dr("Address2")), "", dr("Address2"))

            Address3 = IIf(IsDBNull(dr("Address3")), "", dr("Address3"))

            City = IIf(IsDBNull(dr("City")), 0, dr("City"))

            Pin = IIf(IsDBNull(dr("Pin")), "", dr("Pin"))

            SecNature = IIf(IsDBNull(dr("SecNature")), 0, dr("SecNature"))

            CorrectionOpr = IIf(IsDBNull(dr("CorrectionOpr")), 0, dr("CorrectionOpr"))

            CorrectionSpr = IIf(IsDBNull(dr("CorrectionSpr")), 0, dr("CorrectionSpr"))
            TrnBase = IIf(IsDBNull(dr("TrnBase")), 0, dr("TrnBase"))
            TrnNature = IIf(IsDBNull(dr("TrnNature")), 0, dr("TrnNature"))

            BuyingMargin = IIf(IsDBNull(dr("BuyingMargin")), 0, dr("BuyingMargin"))
            SellingMargin = IIf(IsDBNull(dr("SellingMargin")), 0, dr("SellingMargin"))

        Catch ex As Exception
            ' Wraps the caught exception with the method name and gModuleName through
            ' LANVOVEXError, and throws the result.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the current row before a save. For most columns, 0 or "" is
    ''' written as DBNull, so a numeric zero cannot be stored: setting FaceValue = 0 saves null,
    ''' which FillProperties reads back as 0. Auto is not written, so an existing row keeps its key
    ''' and a new row gets whatever the table or data layer supplies.
    ''' </summary>
    Private Sub FillRs()

        Try


            ' Always targets row 0. On insert, the values therefore reach the newly added row only
            ' when GetRecord(0) left the table empty before that row was appended.
            dr = rsMain.Rows(0)


            dr("ScriptCode") = IIf(ScriptCode = "", DBNull.Value, ScriptCode)

            dr("CompanyName") = IIf(CompanyName = "", DBNull.Value, CompanyName)

            dr("ShareNature") = IIf(ShareNature = "", DBNull.Value, ShareNature)

            dr("StockExchg") = IIf(StockExchg = 0, DBNull.Value, StockExchg)

            dr("LastPrice") = IIf(LastPrice = 0, DBNull.Value, LastPrice)

            dr("LastPriceDate") = GetDateForDB(LastPriceDate)

            dr("FaceValue") = IIf(FaceValue = 0, DBNull.Value, FaceValue)

            dr("Margin") = IIf(Margin = 0, DBNull.Value, Margin)

            dr("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)

            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)

            ' Authorised and Status are written unchanged, so 0 is stored as 0 rather than null.
            dr("Authorised") = Authorised

            dr("Status") = Status

            dr("PaidCapital") = IIf(PaidCapital = 0, DBNull.Value, PaidCapital)

            dr("FIIWarning") = IIf(FIIWarning = 0, DBNull.Value, FIIWarning)

            dr("NRIwarning") = IIf(NRIwarning = 0, DBNull.Value, NRIwarning)

            dr("FIIOver") = IIf(FIIOver = 0, DBNull.Value, FIIOver)

            dr("NRIOver") = IIf(NRIOver = 0, DBNull.Value, NRIOver)

            dr("Contact") = IIf(Contact = "", DBNull.Value, Contact)

            dr("ISIMCode") = IIf(ISIMCode = "", DBNull.Value, ISIMCode)

            dr("Address1") = IIf(Address1 = "", DBNull.Value, Address1)

            dr("Address2") = IIf(Address2 = "", DBNull.Value, Address2)

            dr("Address3") = IIf(Address3 = "", DBNull.Value, Address3)

            dr("City") = IIf(City = 0, DBNull.Value, City)

            dr("Pin") = IIf(Pin = "", DBNull.Value, Pin)

            dr("SecNature") = IIf(SecNature = 0, DBNull.Value, SecNature)

            dr("CorrectionOpr") = IIf(CorrectionOpr = 0, DBNull.Value, CorrectionOpr)

            dr("CorrectionSpr") = IIf(CorrectionSpr = 0, DBNull.Value, CorrectionSpr)
            dr("TrnBase") = IIf(TrnBase = 0, DBNull.Value, TrnBase)
            dr("TrnNature") = IIf(TrnNature = 0, DBNull.Value, TrnNature)
            dr("BuyingMargin") = IIf(BuyingMargin = 0, DBNull.Value, BuyingMargin)
            dr("SellingMargin") = IIf(SellingMargin = 0, DBNull.Value, SellingMargin)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the table the data layer returns for lgAuto, and fills the properties
    ''' only when that table holds a row. When no row is found, the result stays False (the Boolean
    ''' default), the properties keep their previous values, and rsMain becomes the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Try

            rsMain = New dShareScriptMaster().GetRecord(lgAuto)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the properties through the data layer and returns its success flag. The steps run in a
    ''' fixed order: make sure rsMain exists, pick the row, record history from the row's
    ''' still-unchanged values, copy the properties in with FillRs, save, then reload with
    ''' FillProperties so the properties match what was stored. UpdateMode is ByRef but is only
    ''' read.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Try
            Dim dShareScriptMaster As New CBSData.dShareScriptMaster
            Dim blnRet As Boolean
            ' Or evaluates both sides, so this reload runs for every insert, and for an update
            ' when nothing has been loaded yet. If key 0 returns a row, FillProperties overwrites
            ' the properties set by the caller before FillRs copies them. An update therefore
            ' expects a record already loaded by GetRecord or GetRecordByScriptCode, and writes to
            ' whatever row 0 that load left.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' NewRow takes rsMain's schema, and the row is added to the table before FillRs
                ' fills it.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                dr = rsMain.Rows(0)
            End If

            ' History is recorded only for updates of unauthorised records, and Authorised is
            ' taken from the property, not the row. RecordChanges must run before FillRs, because
            ' it compares row 0's loaded values with the properties. After FillRs the two would
            ' always be equal, and no differences would be logged.
            If UpdateMode = DataUpdateEnum.Update Then
                If Authorised = 0 Then
                    RecordChanges(UpdateMode)
                End If
            End If
            FillRs()
            ' The whole table is passed, so the data layer sees every row in rsMain together with
            ' its row state.
            blnRet = dShareScriptMaster.InsertUpdateRecord(rsMain)
            ' Reloading after the save makes the properties show the stored form: for example, an
            ' empty Pin was written as DBNull and now reads back as "".
            FillProperties()
            dShareScriptMaster = Nothing
            InsertUpdateRecord = blnRet
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Follows the same load pattern as GetRecord, but keyed on a script code string. sQuery is
    ''' passed by reference to the data layer without being touched here. When no row matches, the
    ''' result is False and the properties stay as they were.
    ''' </summary>
    Public Function GetRecordByScriptCode(ByVal strShareScriptNo As String, Optional ByRef sQuery As Object = Nothing) As Boolean
        Try

            rsMain = New CBSData.dShareScriptMaster().GetRecordByScriptCode(strShareScriptNo, sQuery)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByScriptCode = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByScriptCode", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the arguments to the data layer as given, including the default zeros. rsMain and the
    ''' properties are not touched.
    ''' </summary>
    Public Function GetListForAuthorisation(Optional ByVal pBranchId As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Try


            Return New CBSData.dShareScriptMaster().GetListForAuthorisation(pBranchId, pSpr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAuthorisation", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Applies a supervisor decision to stored record lgAuto and saves it directly from rsMain,
    ''' bypassing FillRs, so the properties play no part in the save. Returns False when the record
    ''' is not found or the save fails. A nonzero pCorr names a change-history batch from an earlier
    ''' correction; UpdateCorrectionBatch is called for it on both pass and reject.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As Solroza.Banking.CBS.Enums.EnumClass.TransactionPassRejectEnum, ByVal lgAuto As Integer, ByVal lgSpr As Integer, Optional ByVal pCorr As Integer = 0) As Boolean

        Dim udtChngHis As New dChangeHistory()
        Dim udtShareScriptMaster As New dShareScriptMaster()
        Try


            PassReject = False
            ' GetRecord reloads rsMain and the properties, so property edits not yet saved for
            ' this object are overwritten.
            If GetRecord(lgAuto) Then
                ' Both outcomes stamp the supervisor and set Authorised to 1. Once reloaded, the
                ' record's Authorised property is 1, so a later InsertUpdateRecord update records
                ' no history for it.
                rsMain.Rows(0).Item("Supervisor") = lgSpr
                rsMain.Rows(0).Item("Authorised") = 1
                ' The decision is compared with the numeric values 1 (pass) and 2 (reject). A pass
                ' with pCorr = 0 leaves Status as it was loaded.
                If intPassRej = 1 AndAlso pCorr <> 0 Then 'in case of pass
                    rsMain.Rows(0)("Status") = 0
                    udtChngHis.UpdateCorrectionBatch(pCorr, 0, lgSpr, "", False)
                End If
                ' Trace: rejecting a fresh entry with pCorr = 0 saves Status 9 and Authorised 1.
                ' Rejecting correction batch 57 first sets Status to 9, then resets it to 0 and
                ' restores the old field values from batch 57, putting the record back to its
                ' state before the correction.
                If intPassRej = 2 Then 'in case of reject
                    rsMain.Rows(0)("Status") = 9
                    If pCorr <> 0 Then
                        rsMain.Rows(0)("Status") = 0
                        ' Runs after Status is set to 0, so if the batch holds an entry for the
                        ' Status column, that entry's old value wins. lgAuto is passed as the
                        ' account argument and 0 as the branch.
                        ReverseOldAgentValues(pCorr, 0, lgAuto, lgSpr)
                        udtChngHis.UpdateCorrectionBatch(pCorr, 0, lgSpr, "", False)
                    End If
                End If

                ' Saves the modified table through a separate data-layer instance. PassReject
                ' stays False when the save reports failure.
                If udtShareScriptMaster.InsertUpdateRecord(rsMain) Then
                    PassReject = True
                End If

            End If


        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's script list for the given exchange, forwarding 0 as is. Neither
    ''' rsMain nor the properties change.
    ''' </summary>
    Public Function GetScriptCodeList(Optional ByVal mExchange As Short = 0) As DataTable
        Try


            Return New CBSData.dShareScriptMaster().GetScriptCodeList(mExchange)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetScriptCodeList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Hands mPrice, mLastDate and mISIMCode to the data layer's SetLastPriceFromAscii and returns
    ''' its integer result. rsMain and the properties are not changed, so a loaded record has to be
    ''' reloaded to show any new price.
    ''' </summary>
    Public Function SetLastPriceFromAscii(ByVal mPrice As Decimal, ByVal mLastDate As Object, ByVal mISIMCode As String) As Integer
        Try


            Return New CBSData.dShareScriptMaster().SetLastPriceFromAscii(mPrice, mLastDate, mISIMCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetLastPriceFromAscii", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Compares row 0 of rsMain, which still holds the loaded values, with the properties, and adds
    ''' one change-history entry for each column that differs. Null database values count as "" for
    ''' strings and 0 for numbers, matching FillProperties, so a null Pin and an empty Pin property
    ''' are equal. CorrectionOpr, CorrectionSpr, TrnBase, TrnNature, BuyingMargin and SellingMargin
    ''' are not compared, so changes to them leave no history.
    ''' </summary>
    Private Function RecordChanges(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Dim udtChngHis As New CBS.CBSProc.bChangeHistory
        Dim CorrNo As Integer
        Dim udtRunningNumbers As bRunningNumbers
        Try
            Try

                RecordChanges = False
                ' An insert has no old values, so nothing is logged. InsertUpdateRecord calls this
                ' only in Update mode.
                If UpdateMode = DataUpdateEnum.Insert Then
                    RecordChanges = True
                    Exit Function
                End If
                If (udtChngHis Is Nothing) Then
                    udtChngHis = New CBS.CBSProc.bChangeHistory
                End If


                udtRunningNumbers = New bRunningNumbers

                ' One batch number is drawn per call and shared by every entry below, so
                ' PassReject and ReverseOldAgentValues can later handle the whole edit as a unit.
                CorrNo = udtRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

                With rsMain
                    ' The Auto entry is added on every call, even when Auto is unchanged, and
                    ' passes Auto where the other entries pass CorrectionOpr. Because
                    ' RecordChanges is set True right after, the function returns True whenever it
                    ' reaches this point.
                    udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Auto", IIf(IsDBNull(.Rows(0).Item("Auto")), "", .Rows(0).Item("Auto")), "Old Residence Auto:" & IIf(IsDBNull(.Rows(0).Item("Auto")), "", .Rows(0).Item("Auto")), Auto, "New Residence Auto:" & Auto, Auto, 0, WorkingDate, Auto, 0, 0, 0, DBNull.Value, Auto)
                    RecordChanges = True
                    ' Every check below has the same form: read the old value from the row with
                    ' null replaced, compare it with the property, and on a difference add an
                    ' entry holding the old value, an old-value label, the new value, a new-value
                    ' label, Auto, WorkingDate and CorrectionOpr. Inside the entry, a null old
                    ' value is always passed as "", even for numeric columns.
                    If IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode")) <> ScriptCode Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "ScriptCode", IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode")), "Old Residence ScriptCode:" & IIf(IsDBNull(.Rows(0).Item("ScriptCode")), "", .Rows(0).Item("ScriptCode")), ScriptCode, "New Residence ScriptCode:" & ScriptCode, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("CompanyName")), "", .Rows(0).Item("CompanyName")) <> CompanyName Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "CompanyName", IIf(IsDBNull(.Rows(0).Item("CompanyName")), "", .Rows(0).Item("CompanyName")), "Old Residence CompanyName:" & IIf(IsDBNull(.Rows(0).Item("CompanyName")), "", .Rows(0).Item("CompanyName")), CompanyName, "New Residence CompanyName:" & CompanyName, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("ShareNature")), "", .Rows(0).Item("ShareNature")) <> ShareNature Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "ShareNature", IIf(IsDBNull(.Rows(0).Item("ShareNature")), "", .Rows(0).Item("ShareNature")), "Old Residence ShareNature:" & IIf(IsDBNull(.Rows(0).Item("ShareNature")), "", .Rows(0).Item("ShareNature")), ShareNature, "New Residence ShareNature:" & ShareNature, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    ' Numeric columns are compared by late binding on Object values. For example,
                    ' a row holding 2 and StockExchg = 2 are equal, so no entry is written; a null
                    ' row value and StockExchg = 0 are also equal.
                    If IIf(IsDBNull(.Rows(0).Item("StockExchg")), 0, .Rows(0).Item("StockExchg")) <> StockExchg Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "StockExchg", IIf(IsDBNull(.Rows(0).Item("StockExchg")), "", .Rows(0).Item("StockExchg")), "Old Residence StockExchg:" & IIf(IsDBNull(.Rows(0).Item("StockExchg")), "", .Rows(0).Item("StockExchg")), StockExchg, "New Residence StockExchg:" & StockExchg, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("LastPrice")), 0, .Rows(0).Item("LastPrice")) <> LastPrice Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "LastPrice", IIf(IsDBNull(.Rows(0).Item("LastPrice")), "", .Rows(0).Item("LastPrice")), "Old Residence LastPrice:" & IIf(IsDBNull(.Rows(0).Item("LastPrice")), "", .Rows(0).Item("LastPrice")), LastPrice, "New Residence LastPrice:" & LastPrice, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("LastPriceDate")), Nothing, .Rows(0).Item("LastPriceDate")) <> LastPriceDate Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "LastPriceDate", IIf(IsDBNull(.Rows(0).Item("LastPriceDate")), "", .Rows(0).Item("LastPriceDate")), "Old Residence LastPriceDate:" & IIf(IsDBNull(.Rows(0).Item("LastPriceDate")), "", .Rows(0).Item("LastPriceDate")), LastPriceDate, "New Residence LastPriceDate:" & LastPriceDate, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("FaceValue")), 0, .Rows(0).Item("FaceValue")) <> FaceValue Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "FaceValue", IIf(IsDBNull(.Rows(0).Item("FaceValue")), "", .Rows(0).Item("FaceValue")), "Old Residence FaceValue:" & IIf(IsDBNull(.Rows(0).Item("FaceValue")), "", .Rows(0).Item("FaceValue")), FaceValue, "New Residence FaceValue:" & FaceValue, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Margin")), 0, .Rows(0).Item("Margin")) <> Margin Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Margin", IIf(IsDBNull(.Rows(0).Item("Margin")), "", .Rows(0).Item("Margin")), "Old Residence Margin:" & IIf(IsDBNull(.Rows(0).Item("Margin")), "", .Rows(0).Item("Margin")), Margin, "New Residence Margin:" & Margin, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator")) <> Operator_Renamed Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Operator", IIf(IsDBNull(.Rows(0).Item("Operator")), "", .Rows(0).Item("Operator")), "Old Residence Operator:" & IIf(IsDBNull(.Rows(0).Item("Operator")), "", .Rows(0).Item("Operator")), Operator_Renamed, "New Residence Operator:" & Operator_Renamed, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor")) <> Supervisor Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Supervisor", IIf(IsDBNull(.Rows(0).Item("Supervisor")), "", .Rows(0).Item("Supervisor")), "Old Residence Supervisor:" & IIf(IsDBNull(.Rows(0).Item("Supervisor")), "", .Rows(0).Item("Supervisor")), Supervisor, "New Residence Supervisor:" & Supervisor, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised")) <> Authorised Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Authorised", IIf(IsDBNull(.Rows(0).Item("Authorised")), "", .Rows(0).Item("Authorised")), "Old Residence Authorised:" & IIf(IsDBNull(.Rows(0).Item("Authorised")), "", .Rows(0).Item("Authorised")), Authorised, "New Residence Authorised:" & Authorised, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")) <> Status Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Status", IIf(IsDBNull(.Rows(0).Item("Status")), "", .Rows(0).Item("Status")), "Old Residence Status:" & IIf(IsDBNull(.Rows(0).Item("Status")), "", .Rows(0).Item("Status")), Status, "New Residence Status:" & Status, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("PaidCapital")), 0, .Rows(0).Item("PaidCapital")) <> PaidCapital Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "PaidCapital", IIf(IsDBNull(.Rows(0).Item("PaidCapital")), "", .Rows(0).Item("PaidCapital")), "Old Residence PaidCapital:" & IIf(IsDBNull(.Rows(0).Item("PaidCapital")), "", .Rows(0).Item("PaidCapital")), PaidCapital, "New Residence PaidCapital:" & PaidCapital, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("FIIWarning")), 0, .Rows(0).Item("FIIWarning")) <> FIIWarning Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "FIIWarning", IIf(IsDBNull(.Rows(0).Item("FIIWarning")), "", .Rows(0).Item("FIIWarning")), "Old Residence FIIWarning:" & IIf(IsDBNull(.Rows(0).Item("FIIWarning")), "", .Rows(0).Item("FIIWarning")), FIIWarning, "New Residence FIIWarning:" & FIIWarning, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If

                    If IIf(IsDBNull(.Rows(0).Item("FIIOver")), 0, .Rows(0).Item("FIIOver")) <> FIIOver Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "FIIOver", IIf(IsDBNull(.Rows(0).Item("FIIOver")), "", .Rows(0).Item("FIIOver")), "Old Residence FIIOver:" & IIf(IsDBNull(.Rows(0).Item("FIIOver")), "", .Rows(0).Item("FIIOver")), FIIOver, "New Residence FIIOver:" & FIIOver, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("NRIwarning")), 0, .Rows(0).Item("NRIwarning")) <> NRIwarning Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "NRIwarning", IIf(IsDBNull(.Rows(0).Item("NRIwarning")), "", .Rows(0).Item("NRIwarning")), "Old Residence NRIwarning:" & IIf(IsDBNull(.Rows(0).Item("NRIwarning")), "", .Rows(0).Item("NRIwarning")), NRIwarning, "New Residence NRIwarning:" & NRIwarning, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("NRIOver")), 0, .Rows(0).Item("NRIOver")) <> NRIOver Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "NRIOver", IIf(IsDBNull(.Rows(0).Item("NRIOver")), "", .Rows(0).Item("NRIOver")), "Old Residence NRIOver:" & IIf(IsDBNull(.Rows(0).Item("NRIOver")), "", .Rows(0).Item("NRIOver")), NRIOver, "New Residence NRIOver:" & NRIOver, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Contact")), "", .Rows(0).Item("Contact")) <> Contact Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Contact", IIf(IsDBNull(.Rows(0).Item("Contact")), "", .Rows(0).Item("Contact")), "Old Residence Contact:" & IIf(IsDBNull(.Rows(0).Item("Contact")), "", .Rows(0).Item("Contact")), Contact, "New Residence Contact:" & Contact, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("ISIMCode")), "", .Rows(0).Item("ISIMCode")) <> ISIMCode Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "ISIMCode", IIf(IsDBNull(.Rows(0).Item("ISIMCode")), "", .Rows(0).Item("ISIMCode")), "Old Residence ISIMCode:" & IIf(IsDBNull(.Rows(0).Item("ISIMCode")), "", .Rows(0).Item("ISIMCode")), ISIMCode, "New Residence ISIMCode:" & ISIMCode, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    ' The address columns are read by lowercase names. DataRow lookup by name
                    ' falls back to case-insensitive matching, so these reach the same columns
                    ' that FillRs writes as Address1 to Address3.
                    If IIf(IsDBNull(.Rows(0).Item("address1")), "", .Rows(0).Item("address1")) <> Address1 Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "address1", IIf(IsDBNull(.Rows(0).Item("address1")), "", .Rows(0).Item("address1")), "Old Residence address1:" & IIf(IsDBNull(.Rows(0).Item("address1")), "", .Rows(0).Item("address1")), Address1, "New Residence address1:" & Address1, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("address2")), "", .Rows(0).Item("address2")) <> Address2 Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "address2", IIf(IsDBNull(.Rows(0).Item("address2")), "", .Rows(0).Item("address2")), "Old Residence address2:" & IIf(IsDBNull(.Rows(0).Item("address2")), "", .Rows(0).Item("address2")), Address2, "New Residence address2:" & Address2, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("address3")), "", .Rows(0).Item("address3")) <> Address3 Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "address3", IIf(IsDBNull(.Rows(0).Item("address3")), "", .Rows(0).Item("address3")), "Old Residence address3:" & IIf(IsDBNull(.Rows(0).Item("address3")), "", .Rows(0).Item("address3")), Address3, "New Residence address3:" & Address3, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    If IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin")) <> Pin Then
                        udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "Pin", IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin")), "Old Residence Pin:" & IIf(IsDBNull(.Rows(0).Item("Pin")), "", .Rows(0).Item("Pin")), Pin, "New Residence Pin:" & Pin, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                        RecordChanges = True
                    End If
                    ' Errors from the City and SecNature checks are caught and dropped. The
                    ' function then still returns True, keeping the entries added so far.
                    Try
                        If IIf(IsDBNull(.Rows(0).Item("City")), 0, .Rows(0).Item("City")) <> City Then
                            udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "City", IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City")), "Old Residence City:" & IIf(IsDBNull(.Rows(0).Item("City")), "", .Rows(0).Item("City")), City, "New Residence City:" & City, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                            RecordChanges = True
                        End If

                        If IIf(IsDBNull(.Rows(0).Item("SecNature")), 0, .Rows(0).Item("SecNature")) <> SecNature Then
                            udtChngHis.AddChanges(0, CorrNo, "ShareScriptMaster", "SecNature", IIf(IsDBNull(.Rows(0).Item("SecNature")), "", .Rows(0).Item("SecNature")), "Old Residence SecNature:" & IIf(IsDBNull(.Rows(0).Item("SecNature")), "", .Rows(0).Item("SecNature")), SecNature, "New Residence SecNature:" & SecNature, Auto, 0, WorkingDate, CorrectionOpr, 0, 0, 0, DBNull.Value, Auto)
                            RecordChanges = True
                        End If
                    Catch ex As Exception

                    End Try

                End With
                Exit Function

            Catch ex As Exception
                Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
            End Try

        Finally
            ' The Finally runs after both the normal exit and the rethrow, and drops the helper
            ' references.
            udtRunningNumbers = Nothing
            udtChngHis = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Restores row 0 of rsMain from a change-history batch. It looks up the table code for
    ''' shareScriptMaster, lists the batch entries for the given branch and record (PassReject
    ''' passes the record's Auto as pAcno), and writes each entry's OldValue into the column whose
    ''' ordinal equals FieldCode. FieldCode is therefore treated as a column position in rsMain, so
    ''' the column order of the loaded table has to agree with the codes stored in history. The row
    ''' changes only in memory, and the caller saves it.
    ''' </summary>
    Private Function ReverseOldAgentValues(ByVal pBatchNo As Integer, ByVal pBranchId As Integer, ByVal pAcno As Integer, ByVal pSpr As Integer) As Boolean
        Dim dtCorrBatch As DataTable
        Dim drChanges As DataRow

        Dim intLoop As Short
        Dim udtChngHis As dChangeHistory
        Dim intTableCode As Short

        Try


            ' Set True at the start; the only other way the function ends is by throwing.
            ReverseOldAgentValues = True

            udtChngHis = New dChangeHistory()

            intTableCode = udtChngHis.GetTableCode("shareScriptMaster")
            dtCorrBatch = udtChngHis.GetListByBatchId(pBatchNo, pBranchId, pAcno, Nothing, intTableCode)

            If dtCorrBatch.Rows.Count > 0 Then

                For Each drChanges In dtCorrBatch.Rows

                    ' Scans every column for the ordinal equal to FieldCode. For example,
                    ' FieldCode 3 writes OldValue into column 3, and a code at or beyond
                    ' Columns.Count matches no column and is ignored.
                    For intLoop = 0 To rsMain.Columns.Count - 1
                        If intLoop = drChanges("FieldCode") Then
                            rsMain.Rows(0)(intLoop) = drChanges("OldValue")
                        End If
                    Next
                Next
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseOldAgentValues", gModuleName)
        Finally
            udtChngHis = Nothing
            dtCorrBatch = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Releases rsMain through the private overload, then calls GC.SuppressFinalize.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' The disposed flag is set first, so a repeated call returns at once. Rows are cleared before
    ''' the table is disposed, and both rsMain and dr are set to Nothing, so a record has to be
    ''' loaded again before it can be read or saved.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            Me.disposed = True
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count <> 0 Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If
            rsMain = Nothing
            dr = Nothing
        End If
    End Sub
End Class
