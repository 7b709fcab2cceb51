' Holds one bond control record as properties and moves it between those properties and a one-row
' DataTable that it gets from and passes to dBondControl. GetRecord loads the table into rsMain
' and copies row 0 into the properties. InsertUpdateRecord copies the properties back into the row
' with FillRs, hands the table to the data layer, and then reloads the properties from it. IsValid
' checks the currency and the four linked accounts and reports problems through ErrorStr.
' InsertUpdateRecord runs no checks of its own. Every method rethrows caught errors wrapped by
' LANVOVEXError with its own name and gModuleName.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bBondControl
    Inherits BusinessCommon

    ''' <summary>
    ''' Module label passed to LANVOVEXError in every catch block to tag rethrown errors.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBankMaster"
    ''' <summary>
    ''' Current record table, shared by GetRecord, FillRs, FillProperties and InsertUpdateRecord;
    ''' only row 0 is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Message text left by GetRecord on a miss and by IsValid; IsValid ends most of its messages
    ''' with "|" so several can be joined.
    ''' </summary>
    Public ErrorStr As String
#Region "Properties"
    Dim mvarCode As Integer
    Dim mvarDescription As String
    Dim mvarCurrencyCode As String
    Dim mvarRBIRecvGLAcNo As Long
    Dim mvarHoGLAcNo As Long
    Dim mvarStatus As Short
    Dim mvarOperatorID As Integer
    ''' <summary>
    ''' Typed Object so it can hold Nothing when the stored column is null.
    ''' </summary>
    Dim mvarEntryTime As Object
    Dim mvarEntryNode As Integer
    Dim mvarBrokerComm As Decimal
    Dim mvarBrokerCommPLAcNo As Long
    Dim mvarComm As Decimal
    Dim mvarCommPLAcNo As Long
    ''' <summary>
    ''' Typed Object because FillProperties may store 0 here instead of a date.
    ''' </summary>
    Dim mvarLastCommApplDate As Object

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property
    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Public Property RBIRecvGLAcNo() As Long
        Get
            RBIRecvGLAcNo = mvarRBIRecvGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarRBIRecvGLAcNo = Value
        End Set
    End Property
    Public Property HoGLAcNo() As Long
        Get
            HoGLAcNo = mvarHoGLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarHoGLAcNo = Value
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
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperatorID
        End Get
        Set(ByVal Value As Integer)
            mvarOperatorID = Value
        End Set
    End Property
    Public Property EntryTime() As Object
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Object)
            mvarEntryTime = Value
        End Set
    End Property
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Public Property BrokerComm() As Decimal
        Get
            BrokerComm = mvarBrokerComm
        End Get
        Set(ByVal Value As Decimal)
            mvarBrokerComm = Value
        End Set
    End Property
    Public Property BrokerCommPLAcNo() As Long
        Get
            BrokerCommPLAcNo = mvarBrokerCommPLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarBrokerCommPLAcNo = Value
        End Set
    End Property
    Public Property Comm() As Decimal
        Get
            Comm = mvarComm
        End Get
        Set(ByVal Value As Decimal)
            mvarComm = Value
        End Set
    End Property
    Public Property CommPLAcNo() As Long
        Get
            CommPLAcNo = mvarCommPLAcNo
        End Get
        Set(ByVal Value As Long)
            mvarCommPLAcNo = Value
        End Set
    End Property
    Public Property LastCommApplDate() As Object
        Get
            LastCommApplDate = mvarLastCommApplDate
        End Get
        Set(ByVal Value As Object)
            mvarLastCommApplDate = Value
        End Set
    End Property

#End Region
#Region "Private Methods"

    ''' <summary>
    ''' Copies the properties into row 0. It does nothing when rsMain is missing or has no rows, so
    ''' an insert must add a row first. Code is never written here.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                .Item("Description") = Description.Trim
                ' Currency is stored trimmed and upper-cased, matching how FillProperties and
                ' IsValid treat it.
                .Item("Currency") = CurrencyCode.Trim.ToUpper
                .Item("RBIRecvGLAcNo") = RBIRecvGLAcNo
                .Item("HoGLAcno") = HoGLAcNo
                .Item("Status") = Status
                .Item("Operator") = OperatorID
                ' EntryTime is written as DBNull whenever IsDateNull returns True for it.
                .Item("EntryTime") = IIf(IsDateNull(EntryTime) = True, DBNull.Value, EntryTime)
                .Item("EntryNode") = EntryNode
                .Item("BrokerComm") = BrokerComm
                .Item("BrokerCommPLAcNo") = BrokerCommPLAcNo
                .Item("Comm") = Comm
                .Item("CommPLAcNo") = CommPLAcNo
                .Item("LastCommApplDate") = IIf(IsDate(LastCommApplDate) = False, DBNull.Value, LastCommApplDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillRs. Null numeric columns become 0, and a null EntryTime becomes Nothing. Code
    ''' is read without a null check, so a null Code column fails the conversion and is rethrown.
    ''' </summary>
    Private Sub FillProperties()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                Code = .Item("Code")
                Description = .Item("Description").ToString
                CurrencyCode = .Item("Currency").ToString.ToUpper
                RBIRecvGLAcNo = IIf(IsDBNull(.Item("RBIRecvGLAcNo")) = True, 0, .Item("RBIRecvGLAcNo"))
                HoGLAcNo = IIf(IsDBNull(.Item("HoGLAcNo")) = True, 0, .Item("HoGLAcNo"))
                Status = IIf(IsDBNull(.Item("Status")) = True, 0, .Item("Status"))
                OperatorID = IIf(IsDBNull(.Item("Operator")) = True, 0, .Item("Operator"))
                EntryTime = IIf(IsDBNull(.Item("EntryTime")) = True, Nothing, .Item("EntryTime"))
                EntryNode = IIf(IsDBNull(.Item("EntryNode")) = True, 0, .Item("EntryNode"))
                BrokerComm = IIf(IsDBNull(.Item("BrokerComm")) = True, 0, .Item("BrokerComm"))
                BrokerCommPLAcNo = IIf(IsDBNull(.Item("BrokerCommPLAcNo")) = True, 0, .Item("BrokerCommPLAcNo"))
                Comm = IIf(IsDBNull(.Item("Comm")) = True, 0, .Item("Comm"))
                CommPLAcNo = IIf(IsDBNull(.Item("CommPLAcNo")) = True, 0, .Item("CommPLAcNo"))
                ' A null date is loaded as 0, not Nothing. IsDate(0) is False, so FillRs writes
                ' DBNull back and a null date survives a load and save unchanged.
                LastCommApplDate = IIf(IsDBNull(.Item("LastCommApplDate")) = True, 0, .Item("LastCommApplDate"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
#End Region
#Region "Function/Subs"
    ''' <summary>
    ''' Replaces rsMain with whatever the data layer returns, even an empty table. On a miss it
    ''' returns False and sets "Record Not Found", and the properties keep their old values.
    ''' ErrorStr is not cleared on success.
    ''' </summary>
    Public Function GetRecord(ByVal Code As Integer) As Boolean
        GetRecord = False
        Try
            Dim ObjBcont As New dBondControl
            rsMain = ObjBcont.GetRecord(Code)
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record Not Found"
            Else
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
        Return GetRecord
    End Function
    ''' <summary>
    ''' Pass-through to the data layer by currency; neither rsMain nor the properties are touched.
    ''' </summary>
    Public Function GetList(ByVal CurrencyCode As String) As DataTable
        GetList = Nothing
        Try
            GetList = New dBondControl().GetList(CurrencyCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Pass-through delete by code; rsMain and the properties keep the deleted record's values.
    ''' </summary>
    Public Function DeleteRecord(ByVal Code As Integer) As Boolean
        DeleteRecord = False
        Try
            Return New dBondControl().DeleteRecord(Code)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' A missing or unknown currency returns at once with a single message. The remaining checks
    ''' all run and append to ErrorStr, so the caller sees every other problem together.
    ''' </summary>
    Public Function IsValid() As Boolean
        Dim objAcc As bAccounts
        Dim ObjCur As bCurrency
        Try
            ErrorStr = ""
            ' IsNullOrEmpty guards the Trim call against a Nothing currency.
            If String.IsNullOrEmpty(CurrencyCode) OrElse CurrencyCode.Trim.Length = 0 Then
                ErrorStr = "Currency is required"
                IsValid = False
                Exit Function
            End If

            ObjCur = New bCurrency
            If Not ObjCur.GetRecord(CurrencyCode) Then
                ErrorStr = "Currency not found."
                IsValid = False
                Exit Function
            End If

            If String.IsNullOrEmpty(Description) OrElse Description.Trim.Length = 0 Then
                ' Assigns rather than appends because ErrorStr is still empty here after the reset
                ' at the top.
                ErrorStr = "Description is required.|"
            End If
            ' A single bAccounts object serves all four lookups. Each GetRecord call overwrites
            ' its fields, so each AcType and CurrencyCode read belongs to the lookup just before
            ' it.
            objAcc = New bAccounts

            ' Each account must be positive, exist, have the right AcType and share the record's
            ' currency. The two GL accounts need AcType 1 and the two PL accounts need AcType 2.
            If RBIRecvGLAcNo <= 0 Then
                ErrorStr += "RBI GL A/c No is required.|"
            Else
                If Not objAcc.GetRecord(RBIRecvGLAcNo, Nothing, 0, 0, True, True) Then
                    ErrorStr += "RBI GL A/c No not found.|"
                Else
                    If objAcc.AcType <> 1 Then
                        ErrorStr += "RBI GL A/c No must be of GL type.|"
                    ElseIf objAcc.CurrencyCode.Trim.ToUpper <> CurrencyCode.Trim.ToUpper Then
                        ErrorStr += "RBI GL A/c No must be of " + CurrencyCode.Trim.ToUpper + " currency |"
                    End If
                End If
            End If

            If HoGLAcNo <= 0 Then
                ErrorStr += "HO GL A/c No is required.|"
            Else
                If Not objAcc.GetRecord(HoGLAcNo, Nothing, 0, 0, True, True) Then
                    ErrorStr += "HO GL A/c No not found.|"
                Else
                    If objAcc.AcType <> 1 Then
                        ErrorStr += "HO GL A/c No must be of GL type.|"
                    ElseIf objAcc.CurrencyCode.Trim.ToUpper <> CurrencyCode.Trim.ToUpper Then
                        ErrorStr += "HO GL A/c No must be of " + CurrencyCode.Trim.ToUpper + " currency |"
                    End If
                End If
            End If

            If BrokerCommPLAcNo <= 0 Then
                ErrorStr += "Broker Commisson PL A/c No is required.|"
            Else
                If Not objAcc.GetRecord(BrokerCommPLAcNo, Nothing, 0, 0, True, True) Then
                    ErrorStr += "Broker Commisson PL A/c No not found.|"
                Else
                    If objAcc.AcType <> 2 Then
                        ErrorStr += "Broker Commisson PL A/c No must be of PL type.|"
                    ElseIf objAcc.CurrencyCode.Trim.ToUpper <> CurrencyCode.Trim.ToUpper Then
                        ErrorStr += "Broker Commisson PL A/c No must be of " + CurrencyCode.Trim.ToUpper + " currency |"
                    End If
                End If
            End If

            If CommPLAcNo <= 0 Then
                ErrorStr += "Commisson PL A/c No is required.|"
            Else
                If Not objAcc.GetRecord(CommPLAcNo, Nothing, 0, 0, True, True) Then
                    ErrorStr += "Commisson PL A/c No not found.|"
                Else
                    If objAcc.AcType <> 2 Then
                        ErrorStr += "Commisson PL A/c No must be of PL type.|"
                    ElseIf objAcc.CurrencyCode.Trim.ToUpper <> CurrencyCode.Trim.ToUpper Then
                        ErrorStr += "Commisson PL A/c No must be of " + CurrencyCode.Trim.ToUpper + " currency |"
                    End If
                End If
            End If

            ' Any collected message means invalid. For example, a blank description alone leaves
            ' "Description is required.|" and returns False.
            If ErrorStr.Trim.Length > 0 Then
                IsValid = False
                Exit Function
            End If

            IsValid = True
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        Finally
            ObjCur = Nothing
            objAcc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' UpdateMode is ByRef but is only read. An update relies on rsMain still holding the table
    ''' from an earlier GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        InsertUpdateRecord = False
        ErrorStr = ""
        Try
            Dim obj As New dBondControl
            ' Keeps rsMain non-null. In update mode with no earlier GetRecord, the table has no
            ' rows, so FillRs and FillProperties both skip their work.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer for code 0, so the new row is built with that
                ' table's columns. The "Record Not Found" message this usually leaves is cleared
                ' on the next line.
                GetRecord(0)
                ErrorStr = ""
                ' Adds the blank row that FillRs then fills as row 0.
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)
            ' Reads row 0 back after the data layer call, so the properties show whatever the row
            ' holds after saving.
            FillProperties()
            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

#End Region

End Class
