' Holds one loan murabaha transaction row as typed properties and moves it between those
' properties and a DataTable loaded and saved through dTrnLoanMurabaha. GetRecord loads a table by
' its Auto key and copies the first row into the fields. InsertUpdateRecord copies the fields back
' into that row, first appending a new row when inserting. It then passes the table to the data
' class and reloads the properties from the row. The class-level rsMain table is the shared state:
' FillProperties and FillRs touch only its first row, so it must hold at least one row before
' either runs.
Option Explicit On

Public Class bTrnLoanMurabaha : Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name, so wrapped errors show where they
    ''' came from.
    ''' </summary>
    Private Const gmodulename As String = "Solroza.Banking.CBS.CBSProc.bTrnLoanMurabaha"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    ''' <summary>
    ''' Typed as Object so it can hold DBNull.Value, which FillProperties keeps for a null date
    ''' instead of turning it into a default.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarPrincipleAmt As Decimal
    Private mvarIntAmt As Decimal
    Private mvarAmount As Decimal
    Private mvarParticulars As String
    Private mvarDrAcNo As Double
    Private mvarOpr As Integer
    Private mvarEntryNode As Short
    Private mvarSpr As Integer
    Private mvarAuthorised As Short
    Private mvarAuthoNode As Short
    Private mvarStatus As Short
    Private mvarTDBatchNumber As Integer

    Private message As String
    ''' <summary>
    ''' Table returned by the data class; only Rows(0) is ever read or written.
    ''' </summary>
    Private rsMain As DataTable

    ''' <summary>
    ''' Exposes the Auto key column under the name Auto_New.
    ''' </summary>
    Public Property Auto_New() As Integer
        Get
            Auto_New = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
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

    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Object)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property PrincipleAmt() As Decimal
        Get
            PrincipleAmt = mvarPrincipleAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarPrincipleAmt = Value
        End Set
    End Property

    Public Property IntAmt() As Decimal
        Get
            IntAmt = mvarIntAmt
        End Get
        Set(ByVal Value As Decimal)
            mvarIntAmt = Value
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

    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal Value As String)
            mvarParticulars = Value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property

    Public Property EntryNode() As Short
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Short)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal Value As Integer)
            mvarSpr = Value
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

    Public Property AuthoNode() As Short
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Short)
            mvarAuthoNode = Value
        End Set
    End Property

    Public Property DrAcNo() As Double
        Get
            DrAcNo = mvarDrAcNo
        End Get
        Set(ByVal Value As Double)
            mvarDrAcNo = Value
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

    Public Property TDBatchNumber() As Integer
        Get
            TDBatchNumber = mvarTDBatchNumber
        End Get
        Set(ByVal Value As Integer)
            mvarTDBatchNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies Rows(0) into the properties, turning DBNull into 0 for numbers and "" for
    ''' Particulars. For example, a null Authorised reads back as 0. An empty table makes Rows(0)
    ''' throw, which is rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf evaluates both branches, which is harmless here because reading the item
                ' cannot fail once the row exists; the cast applies to the chosen value.
                Auto_New = CInt(IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto")))
                BranchCode = CInt(IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode")))
                AcNo = CDbl(IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo")))
                DrAcNo = CDbl(IIf(IsDBNull(.Rows(0).Item("DrAcNo")), 0, .Rows(0).Item("DrAcNo")))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")), System.DBNull.Value, .Rows(0).Item("TrnDate"))
                Amount = CDec(IIf(IsDBNull(.Rows(0).Item("Amount")), 0, .Rows(0).Item("Amount")))
                PrincipleAmt = CDec(IIf(IsDBNull(.Rows(0).Item("PrincipleAmt")), 0, .Rows(0).Item("PrincipleAmt")))
                IntAmt = CDec(IIf(IsDBNull(.Rows(0).Item("IntAmt")), 0, .Rows(0).Item("IntAmt")))
                Particulars = CStr(IIf(IsDBNull(.Rows(0).Item("Particulars")), "", .Rows(0).Item("Particulars")))

                Opr = CInt(IIf(IsDBNull(.Rows(0).Item("Opr")), 0, .Rows(0).Item("Opr")))
                EntryNode = CShort(IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode")))
                Spr = CInt(IIf(IsDBNull(.Rows(0).Item("Spr")), 0, .Rows(0).Item("Spr")))
                Authorised = CShort(IIf(IsDBNull(.Rows(0).Item("Authorised")), 0, .Rows(0).Item("Authorised")))
                AuthoNode = CShort(IIf(IsDBNull(.Rows(0).Item("AuthoNode")), 0, .Rows(0).Item("AuthoNode")))
                Status = CShort(IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status")))
                TDBatchNumber = CInt(IIf(IsDBNull(.Rows(0).Item("TDBatchNumber")), 0, .Rows(0).Item("TDBatchNumber")))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gmodulename)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: each 0 or "" is written as DBNull. A real zero amount is
    ''' therefore stored as null and reads back as 0, so a save-then-reload round trip gives the
    ''' same property values.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                ' Auto is written as-is, even when 0, unlike every other numeric column here.
                .Rows(0).Item("Auto") = Auto_New
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)
                .Rows(0).Item("AcNo") = IIf(AcNo = 0, System.DBNull.Value, AcNo)
                ' Written without conversion, so DBNull.Value read earlier is stored back
                ' unchanged.
                .Rows(0).Item("TrnDate") = TrnDate
                .Rows(0).Item("PrincipleAmt") = IIf(PrincipleAmt = 0, System.DBNull.Value, PrincipleAmt)
                .Rows(0).Item("IntAmt") = IIf(IntAmt = 0, System.DBNull.Value, IntAmt)
                .Rows(0).Item("Amount") = IIf(Amount = 0, System.DBNull.Value, Amount)
                .Rows(0).Item("DrAcNo") = IIf(DrAcNo = 0, System.DBNull.Value, DrAcNo)
                ' Lower-case column name; DataTable column lookup falls back to a case-insensitive
                ' match, so this resolves to the Particulars column.
                .Rows(0).Item("particulars") = IIf(Particulars = "", System.DBNull.Value, Particulars)
                .Rows(0).Item("Opr") = IIf(Opr = 0, System.DBNull.Value, Opr)
                .Rows(0).Item("EntryNode") = IIf(EntryNode = 0, System.DBNull.Value, EntryNode)
                .Rows(0).Item("Spr") = IIf(Spr = 0, System.DBNull.Value, Spr)
                .Rows(0).Item("Status") = IIf(Status = 0, System.DBNull.Value, Status)
                .Rows(0).Item("Authorised") = IIf(Authorised = 0, System.DBNull.Value, Authorised)
                .Rows(0).Item("AuthoNode") = IIf(AuthoNode = 0, System.DBNull.Value, AuthoNode)
                .Rows(0).Item("TDBatchNumber") = IIf(TDBatchNumber = 0, System.DBNull.Value, TDBatchNumber)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gmodulename)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces Me.rsMain with whatever the data class returns for mAuto. The method returns True
    ''' and refreshes the properties only when at least one row comes back. On False the properties
    ''' keep their earlier values, though the table has already been replaced.
    ''' </summary>
    Public Function GetRecord(ByRef mAuto As Integer) As Boolean
        Try
            message = ""
            ' This local data-access object shadows the rsMain field; Me.rsMain is used below to
            ' reach the field.
            Dim rsMain As New Solroza.Banking.CBS.CBSData.dTrnLoanMurabaha

            Me.rsMain = rsMain.GetRecord(mAuto, "")

            ' Guards FillProperties, which needs Rows(0).
            If Me.rsMain.Rows().Count <> 0 Then

                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gmodulename)
        End Try
    End Function

    ''' <summary>
    ''' Update mode needs a prior successful GetRecord so that Me.rsMain already holds the row to
    ''' overwrite. Insert mode builds that row itself before FillRs writes the properties into
    ''' Rows(0).
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        message = ""

        Try
            Dim rsMain As New Solroza.Banking.CBS.CBSData.dTrnLoanMurabaha
            ' Gives the table a non-null value so later calls on Me.rsMain have an object to work
            ' on.
            If Me.rsMain Is Nothing Then Me.rsMain = New DataTable


            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Reloads Me.rsMain with key 0 so the table carries the data class's column
                ' layout; the Boolean result is ignored. This does not change the properties.
                GetRecord(0)

                ' NewRow takes the columns just loaded, so FillRs can set each named column on it.
                Dim dataRow As DataRow = Me.rsMain.NewRow()
                Me.rsMain.Rows.Add(dataRow)
            End If

            FillRs()

            ' The data class's result becomes this method's return value.
            InsertUpdateRecord = rsMain.InsertUpdateRecord(Me.rsMain)

            ' Reloads the properties from Rows(0) after the save, so they match what the row holds
            ' with nulls mapped back to 0 or "".
            FillProperties()


            ' Drops the local data-access object reference once the save is done.
            rsMain = Nothing
        Catch ex As Exception
            ' Errors are rethrown through LANVOVEXError with the method and module names.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gmodulename)
        End Try
    End Function
End Class
