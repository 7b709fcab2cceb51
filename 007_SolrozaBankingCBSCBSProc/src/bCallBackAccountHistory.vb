' Holds one call-back mark record for an account in the fields below and moves it between a
' DataTable row from dCallBackAccountHistory and typed properties. GetRecord loads a row by its
' auto number and copies it into the properties through FillProperties. InsertUpdateRecord goes
' the other way: FillRs writes the properties into rsMain's first row, and the table is handed to
' the data layer. IsValid checks the account before a mark is saved. PassReject settles a pending
' mark or unmark by reloading the row by auto number and saving it with Authorised set. rsMain is
' shared state, so an update saves whatever row the last GetRecord left there.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCallBackAccountHistory
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCallBackAccountHistory"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    ''' <summary>
    ''' Typed Object so it can hold DBNull as well as a date; FillRs writes it to the row only when
    ''' IsDate accepts it, so any other value is stored as null.
    ''' </summary>
    Private mvarMarkDate As Object
    Private mvarUnMarkDate As Object
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarMarkOpr As Integer
    Private mvarMarkSpr As Integer
    Private mvarMarkNode As Integer
    Private mvarUnMarkOpr As Integer
    Private mvarUnMarkSpr As Integer
    Private mvarUnMarkNode As Integer
    ''' <summary>
    ''' Never read from or written to the row; it only steers InsertUpdateRecord and IsValid, where
    ''' TRUE_FROM_USER turns on the insert defaults and the already-marked check, and 2 turns on the
    ''' update defaults.
    ''' </summary>
    Private mvarIndicator As Short
    ''' <summary>
    ''' Set by IsValid only when it returns False and never cleared on success, so it can still hold
    ''' an earlier failure's message.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Shared by every method here; FillProperties and FillRs touch only its first row, and
    ''' PassReject and GetRecord replace it outright.
    ''' </summary>
    Private rsMain As DataTable

    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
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

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property MarkDate() As Object
        Get
            MarkDate = mvarMarkDate
        End Get
        Set(ByVal Value As Object)
            mvarMarkDate = Value
        End Set
    End Property

    Public Property UnMarkDate() As Object
        Get
            UnMarkDate = mvarUnMarkDate
        End Get
        Set(ByVal Value As Object)
            mvarUnMarkDate = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property MarkOpr() As Integer
        Get
            MarkOpr = mvarMarkOpr
        End Get
        Set(ByVal Value As Integer)
            mvarMarkOpr = Value
        End Set
    End Property

    Public Property MarkSpr() As Integer
        Get
            MarkSpr = mvarMarkSpr
        End Get
        Set(ByVal Value As Integer)
            mvarMarkSpr = Value
        End Set
    End Property

    Public Property MarkNode() As Integer
        Get
            MarkNode = mvarMarkNode
        End Get
        Set(ByVal Value As Integer)
            mvarMarkNode = Value
        End Set
    End Property

    Public Property UnMarkOpr() As Integer
        Get
            UnMarkOpr = mvarUnMarkOpr
        End Get
        Set(ByVal Value As Integer)
            mvarUnMarkOpr = Value
        End Set
    End Property

    Public Property UnMarkSpr() As Integer
        Get
            UnMarkSpr = mvarUnMarkSpr
        End Get
        Set(ByVal Value As Integer)
            mvarUnMarkSpr = Value
        End Set
    End Property

    Public Property UnMarkNode() As Integer
        Get
            UnMarkNode = mvarUnMarkNode
        End Get
        Set(ByVal Value As Integer)
            mvarUnMarkNode = Value
        End Set
    End Property

    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal value As Short)
            mvarIndicator = value
        End Set
    End Property

    ''' <summary>
    ''' Reads only the first row, so the table needs at least one; any failure, an empty table
    ''' included, is rethrown through LANVOVEXError with this method's name. Null numeric columns
    ''' become 0, null dates stay DBNull, and Indicator is left as it was.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                Acno = IIf(IsDBNull(.Rows(0).Item("Acno")), 0, .Rows(0).Item("Acno"))
                MarkDate = IIf(IsDBNull(.Rows(0).Item("MarkDate")), System.DBNull.Value, .Rows(0).Item("MarkDate"))
                UnMarkDate = IIf(IsDBNull(.Rows(0).Item("UnMarkDate")), System.DBNull.Value, .Rows(0).Item("UnMarkDate"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                MarkOpr = IIf(IsDBNull(.Rows(0).Item("MarkOpr")), 0, .Rows(0).Item("MarkOpr"))
                MarkSpr = IIf(IsDBNull(.Rows(0).Item("MarkSpr")), 0, .Rows(0).Item("MarkSpr"))
                MarkNode = IIf(IsDBNull(.Rows(0).Item("MarkNode")), 0, .Rows(0).Item("MarkNode"))
                UnMarkOpr = IIf(IsDBNull(.Rows(0).Item("UnMarkOpr")), 0, .Rows(0).Item("UnMarkOpr"))
                UnMarkSpr = IIf(IsDBNull(.Rows(0).Item("UnMarkSpr")), 0, .Rows(0).Item("UnMarkSpr"))
                UnMarkNode = IIf(IsDBNull(.Rows(0).Item("UnMarkNode")), 0, .Rows(0).Item("UnMarkNode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Inverse of FillProperties, with zero standing for null: a MarkOpr read as DBNull becomes 0
    ''' and is written back as DBNull, so the round trip keeps the column empty. Status and
    ''' Authorised are written even when 0, dates only when IsDate accepts them, and Auto is never
    ''' written.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)
                .Rows(0).Item("MarkDate") = IIf(IsDate(MarkDate), MarkDate, DBNull.Value)
                .Rows(0).Item("UnMarkDate") = IIf(IsDate(UnMarkDate), UnMarkDate, DBNull.Value)
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("Authorised") = Authorised
                .Rows(0).Item("MarkOpr") = IIf(MarkOpr = 0, System.DBNull.Value, MarkOpr)
                .Rows(0).Item("MarkSpr") = IIf(MarkSpr = 0, System.DBNull.Value, MarkSpr)
                .Rows(0).Item("MarkNode") = IIf(MarkNode = 0, System.DBNull.Value, MarkNode)
                .Rows(0).Item("UnMarkOpr") = IIf(UnMarkOpr = 0, System.DBNull.Value, UnMarkOpr)
                .Rows(0).Item("UnMarkSpr") = IIf(UnMarkSpr = 0, System.DBNull.Value, UnMarkSpr)
                .Rows(0).Item("UnMarkNode") = IIf(UnMarkNode = 0, System.DBNull.Value, UnMarkNode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after filling the properties when a row exists for pAutoNo. Otherwise it falls
    ''' through to the default False with the properties unchanged, while rsMain still holds the
    ''' empty result.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim ds As dCallBackAccountHistory
        Try
            ds = New dCallBackAccountHistory
            rsMain = ds.GetRecord(pAutoNo, "")

            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim ds As dCallBackAccountHistory
        Dim rsRow As DataRow
        Try
            ds = New dCallBackAccountHistory
            ' An insert, or a save with no table loaded yet, replaces rsMain with what
            ' GetRecord(0) returns so the new row gets its columns. An update with a table already
            ' loaded writes into the row that a prior GetRecord left in rsMain.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
                ' With Indicator equal to TRUE_FROM_USER a new record starts at Status 1 and
                ' Authorised 0; with any other Indicator the values the caller set are saved as
                ' they stand.
                If Indicator = BooleanEnum.TRUE_FROM_USER Then
                    Status = 1
                    Authorised = 0
                End If
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update Then
                ' Indicator 2 on an update moves the record to Status 2 and resets Authorised to 0
                ' before FillRs copies them into the row.
                If Indicator = 2 Then
                    Status = 2
                    Authorised = 0
                End If
            End If

            FillRs()
            InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)
            ' Properties are refreshed from rsMain only after the data layer reports success, so
            ' on failure they keep the values the caller set.
            If InsertUpdateRecord = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes straight through to the data layer and leaves rsMain and the properties untouched.
    ''' </summary>
    Public Function GetListToUnMarkAccount(ByVal pBranchCode As Integer) As DataTable
        Dim ds As dCallBackAccountHistory
        Try
            ds = New dCallBackAccountHistory
            GetListToUnMarkAccount = ds.GetListToUnMarkAccount(pBranchCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListToUnMarkAccount", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Ignores the current properties and reloads the row for pAutoNo; with no such row it returns
    ''' False without saving. Authorised becomes 1 whether the request is passed or rejected, and
    ''' for any pAuthoId other than the two handled the reloaded row is saved unchanged.
    ''' </summary>
    Public Function PassReject(ByVal intPassReject As Enums.EnumClass.TransactionPassRejectEnum, ByVal pAuthoId As Enums.EnumClass.AuthoIDEnum, ByVal pAutoNo As Integer, ByVal pSpr As Integer, ByVal pAuthoNode As Integer) As Boolean
        Dim blnRetVal As Boolean
        Dim ds As dCallBackAccountHistory

        Try
            ds = New dCallBackAccountHistory

            rsMain = ds.GetRecord(pAutoNo, "")

            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If

            Select Case pAuthoId
                Case Enums.EnumClass.AuthoIDEnum.CallBackAccountMark
                    ' MarkSpr takes pSpr on both pass and reject. A rejected mark ends at Status
                    ' 9, and the account's call-back status is updated only on pass.
                    rsMain.Rows.Item(0).Item("MarkSpr") = pSpr
                    rsMain.Rows.Item(0).Item("Authorised") = 1

                    If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                        rsMain.Rows.Item(0).Item("Status") = 9
                    End If
                    If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                        blnRetVal = ds.UpdateAccountCallBackStatus(rsMain.Rows.Item(0).Item("Acno"), Enums.EnumClass.AuthoIDEnum.CallBackAccountMark)
                    End If

                Case Enums.EnumClass.AuthoIDEnum.CallBackAccountUnMark

                    rsMain.Rows.Item(0).Item("Authorised") = 1

                    ' On pass the account's status is updated and UnMarkSpr records pSpr. Other
                    ' than Authorised, nothing in the row changes on this path.
                    If intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Pass Then
                        blnRetVal = ds.UpdateAccountCallBackStatus(rsMain.Rows.Item(0).Item("Acno"), Enums.EnumClass.AuthoIDEnum.CallBackAccountUnMark)
                        rsMain.Rows.Item(0).Item("UnMarkSpr") = pSpr
                    ElseIf intPassReject = Enums.EnumClass.TransactionPassRejectEnum.Reject Then
                        rsMain.Rows.Item(0).Item("UnMarkDate") = System.DBNull.Value
                        rsMain.Rows.Item(0).Item("UnMarkOpr") = System.DBNull.Value
                        rsMain.Rows.Item(0).Item("Status") = 1
                    End If

            End Select

            ' Any result from UpdateAccountCallBackStatus is overwritten here, so the return value
            ' reports only whether this save succeeded.
            blnRetVal = ds.InsertUpdateRecord(rsMain)
            PassReject = blnRetVal

        Catch ex As Exception
            Throw LANVOVEXError(ex, "PassReject", gModuleName)
        Finally
            ds = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Checks run in this order, and the first failure sets ErrorStr and exits with False. The
    ''' account must be found by bAccounts.GetRecord (else Msg0028) and pass IsValidAccount (else
    ''' that object's ErrorStr). It must also be a loan or eOD account (else Msg0122), and when
    ''' Indicator is TRUE_FROM_USER it must not already be marked (else Msg0123). The result is True
    ''' only when every check passes.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim obj As bAccounts
        Dim ds As dCallBackAccountHistory

        Try
            obj = New bAccounts
            IsValid = True

            If obj.GetRecord(Acno, Nothing, 0, 0, True, True) Then

                If Not obj.IsValidAccount Then
                    IsValid = False
                    ErrorStr = obj.ErrorStr
                    Exit Function
                Else

                    If obj.BaseType <> BaseTypeEnum.LoanAccounts And obj.BaseType <> BaseTypeEnum.eODAccount Then
                        IsValid = False
                        ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0122") & "|"
                        Exit Function
                    End If

                    If Indicator = BooleanEnum.TRUE_FROM_USER Then
                        ds = New dCallBackAccountHistory
                        If ds.AlreadyMarked(Acno) Then
                            IsValid = False
                            ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0123") & "|"
                            Exit Function
                        End If
                    End If
                End If
            Else
                IsValid = False
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0028") & "|"
                Exit Function
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            obj = Nothing
            ds = Nothing
        End Try
    End Function

End Class
