' Loads, saves and authorises one cheque book transfer batch record through the data class
' dChqBookTrfToHO, keeping each column in a private field behind a property. GetRecord puts the
' fetched DataTable in rsMain and copies its first row into the properties. InsertUpdateRecord
' copies the properties back into that row and hands the whole table to the data layer. rsMain is
' the state these methods share, so an update works on whatever GetRecord last loaded. PassReject
' and PassRejectHOReceive compare the approver with the opr property, which is set only by
' GetRecord or by the caller.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bChqBookTrfToHO
    Inherits BusinessCommon
    ''' <summary>
    ''' Every catch block passes this module name with its own function name to LANVOVEXError, so a
    ''' rethrown error shows which method failed.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChqBookTrfToHO"
    Private mVarAuto As Integer
    Private mVarBatchId As Integer
    Private mVarPages As Short
    Private mVarseries As String
    Private mVarStartPageNo As Integer
    Private mVarbranchcode As Integer
    ''' <summary>
    ''' Declared as Object so it can hold DBNull.Value as well as a date; FillProperties stores
    ''' DBNull here when the column is null.
    ''' </summary>
    Private mVarTRFDate As Object
    Private mVaropr As Integer
    Private mVarentrynode As Integer
    Private mVarspr As Integer
    Private mVarauthonode As Integer
    Private mVarauthorised As Short
    Private mVarstatus As Short
    Private mVarRecBy As Integer
    Private mVarRecAuthorised As Short
    ''' <summary>
    ''' Filled only by the pass paths of PassReject and PassRejectHOReceive, as a resource message
    ''' followed by a "|" separator; other methods leave it unchanged.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Holds the table from the most recent GetRecord, or a fresh one built for an insert;
    ''' FillProperties and FillRs both read and write only Rows(0) of it.
    ''' </summary>
    Private rsMain As DataTable
    Public Property AutoID As Integer
        Get
            Return mVarAuto
        End Get
        Set(ByVal value As Integer)
            mVarAuto = value
        End Set
    End Property

    Public Property BatchId() As Integer
        Get
            BatchId = mVarBatchId
        End Get

        Set(value As Integer)
            mVarBatchId = value
        End Set
    End Property
    Public Property Pages() As Short
        Get
            Pages = mVarPages
        End Get

        Set(value As Short)
            mVarPages = value
        End Set
    End Property
    Public Property Series() As String
        Get
            Series = mVarseries
        End Get

        Set(value As String)
            mVarseries = value
        End Set
    End Property
    Public Property StartPageNO() As Integer
        Get
            StartPageNO = mVarStartPageNo
        End Get

        Set(value As Integer)
            mVarStartPageNo = value
        End Set
    End Property


    Public Property BranchCode() As Integer
        Get
            BranchCode = mVarbranchcode
        End Get

        Set(Value As Integer)
            mVarbranchcode = Value
        End Set
    End Property

    Public Property TRFDate() As Object
        Get
            TRFDate = mVarTRFDate
        End Get

        Set(Value As Object)
            mVarTRFDate = Value
        End Set
    End Property

    Public Property opr() As Integer
        Get
            opr = mVaropr
        End Get

        Set(value As Integer)
            mVaropr = value
        End Set
    End Property

    Public Property entrynode() As Integer
        Get
            entrynode = mVarentrynode
        End Get

        Set(value As Integer)
            mVarentrynode = value
        End Set
    End Property


    Public Property spr() As Integer
        Get
            spr = mVarspr
        End Get

        Set(value As Integer)
            mVarspr = value
        End Set
    End Property

    Public Property authonode() As Integer
        Get
            authonode = mVarauthonode
        End Get

        Set(value As Integer)
            mVarauthonode = value
        End Set
    End Property

    Public Property authorised() As Short
        Get
            authorised = mVarauthorised
        End Get

        Set(value As Short)
            mVarauthorised = value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mVarstatus
        End Get

        Set(value As Short)
            mVarstatus = value
        End Set
    End Property
    Public Property RecBy() As Integer
        Get
            RecBy = mVarRecBy
        End Get

        Set(value As Integer)
            mVarRecBy = value
        End Set
    End Property

    Public Property RecAuthorised() As Short
        Get
            RecAuthorised = mVarRecAuthorised
        End Get

        Set(value As Short)
            mVarRecAuthorised = value
        End Set
    End Property

    ''' <summary>
    ''' Caller must ensure rsMain has a row; GetRecord calls this only when Rows.Count is non-zero.
    ''' Under Option Strict Off each value is converted implicitly, so a Pages value outside the
    ''' Short range raises an overflow, rethrown through LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Const cFunctionName As String = "FillProperties"
        Try


            With rsMain
                ' IIf evaluates both branches and returns Object, which Option Strict Off converts
                ' to the property type; a null column becomes 0, or "" for Series.
                BatchId = IIf(IsDBNull(.Rows(0).Item("BatchId")), 0, .Rows(0).Item("BatchId"))
                Pages = IIf(IsDBNull(.Rows(0).Item("Pages")), 0, .Rows(0).Item("Pages"))
                Series = IIf(IsDBNull(.Rows(0).Item("Series")), "", .Rows(0).Item("Series"))
                StartPageNO = IIf(IsDBNull(.Rows(0).Item("StartPageNO")), 0, .Rows(0).Item("StartPageNO"))
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")), 0, .Rows(0).Item("BranchCode"))
                ' A null date is kept as DBNull.Value, not Nothing, so FillRs later finds it is
                ' not Nothing and writes the DBNull back unchanged.
                TRFDate = IIf(IsDBNull(.Rows(0).Item("TRFDate")), DBNull.Value, .Rows(0).Item("TRFDate"))

                opr = IIf(IsDBNull(.Rows(0).Item("opr")), 0, .Rows(0).Item("opr"))
                entrynode = IIf(IsDBNull(.Rows(0).Item("entrynode")), 0, .Rows(0).Item("entrynode"))
                spr = IIf(IsDBNull(.Rows(0).Item("spr")), 0, .Rows(0).Item("spr"))
                authonode = IIf(IsDBNull(.Rows(0).Item("authonode")), 0, .Rows(0).Item("authonode"))
                authorised = IIf(IsDBNull(.Rows(0).Item("authorised")), 0, .Rows(0).Item("authorised"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")), 0, .Rows(0).Item("Status"))
                RecBy = IIf(IsDBNull(.Rows(0).Item("RecBy")), 0, .Rows(0).Item("RecBy"))
                RecAuthorised = IIf(IsDBNull(.Rows(0).Item("RecAuthorised")), 0, .Rows(0).Item("RecAuthorised"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverses FillProperties, turning a 0 or "" property into DBNull, so a real zero can't be
    ''' stored; for example Pages = 0 is written as a null Pages column. The caller must make sure
    ''' rsMain exists and has a row 0.
    ''' </summary>
    Private Sub FillRs()
        Const cFunctionName As String = "FillRs"
        Try

            With rsMain
                .Rows(0).Item("BatchId") = IIf(BatchId = 0, DBNull.Value, BatchId)
                .Rows(0).Item("Pages") = IIf(Pages = 0, DBNull.Value, Pages)
                .Rows(0).Item("Series") = IIf(Series = "", DBNull.Value, Series)
                .Rows(0).Item("StartPageNO") = IIf(StartPageNO = 0, DBNull.Value, StartPageNO)
                ' BranchCode is the exception: both IIf branches give the same number, so 0 is
                ' written as 0 and never as null.
                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
                ' TRFDate becomes DBNull only when it was never assigned; a DBNull or date value
                ' set earlier passes through as it is.
                .Rows(0).Item("TRFDate") = IIf(IsNothing(TRFDate), DBNull.Value, TRFDate)

                .Rows(0).Item("opr") = IIf(opr = 0, DBNull.Value, opr)
                .Rows(0).Item("entrynode") = IIf(entrynode = 0, DBNull.Value, entrynode)
                .Rows(0).Item("spr") = IIf(spr = 0, DBNull.Value, spr)
                .Rows(0).Item("authonode") = IIf(authonode = 0, DBNull.Value, authonode)
                .Rows(0).Item("authorised") = IIf(authorised = 0, DBNull.Value, authorised)
                .Rows(0).Item("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0).Item("RecBy") = IIf(RecBy = 0, DBNull.Value, RecBy)
                .Rows(0).Item("RecAuthorised") = IIf(RecAuthorised = 0, DBNull.Value, RecAuthorised)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer returns at least one row; with no rows the result
    ''' stays at its default False.
    ''' </summary>
    Public Function GetRecord(ByVal lgAuto As Integer) As Boolean
        Const cFunctionName As String = "GetRecord"
        Dim objData As dChqBookTrfToHO
        Try
            objData = New dChqBookTrfToHO

            rsMain = objData.GetRecord(lgAuto)

            ' With no rows the properties keep their earlier values, but rsMain is still replaced
            ' by the empty table, so a later update has no row 0 to fill.
            If rsMain.Rows.Count <> 0 Then
                Call FillProperties()
                GetRecord = True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Insert mode always rebuilds rsMain; update mode reuses the table and row that the last
    ''' GetRecord loaded, so GetRecord must be called first for the record being updated.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cFunctionName As String = "InsertUpdateRecord"
        Dim objData As dChqBookTrfToHO
        Try
            objData = New dChqBookTrfToHO
            ' Or is not short-circuit, so both conditions are evaluated; either one leads into the
            ' table rebuild.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Fetching id 0 is how the table gets its column layout. The new row added next
                ' becomes Rows(0) for FillRs only if this lookup returns no rows.
                Call GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            Call FillRs()
            ' The Boolean result comes straight from the data layer's save of the filled table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The caller gets the data layer's table directly, with no change or filtering here.
    ''' </summary>
    Public Function GetAvailableSeriesForIssue(ByVal lgBranchId As Integer, ByVal intPages As Short,
                                      ByVal pSeries As String, ByVal lgUserId As Integer, Optional ByRef pCurrencyCode As String = "") As DataTable
        Const cFunctionName As String = "GetAvailableSeriesForIssue"
        Dim rsAvailableSeries As DataTable
        Dim objData As dChqBookTrfToHO
        Try
            objData = New dChqBookTrfToHO
            rsAvailableSeries = objData.GetAvailableSeriesForIssue((lgBranchId), intPages, pSeries, -1)
            Return rsAvailableSeries
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        Finally
            objData = Nothing
        End Try
    End Function
    ''' <summary>
    ''' For Pass, the approver pSpr must differ from the opr of the loaded record. For example opr =
    ''' 105 and pSpr = 105 sets ErrorStr, returns False and makes no update. Reject has no such
    ''' check. Any other enum value returns False with no data call.
    ''' </summary>
    Public Function PassReject(ByVal intPassRej As TransactionPassRejectEnum, ByVal pBatchid As Integer, ByVal pSpr As Integer, ByVal pAuthonode As Integer) As Boolean
        Const cFunctionName As String = "PassReject"
        Dim obj As dChqBookTrfToHO
        Try
            obj = New dChqBookTrfToHO
            PassReject = False
            If intPassRej = TransactionPassRejectEnum.Pass Then
                ' Because opr comes from this instance, GetRecord for the same batch must run
                ' first; otherwise opr is 0 or stale and the check compares against the wrong
                ' operator.
                If pSpr = opr Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0244") & "|"   'Both Operator And Authoriser Should Not Be Same
                    PassReject = False
                    Exit Function
                End If
                Call obj.updateForPassReject(TransactionPassRejectEnum.Pass, pBatchid, pSpr, pAuthonode)
                PassReject = True
            End If
            ' Rejection may be done by the original operator, since this path runs no operator
            ' comparison.
            If intPassRej = TransactionPassRejectEnum.Reject Then
                Call obj.updateForPassReject(TransactionPassRejectEnum.Reject, pBatchid, pSpr, pAuthonode)
                PassReject = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Applies the same operator-versus-approver rule as PassReject, but sends the decision to
    ''' updateForPassRejectForHOReturn for the head office receive step instead of the transfer
    ''' step.
    ''' </summary>
    Public Function PassRejectHOReceive(ByVal intPassRej As TransactionPassRejectEnum, ByVal pBatchid As Integer, ByVal pSpr As Integer, ByVal pAuthonode As Integer) As Boolean
        Const cFunctionName As String = "PassRejectHOReceive"
        Dim obj As dChqBookTrfToHO
        Try
            obj = New dChqBookTrfToHO
            PassRejectHOReceive = False
            If intPassRej = TransactionPassRejectEnum.Pass Then
                If pSpr = opr Then
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0244") & "|"   'Both Operator And Authoriser Should Not Be Same
                    PassRejectHOReceive = False
                    Exit Function
                End If
                Call obj.updateForPassRejectForHOReturn(TransactionPassRejectEnum.Pass, pBatchid, pSpr, pAuthonode)
                PassRejectHOReceive = True
            End If
            If intPassRej = TransactionPassRejectEnum.Reject Then
                Call obj.updateForPassRejectForHOReturn(TransactionPassRejectEnum.Reject, pBatchid, pSpr, pAuthonode)
                PassRejectHOReceive = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Takes no filter; the data layer decides which batches the list holds, and its table is
    ''' returned unchanged.
    ''' </summary>
    Public Function GetListForHoChqReceive() As DataTable
        Const cFunctionName As String = "GetListForHoChqReceive"
        Dim obj As dChqBookTrfToHO
        Try
            obj = New dChqBookTrfToHO
            GetListForHoChqReceive = obj.GetListForHoChqReceive
        Catch ex As Exception
            Throw LANVOVEXError(ex, cFunctionName, gModuleName)
        Finally
            obj = Nothing
        End Try
    End Function
End Class
