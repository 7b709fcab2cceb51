' Manages entries that mark or unmark a customer as suspicious, and their authorisation. The
' properties mirror one row of a DataTable from dSuspiciousCustomer: GetRecord with FillProperties
' fills them, and FillRs with InsertUpdateRecord saves them. PassRejectForEntry loads an entry,
' changes the linked customer row's IsSuspicious and AuthorityToOperate flags according to markind
' and the pass/reject choice, saves that row through dCustomer, then saves the entry itself. The
' remaining methods pass list and lookup queries to the data layer or record a suspicious
' transaction through bTrnSuspiciousDetails.
Option Explicit On
Imports Solroza.Banking.CBS.CBSData

Public Class bSuspiciousCustomer
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSuspiciousCustomer"

    ''' <summary>
    ''' Starts as an empty table and is replaced by each GetRecord call. FillRs and FillProperties
    ''' always work on its first row.
    ''' </summary>
    Private rsMain As New DataTable

    Private mvarautoid As Integer
    Private mvarCustno As Integer
    Private mvarbranchcode As Integer
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    Private mvarAuthorised As Short
    Private mvarStatus As Short
    Private mvarEntryDate As Object
    Private mvarRemarks As String
    Private mvarSuspDate As Object
    Private mvarmarkind As Short
    Private blnPass As Boolean
    Private blnReject As Boolean

    Public Property autoid() As Integer
        Get
            autoid = mvarautoid
        End Get
        Set(ByVal value As Integer)
            mvarautoid = value
        End Set
    End Property

    Public Property Custno() As Integer
        Get
            Custno = mvarCustno
        End Get
        Set(ByVal value As Integer)
            mvarCustno = value
        End Set
    End Property

    Public Property branchcode() As Integer
        Get
            branchcode = mvarbranchcode
        End Get
        Set(ByVal value As Integer)
            mvarbranchcode = value
        End Set
    End Property

    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal value As Integer)
            mvarOperator = value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal value As Integer)
            mvarSupervisor = value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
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

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(ByVal value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property

    Public Property SuspDate() As Object
        Get
            SuspDate = mvarSuspDate
        End Get
        Set(ByVal value As Object)
            mvarSuspDate = value
        End Set
    End Property

    Public Property markind() As Short
        Get
            markind = mvarmarkind
        End Get
        Set(ByVal value As Short)
            mvarmarkind = value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) into the properties. The column "Operator" feeds OperatorID. DBNull numbers
    ''' become 0, DBNull Remarks becomes an empty string, and DBNull dates stay DBNull.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                autoid = IIf(IsDBNull(.Rows(0)("autoid")), 0, .Rows(0)("autoid"))
                Custno = IIf(IsDBNull(.Rows(0)("Custno")), 0, .Rows(0)("Custno"))
                branchcode = IIf(IsDBNull(.Rows(0)("branchcode")), 0, .Rows(0)("branchcode"))
                OperatorID = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                EntryDate = IIf(IsDBNull(.Rows(0)("EntryDate")), System.DBNull.Value, .Rows(0)("EntryDate"))
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks"))
                SuspDate = IIf(IsDBNull(.Rows(0)("SuspDate")), System.DBNull.Value, .Rows(0)("SuspDate"))
                markind = IIf(IsDBNull(.Rows(0)("markind")), 0, .Rows(0)("markind"))
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the read side, autoid is written here too, so a zero autoid is stored as DBNull.
    ''' Remarks "" is stored as DBNull. markind is written as it stands, so 0 stays 0 rather than
    ''' becoming NULL.
    ''' </summary>
    Private Sub FillRs()
        Try
            Dim lRow As Integer = 0

            With rsMain
                .Rows(lRow)("autoid") = IIf(mvarautoid = 0, System.DBNull.Value, mvarautoid)
                .Rows(lRow)("Custno") = IIf(mvarCustno = 0, System.DBNull.Value, mvarCustno)
                .Rows(lRow)("branchcode") = IIf(mvarbranchcode = 0, System.DBNull.Value, mvarbranchcode)
                .Rows(lRow)("Operator") = IIf(mvarOperator = 0, System.DBNull.Value, mvarOperator)
                .Rows(lRow)("Supervisor") = IIf(mvarSupervisor = 0, System.DBNull.Value, mvarSupervisor)
                .Rows(lRow)("Authorised") = IIf(mvarAuthorised = 0, System.DBNull.Value, mvarAuthorised)
                .Rows(lRow)("Status") = IIf(mvarStatus = 0, System.DBNull.Value, mvarStatus)
                .Rows(lRow)("EntryDate") = mvarEntryDate
                .Rows(lRow)("Remarks") = IIf(mvarRemarks = "", System.DBNull.Value, mvarRemarks)
                .Rows(lRow)("SuspDate") = mvarSuspDate
                .Rows(lRow)("markind") = markind
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", gModuleName)
        End Try
    End Sub


    Public Function GetRecord(ByVal autoid As Integer) As Boolean
        Dim mvarBusObj As dSuspiciousCustomer = Nothing

        GetRecord = False
        Try
            mvarBusObj = New dSuspiciousCustomer()

            rsMain = mvarBusObj.GetRecord(autoid)

            ' When no row comes back, the properties keep their earlier values and False is
            ' returned.
            If rsMain.Rows.Count > 0 Then
                FillProperties()

                GetRecord = True
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", gModuleName)
        Finally
            mvarBusObj = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim mvarBusObj As dSuspiciousCustomer
        Dim blnReturn As Boolean

        Try
            mvarBusObj = New dSuspiciousCustomer

            ' Insert mode, or a table that is Nothing, starts from a fresh table. GetRecord(0)
            ' supplies the column layout from the data layer. If that returns no row, the
            ' properties are untouched and fill the new row. If a row with autoid 0 did come back,
            ' its values would overwrite the properties before FillRs ran.
            If rsMain Is Nothing OrElse UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
                'Add new row..
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()

            blnReturn = mvarBusObj.InsertUpdateRecord(rsMain)
            mvarBusObj = Nothing

            ' Properties are refreshed from the saved row only when the save reports success.
            If blnReturn Then
                FillProperties()
            End If

            Return blnReturn
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", gModuleName)
        Finally
            mvarBusObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the branch, mark indicator and pSpr straight to the data layer and returns its table
    ''' unchanged.
    ''' </summary>
    Public Function GetListForSuspEntryAuthorisation(ByVal lngBranchId As Integer, ByVal intMark As Short,
                                                        Optional ByVal pSpr As Integer = 0) As DataTable
        Dim mvarBusObj As dSuspiciousCustomer
        Try
            mvarBusObj = New dSuspiciousCustomer
            Return mvarBusObj.GetListForSuspEntryAuthorisation(lngBranchId, intMark, pSpr)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetListForInsolventEntryAuthorisation", gModuleName)
        Finally
            mvarBusObj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns False without saving anything when the entry cannot be loaded, or when intPassReject
    ''' is neither Pass nor Reject. The function result ends up as the entry save's result, which
    ''' replaces the customer save's result.
    ''' </summary>
    Public Function PassRejectForEntry(ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum, ByVal iSpr As Integer, ByVal lngAuto As Integer, ByVal lngBranchId As Integer) As Boolean
        Dim rstrTemp As DataTable
        Dim cust As dCustomer
        Try

            cust = New dCustomer
            Dim lDateToPass As Object = FetchWorkingDate(lngBranchId)

            If Not GetRecord(lngAuto) Then

            Else
                ' The customer is looked up by the Custno of the entry just loaded. If no customer
                ' row exists, the flags are skipped but the entry is still saved.
                rstrTemp = cust.GetRecord(CInt(Custno))
                ' The entry is marked authorised with Supervisor set to 1 before either branch
                ' runs.
                Authorised = 1
                Supervisor = 1
                PassRejectForEntry = False
                If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then

                    blnPass = True
                    If rstrTemp.Rows.Count > 0 Then
                        ' Pass applies the requested change. markind 1 sets IsSuspicious 1 and
                        ' AuthorityToOperate 0. markind 2 sets IsSuspicious 0 and
                        ' AuthorityToOperate 9, and also clears SuspDate on the entry.
                        If markind = 1 Then
                            rstrTemp.Rows(0)("IsSuspicious") = 1
                            rstrTemp.Rows(0)("AuthorityToOperate") = 0
                        ElseIf markind = 2 Then
                            rstrTemp.Rows(0)("IsSuspicious") = 0
                            rstrTemp.Rows(0)("AuthorityToOperate") = 9
                        End If
                        ' The customer's Authorised flag is reset to 0 on both pass and reject.
                        rstrTemp.Rows(0)("Authorised") = 0

                        If markind = 2 Then
                            SuspDate = System.DBNull.Value
                        End If

                        PassRejectForEntry = cust.InsertUpdateRecord(rstrTemp)
                    End If
                    PassRejectForEntry = Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then

                    blnReject = True
                    ' Reject sets the entry Status to 9 and puts the customer flags into the
                    ' opposite state. markind 1 gives IsSuspicious 0 and AuthorityToOperate 0.
                    ' markind 2 gives IsSuspicious 1 and AuthorityToOperate 9.
                    Status = 9
                    If rstrTemp.Rows.Count > 0 Then
                        rstrTemp.Rows(0)("Authorised") = 0
                        If markind = 1 Then
                            rstrTemp.Rows(0)("IsSuspicious") = 0
                            rstrTemp.Rows(0)("AuthorityToOperate") = 0
                        ElseIf markind = 2 Then
                            rstrTemp.Rows(0)("IsSuspicious") = 1
                            rstrTemp.Rows(0)("AuthorityToOperate") = 9
                        End If

                        PassRejectForEntry = cust.InsertUpdateRecord(rstrTemp)

                    End If
                    PassRejectForEntry = Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update)
                End If
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "PassRejectForEntry", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever dSuspiciousCustomer reports for this customer number, wrapping any error.
    ''' </summary>
    Public Function IsSuspiciousCustomer(ByVal pCustNo As Long) As Boolean
        Dim mSusCust As New dSuspiciousCustomer
        Try
            Return mSusCust.IsSuspiciousCustomer(pCustNo)
        Catch exp As Exception
            Throw LANVOVEXError(exp, "IsSuspiciousCustomer", gModuleName)
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Builds one bTrnSuspiciousDetails record from the transaction values. It starts with Status
    ''' 0, IsExported 0, SuspiciousCode 0, MarkTime set to the current local time and isFromtrn 1,
    ''' with the terminal and operator stored as the marking node and operator. InsertRecord then
    ''' saves it.
    ''' </summary>
    Public Sub GenerateSuspiciousTransaction(ByVal mtrnAuto As Integer, ByVal mtrnDate As Date, ByVal mBranchCode As Integer, ByVal mAcno As Double, ByVal mAmount As Decimal, ByVal mTerminalId As Integer, ByVal mOpr As Integer, ByVal mCrdrInd As Short)
        Dim mEvent As New bTrnSuspiciousDetails
        Try
            With mEvent
                .Auto = mtrnAuto
                .TrnDate = mtrnDate
                .BranchCode = mBranchCode
                .Acno = mAcno
                .CrDrInd = mCrdrInd
                .Amount = mAmount
                .Status = 0
                .IsExported = 0
                .ExportDate = Nothing
                .SuspiciousCode = 0
                .MarkNode = mTerminalId
                .MarkOpr = mOpr
                .MarkTime = System.DateTime.Now
                .isFromtrn = 1
                mEvent.InsertRecord()
            End With

        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertAMLTransaction", gModuleName)
        Finally
            mEvent = Nothing
        End Try
    End Sub
End Class
