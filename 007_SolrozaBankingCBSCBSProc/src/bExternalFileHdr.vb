' Loads, holds and saves one external file header record, each column mirrored by a property.
' GetRecord fetches a table through dExternalFileHdr into rsMain and copies row 0 into the
' properties. InsertUpdateRecord copies the properties back into row 0, passes the whole table to
' the data layer, then copies row 0 back into the properties. Updating an existing record relies
' on rsMain already holding that row, so GetRecord comes first. The list and status methods pass
' straight through to dExternalFileHdr and do not touch rsMain.
Option Explicit On

Imports System.Data
Imports Solroza.Banking.CBS.CBSData

Imports Solroza.Banking.CBS.Enums

Public Class bExternalFileHdr
    Inherits BusinessCommon


    ''' <summary>
    ''' Every catch block in the class passes this name and its own method name to LANVOVEXError,
    ''' which builds the exception that is rethrown.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bExternalFileHdr"
    Dim mvarBranchCode As Integer
    Dim mvarAuto As Integer
    Dim mvarFileName As String
    Dim mvarImportDate As Date
    Dim mvarTotalRecords As Integer
    Dim mvarTotalCreditAmt As Decimal
    Dim mvarTotalDebitAmt As Decimal
    Dim mvarOperator As Integer
    Dim mvarSupervisor As Integer
    Dim mvarTerminalID As Integer
    Dim mvarAuthorised As Short
    Dim mvarStatus As Short
    Dim mvarContraAcNo As Double
    Dim mvarTDBatchNumber As Integer
    ''' <summary>
    ''' Shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord. Only row 0 is ever read
    ''' or written, so a table with no rows makes FillProperties and FillRs fail.
    ''' </summary>
    Dim rsMain As New DataTable

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property

    Public Property TotalRecords() As Integer
        Get
            TotalRecords = mvarTotalRecords
        End Get
        Set(ByVal Value As Integer)
            mvarTotalRecords = Value
        End Set
    End Property

    Public Property TotalCreditAmt() As Decimal
        Get
            TotalCreditAmt = mvarTotalCreditAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalCreditAmt = Value
        End Set
    End Property

    Public Property TotalDebitAmt() As Decimal
        Get
            TotalDebitAmt = mvarTotalDebitAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalDebitAmt = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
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

    Public Property TerminalID() As Integer
        Get
            TerminalID = mvarTerminalID
        End Get
        Set(ByVal Value As Integer)
            mvarTerminalID = Value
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

    Public Property ContraAcNo() As Double
        Get
            ContraAcNo = mvarContraAcNo
        End Get
        Set(ByVal Value As Double)
            mvarContraAcNo = Value
        End Set
    End Property


    Public Property ImportDate() As Date
        Get
            ImportDate = mvarImportDate
        End Get
        Set(ByVal Value As Date)
            mvarImportDate = Value
        End Set
    End Property

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 into the properties and maps DBNull to 0 or an empty string. Together with
    ''' FillRs, this lets a 0 or "" round-trip as NULL in the table. The IIf results are Objects
    ''' converted implicitly to each property's type.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Me.BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Me.Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                Me.FileName = IIf(IsDBNull(.Rows(0)("FileName")), "", .Rows(0)("FileName"))
                ' ImportDate is set on the field directly, and the conversion from the database
                ' value is left to GetDateFromDB.
                mvarImportDate = GetDateFromDB(.Rows(0)("ImportDate"))
                Me.TotalRecords = IIf(IsDBNull(.Rows(0)("TotalRecords")), 0, .Rows(0)("TotalRecords"))
                Me.TotalCreditAmt = IIf(IsDBNull(.Rows(0)("TotalCreditAmt")), 0, .Rows(0)("TotalCreditAmt"))
                Me.TotalDebitAmt = IIf(IsDBNull(.Rows(0)("TotalDebitAmt")), 0, .Rows(0)("TotalDebitAmt"))
                Me.Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Me.TerminalID = IIf(IsDBNull(.Rows(0)("TerminalID")), 0, .Rows(0)("TerminalID"))
                Me.Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Me.Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Me.ContraAcNo = IIf(IsDBNull(.Rows(0)("ContraAcNo")), 0, .Rows(0)("ContraAcNo"))
                Me.TDBatchNumber = IIf(IsDBNull(.Rows(0)("TDBatchNumber")), 0, .Rows(0)("TDBatchNumber"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        Finally

        End Try
    End Sub
    ''' <summary>
    ''' The reverse of FillProperties: writes the properties into row 0. For BranchCode, FileName,
    ''' Operator, Supervisor, TerminalID and TDBatchNumber, 0 or "" becomes DBNull; for example,
    ''' TerminalID 0 is stored as NULL and read back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("BranchCode") = IIf(Me.BranchCode = 0, System.DBNull.Value, Me.BranchCode)
                ' Auto, the totals, Authorised, Status and ContraAcNo are written as they are, so
                ' a zero stays a real zero rather than NULL.
                .Rows(0)("Auto") = Me.Auto_Renamed

                .Rows(0)("FileName") = IIf(Me.FileName = "", System.DBNull.Value, Me.FileName)
                .Rows(0)("ImportDate") = GetDateForDB(Me.ImportDate)
                .Rows(0)("TotalRecords") = Me.TotalRecords
                .Rows(0)("TotalCreditAmt") = Me.TotalCreditAmt
                .Rows(0)("TotalDebitAmt") = Me.TotalDebitAmt
                .Rows(0)("Operator") = IIf(Me.Operator_Renamed = 0, System.DBNull.Value, Me.Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Me.Supervisor = 0, System.DBNull.Value, Me.Supervisor)
                .Rows(0)("TerminalID") = IIf(Me.TerminalID = 0, System.DBNull.Value, Me.TerminalID)
                .Rows(0)("Authorised") = Me.Authorised
                .Rows(0)("Status") = Me.Status
                .Rows(0)("ContraAcNo") = Me.ContraAcNo
                .Rows(0)("TDBatchNumber") = IIf(Me.TDBatchNumber = 0, System.DBNull.Value, Me.TDBatchNumber)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer returns at least one row. When none are found, the
    ''' result is False and the properties keep their earlier values, but rsMain is still replaced
    ''' by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAutoNo As Integer) As Boolean
        Try
            Dim oData As New dExternalFileHdr
            rsMain = oData.GetRecord(pBranchCode, pAutoNo, "")
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Result comes entirely from dExternalFileHdr.CheckFileStatus for the given file name.
    ''' </summary>
    Public Function CheckFileStatus(ByVal pFileName As String) As Boolean
        Try
            Dim oData As New dExternalFileHdr

            CheckFileStatus = oData.CheckFileStatus(pFileName)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckFileStatus", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim blnResult As Boolean

            Dim objData As New dExternalFileHdr

            ' Reloads rsMain for this branch with auto number 0, so the NewRow below takes that
            ' table's columns. If that call finds a row, GetRecord also runs FillProperties over
            ' the current properties.
            If rsMain Is Nothing Or UpdateMode = 1 Then
                rsMain = New DataTable
                GetRecord(mvarBranchCode, 0)
            End If

            ' Only when UpdateMode is 1 is a fresh row appended; otherwise FillRs overwrites row 0
            ' as loaded by an earlier GetRecord.
            If UpdateMode = 1 Then rsMain.Rows.Add(rsMain.NewRow())

            FillRs()

            ' The data layer receives the whole table and returns the success flag that this
            ' method returns.
            blnResult = objData.InsertUpdateRecord(rsMain)

            ' Re-reads row 0 after the save so the properties match whatever the table holds after
            ' the data layer call, including any value it wrote back.
            FillProperties()

            If blnResult Then

            End If
            InsertUpdateRecord = blnResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' pInclDeletedFiles is forwarded unchanged, and the table is returned as the data layer built
    ''' it. Clearing the locals in Finally does not affect the returned reference.
    ''' </summary>
    Public Function GetList(ByVal pInclDeletedFiles As Boolean) As DataTable
        Dim oData As dExternalFileHdr
        Dim rsList As DataTable
        Try
            oData = New dExternalFileHdr

            rsList = oData.GetList(pInclDeletedFiles)


            GetList = rsList
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            oData = Nothing
            rsList = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Both arguments are forwarded unchanged to dExternalFileHdr.GetListForAutho, and its table is
    ''' returned.
    ''' </summary>
    Public Function GetListForAutho(ByVal pSpr As Integer, ByVal pBranchCode As Integer) As DataTable
        Dim oData As dExternalFileHdr
        Try
            oData = New dExternalFileHdr

            GetListForAutho = oData.GetListForAutho(pSpr, pBranchCode)
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForAutho", g_modName)
        Finally
            oData = Nothing

        End Try
    End Function

End Class
