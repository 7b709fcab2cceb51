Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Business object for a kind of collateral. It holds margin, amount, used amount, and the
''' insurance and inspection flags for one code, and loads and saves that code through
''' dSecurityNature.
''' </summary>
Public Class bSecurityNature
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityNature"

    '----------------------------------------------------------------------------------
    'Local variables to hold property values
    '----------------------------------------------------------------------------------

    Dim mvarCode As Short
    Dim mvarDescr As String
    Dim mvarBaseCode As Short
    Dim mvarInsuranceReqd As Short
    Dim mvarMargin As Decimal
    Dim mvarAmount As Decimal
    Dim mvarUsedAmount As Decimal
    Dim mvarDisplayCode As String
    Dim mvarInspectionReqd As Byte
    ''' <summary>
    ''' IsValid compares this with Code in edit mode to decide whether the duplicate check is
    ''' needed.
    ''' </summary>
    Dim OldCode As Short

    ''' <summary>
    ''' IsValid fills this in, and most messages end with "|" so that several can be split apart by
    ''' the caller.
    ''' </summary>
    Public ErrorStr As String

    '----------------------------------------------------------------------------------
    'It will have the reference of the Main recordset used throughout the object.
    'It won't move next or previous this will be moved by the methods which might
    'manipulate the data in the table, as As no record pointer is moved in this
    'recordset so this recordset will be only to manipulate data in the object
    '----------------------------------------------------------------------------------

    Private rsMain As DataTable
    Private dr As DataRow

    '----------------------------------------------------------------------------------
    'Properties exposed to the developer
    '----------------------------------------------------------------------------------

    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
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

    Public Property BaseCode() As Short
        Get
            BaseCode = mvarBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarBaseCode = Value
        End Set
    End Property

    Public Property InsuranceReqd() As Short
        Get
            InsuranceReqd = mvarInsuranceReqd
        End Get
        Set(ByVal Value As Short)
            mvarInsuranceReqd = Value
        End Set
    End Property

    Public Property Margin() As Decimal
        Get
            Margin = mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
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

    Public Property UsedAmount() As Decimal
        Get
            UsedAmount = mvarUsedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarUsedAmount = Value
        End Set
    End Property

    Public Property DisplayCode() As String
        Get
            DisplayCode = mvarDisplayCode
        End Get
        Set(ByVal Value As String)
            mvarDisplayCode = Value
        End Set
    End Property

    Public Property InspectionReqd() As Short
        Get
            InspectionReqd = mvarInspectionReqd
        End Get
        Set(ByVal Value As Short)
            ' The value is held as a Byte, so only 0 to 255 fit. Setting 300 makes CByte throw an
            ' OverflowException, even though the property is typed Short.
            mvarInspectionReqd = CByte(Value)
        End Set
    End Property


    '----------------------------------------------------------------------------------
    'Name            : FillProperties
    '
    'Inputs          : None
    '
    'Outputs         : None
    '
    'Returns         : None
    '
    'MustCall        : None
    '
    'Action          : Used to fill the property values from the recordset.
    '
    '----------------------------------------------------------------------------------

    Private Sub FillProperties()
        Try
            ' Only the first row is read, so callers must make sure rsMain has at least one row.
            ' GetRecord checks the row count before calling this.
            dr = rsMain.Rows(0)

            ' NULL columns become 0 or "" here, which is the reverse of the mapping in FillRs.
            Code = IIf(IsDBNull(dr("Code")), 0, dr("Code"))
            Descr = IIf(IsDBNull(dr("Descr")), "", dr("Descr"))
            BaseCode = IIf(IsDBNull(dr("BaseCode")), 0, dr("BaseCode"))
            InsuranceReqd = IIf(IsDBNull(dr("InsuranceReqd")), 0, dr("InsuranceReqd"))
            Margin = IIf(IsDBNull(dr("Margin")), 0, dr("Margin"))
            Amount = IIf(IsDBNull(dr("Amount")), 0, dr("Amount"))
            UsedAmount = IIf(IsDBNull(dr("UsedAmount")), 0, dr("UsedAmount"))
            DisplayCode = IIf(IsDBNull(dr("DisplayCode")), "", dr("DisplayCode"))
            InspectionReqd = IIf(IsDBNull(dr("InspectionReqd")), 0, dr("InspectionReqd"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    '----------------------------------------------------------------------------------
    'Name           : FillRs
    '
    'Inputs         : None
    '
    'Outputs        : None
    '
    'Returns        : None
    '
    'Action         : Fills the recordset with the current object's values
    '
    '----------------------------------------------------------------------------------

    Private Sub FillRs()
        Try

            ' Code 0 and an empty Descr or DisplayCode are written as NULL. This matches IsValid,
            ' which rejects Code 0 and empty text, and FillProperties, which maps NULL back to 0
            ' or "".
            dr("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr("Descr") = IIf(Descr = "", DBNull.Value, Descr)
            dr("BaseCode") = IIf(BaseCode = 0, DBNull.Value, BaseCode)
            dr("InsuranceReqd") = IIf(InsuranceReqd = 0, DBNull.Value, InsuranceReqd)
            ' A zero margin, amount or used amount is saved as NULL, and FillProperties reads NULL
            ' back as 0. For example, Margin = 0 goes out as NULL and returns as 0, so the table
            ' never holds a stored zero for these columns.
            dr("Margin") = IIf(Margin = 0, DBNull.Value, Margin)
            dr("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
            dr("UsedAmount") = IIf(UsedAmount = 0, DBNull.Value, UsedAmount)
            dr("DisplayCode") = IIf(DisplayCode = "", DBNull.Value, DisplayCode)
            dr("InspectionReqd") = IIf(InspectionReqd = 0, DBNull.Value, InspectionReqd)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    '-----------------------------------------------------------------------------------
    'Name          : GetRecord
    '
    'Inputs        :
    '
    '               intCode [in]      - This is the primary key for the recordset
    '
    'Outputs       : None
    '
    'Returns       : True when the record is found
    '
    'MustCall      : None
    '
    'Action        : The record set will open with the specified intCode value
    '                passed to the function
    '
    '------
    'Note          : In business object for 1 primary key only 1 record will open
    '                so we are anyway using primarykey criteria no separate logic
    '                is needed for it. While getting the opening parameters
    '------------------------------------------------------------------------------------

    Public Function GetRecord(ByVal intCode As Short) As Boolean
        Try
            rsMain = New dSecurityNature().GetRecord(intCode)

            ' A non-zero row count counts as True. When no row is found, the properties keep their
            ' earlier values and the result stays False.
            If rsMain.Rows.Count Then
                FillProperties()
                OldCode = Code
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    '-----------------------------------------------------------------------------------
    'Name          : InsertUpdateRecord
    '
    'Inputs        :
    '
    '               UpdateMode [in]    - This may have 1 of the flowing two values
    '                                    1. conAdd
    '                                    2. conUpdate
    '
    'Outputs       : None
    '
    'Returns       :
    '
    'MustCall      : None
    '
    'Invokes       : FillRs() - Private method defined in this object
    '
    'Action        : Fills a record and calls insert or update depending upon the mode
    '
    '----
    'Note          : If update mode is add then a new record must be added to the
    '                rsmain and then update the record.
    '----------------------------------------------------------------------------------------

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim objSecurityNature As dSecurityNature

        Try
            objSecurityNature = New dSecurityNature

            If (rsMain Is Nothing) Or (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                ' This reloads rsMain for key 0 so that an add always works on a freshly fetched
                ' table. The new row is added to that table, not to whatever record was loaded
                ' before.
                Call GetRecord(0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The new row is added before FillRs, so FillRs writes into the row that is going
                ' to be inserted.
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            Else
                ' In update mode the first row of rsMain is overwritten, so a record must already
                ' have been loaded by GetRecord.
                dr = rsMain.Rows(0)
            End If

            Call FillRs()

            ' The result is whatever the data layer reports for saving rsMain.
            InsertUpdateRecord = objSecurityNature.InsertUpdateRecord(rsMain)
            objSecurityNature = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns False when any rule fails, and ErrorStr holds the messages. Code and Descr are
    ''' required, DisplayCode must not be empty, and the code must not already exist in the table.
    ''' </summary>
    Public Function IsValid(ByVal intAddEdit As Enums.EnumClass.AcAddEditEnum) As Boolean
        Try
            Dim dbdSecurityNature As dSecurityNature

            dbdSecurityNature = New dSecurityNature

            IsValid = True
            ErrorStr = ""

            If Code = 0 Then
                IsValid = False
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1334") & "|"
            End If

            If Descr = "" Then
                IsValid = False
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1335") & "|"
            End If

            If DisplayCode = "" Then
                IsValid = False
                ErrorStr = ErrorStr & "Please Enter DisplayCode" & "|"
            End If

            If intAddEdit = Enums.EnumClass.AcAddEditEnum.Add Then
                ' In add mode any existing record with the same code is a duplicate.
                If dbdSecurityNature.CheckDuplicate(Me.Code) Then
                    IsValid = False
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1336") & "|"
                End If
            End If

            'For edit mode also duplicate key can not be entered
            If intAddEdit = Enums.EnumClass.AcAddEditEnum.Modify Then
                ' In edit mode the duplicate check runs only when the code has changed, so a
                ' record can be saved again under its own code without clashing with itself.
                If OldCode <> Me.Code Then
                    If dbdSecurityNature.CheckDuplicate(Me.Code) Then
                        IsValid = False
                        ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.CommonResource, "Msg1336") & "|"
                    End If
                End If
            End If
            dbdSecurityNature = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The range and the all flag are passed straight to the data layer, and no filtering is done
    ''' here.
    ''' </summary>
    Public Function GetList(ByVal intFrom As Short, ByVal intTo As Short, ByVal blnALL As Boolean) As DataTable
        Dim dtrTrav As DataTable
        Try
            dtrTrav = New dSecurityNature().GetList(intFrom, intTo, blnALL)
            Return dtrTrav
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function


End Class
''' <summary>
''' Business object for one item line, such as a gold piece and its weight, under a security. It
''' also holds the full detail list of that security for display.
''' </summary>
Public Class bSecuritySubdetails
    Inherits BusinessCommon
#Region " Self Class Level Declarations "
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSecuritySubdetails"
    '----------------------------------------------------------------------------------
    'Local variables to hold property values
    '----------------------------------------------------------------------------------
    Dim mvarSecurityId As Integer
    Dim mvarSrNo As Short
    Dim mvarItemName As String
    Dim mvarWeight As Decimal

    '-----------------------------------------------------------------------------------

    'It will have the reference of the Main recordset used throughout the object.
    'It won't move next or previous this will be moved by the methods which might
    'manipulate the data in the table, as As no record pointer is moved in this
    'recordset so this recordset will be only to manipulate data in the object
    '-----------------------------------------------------------------------------------
    Private rsMain As DataTable
    Private dr As DataRow
    '------------------------------------------------------------------------------------
#End Region

#Region " Properties and Collections exposed "

    '--------------------------
    'Properties exposed to the econ side world
    '--------------------------
    Public Property SecurityId() As Integer
        Get
            SecurityId = mvarSecurityId
        End Get
        Set(ByVal Value As Integer)
            mvarSecurityId = Value
        End Set
    End Property

    Public Property SrNo() As Short
        Get
            SrNo = mvarSrNo
        End Get
        Set(ByVal Value As Short)
            mvarSrNo = Value
        End Set
    End Property

    Public Property ItemName() As String
        Get
            ItemName = mvarItemName
        End Get
        Set(ByVal Value As String)
            mvarItemName = Value
        End Set
    End Property

    Public Property Weight() As Decimal
        Get
            Weight = mvarWeight
        End Get
        Set(ByVal Value As Decimal)
            mvarWeight = Value
        End Set
    End Property

    '-------------------------------------------------------------------------------------
    'Collection  local variable
    '-------------------------------------------------------------------------------------
    Public GoldSubDetailsList As New DataTable
#End Region

#Region " Methods Governing the properties and collections of the class "

    '-----------------------------------------------------------------------------------
    'Name          : FillProperties
    '
    'Inputs        :
    '
    '               None

    '
    'Outputs       : None
    '
    'Returns       :  None
    '
    '
    'Action        : Used to fill the property values from the recordset.
    '------------------------------------------------------------------------------------
    Private Sub FillProperties()
        Try

            ' Every field is read from Rows(0), so rsMain must hold at least one row when this is
            ' called.
            SecurityId = IIf(IsDBNull(rsMain.Rows(0)("SecurityId")), 0, rsMain.Rows(0)("SecurityId"))
            SrNo = IIf(IsDBNull(rsMain.Rows(0)("SrNo")), 0, rsMain.Rows(0)("SrNo"))
            ItemName = IIf(IsDBNull(rsMain.Rows(0)("ItemName")), "", rsMain.Rows(0)("ItemName"))
            Weight = IIf(IsDBNull(rsMain.Rows(0)("Weight")), 0, rsMain.Rows(0)("Weight"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    '-----------------------------------------------------------------------------------
    'Name          : FillRs
    '
    'Inputs        :
    '
    '               None
    '
    'Outputs       : None
    '
    'Returns       : None
    '
    'Action        : Fills the recordset with the current object's values
    '
    '------------------------------------------------------------------------------------
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            ' SecurityId is always written as it is, even when 0. The other columns turn 0 or ""
            ' into NULL.
            dr("SecurityId") = SecurityId
            ' SrNo 0, an empty ItemName and a zero Weight are saved as NULL. For example, Weight =
            ' 0 goes out as NULL and is read back as 0.
            dr("SrNo") = IIf(SrNo = 0, DBNull.Value, SrNo)
            dr("ItemName") = IIf(ItemName = "", DBNull.Value, ItemName)
            dr("Weight") = IIf(Weight = 0, DBNull.Value, Weight)

        Catch ex As Exception

            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    '-----------------------------------------------------------------------------------
    'Name          : GetRecord
    '
    'Inputs        :
    '
    '               pSecurityId [in] - The security the details belong to
    '               pSerialNo [in]   - The serial number of the detail line

    'Outputs       : None
    '
    'Returns       : True when the record is found
    '
    'Action        : The record set will open with the specified security and
    '                serial number, and the detail list of the security is loaded.
    '------
    '-------------------------------------------------------------------------------------
    '

    Public Function GetRecord(ByVal pSecurityId As Integer, ByVal pSerialNo As Short) As Boolean
        Dim objGetRecord As dSecuritySubDetails
        Try
            objGetRecord = New dSecuritySubDetails
            rsMain = objGetRecord.GetRecord(pSecurityId, pSerialNo)
            If rsMain.Rows.Count > 0 Then
                Call FillProperties()
                ' The detail list of the security is loaded whether or not the line itself is
                ' found, so the list is there for display even when the line is new.
                GoldSubDetailsList = GetGoldSlabDetailsList(pSecurityId)
                GetRecord = True
            Else
                ' When no line matches, the properties are left as they were and the result stays
                ' False.
                GoldSubDetailsList = GetGoldSlabDetailsList(pSecurityId)
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            ' The data object is released whether or not the load throws.
            objGetRecord = Nothing
        End Try
    End Function

    '-----------------------------------------------------------------------------------
    'Name          : InsertUpdateRecord
    '
    'Inputs        :
    '
    '               UpdateMode [in]    - This may have 1 of the flowing two values
    '                                    1. conAdd
    '                                    2. conUpdate

    '
    'Outputs       : None
    '
    'Returns       : None
    '
    'Action        : If insert mode is add then a row is added and then call
    '                insert update
    '--------------------------------------------------------------------------------------
    '
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim objInsertUpdate As dSecuritySubDetails

        Try
            objInsertUpdate = New dSecuritySubDetails

            If (rsMain Is Nothing) Or (UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert) Then
                ' This reloads rsMain for security 0, serial 0, and as a side effect also replaces
                ' GoldSubDetailsList with the list for security 0.
                Call GetRecord(0, 0)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If
            ' FillRs always writes to Rows(0). On an add, the row just added is only that row when
            ' the lookup for security 0, serial 0 returned no rows.
            Call FillRs()

            Dim inssucc As Boolean = objInsertUpdate.InsertUpdateRecord(rsMain)
            InsertUpdateRecord = inssucc
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objInsertUpdate = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the display list of every line under the given security.
    ''' </summary>
    Private Function GetGoldSlabDetailsList(ByVal pSecurityId As Integer) As DataTable
        Dim objSecuritySubdetails As dSecuritySubDetails
        Try
            objSecuritySubdetails = New dSecuritySubDetails
            Return objSecuritySubdetails.GetListForDisplay(pSecurityId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGoldSlabDetailsList", g_modName)
        Finally
            objSecuritySubdetails = Nothing
        End Try
    End Function
#End Region

End Class
