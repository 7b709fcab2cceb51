' Loads, saves and authorises a single constituent-bank user record. The record's columns are held
' in the private properties and in a single-row DataTable, rsMain. GetRecord asks
' dConstituentUsers for the row and copies it into the properties through FillProperties.
' InsertUpdateRecord copies the properties back through FillRs and hands the table to the same
' data class. Pass and Reject set the supervisor fields and then save through InsertUpdateRecord
' in update mode, so they act on whatever row was loaded last. Failures are rethrown through
' LANVOVEXError, tagged with the module name and the method name.
Imports System.Drawing
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bConstituentUsers
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError so that rethrown exceptions identify this class.
    ''' </summary>
    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bConstituentUsers"

    Private mvarBankCode As Integer
    Public Property BankCode() As Integer
        Get
            BankCode = mvarBankCode
        End Get
        Set(ByVal Value As Integer)
            mvarBankCode = Value
        End Set
    End Property

    Private mvarUserId As String
    Public Property UserId() As String
        Get
            UserId = mvarUserId
        End Get
        Set(ByVal Value As String)
            mvarUserId = Value
        End Set
    End Property

    Private mvarName As String
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    ''' <summary>
    ''' Held as Object; FillProperties fills it with a System.Drawing.Image decoded from the sign
    ''' column, or with Nothing when that column is DBNull.
    ''' </summary>
    Private mvarSign As Object
    Public Property Sign() As Object
        Get
            Sign = mvarSign
        End Get
        Set(ByVal Value As Object)
            mvarSign = Value
        End Set
    End Property

    Private mvarPhoto As Object
    Public Property Photo() As Object
        Get
            Photo = mvarPhoto
        End Get
        Set(ByVal Value As Object)
            mvarPhoto = Value
        End Set
    End Property

    Private mvarOperator As Integer
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Private mvarSupervisor As Integer
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    ''' <summary>
    ''' Pass and Reject set this to 1; FillRs stores a 0 as DBNull.
    ''' </summary>
    Private mvarAuthorised As Short
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    ''' <summary>
    ''' Reject sets this to 9; a zero is written to the row as DBNull.
    ''' </summary>
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Messages for the caller when a business rule blocks a save or an authorisation; exceptions
    ''' are rethrown rather than written here.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Row source shared by every load and save. FillProperties and FillRs only touch Rows(0), so a
    ''' record must be loaded or a row added before either runs.
    ''' </summary>
    Private rsMain As DataTable
    Private Const conChunkSize As Short = 5000

    ''' <summary>
    ''' Copies the first row into the properties, turning DBNull into 0 or an empty string, so a row
    ''' with a NULL Operator yields OperatorID = 0. It throws if rsMain has no rows, which is why
    ''' GetRecord calls it only after checking the count.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                BankCode = IIf(IsDBNull(.Rows(0).Item("BankCode")), 0, .Rows(0).Item("BankCode"))
                UserId = IIf(IsDBNull(.Rows(0).Item("UserID")), "", .Rows(0).Item("UserID"))
                Name = IIf(IsDBNull(.Rows(0).Item("Name")), "", .Rows(0).Item("Name"))
                ' The image columns are decoded separately because they hold byte arrays rather
                ' than scalar values.
                FillImageFromRS(mvarSign, 1)
                FillImageFromRS(mvarPhoto, 2)
                OperatorID = IIf(IsDBNull(.Rows(0).Item("Operator")), 0, .Rows(0).Item("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0).Item("Supervisor")), 0, .Rows(0).Item("Supervisor"))
                Authorised = IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Mirror of FillProperties: zero or empty values are written as DBNull, so a Status of 0 is
    ''' stored as NULL and reads back as 0 on the next load.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("BankCode") = IIf(BankCode = 0, DBNull.Value, BankCode)
                .Rows(0).Item("UserID") = IIf(UserId = "", DBNull.Value, UserId)
                .Rows(0).Item("Name") = IIf(Name = "", DBNull.Value, Name)
                FillRsWithImages(mvarSign, 1)
                FillRsWithImages(mvarPhoto, 2)
                .Rows(0).Item("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
                .Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False and leaves the properties untouched when no row matches. rsMain is replaced
    ''' either way, so a later save works on the new table. GetUnAuthorisedUserAlso is passed
    ''' straight through to the data class.
    ''' </summary>
    Public Function GetRecord(ByVal pConstBank As Short, ByVal pUserId As String, Optional ByVal GetUnAuthorisedUserAlso As Boolean = False) As Boolean
        Dim myData As dConstituentUsers
        Try
            myData = New dConstituentUsers
            rsMain = myData.GetRecord(pConstBank, pUserId, GetUnAuthorisedUserAlso)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' In insert mode, a duplicate BankCode and UserId pair stops the save with a message in
    ''' ErrorStr and a False result. Otherwise the table is emptied, one new row is added, and
    ''' FillRs fills Rows(0). In update mode the row loaded earlier is overwritten, so GetRecord
    ''' must have been called first. The result is whatever the data class returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim myData As dConstituentUsers
            myData = New dConstituentUsers
            ' Without a prior load there is no table to write into, so one is fetched through
            ' GetRecord, which replaces rsMain.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0, 0)
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                If IsDuplicate(BankCode, UserId) Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0396") & "|"
                    InsertUpdateRecord = False
                    Exit Function
                End If
                Dim myDr As DataRow
                ' Clearing first keeps the new row at index 0, which is the row FillRs writes to.
                rsMain.Rows.Clear()
                myDr = rsMain.NewRow
                rsMain.Rows.Add(myDr)
            End If
            FillRs()
            InsertUpdateRecord = myData.InsertUpdateRecord(rsMain)
            myData = Nothing
            If InsertUpdateRecord Then
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Private Sub FillRsWithImages(ByRef myImage As Object, ByVal ImageType As Short)


    End Sub
    ''' <summary>
    ''' Reads the sign column for type 1, or the photo column for type 2, as a byte array and builds
    ''' an Image from a MemoryStream over it. DBNull sets the target to Nothing, and any other type
    ''' value leaves the target unchanged.
    ''' </summary>
    Private Sub FillImageFromRS(ByRef myImage As Image, ByVal ImageType As Short)
        Dim myData() As Byte
        Try
            If ImageType = 1 Then
                If IsDBNull(rsMain.Rows(0).Item("sign")) Then
                    myImage = Nothing
                    Exit Sub
                End If
                myData = rsMain.Rows(0).Item("sign")
                Dim myImageStream As New IO.MemoryStream(myData)
                myImage = Image.FromStream(myImageStream)
            ElseIf ImageType = 2 Then
                If IsDBNull(rsMain.Rows(0).Item("photo")) Then
                    myImage = Nothing
                    Exit Sub
                End If
                myData = rsMain.Rows(0).Item("photo")
                Dim myImageStream As New IO.MemoryStream(myData)
                myImage = Image.FromStream(myImageStream)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillImageFromRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the data class; InsertUpdateRecord uses it to refuse an insert of an existing
    ''' BankCode and UserId.
    ''' </summary>
    Public Function IsDuplicate(ByVal pConstBank As Short, ByVal pUserId As String) As Boolean
        Dim myData As dConstituentUsers
        Try
            myData = New dConstituentUsers
            IsDuplicate = myData.IsDuplicate(pConstBank, pUserId)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsDuplicate", gModuleName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' When no bank is given, an empty string is passed to the data class instead.
    ''' </summary>
    Public Function GetUnauthorisedUsersList(Optional ByVal pConstBank As Object = Nothing) As DataTable
        Dim myData As dConstituentUsers
        Try
            myData = New dConstituentUsers
            If Not IsNothing(pConstBank) Then
                GetUnauthorisedUsersList = myData.GetUnauthorisedUsersList(pConstBank)
            Else
                GetUnauthorisedUsersList = myData.GetUnauthorisedUsersList("")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnauthorisedUsersList", gModuleName)
        Finally
            myData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Refuses to let the operator who entered the user also authorise it: when pSupervisor equals
    ''' OperatorID, the message goes to ErrorStr and False is returned without saving. Otherwise the
    ''' record is saved as authorised by that supervisor; for example, OperatorID 12 with
    ''' pSupervisor 15 stores Supervisor 15 and Authorised 1.
    ''' </summary>
    Public Function Pass(ByVal pSupervisor As Integer) As Boolean
        Try
            If Me.OperatorID = pSupervisor Then
                Me.ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0397")
                Exit Function
            End If
            Me.Supervisor = pSupervisor
            Me.Authorised = 1
            If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                Pass = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Marks the loaded record rejected with Status 9 and Authorised 1, then saves it. Unlike Pass,
    ''' it does not compare the supervisor with the operator.
    ''' </summary>
    Public Function Reject(ByVal pSupervisor As Integer) As Boolean
        Try
            Me.Status = 9
            Me.Supervisor = pSupervisor
            Me.Authorised = 1
            If Me.InsertUpdateRecord(DataUpdateEnum.Update) Then
                Reject = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

End Class
