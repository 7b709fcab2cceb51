''' <summary>
''' Maps one branch GLPL row, identified by branch code and account number, between a DataTable and
''' typed properties. It also runs a branch-wide data-layer routine and looks up a remittance
''' gateway account, all through the dBranchGLPL data class. GetRecord fetches the row into rsMain
''' and copies it into the properties. InsertUpdateRecord copies the properties back into row 0 of
''' that same rsMain and passes the table to the data layer, so an update expects GetRecord to have
''' loaded the row first. Errors are wrapped by LANVOVEXError and rethrown.
''' </summary>
Public Class bBranchGLPL
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBranchGLPL"
    'instance variables
    Dim mvarBranchCode As Integer
    Dim mvarAcno As Double
    Dim mvarOpeningBalance As Decimal
    Dim mvarClosingBalance As Decimal
    Dim mvarcontraacno As Double                      'contraacno
    Dim mvaraccountnature As Short        'accountnature
    Dim mvarOffsiteBalance As Integer    'OffsiteBalance

    'local variable(s) to hold property value(s)
    Private rsMain As DataTable

    '
    '   Properties
    '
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
    Public Property OpeningBalance() As Decimal
        Get
            OpeningBalance = mvarOpeningBalance
        End Get
        Set(ByVal Value As Decimal)

            mvarOpeningBalance = Value

        End Set
    End Property
    Public Property ClosingBalance() As Decimal
        Get
            ClosingBalance = mvarClosingBalance
        End Get
        Set(ByVal Value As Decimal)

            mvarClosingBalance = Value

        End Set
    End Property

    Public Property ContraAcNo() As Double
        Get
            ContraAcNo = mvarcontraacno
        End Get
        Set(ByVal Value As Double)
            mvarcontraacno = Value
        End Set
    End Property

    Public Property AccountNature() As Short
        Get
            AccountNature = mvaraccountnature
        End Get
        Set(ByVal Value As Short)
            mvaraccountnature = Value
        End Set
    End Property

    Public Property OffsiteBalance() As Short
        Get
            OffsiteBalance = mvarOffsiteBalance
        End Get

        Set(ByVal Value As Short)
            mvarOffsiteBalance = Value
        End Set
    End Property


    ''' <summary>
    ''' Runs the data layer's BranchGLPL routine with False. It returns True whenever that call does
    ''' not throw, because any failure is rethrown rather than turned into False.
    ''' </summary>
    Public Function BranchGLPL() As Boolean
        Try
            Dim dBranchGLPL As New Solroza.Banking.CBS.CBSData.dBranchGLPL
            dBranchGLPL.BranchGLPL(False)
            dBranchGLPL = Nothing
            BranchGLPL = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "BranchGLPL", gModuleName)
        End Try
    End Function

    '
    '   set property vars to db values here
    '
    Private Sub FillProperties()

        Dim dr As DataRow
        Dim mRow As Integer

        Try
            mRow = 0
            With rsMain
                ' Only row 0 is read. Each DBNull column becomes 0, and the Object result of IIf
                ' is converted implicitly to the property's type.
                BranchCode = IIf(IsDBNull(.Rows(mRow)("branchcode")) = True, 0, .Rows(mRow)("branchcode")) 'primary key
                Acno = IIf(IsDBNull(.Rows(mRow)("acno")) = True, 0, .Rows(mRow)("acno"))
                OpeningBalance = IIf(IsDBNull(.Rows(mRow)("openingbalance")) = True, 0, .Rows(mRow)("openingbalance"))
                ClosingBalance = IIf(IsDBNull(.Rows(mRow)("closingbalance")) = True, 0, .Rows(mRow)("closingbalance"))
                ContraAcNo = IIf(IsDBNull(.Rows(mRow)("contraacno")) = True, 0, .Rows(mRow)("contraacno"))
                AccountNature = IIf(IsDBNull(.Rows(mRow)("accountnature")) = True, 0, .Rows(mRow)("accountnature"))
                OffsiteBalance = IIf(IsDBNull(.Rows(mRow)("OffsiteBalance")) = True, 0, .Rows(mRow)("OffsiteBalance"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    '
    'Saves all data to db here
    '
    Private Sub FillRs()

        Dim dr As DataRow
        Dim mRow As Integer

        Try
            mRow = 0
            With rsMain
                ' Zero in the key, contra account, nature and offsite columns is written as
                ' DBNull, so a null read as 0 by FillProperties goes back as null. The two
                ' balances are written as they are, so a zero balance is stored as 0.
                .Rows(mRow)("branchcode") = IIf(Me.BranchCode = 0, DBNull.Value, BranchCode)   'primary key
                .Rows(mRow)("acno") = IIf(Me.Acno = 0, DBNull.Value, Acno)   'primary key
                .Rows(mRow)("openingbalance") = OpeningBalance
                .Rows(mRow)("closingbalance") = ClosingBalance
                .Rows(mRow)("contraacno") = IIf(Me.ContraAcNo = 0, DBNull.Value, ContraAcNo)
                .Rows(mRow)("accountnature") = IIf(Me.AccountNature = 0, DBNull.Value, AccountNature)
                .Rows(mRow)("OffsiteBalance") = IIf(Me.OffsiteBalance = 0, DBNull.Value, OffsiteBalance)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    '
    'return one record in the properties here, given the immutable primary key
    '
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAcNo As Double) As Boolean
        Dim dBranchGLPL As Solroza.Banking.CBS.CBSData.dBranchGLPL
        Dim strerror As String = ""
        Try
            dBranchGLPL = New Solroza.Banking.CBS.CBSData.dBranchGLPL

            ' The error text returned in strerror is not inspected; the result depends only on
            ' whether rows came back.
            rsMain = dBranchGLPL.GetRecord(pBranchCode, pAcNo, strerror)

            ' With no rows the function returns its default False and leaves the properties
            ' unchanged, but rsMain still holds the empty table.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
                Exit Function
            End If

            dBranchGLPL = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    '
    'Save one record to the db here, either insert or update
    '
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dBranchGLPL As Solroza.Banking.CBS.CBSData.dBranchGLPL
        Dim dr As DataRow
        Dim mRow As Integer

        Try
            dBranchGLPL = New Solroza.Banking.CBS.CBSData.dBranchGLPL
            ' For an insert, or when nothing has been loaded yet, rsMain is replaced by what
            ' GetRecord returns for this branch with account 0. The Boolean result is ignored; the
            ' returned table is what a new row is added to.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                Me.GetRecord(BranchCode, 0)
            End If

            ' Only an insert adds a row. An update relies on row 0 already being in rsMain, since
            ' FillRs overwrites row 0.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = dBranchGLPL.InsertUpdateRecord(rsMain)
            dBranchGLPL = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the account for a branch, currency and indicator and returns its number, name and
    ''' closing balance through the ByRef parameters. The Boolean result tells whether a match was
    ''' found.
    ''' </summary>
    Public Function GetPointerRemitGatewayAc(ByVal pBranchCode As Long, ByVal pCurrencyCode As String, ByVal pInd As Integer, ByRef poutAcno As Double, ByRef poutAcName As String, ByRef poutBalance As Decimal, ByRef poutErrorStr As String) As Boolean
        Dim dBranchGLPL As New Solroza.Banking.CBS.CBSData.dBranchGLPL
        Dim dt As DataTable
        Dim dr As DataRow
        Try
            dt = dBranchGLPL.GetPointerRemitGatewayAc(pBranchCode, pCurrencyCode, pInd)
            If dt.Rows.Count = 0 Then
                ' No match sets the Msg0108 text followed by a pipe separator, replacing any
                ' earlier text in poutErrorStr, and returns False with the other outputs
                ' untouched.
                poutErrorStr = Me.GetBusinessMessage(BusinessResource.CommonResource, "Msg0108") & "|"
                Return False
            End If
            ' Only the first row is used when several match. A DBNull Acno fails the conversion to
            ' Double and is rethrown through LANVOVEXError.
            poutAcno = dt.Rows(0)("Acno")
            poutAcName = dt.Rows(0)("Name").ToString
            ' Concatenating with an empty string turns a DBNull balance into an empty string,
            ' which Val reads as 0. A value such as 1250.75 is parsed to that number and then
            ' converted to Decimal.
            poutBalance = Val(dt.Rows(0)("ClosingBalance") & "")
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPointerRemitGatewayAc", gModuleName)
        Finally
            dBranchGLPL = Nothing
            dt = Nothing
        End Try
    End Function
End Class
