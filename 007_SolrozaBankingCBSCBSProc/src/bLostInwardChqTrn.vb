' Holds one record, with branch, customer, account, cheque series and authorisation columns, as
' typed properties, and moves it to and from the data-layer class dLostInwardChqTrn as a
' DataTable. GetRecord loads a table by its Auto key and copies row 0 into the properties through
' FillProperties. InsertUpdateRecord writes the properties back into row 0 through FillRs and
' passes the whole table to the data layer. The shared table rsMain links these steps, so an
' update outside insert mode relies on an earlier successful GetRecord. The two list methods pass
' authorisation queries to the data layer.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bLostInwardChqTrn
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError so that rethrown errors carry this class's full name.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bLostInwardChqTrn"
    'Default Property Values:
    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarCustNo As Integer
    Private mvarAcno As Double
    Private mvarPages As Short
    Private mvarSeries As String
    Private mvarStartNo As Integer
    Private mvarNoofBooks As Integer
    Private mvarOperator As Integer
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value as read by FillProperties; FillRs writes that
    ''' value straight back.
    ''' </summary>
    Private mvarEntryDate As Object
    Private mvarSupervisor As Integer
    Private mvarAuthoDate As Object
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarReferStr As String
    Private blnPass As Boolean
    Private blnReject As Boolean
    Private mvarHOInd As Short
    Private mvarIsHOEntry As Short

    ''' <summary>
    ''' Set only by GetRecord, through gBranchName on the loaded BranchCode; FillRs never writes it
    ''' to the table.
    ''' </summary>
    Public BranchName As String
    Private mvarCurrencyCode As String

    ''' <summary>
    ''' The table shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs; only its first
    ''' row is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As Integer)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property

    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property StartNo() As Integer
        Get
            StartNo = mvarStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartNo = Value
        End Set
    End Property

    Public Property NoofBooks() As Integer
        Get
            NoofBooks = mvarNoofBooks
        End Get
        Set(ByVal Value As Integer)
            mvarNoofBooks = Value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property ReferStr() As String
        Get
            ReferStr = mvarReferStr
        End Get
        Set(ByVal Value As String)
            mvarReferStr = Value
        End Set
    End Property
    Public Property HOInd() As Short
        Get
            HOInd = mvarHOInd
        End Get
        Set(ByVal Value As Short)
            mvarHOInd = Value
        End Set
    End Property
    Public Property IsHOEntry() As Short
        Get
            IsHOEntry = mvarIsHOEntry
        End Get
        Set(ByVal Value As Short)
            mvarIsHOEntry = Value
        End Set
    End Property

    Public Property CurrencyCode As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    ''' <summary>
    ''' Requires rsMain to hold at least one row, because only Rows(0) is read. Null numeric columns
    ''' become 0, null text columns become "", and the two date columns keep DBNull. Assigning the
    ''' Object results of IIf to typed properties compiles only because Option Strict is Off. IIf
    ''' evaluates both arms, which is harmless here since each arm only reads the row.
    ''' </summary>
    Private Sub FillProperties()
        '***************************************************************************************

        'This routine fills all the table fields into the properties of the class.

        'No entry and exit criteria.

        'No modules called

        '***************************************************************************************

        Try

            With rsMain
                Auto_Renamed = (IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto")))
                BranchCode = (IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode")))
                CustNo = (IIf(IsDBNull(.Rows(0)("CustNo")), 0, .Rows(0)("CustNo")))
                Acno = (IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno")))
                Pages = (IIf(IsDBNull(.Rows(0)("Pages")), 0, .Rows(0)("Pages")))
                Series = (IIf(IsDBNull(.Rows(0)("Series")), "", .Rows(0)("Series")))
                StartNo = (IIf(IsDBNull(.Rows(0)("StartNo")), 0, .Rows(0)("StartNo")))
                NoofBooks = (IIf(IsDBNull(.Rows(0)("NoOfBooks")), 0, .Rows(0)("NoOfBooks")))
                OperatorID = (IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator")))
                ' Dates are not defaulted, so EntryDate and AuthoDate come out either as a value
                ' or as DBNull.Value, never Nothing.
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), System.DBNull.Value, (.Rows(0)("EntryDate")))
                Supervisor = (IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor")))
                AuthoDate = IIf(IsDBNull(.Rows(0)("AuthoDate")), System.DBNull.Value, (.Rows(0)("AuthoDate")))
                Authorised = (IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised")))
                Status = (IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status")))
                ReferStr = (IIf(IsDBNull(.Rows(0)("ReferStr")), "", .Rows(0)("ReferStr")))
                HOInd = (IIf(IsDBNull(.Rows(0)("HOInd")), 0, .Rows(0)("HOInd")))
                IsHOEntry = (IIf(IsDBNull(.Rows(0)("IsHOEntry")), 0, .Rows(0)("IsHOEntry")))
                CurrencyCode = (IIf(IsDBNull(.Rows(0)("CurrencyCode")), "", .Rows(0)("CurrencyCode")))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillProperties into Rows(0) of rsMain. Most numeric fields map 0 to DBNull, so a
    ''' column read as null is saved as null again. A stored 0 is also saved as null: CustNo 0 is
    ''' written as DBNull, not 0.
    ''' </summary>
    Private Sub FillRs()

        Dim localrs As DataTable

        localrs = rsMain

        dr = rsMain.Rows(0)

        ' Auto is written as its value even when 0, since both IIf arms give the same number.
        dr("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)
        dr("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
        dr("CustNo") = IIf(CustNo = 0, System.DBNull.Value, CustNo)
        dr("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
        dr("Pages") = IIf(Pages = 0, System.DBNull.Value, Pages)

        dr("Series") = IIf(Series = "", System.DBNull.Value, Series)

        dr("StartNo") = IIf(StartNo = 0, System.DBNull.Value, StartNo)
        dr("NoOfBooks") = IIf(NoofBooks = 0, System.DBNull.Value, NoofBooks)
        dr("Operator") = IIf(OperatorID = 0, System.DBNull.Value, OperatorID)
        ' IsNothing catches only Nothing. A DBNull.Value loaded by FillProperties is not Nothing,
        ' so it passes through unchanged, and either way the column ends up null.
        dr("EntryDate") = IIf(IsNothing(EntryDate), System.DBNull.Value, EntryDate)
        dr("Supervisor") = IIf(Supervisor = 0, System.DBNull.Value, Supervisor)
        dr("AuthoDate") = IIf(IsNothing(AuthoDate), System.DBNull.Value, AuthoDate)
        ' Authorised, Status, HOInd and IsHOEntry are written without the zero-to-null mapping, so
        ' 0 is stored as 0.
        dr("Authorised") = Authorised
        dr("Status") = Status
        ' An empty ReferStr is not Nothing, so "" is stored as an empty string, unlike Series,
        ' where "" becomes DBNull.
        dr("ReferStr") = IIf(IsNothing(ReferStr), System.DBNull.Value, ReferStr)
        dr("HOInd") = HOInd
        dr("IsHOEntry") = IsHOEntry
        ' Blank or whitespace-only codes are stored as null. Otherwise the code is trimmed and
        ' upper-cased, so " inr " is stored as "INR".
        If String.IsNullOrEmpty(CurrencyCode) OrElse CurrencyCode.Trim().Length = 0 Then
            dr("CurrencyCode") = System.DBNull.Value
        Else
            dr("CurrencyCode") = CurrencyCode.Trim().ToUpper()
        End If


        localrs = Nothing

    End Sub

    ''' <summary>
    ''' Fetches the table from the data layer, passing Nothing as its second argument, and keeps it
    ''' in rsMain even when it is empty. Returns True only when at least one row came back. Any
    ''' exception is swallowed and reported as False, so a caller cannot tell a missing record from
    ''' a failed read.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean

        'PURPOSE: This method Retrieves the Record from the Database
        Dim objData As Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
            rsMain = objData.GetRecord(lgAuto, Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                ' Looked up only on success, so after a False result BranchName still holds its
                ' earlier value.
                BranchName = gBranchName(BranchCode)

                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        Finally
            objData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' UpdateMode is only read, though it is passed ByRef. Outside insert mode, the table from the
    ''' last GetRecord is reused and its row 0 is overwritten by FillRs. If that table came back
    ''' empty, FillRs fails on Rows(0) and the error is rethrown.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean

        'PURPOSE: This method performs both Insert and Update of records into the database

        Dim objData As Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
        Try
            objData = New Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
            If (rsMain Is Nothing) Or (UpdateMode = DataUpdateEnum.Insert) Then
                ' For an insert, the table is reloaded through the data layer's GetRecord(0) to get
                ' one with the record's columns. The row added below is the one FillRs writes when
                ' that table comes back empty, because FillRs always fills Rows(0).
                rsMain = objData.GetRecord(0, Nothing)
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            ' The data layer's Boolean is returned to the caller unchanged.
            Dim a As Boolean = objData.InsertUpdateRecord(rsMain)


            If a = True Then

            End If
            Return a
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module names, whereas
            ' GetRecord returns False instead.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table as it comes, including an empty one. The optional branch code
    ''' and pSpr default to 0 and are passed through as given.
    ''' </summary>
    Public Function GetListForHOLostAuthorisation(ByVal intHOInd As Short, Optional ByVal pBranchCode As Integer = 0, Optional ByVal pSpr As Integer = 0) As DataTable

        Dim objData As Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
        Dim rsAuth As DataTable
        Dim rsHOAuth As DataTable

        Try
            objData = New Solroza.Banking.CBS.CBSData.dLostInwardChqTrn

            rsHOAuth = objData.GetListForHOAuthorisation(intHOInd, pBranchCode, pSpr)

            Return rsHOAuth

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForHOLOSTAuthorisation", g_modName)
        Finally
            objData = Nothing
            rsAuth = Nothing
        End Try


    End Function

    ''' <summary>
    ''' Returns Nothing instead of an empty table when no rows match, so callers must test for
    ''' Nothing, unlike with GetListForHOLostAuthorisation.
    ''' </summary>
    Public Function GetListForBranchLevelLostAuthorisation(ByVal lgBranchId As Integer) As DataTable

        Dim objData As Solroza.Banking.CBS.CBSData.dLostInwardChqTrn
        Dim rsAuth As DataTable

        Try
            objData = New Solroza.Banking.CBS.CBSData.dLostInwardChqTrn

            rsAuth = objData.GetListForBranchLevelAuthorisation(lgBranchId)

            If rsAuth.Rows.Count > 0 Then
                Return rsAuth
            Else
                Return Nothing
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForBranchLeveLostAuthorisation", g_modName)
        Finally
            objData = Nothing
            rsAuth = Nothing
        End Try


    End Function
End Class
