' Wraps one passbook record of an account deposit for the business layer. GetRecord loads a row
' through dPassBook into rsMain, and FillProperties copies its columns into typed properties.
' InsertUpdateRecord reverses this: FillRs copies the properties back into rsMain, and the whole
' table goes to the data layer. Every method wraps its exceptions with LANVOVEXError, passing the
' method name and g_modName, while GetRecordsForPassbook simply forwards its query.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bPassBook
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch block so a wrapped exception names this class.
    ''' </summary>
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc." & "bPassBook"

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal vData As Integer)
            mvarBranchCode = vData
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal vData As Double)
            mvarAcno = vData
        End Set
    End Property

    Public Property DepositNumber() As Short
        Get
            Return mvarDepositNumber
        End Get
        Set(ByVal vData As Short)
            mvarDepositNumber = vData
        End Set
    End Property

    Public Property PassBookType() As String
        Get
            Return mvarPassBookType
        End Get
        Set(ByVal vData As String)
            mvarPassBookType = vData
        End Set
    End Property

    Public Property PassBookIssued() As Short
        Get
            Return mvarPassBookIssued
        End Get
        Set(ByVal vData As Short)
            mvarPassBookIssued = vData
        End Set
    End Property

    Public Property TotalPassBookIssued() As Short
        Get
            Return mvarTotalPassBookIssued
        End Get
        Set(ByVal vData As Short)
            mvarTotalPassBookIssued = vData
        End Set
    End Property

    Public Property PassBookFormat() As Short
        Get
            Return mvarPassBookFormat
        End Get
        Set(ByVal vData As Short)
            mvarPassBookFormat = vData
        End Set
    End Property

    Public Property PassBookPages() As Short
        Get
            Return mvarPassBookPages
        End Get
        Set(ByVal vData As Short)
            mvarPassBookPages = vData
        End Set
    End Property

    Public Property CurrentPage() As Short
        Get
            Return mvarCurrentPage
        End Get
        Set(ByVal vData As Short)
            mvarCurrentPage = vData
        End Set
    End Property

    Public Property LinesPrinted() As Short
        Get
            Return mvarLinesPrinted
        End Get
        Set(ByVal vData As Short)
            mvarLinesPrinted = vData
        End Set
    End Property

    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value when the column is null, which FillRs then
    ''' writes back unchanged.
    ''' </summary>
    Public Property LastPrintedDate() As Object
        Get
            Return mvarLastPrintedDate
        End Get
        Set(ByVal vData As Object)
            mvarLastPrintedDate = vData
        End Set
    End Property


    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarDepositNumber As Short
    Private mvarPassBookType As String
    Private mvarPassBookIssued As Short
    Private mvarTotalPassBookIssued As Short
    Private mvarPassBookFormat As Short
    Private mvarPassBookPages As Short
    Private mvarCurrentPage As Short
    Private mvarLinesPrinted As Short
    Private mvarLastPrintedDate As Object

    ''' <summary>
    ''' Reads only the first row of rsMain, so it relies on GetRecord having checked that at least
    ''' one row exists. Null columns become 0, an empty string or DBNull.Value.
    ''' </summary>
    Private Sub FillProperties()
        Try
            ' Column values are narrowed to the property types on assignment. A stored value
            ' outside Short range throws and is rethrown through LANVOVEXError.
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            DepositNumber = IIf(IsDBNull(rsMain.Rows(0)("DepositNumber")), 0, rsMain.Rows(0)("DepositNumber"))
            PassBookType = IIf(IsDBNull(rsMain.Rows(0)("PassBookType")), "", rsMain.Rows(0)("PassBookType"))
            PassBookIssued = IIf(IsDBNull(rsMain.Rows(0)("PassBookIssued")), 0, rsMain.Rows(0)("PassBookIssued"))
            TotalPassBookIssued = IIf(IsDBNull(rsMain.Rows(0)("TotalPassBookIssued")), 0, rsMain.Rows(0)("TotalPassBookIssued"))
            PassBookFormat = IIf(IsDBNull(rsMain.Rows(0)("PassBookFormat")), 0, rsMain.Rows(0)("PassBookFormat"))
            PassBookPages = IIf(IsDBNull(rsMain.Rows(0)("PassBookPages")), 0, rsMain.Rows(0)("PassBookPages"))
            CurrentPage = IIf(IsDBNull(rsMain.Rows(0)("CurrentPage")), 0, rsMain.Rows(0)("CurrentPage"))
            LinesPrinted = IIf(IsDBNull(rsMain.Rows(0)("LinesPrinted")), 0, rsMain.Rows(0)("LinesPrinted"))
            LastPrintedDate = IIf(IsDBNull(rsMain.Rows(0)("LastPrintedDate")), DBNull.Value, rsMain.Rows(0)("LastPrintedDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' State shared by GetRecord, FillRs and InsertUpdateRecord; it stays Nothing until GetRecord
    ''' has run once.
    ''' </summary>
    Private rsMain As System.Data.DataTable
    Private dr As System.Data.DataRow

    ''' <summary>
    ''' Zero or empty values go back as DBNull for most columns, while BranchCode, Acno,
    ''' DepositNumber and PassBookFormat are written as they are. For example, CurrentPage 0 is
    ''' stored as null and reloads as 0 through FillProperties.
    ''' </summary>
    Private Sub FillRs()
        Try
            ' Always targets the first row, replacing whatever row dr held before.
            dr = rsMain.Rows(0)
            dr("BranchCode") = BranchCode
            dr("Acno") = Acno
            dr("DepositNumber") = DepositNumber
            dr("PassBookType") = IIf(PassBookType = "", DBNull.Value, PassBookType)
            dr("PassBookIssued") = IIf(PassBookIssued = 0, DBNull.Value, PassBookIssued)
            dr("TotalPassBookIssued") = IIf(TotalPassBookIssued = 0, DBNull.Value, TotalPassBookIssued)
            dr("PassBookFormat") = PassBookFormat
            dr("PassBookPages") = IIf(PassBookPages = 0, DBNull.Value, PassBookPages)
            dr("CurrentPage") = IIf(CurrentPage = 0, DBNull.Value, CurrentPage)
            dr("LinesPrinted") = IIf(LinesPrinted = 0, DBNull.Value, LinesPrinted)
            dr("LastPrintedDate") = IIf(IsNothing(LastPrintedDate), DBNull.Value, LastPrintedDate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer yields a row. Otherwise the result stays False and the
    ''' properties keep their previous values, though rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal Acno As Double, ByVal DepNo As Short) As Boolean
        Try
            Dim objData As New dPassBook
            rsMain = objData.GetRecord(Acno, DepNo, Nothing)
            ' The row count converts implicitly to Boolean, so any nonzero count counts as found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is passed ByRef but is only read here. An insert, or a first call before any
    ''' GetRecord, rebuilds rsMain before the properties are written.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim objData As dPassBook
        Try
            objData = New dPassBook
            ' Or evaluates both operands; that is harmless here because the second is a plain enum
            ' comparison that never touches rsMain.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer with key 0, 0 so that NewRow gets the table's
                ' column layout. The Boolean result is ignored.
                GetRecord(0, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            FillRs()

            ' The data layer's success flag becomes this method's return value.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

            If InsertUpdateRecord Then

            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ' Clears the local reference whether the save succeeded or threw.
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pure pass-through to dPassBook. blnGetNotPrinted defaults to False, and how the rows are
    ''' selected for that flag and the start date is left to the data layer.
    ''' </summary>
    Public Function GetRecordsForPassbook(ByVal pAcNo As Double, _
                                          ByVal pFromDate As Date, _
                                          Optional ByVal blnGetNotPrinted As Boolean = False) As DataTable
        Dim objData As dPassBook
        Try
            objData = New dPassBook


            GetRecordsForPassbook = objData.GetRecordsForPassbook(pAcNo, pFromDate, blnGetNotPrinted)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordsForPassbook", g_modName)
        Finally
            objData = Nothing
        End Try
    End Function


End Class
