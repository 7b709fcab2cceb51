' Manages one account-level record from the CBSData dChequeBookNotAllowAcMst data class and runs
' its mark, unmark, pass and reject steps. GetRecord or GetRecordByAcNo loads rsMain, and
' FillProperties copies its row 0 into the typed properties. InsertUpdateRecord goes the other
' way: FillRS writes the properties into the row, and the whole table is then saved. Mark and
' UnMark stage a change with Authorised 0 or 2. Pass or Reject later settles it by setting
' Authorised to 1 and choosing Status. Exceptions are wrapped by LANVOVEXError and rethrown, while
' checks that fail return False with a message in ErrorStr.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bChequeBookNotAllowAcMst
    Inherits BusinessCommon


    ''' <summary>
    ''' Passed to LANVOVEXError together with the method name whenever a method rethrows an
    ''' exception.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookNotAllowAcMst"
    Dim mvarAutoNo As Long 'local copy
    Dim mvarBranchCode As Integer 'local copy
    Dim mvarAcNo As Long 'local copy
    Dim mvarOpr As Short 'local copy
    Dim mvarSpr As Short 'local copy
    ''' <summary>
    ''' EntryDate and AuthoDate are Object so they can hold Nothing. FillRS stores DBNull for them
    ''' when IsDateNull reports a null date.
    ''' </summary>
    Dim mvarEntryDate As Object 'local copy
    Dim mvarEntryNode As Short 'local copy
    Dim mvarAuthoDate As Object 'local copy
    Dim mvarAuthoNode As Short 'local copy
    Dim mvarStatus As Short 'local copy
    Dim mvarAuthorised As Short 'local copy
    ''' <summary>
    ''' Table last returned by the data layer. Loading, FillRS, FillProperties and saving all work
    ''' on its row 0, so they must run on the same instance.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set when a method returns False for a reason it detects itself. No method clears it on
    ''' success.
    ''' </summary>
    Public ErrorStr As String

    Public Property AutoNo() As Long
        Get

            AutoNo = mvarAutoNo

        End Get
        Set(value As Long)

            mvarAutoNo = value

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


    Public Property AcNo() As Long
        Get

            AcNo = mvarAcNo

        End Get
        Set(value As Long)

            mvarAcNo = value

        End Set
    End Property


    Public Property Opr() As Short
        Get

            Opr = mvarOpr

        End Get
        Set(value As Short)

            mvarOpr = value

        End Set
    End Property


    Public Property Spr() As Short
        Get

            Spr = mvarSpr

        End Get
        Set(value As Short)

            mvarSpr = value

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


    Public Property EntryNode() As Short
        Get

            EntryNode = mvarEntryNode

        End Get
        Set(value As Short)

            mvarEntryNode = value

        End Set
    End Property


    Public Property AuthoDate() As Object
        Get

            AuthoDate = mvarAuthoDate

        End Get
        Set(value As Object)

            mvarAuthoDate = value

        End Set
    End Property


    Public Property AuthoNode() As Short
        Get

            AuthoNode = mvarAuthoNode

        End Get
        Set(value As Short)

            mvarAuthoNode = value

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


    Public Property Authorised() As Short
        Get

            Authorised = mvarAuthorised

        End Get
        Set(value As Short)

            mvarAuthorised = value

        End Set
    End Property

    ''' <summary>
    ''' A Nothing or empty result returns False with ErrorStr set and leaves the properties
    ''' unchanged. A hit copies row 0 into the properties.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Long) As Boolean

        Try
            Dim obj As New CBSData.dChequeBookNotAllowAcMst


            rsMain = obj.GetRecord(AutoNo)

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then

                ErrorStr = "Record Not Found"
                GetRecord = False
                Exit Function

            Else
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord, but the lookup is by account number. Pass and Reject load through
    ''' this method.
    ''' </summary>
    Public Function GetRecordByAcNo(ByVal AcNo As Long) As Boolean

        Try
            Dim obj As New CBSData.dChequeBookNotAllowAcMst


            rsMain = obj.GetRecordByAcNo(AcNo)

            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then

                ErrorStr = "Record Not Found"
                GetRecordByAcNo = False
                Exit Function

            Else
                FillProperties()
                GetRecordByAcNo = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAcNo", gModuleName)
        End Try

    End Function

    Public Function CheckAcNoExist(ByVal AcNo As Long) As Boolean
        Try
            Return New CBSData.dChequeBookNotAllowAcMst().CheckAcNoExist(AcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckAcNoExist", gModuleName)
        End Try
    End Function


    Public Function GetListForUnAuthorisedMarkEntries(ByVal BranchCode As Integer) As DataTable

        Try

            Return New CBSData.dChequeBookNotAllowAcMst().GetListForUnAuthorisedMarkEntries(BranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnAuthorisedMarkEntries", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' pSpr defaults to 0 and is handed to the data class unchanged.
    ''' </summary>
    Public Function GetListForUnAuthorisedEntries(ByVal pBranchCode As Integer, Optional pSpr As Integer = 0) As DataTable
        Try
            Return New CBSData.dChequeBookNotAllowAcMst().GetListForUnAuthorisedEntries(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnAuthorisedEntries", gModuleName)
        End Try
    End Function

    Public Function GetListForUnAuthorisedUnMarkEntries(ByVal BranchCode As Integer) As DataTable

        Try

            Return New CBSData.dChequeBookNotAllowAcMst().GetListForUnAuthorisedUnMarkEntries(BranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListForUnAuthorisedUnMarkEntries", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' With no table or no rows this returns without writing anything. Numeric fields of zero or
    ''' less become DBNull, so Status 0 and Authorised 0 are stored as null.
    ''' </summary>
    Public Sub FillRS()
        Try

            Dim rsRow As DataRow
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            rsRow = rsMain.Rows(0)

            rsRow.Item("AcNo") = AcNo
            rsRow.Item("BranchCode") = BranchCode
            rsRow.Item("Opr") = IIf(Opr <= 0, DBNull.Value, Opr)
            rsRow.Item("Spr") = IIf(Spr <= 0, DBNull.Value, Spr)
            rsRow.Item("EntryDate") = IIf(IsDateNull(EntryDate), DBNull.Value, EntryDate)
            rsRow.Item("EntryNode") = IIf(EntryNode <= 0, DBNull.Value, EntryNode)
            rsRow.Item("AuthoDate") = IIf(IsDateNull(AuthoDate), DBNull.Value, AuthoDate)
            rsRow.Item("AuthoNode") = IIf(AuthoNode <= 0, DBNull.Value, AuthoNode)
            rsRow.Item("Status") = IIf(Status <= 0, DBNull.Value, Status)
            rsRow.Item("Authorised") = IIf(Authorised <= 0, DBNull.Value, Authorised)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverses FillRS: null numbers come back as 0 and null dates as Nothing, so a round trip
    ''' turns Opr -3 into 0. AcNo and BranchCode are read without a null check. Option Strict Off
    ''' lets each column value convert to the property's type at run time.
    ''' </summary>
    Public Sub FillProperties()
        Try

            Dim rsRow As DataRow
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            rsRow = rsMain.Rows(0)

            AcNo = rsRow.Item("AcNo")
            BranchCode = rsRow.Item("BranchCode")
            Opr = IIf(IsDBNull(rsRow.Item("Opr")), 0, rsRow.Item("Opr"))
            Spr = IIf(IsDBNull(rsRow.Item("Spr")), 0, rsRow.Item("Spr"))
            EntryDate = IIf(IsDBNull(rsRow.Item("EntryDate")), Nothing, rsRow.Item("EntryDate"))
            EntryNode = IIf(IsDBNull(rsRow.Item("EntryNode")), 0, rsRow.Item("EntryNode"))
            AuthoDate = IIf(IsDBNull(rsRow.Item("AuthoDate")), Nothing, rsRow.Item("AuthoDate"))
            AuthoNode = IIf(IsDBNull(rsRow.Item("AuthoNode")), 0, rsRow.Item("AuthoNode"))
            Status = IIf(IsDBNull(rsRow.Item("Status")), 0, rsRow.Item("Status"))
            Authorised = IIf(IsDBNull(rsRow.Item("Authorised")), 0, rsRow.Item("Authorised"))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try
            Dim obj As New CBSData.dChequeBookNotAllowAcMst
            Dim Result As Boolean

            If rsMain Is Nothing Then
                rsMain = New DataTable
            End If

            ' GetRecord(0) refreshes rsMain from the data layer, and its not-found result is
            ' ignored apart from setting ErrorStr. FillRS fills Rows(0), so the appended row is
            ' the one filled only when that lookup returns no rows. A found row would instead
            ' first have its values copied over the properties.
            If UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            FillRS()

            ' FillProperties runs after the save so that the properties match the row as it now
            ' stands. Values that FillRS turned into nulls come back as 0 or Nothing.
            Result = obj.InsertUpdateRecord(rsMain)
            FillProperties()

            InsertUpdateRecord = Result

            obj = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList(ByVal BranchCode As Integer) As DataTable
        Try

            Return New CBSData.dChequeBookNotAllowAcMst().GetList(BranchCode)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function


    Public Function Mark() As Boolean
        Try
            ' The check comes before any write, and on failure ErrorStr keeps the account lookup's
            ' message.
            If Not IsValid() Then
                Return False
            End If

            ' Authorised 0 is neither 1 nor 2, so Pass treats it as a pending mark that becomes
            ' active and Reject closes it with Status 9.
            Me.Authorised = 0
            Me.Status = 0

            Return InsertUpdateRecord(DataUpdateEnum.Insert)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Mark", gModuleName)
        End Try
    End Function

    Public Function UnMark() As Boolean
        Try
            If Not IsValid() Then
                Return False
            End If

            ' Authorised 2 flags a pending unmark. Update mode writes into the row already held in
            ' rsMain, so this instance must be loaded first; otherwise FillRS finds no row to
            ' fill.
            Me.Authorised = 2
            Me.Status = 0

            Return InsertUpdateRecord(DataUpdateEnum.Update)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UnMark", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Succeeds only when bAccounts can read the record for this AcNo; the other arguments are
    ''' passed as fixed values. On failure, ErrorStr takes the message from bAccounts.
    ''' </summary>
    Public Function IsValid() As Boolean

        Dim objAcMst As bAccounts

        Try
            objAcMst = New bAccounts

            If objAcMst.GetRecord(Me.AcNo, Nothing, 0, 0, True, True) = False Then
                ErrorStr = objAcMst.ErrorStr
                Return False
            End If

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            objAcMst = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Works on a separately loaded instance, so this object's own properties are neither read nor
    ''' changed. Only its ErrorStr receives the messages from the checks below.
    ''' </summary>
    Public Function Pass(ByVal pAcNo As Long, ByVal pSpr As Short, ByVal pNode As Short, ByVal pAuthoDate As Object) As Boolean

        Dim objChMst As bChequeBookNotAllowAcMst

        Try
            objChMst = New bChequeBookNotAllowAcMst

            If objChMst.GetRecordByAcNo(pAcNo) = False Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If

            If objChMst.Authorised = 1 Then
                ErrorStr = "Record is already authorised"
                Return False
            End If

            ' The supervisor passing the record must differ from the operator stored in Opr.
            If objChMst.Opr = pSpr Then
                ErrorStr = "Operator and supervisor can not be same"
                Return False
            End If

            With objChMst
                .Spr = pSpr
                .AuthoNode = pNode
                .AuthoDate = pAuthoDate

                If .Authorised = 2 Then      'if record marked for deletion set status as closed , else active
                    .Status = 9
                Else
                    .Status = 0
                End If

                ' Both outcomes end with Authorised 1, which the earlier check then uses to refuse
                ' a second Pass or Reject.
                .Authorised = 1

                Return .InsertUpdateRecord(DataUpdateEnum.Update)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        Finally
            objChMst = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Uses the same loading and already-authorised check as Pass, without the operator check, and
    ''' settles the pending change the opposite way.
    ''' </summary>
    Public Function Reject(ByVal pAcNo As Long, ByVal pSpr As Short, ByVal pNode As Short, ByVal pAuthoDate As Object) As Boolean

        Dim objChMst As bChequeBookNotAllowAcMst

        Try
            objChMst = New bChequeBookNotAllowAcMst

            If objChMst.GetRecordByAcNo(pAcNo) = False Then
                ErrorStr = "Record not found for authorisation"
                Return False
            End If

            If objChMst.Authorised = 1 Then
                ErrorStr = "Record is already authorised"
                Return False
            End If

            With objChMst
                .Spr = pSpr
                .AuthoNode = pNode
                .AuthoDate = pAuthoDate

                ' Rejecting a pending unmark (Authorised 2) keeps the record active with Status 0.
                ' Rejecting a pending mark (Authorised 0) closes it with Status 9. Pass gives the
                ' reverse: a passed Authorised 2 ends with Status 9.
                If .Authorised = 2 Then
                    .Authorised = 1
                    .Status = 0
                Else
                    .Authorised = 1
                    .Status = 9
                End If

                Return .InsertUpdateRecord(DataUpdateEnum.Update)
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        Finally
            objChMst = Nothing
        End Try

    End Function

End Class
