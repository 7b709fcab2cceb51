' Keeps one GLPLPassingLevels row in memory: an account number, a code, a currency, and twelve
' Double amounts. The amounts cover credit and debit for cash, clearing and transfer, in a plain
' set and an IB set. GetRecord loads the row through dGLPLPassingLevels and copies row 0 into the
' properties with FillProperties. InsertUpdateRecord writes the properties back into row 0 with
' FillRs and saves through the same data class. rsMain is the shared state, so RecordChanges must
' compare the properties against it before FillRs overwrites it. A new row writes one
' change-history entry, and an updated row writes one entry for each amount that differs.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums
Partial Public Class bGLPLPassingLevels
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bGLPLPassingLevels"

    ''' <summary>
    ''' The table returned by dGLPLPassingLevels, of which only row 0 is read or written. Between a
    ''' load and the next save it holds the stored values, and RecordChanges treats those as the old
    ''' values.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' These fields back the public properties. After FillProperties runs, a DBNull column leaves 0
    ''' here, or an empty string for the currency. Before any load, the currency is Nothing.
    ''' </summary>
    Private mvarAcNo As Long
    Private mvarCode As Integer
    Private mvarCurrencyCode As String
    Private mvarCreditCash As Double
    Private mvarCreditClearing As Double
    Private mvarCreditTransfer As Double
    Private mvarDebitCash As Double
    Private mvarDebitClearing As Double
    Private mvarDebitTransfer As Double
    Private mvarIBCreditCash As Double
    Private mvarIBCreditClearing As Double
    Private mvarIBCreditTransfer As Double
    Private mvarIBDebitCash As Double
    Private mvarIBDebitClearing As Double
    Private mvarIBDebitTransfer As Double

    ''' <summary>
    ''' Set by the caller before InsertUpdateRecord and passed as the operator arguments to every
    ''' change-history call in this class.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    ''' <summary>
    ''' When left at 0, InsertUpdateRecord and RecordChanges replace it with 9999 before logging.
    ''' The replacement stays on the object for later calls.
    ''' </summary>
    Public CorrectedBranchCode As Integer
    ''' <summary>
    ''' Passed only by RecordChanges to AddChanges. The change-history entry for a new row does not
    ''' use it.
    ''' </summary>
    Public CorrectedNode As Integer


    ''' <summary>
    ''' This property and the ones below are plain get/set pairs with no checks. Any value,
    ''' including a negative amount, reaches the row unchanged through FillRs.
    ''' </summary>
    Public Property AcNo() As Long
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Long)
            mvarAcNo = value
        End Set
    End Property

    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal value As Integer)
            mvarCode = value
        End Set
    End Property

    Public Property CurrencyCode() As String
        Get
            CurrencyCode = mvarCurrencyCode
        End Get
        Set(ByVal value As String)
            mvarCurrencyCode = value
        End Set
    End Property

    Public Property CreditCash() As Double
        Get
            CreditCash = mvarCreditCash
        End Get
        Set(ByVal value As Double)
            mvarCreditCash = value
        End Set
    End Property

    Public Property CreditClearing() As Double
        Get
            CreditClearing = mvarCreditClearing
        End Get
        Set(ByVal value As Double)
            mvarCreditClearing = value
        End Set
    End Property

    Public Property CreditTransfer() As Double
        Get
            CreditTransfer = mvarCreditTransfer
        End Get
        Set(ByVal value As Double)
            mvarCreditTransfer = value
        End Set
    End Property

    Public Property DebitCash() As Double
        Get
            DebitCash = mvarDebitCash
        End Get
        Set(ByVal value As Double)
            mvarDebitCash = value
        End Set
    End Property

    Public Property DebitClearing() As Double
        Get
            DebitClearing = mvarDebitClearing
        End Get
        Set(ByVal value As Double)
            mvarDebitClearing = value
        End Set
    End Property

    Public Property DebitTransfer() As Double
        Get
            DebitTransfer = mvarDebitTransfer
        End Get
        Set(ByVal value As Double)
            mvarDebitTransfer = value
        End Set
    End Property

    Public Property IBCreditCash() As Double
        Get
            IBCreditCash = mvarIBCreditCash
        End Get
        Set(ByVal value As Double)
            mvarIBCreditCash = value
        End Set
    End Property

    Public Property IBCreditClearing() As Double
        Get
            IBCreditClearing = mvarIBCreditClearing
        End Get
        Set(ByVal value As Double)
            mvarIBCreditClearing = value
        End Set
    End Property

    Public Property IBCreditTransfer() As Double
        Get
            IBCreditTransfer = mvarIBCreditTransfer
        End Get
        Set(ByVal value As Double)
            mvarIBCreditTransfer = value
        End Set
    End Property

    Public Property IBDebitCash() As Double
        Get
            IBDebitCash = mvarIBDebitCash
        End Get
        Set(ByVal value As Double)
            mvarIBDebitCash = value
        End Set
    End Property

    Public Property IBDebitClearing() As Double
        Get
            IBDebitClearing = mvarIBDebitClearing
        End Get
        Set(ByVal value As Double)
            mvarIBDebitClearing = value
        End Set
    End Property

    Public Property IBDebitTransfer() As Double
        Get
            IBDebitTransfer = mvarIBDebitTransfer
        End Get
        Set(ByVal value As Double)
            mvarIBDebitTransfer = value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties. The table must hold at least one row, or the
    ''' index fails and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf returns Object, and Option Strict Off lets it convert implicitly to each
                ' property's type. A DBNull column becomes 0, or an empty string for CurrencyCode.
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                CurrencyCode = IIf(IsDBNull(.Rows(0).Item("CurrencyCode")), "", .Rows(0).Item("CurrencyCode"))
                CreditCash = IIf(IsDBNull(.Rows(0).Item("CreditCash")), 0, .Rows(0).Item("CreditCash"))
                CreditClearing = IIf(IsDBNull(.Rows(0).Item("CreditClearing")), 0, .Rows(0).Item("CreditClearing"))
                CreditTransfer = IIf(IsDBNull(.Rows(0).Item("CreditTransfer")), 0, .Rows(0).Item("CreditTransfer"))
                DebitCash = IIf(IsDBNull(.Rows(0).Item("DebitCash")), 0, .Rows(0).Item("DebitCash"))
                DebitClearing = IIf(IsDBNull(.Rows(0).Item("DebitClearing")), 0, .Rows(0).Item("DebitClearing"))
                DebitTransfer = IIf(IsDBNull(.Rows(0).Item("DebitTransfer")), 0, .Rows(0).Item("DebitTransfer"))
                IBCreditCash = IIf(IsDBNull(.Rows(0).Item("IBCreditCash")), 0, .Rows(0).Item("IBCreditCash"))
                IBCreditClearing = IIf(IsDBNull(.Rows(0).Item("IBCreditClearing")), 0, .Rows(0).Item("IBCreditClearing"))
                IBCreditTransfer = IIf(IsDBNull(.Rows(0).Item("IBCreditTransfer")), 0, .Rows(0).Item("IBCreditTransfer"))
                IBDebitCash = IIf(IsDBNull(.Rows(0).Item("IBDebitCash")), 0, .Rows(0).Item("IBDebitCash"))
                IBDebitClearing = IIf(IsDBNull(.Rows(0).Item("IBDebitClearing")), 0, .Rows(0).Item("IBDebitClearing"))
                IBDebitTransfer = IIf(IsDBNull(.Rows(0).Item("IBDebitTransfer")), 0, .Rows(0).Item("IBDebitTransfer"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Does the reverse of FillProperties and writes every property into row 0 by column name,
    ''' replacing the values loaded there. Anything that needs the stored values, such as
    ''' RecordChanges, has to run first.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("AcNo") = AcNo
                .Rows(0).Item("Code") = Code
                .Rows(0).Item("CurrencyCode") = CurrencyCode
                .Rows(0).Item("CreditCash") = CreditCash
                .Rows(0).Item("CreditClearing") = CreditClearing
                .Rows(0).Item("CreditTransfer") = CreditTransfer
                .Rows(0).Item("DebitCash") = DebitCash
                .Rows(0).Item("DebitClearing") = DebitClearing
                .Rows(0).Item("DebitTransfer") = DebitTransfer
                .Rows(0).Item("IBCreditCash") = IBCreditCash
                .Rows(0).Item("IBCreditClearing") = IBCreditClearing
                .Rows(0).Item("IBCreditTransfer") = IBCreditTransfer
                .Rows(0).Item("IBDebitCash") = IBDebitCash
                .Rows(0).Item("IBDebitClearing") = IBDebitClearing
                .Rows(0).Item("IBDebitTransfer") = IBDebitTransfer
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces rsMain with the data class result for the three keys. When a row comes back it
    ''' fills the properties and returns True. Otherwise it falls through and returns the default
    ''' False, leaving the properties unchanged but rsMain empty.
    ''' </summary>
    Public Function GetRecord(ByVal pAcNo As Long, ByVal pPassingLevel As Integer, ByVal pCurrencyCode As String) As Boolean
        Try
            Dim mData As New dGLPLPassingLevels
            rsMain = mData.GetRecord(pAcNo, pPassingLevel, pCurrencyCode)
            ' An empty result is what makes InsertUpdateRecord treat the next save as an insert.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties, choosing insert or update from the row count of rsMain. The
    ''' result is whatever dGLPLPassingLevels.InsertUpdateRecord returns. New rows also get a
    ''' change-history entry, and existing rows get field-level change entries.
    ''' </summary>
    Public Function InsertUpdateRecord() As Boolean
        Try
            Dim mData As New dGLPLPassingLevels
            Dim mRow As DataRow
            Dim mNewFlag As Boolean
            Dim mCurrCode As Short

            ' GetRecord(0, 0, "") replaces the empty DataTable created here with the data class
            ' result. That result supplies the columns that FillRs later writes by name.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                GetRecord(0, 0, "")
            End If
            ' With no row, a blank one is added and the save counts as new. With a row present, it
            ' still holds the stored values, so RecordChanges can compare against them before
            ' FillRs overwrites them.
            If rsMain.Rows.Count = 0 Then
                mRow = rsMain.NewRow
                rsMain.Rows.Add(mRow)
                mNewFlag = True
            Else
                RecordChanges()
            End If
            ' Properties go into row 0 only after the change comparison, because FillRs overwrites
            ' the old values that RecordChanges reads.
            FillRs()
            InsertUpdateRecord = mData.InsertUpdateRecord(rsMain)
            ' A successful save reloads the properties from row 0, so values the data layer wrote
            ' into the row replace those the caller set.
            If InsertUpdateRecord Then
                FillProperties()
            End If

            ' Code is read from row 0 whether or not the save succeeded. The history entry for a
            ' new row uses this value.
            Code = rsMain.Rows(0).Item("Code")
            ' For a new row, the currency numeric code comes from bCurrency and stays 0 when the
            ' currency is not found. For example, AcNo 1001, Code 2 and CurrencyCode "USD" give
            ' the text "New AcNo 1001-2-USD".
            If mNewFlag Then
                Dim mCurrency As New bCurrency
                If mCurrency.GetRecord(CurrencyCode) Then
                    mCurrCode = mCurrency.NumCode
                End If
                mCurrency = Nothing
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ADDChangeHistory(CorrectedBranchCode, "GLPLPassingLevels", "AcNo", AcNo, "New AcNo " & AcNo & "-" & Code & "-" & CurrencyCode, AcNo, mCurrCode, LastCorrectionOpr, LastCorrectionOpr, 1, LastCorrectionOpr, AcNo, Code, Nothing, Nothing, 0)
            End If

            Return InsertUpdateRecord

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Compares each of the twelve amount properties with the same column in row 0 and calls
    ''' AddChanges once for each difference. All entries share one batch number and the working date
    ''' from gWorkingDateOfHO. AcNo, Code and CurrencyCode are not compared.
    ''' </summary>
    Private Sub RecordChanges()
        Try
            Dim mChanges As Boolean
            Dim mWorkingDate As Object = gWorkingDateOfHO()
            ' The batch number is drawn from bRunningNumbers on every call, before any amount is
            ' checked. A save that changes nothing still uses up a number.
            Dim mRunNo As Integer = New bRunningNumbers().NextNumber(Enums.EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)
            Dim mCurr As New bCurrency
            Dim mCurrencyCode As Short
            ' mCurrencyCode stays 0 when bCurrency finds no record for CurrencyCode.
            If mCurr.GetRecord(CurrencyCode) Then
                mCurrencyCode = mCurr.NumCode
            End If
            mCurr = Nothing

            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            Dim mCH As New bChangeHistory
            ' The old value is read as Val of the column's string form. A DBNull column gives an
            ' empty string, which Val turns into 0, so a null column and a property of 0 count as
            ' equal and log nothing. For example, a stored 5000 and a property of 7500 give "USD
            ' Old CreditCash: 5000" and "USD New CreditCash: 7500".
            If CreditCash <> Val(rsMain.Rows(0)("CreditCash").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "CreditCash", CStr(Val(rsMain.Rows(0)("CreditCash").ToString)), CurrencyCode & " Old CreditCash: " & Val(rsMain.Rows(0)("CreditCash").ToString), CreditCash, CurrencyCode & " New CreditCash: " & CreditCash, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If CreditClearing <> Val(rsMain.Rows(0)("CreditClearing").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "CreditClearing", CStr(Val(rsMain.Rows(0)("CreditClearing").ToString)), CurrencyCode & " Old CreditClearing: " & Val(rsMain.Rows(0)("CreditClearing").ToString), CreditClearing, CurrencyCode & " New CreditClearing: " & CreditClearing, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If CreditTransfer <> Val(rsMain.Rows(0)("CreditTransfer").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "CreditTransfer", CStr(Val(rsMain.Rows(0)("CreditTransfer").ToString)), CurrencyCode & " Old CreditTransfer: " & Val(rsMain.Rows(0)("CreditTransfer").ToString), CreditTransfer, CurrencyCode & " New CreditTransfer: " & CreditTransfer, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            ' The debit checks follow the credit pattern. Each compares one column, and the column
            ' name is passed both as the changed field and inside the descriptive text.
            If DebitCash <> Val(rsMain.Rows(0)("DebitCash").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "DebitCash", CStr(Val(rsMain.Rows(0)("DebitCash").ToString)), CurrencyCode & " Old DebitCash: " & Val(rsMain.Rows(0)("DebitCash").ToString), DebitCash, CurrencyCode & " New DebitCash: " & DebitCash, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If DebitClearing <> Val(rsMain.Rows(0)("DebitClearing").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "DebitClearing", CStr(Val(rsMain.Rows(0)("DebitClearing").ToString)), CurrencyCode & " Old DebitClearing: " & Val(rsMain.Rows(0)("DebitClearing").ToString), DebitClearing, CurrencyCode & " New DebitClearing: " & DebitClearing, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If DebitTransfer <> Val(rsMain.Rows(0)("DebitTransfer").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "DebitTransfer", CStr(Val(rsMain.Rows(0)("DebitTransfer").ToString)), CurrencyCode & " Old DebitTransfer: " & Val(rsMain.Rows(0)("DebitTransfer").ToString), DebitTransfer, CurrencyCode & " New DebitTransfer: " & DebitTransfer, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            ' The IB amounts are compared the same way as the plain set. Each differing IB column
            ' adds its own entry under the shared batch number.
            If IBCreditCash <> Val(rsMain.Rows(0)("IBCreditCash").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "IBCreditCash", CStr(Val(rsMain.Rows(0)("IBCreditCash").ToString)), CurrencyCode & " Old IBCreditCash: " & Val(rsMain.Rows(0)("IBCreditCash").ToString), IBCreditCash, CurrencyCode & " New IBCreditCash: " & IBCreditCash, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If IBCreditClearing <> Val(rsMain.Rows(0)("IBCreditClearing").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "IBCreditClearing", CStr(Val(rsMain.Rows(0)("IBCreditClearing").ToString)), CurrencyCode & " Old IBCreditClearing: " & Val(rsMain.Rows(0)("IBCreditClearing").ToString), IBCreditClearing, CurrencyCode & " New IBCreditClearing: " & IBCreditClearing, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If IBCreditTransfer <> Val(rsMain.Rows(0)("IBCreditTransfer").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "IBCreditTransfer", CStr(Val(rsMain.Rows(0)("IBCreditTransfer").ToString)), CurrencyCode & " Old IBCreditTransfer: " & Val(rsMain.Rows(0)("IBCreditTransfer").ToString), IBCreditTransfer, CurrencyCode & " New IBCreditTransfer: " & IBCreditTransfer, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If IBDebitCash <> Val(rsMain.Rows(0)("IBDebitCash").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "IBDebitCash", CStr(Val(rsMain.Rows(0)("IBDebitCash").ToString)), CurrencyCode & " Old IBDebitCash: " & Val(rsMain.Rows(0)("IBDebitCash").ToString), IBDebitCash, CurrencyCode & " New IBDebitCash: " & IBDebitCash, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            If IBDebitClearing <> Val(rsMain.Rows(0)("IBDebitClearing").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "IBDebitClearing", CStr(Val(rsMain.Rows(0)("IBDebitClearing").ToString)), CurrencyCode & " Old IBDebitClearing: " & Val(rsMain.Rows(0)("IBDebitClearing").ToString), IBDebitClearing, CurrencyCode & " New IBDebitClearing: " & IBDebitClearing, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
            ' This is the last of the twelve checks. No entry is written when every amount matches
            ' the stored row, but the batch number drawn above has still been used.
            If IBDebitTransfer <> Val(rsMain.Rows(0)("IBDebitTransfer").ToString) Then
                mChanges = True
                mCH.AddChanges(CorrectedBranchCode, mRunNo, "GLPLPassingLevels", "IBDebitTransfer", CStr(Val(rsMain.Rows(0)("IBDebitTransfer").ToString)), CurrencyCode & " Old IBDebitTransfer: " & Val(rsMain.Rows(0)("IBDebitTransfer").ToString), IBDebitTransfer, CurrencyCode & " New IBDebitTransfer: " & IBDebitTransfer, Me.AcNo, mCurrencyCode, mWorkingDate, LastCorrectionOpr, LastCorrectionOpr, 1, CorrectedNode, DBNull.Value, AcNo, Code, Nothing, Nothing)
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

End Class
