' Holds one record of an opening balance, a set of Integer count fields and Decimal amounts,
' deposit and withdrawal totals and a closing balance, keyed by a transaction date, and moves it
' between a DataTable and plain properties. GetRecord asks the data-layer dCurrencyChestBalance
' for the table and copies its first row into the fields through FillProperties.
' InsertUpdateRecord works the other way: FillRs copies the fields into that row, the data layer
' saves the table, and FillProperties reloads the fields. rsMain is the state these methods share,
' and only row 0 is ever read or written. A null column reads as 0 and a 0 field writes back as
' null. Option Strict Off is needed because every IIf returns Object and is assigned to typed
' properties by implicit conversion.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData

''' <summary>
''' Keeps one row's worth of values at a time. rsMain holds the table those values came from, so the
''' same row can be written back.
''' </summary>
Public Class bCurrencyChestBalance
    Inherits BusinessCommon

    ''' <summary>
    ''' This name is passed to LANVOVEXError so that errors can be traced to this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCurrencyChestBalance"


    ''' <summary>
    ''' Typed Object rather than Date so it can hold DBNull.Value. This lets a null TrnDate column
    ''' survive a load-and-save round trip, while every other field falls back to 0.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarOpBalance As Decimal
    ''' <summary>
    ''' Each P, PC, Bal and BalC field mirrors the DataTable column with exactly the same name.
    ''' FillProperties and FillRs look columns up by these strings, so renaming a field means
    ''' renaming its column string too.
    ''' </summary>
    Private mvarP1 As Integer
    Private mvarP2 As Integer
    Private mvarP5 As Integer
    Private mvarP10 As Integer
    Private mvarP20 As Integer
    Private mvarP50 As Integer
    Private mvarP100 As Integer
    Private mvarP500 As Integer
    Private mvarP1000 As Integer
    Private mvarPC1 As Integer
    Private mvarPC2 As Integer
    Private mvarPC5 As Integer
    Private mvarPC10 As Integer
    Private mvarPCother As Integer
    ''' <summary>
    ''' Decimal, unlike the Integer PCother beside it, so fractional values are kept.
    ''' </summary>
    Private mvarPCOthAmt As Decimal
    Private mvarTotalDeposit As Decimal
    Private mvarTotalWithdrawal As Decimal
    Private mvarClosingbalance As Decimal
    Private mvarBal1 As Integer
    Private mvarBal2 As Integer
    Private mvarBal5 As Integer
    Private mvarBal10 As Integer
    Private mvarBal20 As Integer
    Private mvarBal50 As Integer
    Private mvarBal100 As Integer
    Private mvarBal500 As Integer
    Private mvarBal1000 As Integer
    Private mvarBalC1 As Integer
    Private mvarBalC2 As Integer
    Private mvarBalC5 As Integer
    Private mvarBalC10 As Integer
    Private mvarBalCother As Integer
    Private mvarBalCOthAmt As Decimal
    ''' <summary>
    ''' Nothing until GetRecord stores the data layer's result or an Insert creates a table. Every
    ''' method that touches it uses Rows(0) only.
    ''' </summary>
    Private rsMain As DataTable

    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property
    ''' <summary>
    ''' Like every property here, this is a plain get/set with no validation. The zero-to-null
    ''' mapping happens only in FillProperties and FillRs.
    ''' </summary>
    Public Property OpBalance() As Decimal
        Get
            OpBalance = mvarOpBalance
        End Get
        Set(ByVal value As Decimal)
            mvarOpBalance = value
        End Set
    End Property
    Public Property P1() As Integer
        Get
            P1 = mvarP1
        End Get
        Set(ByVal value As Integer)
            mvarP1 = value
        End Set
    End Property
    Public Property P2() As Integer
        Get
            P2 = mvarP2
        End Get
        Set(ByVal value As Integer)
            mvarP2 = value
        End Set
    End Property
    Public Property P5() As Integer
        Get
            P5 = mvarP5
        End Get
        Set(ByVal value As Integer)
            mvarP5 = value
        End Set
    End Property
    Public Property P10() As Integer
        Get
            P10 = mvarP10
        End Get
        Set(ByVal value As Integer)
            mvarP10 = value
        End Set
    End Property
    Public Property P20() As Integer
        Get
            P20 = mvarP20
        End Get
        Set(ByVal value As Integer)
            mvarP20 = value
        End Set
    End Property
    Public Property P50() As Integer
        Get
            P50 = mvarP50
        End Get
        Set(ByVal value As Integer)
            mvarP50 = value
        End Set
    End Property
    Public Property P100() As Integer
        Get
            P100 = mvarP100
        End Get
        Set(ByVal value As Integer)
            mvarP100 = value
        End Set
    End Property
    Public Property P500() As Integer
        Get
            P500 = mvarP500
        End Get
        Set(ByVal value As Integer)
            mvarP500 = value
        End Set
    End Property
    Public Property P1000() As Integer
        Get
            P1000 = mvarP1000
        End Get
        Set(ByVal value As Integer)
            mvarP1000 = value
        End Set
    End Property
    Public Property PC1() As Integer
        Get
            PC1 = mvarPC1
        End Get
        Set(ByVal value As Integer)
            mvarPC1 = value
        End Set
    End Property
    Public Property PC2() As Integer
        Get
            PC2 = mvarPC2
        End Get
        Set(ByVal value As Integer)
            mvarPC2 = value
        End Set
    End Property
    Public Property PC5() As Integer
        Get
            PC5 = mvarPC5
        End Get
        Set(ByVal value As Integer)
            mvarPC5 = value
        End Set
    End Property
    Public Property PC10() As Integer
        Get
            PC10 = mvarPC10
        End Get
        Set(ByVal value As Integer)
            mvarPC10 = value
        End Set
    End Property
    Public Property PCother() As Integer
        Get
            PCother = mvarPCother
        End Get
        Set(ByVal value As Integer)
            mvarPCother = value
        End Set
    End Property
    Public Property PCOthAmt() As Decimal
        Get
            PCOthAmt = mvarPCOthAmt
        End Get
        Set(ByVal value As Decimal)
            mvarPCOthAmt = value
        End Set
    End Property
    Public Property TotalDeposit() As Decimal
        Get
            TotalDeposit = mvarTotalDeposit
        End Get
        Set(ByVal value As Decimal)
            mvarTotalDeposit = value
        End Set
    End Property
    Public Property TotalWithdrawal() As Decimal
        Get
            TotalWithdrawal = mvarTotalWithdrawal
        End Get
        Set(ByVal value As Decimal)
            mvarTotalWithdrawal = value
        End Set
    End Property
    Public Property Closingbalance() As Decimal
        Get
            Closingbalance = mvarClosingbalance
        End Get
        Set(ByVal value As Decimal)
            mvarClosingbalance = value
        End Set
    End Property
    Public Property Bal1() As Integer
        Get
            Bal1 = mvarBal1
        End Get
        Set(ByVal value As Integer)
            mvarBal1 = value
        End Set
    End Property
    Public Property Bal2() As Integer
        Get
            Bal2 = mvarBal2
        End Get
        Set(ByVal value As Integer)
            mvarBal2 = value
        End Set
    End Property
    Public Property Bal5() As Integer
        Get
            Bal5 = mvarBal5
        End Get
        Set(ByVal value As Integer)
            mvarBal5 = value
        End Set
    End Property
    Public Property Bal10() As Integer
        Get
            Bal10 = mvarBal10
        End Get
        Set(ByVal value As Integer)
            mvarBal10 = value
        End Set
    End Property
    Public Property Bal20() As Integer
        Get
            Bal20 = mvarBal20
        End Get
        Set(ByVal value As Integer)
            mvarBal20 = value
        End Set
    End Property
    Public Property Bal50() As Integer
        Get
            Bal50 = mvarBal50
        End Get
        Set(ByVal value As Integer)
            mvarBal50 = value
        End Set
    End Property
    Public Property Bal100() As Integer
        Get
            Bal100 = mvarBal100
        End Get
        Set(ByVal value As Integer)
            mvarBal100 = value
        End Set
    End Property
    Public Property Bal500() As Integer
        Get
            Bal500 = mvarBal500
        End Get
        Set(ByVal value As Integer)
            mvarBal500 = value
        End Set
    End Property
    Public Property Bal1000() As Integer
        Get
            Bal1000 = mvarBal1000
        End Get
        Set(ByVal value As Integer)
            mvarBal1000 = value
        End Set
    End Property
    Public Property BalC1() As Integer
        Get
            BalC1 = mvarBalC1
        End Get
        Set(ByVal value As Integer)
            mvarBalC1 = value
        End Set
    End Property
    Public Property BalC2() As Integer
        Get
            BalC2 = mvarBalC2
        End Get
        Set(ByVal value As Integer)
            mvarBalC2 = value
        End Set
    End Property
    Public Property BalC5() As Integer
        Get
            BalC5 = mvarBalC5
        End Get
        Set(ByVal value As Integer)
            mvarBalC5 = value
        End Set
    End Property
    Public Property BalC10() As Integer
        Get
            BalC10 = mvarBalC10
        End Get
        Set(ByVal value As Integer)
            mvarBalC10 = value
        End Set
    End Property
    Public Property BalCother() As Integer
        Get
            BalCother = mvarBalCother
        End Get
        Set(ByVal value As Integer)
            mvarBalCother = value
        End Set
    End Property
    Public Property BalCOthAmt() As Decimal
        Get
            BalCOthAmt = mvarBalCOthAmt
        End Get
        Set(ByVal value As Decimal)
            mvarBalCOthAmt = value
        End Set
    End Property


    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '......Fill Properties from Dataset.....
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub FillProperties()
        ' Requires rsMain to be non-null and to hold at least one row that has every named column.
        ' Otherwise the Rows(0) or column lookup throws. GetRecord calls this only after checking
        ' Rows.Count > 0.
        With rsMain
            ' IIf always evaluates both branches, so the column is read even when it is null. The
            ' net effect is that DBNull stays DBNull in TrnDate.
            Me.TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")) = True, DBNull.Value, .Rows(0)("TrnDate"))
            ' A null becomes 0; any other value is converted implicitly to Decimal. For example, a
            ' null OpBalance loads as 0, and 1500.50 loads as 1500.50. A value that cannot be
            ' converted throws InvalidCastException.
            Me.OpBalance = IIf(IsDBNull(.Rows(0)("OpBalance")) = True, 0, .Rows(0)("OpBalance"))
            ' The Integer fields convert the column value implicitly. A value outside the Integer
            ' range throws OverflowException, which reaches the caller wrapped by the method that
            ' called this.
            Me.P1 = IIf(IsDBNull(.Rows(0)("P1")) = True, 0, .Rows(0)("P1"))
            Me.P2 = IIf(IsDBNull(.Rows(0)("P2")) = True, 0, .Rows(0)("P2"))
            Me.P5 = IIf(IsDBNull(.Rows(0)("P5")) = True, 0, .Rows(0)("P5"))
            Me.P10 = IIf(IsDBNull(.Rows(0)("P10")) = True, 0, .Rows(0)("P10"))
            Me.P20 = IIf(IsDBNull(.Rows(0)("P20")) = True, 0, .Rows(0)("P20"))
            Me.P50 = IIf(IsDBNull(.Rows(0)("P50")) = True, 0, .Rows(0)("P50"))
            Me.P100 = IIf(IsDBNull(.Rows(0)("P100")) = True, 0, .Rows(0)("P100"))
            Me.P500 = IIf(IsDBNull(.Rows(0)("P500")) = True, 0, .Rows(0)("P500"))
            Me.P1000 = IIf(IsDBNull(.Rows(0)("P1000")) = True, 0, .Rows(0)("P1000"))
            Me.PC1 = IIf(IsDBNull(.Rows(0)("PC1")) = True, 0, .Rows(0)("PC1"))
            Me.PC2 = IIf(IsDBNull(.Rows(0)("PC2")) = True, 0, .Rows(0)("PC2"))
            Me.PC5 = IIf(IsDBNull(.Rows(0)("PC5")) = True, 0, .Rows(0)("PC5"))
            Me.PC10 = IIf(IsDBNull(.Rows(0)("PC10")) = True, 0, .Rows(0)("PC10"))
            Me.PCother = IIf(IsDBNull(.Rows(0)("PCother")) = True, 0, .Rows(0)("PCother"))
            Me.PCOthAmt = IIf(IsDBNull(.Rows(0)("PCOthAmt")) = True, 0, .Rows(0)("PCOthAmt"))
            ' The totals and the closing balance are copied exactly as stored. Nothing here
            ' recomputes Closingbalance from OpBalance, TotalDeposit and TotalWithdrawal.
            Me.TotalDeposit = IIf(IsDBNull(.Rows(0)("TotalDeposit")) = True, 0, .Rows(0)("TotalDeposit"))
            Me.TotalWithdrawal = IIf(IsDBNull(.Rows(0)("TotalWithdrawal")) = True, 0, .Rows(0)("TotalWithdrawal"))
            Me.Closingbalance = IIf(IsDBNull(.Rows(0)("Closingbalance")) = True, 0, .Rows(0)("Closingbalance"))
            ' The Bal and BalC group follows the same rule: null loads as 0, and BalCOthAmt is the
            ' only Decimal in the group.
            Me.Bal1 = IIf(IsDBNull(.Rows(0)("Bal1")) = True, 0, .Rows(0)("Bal1"))
            Me.Bal2 = IIf(IsDBNull(.Rows(0)("Bal2")) = True, 0, .Rows(0)("Bal2"))
            Me.Bal5 = IIf(IsDBNull(.Rows(0)("Bal5")) = True, 0, .Rows(0)("Bal5"))
            Me.Bal10 = IIf(IsDBNull(.Rows(0)("Bal10")) = True, 0, .Rows(0)("Bal10"))
            Me.Bal20 = IIf(IsDBNull(.Rows(0)("Bal20")) = True, 0, .Rows(0)("Bal20"))
            Me.Bal50 = IIf(IsDBNull(.Rows(0)("Bal50")) = True, 0, .Rows(0)("Bal50"))
            Me.Bal100 = IIf(IsDBNull(.Rows(0)("Bal100")) = True, 0, .Rows(0)("Bal100"))
            Me.Bal500 = IIf(IsDBNull(.Rows(0)("Bal500")) = True, 0, .Rows(0)("Bal500"))
            Me.Bal1000 = IIf(IsDBNull(.Rows(0)("Bal1000")) = True, 0, .Rows(0)("Bal1000"))
            Me.BalC1 = IIf(IsDBNull(.Rows(0)("BalC1")) = True, 0, .Rows(0)("BalC1"))
            Me.BalC2 = IIf(IsDBNull(.Rows(0)("BalC2")) = True, 0, .Rows(0)("BalC2"))
            Me.BalC5 = IIf(IsDBNull(.Rows(0)("BalC5")) = True, 0, .Rows(0)("BalC5"))
            Me.BalC10 = IIf(IsDBNull(.Rows(0)("BalC10")) = True, 0, .Rows(0)("BalC10"))
            Me.BalCother = IIf(IsDBNull(.Rows(0)("BalCother")) = True, 0, .Rows(0)("BalCother"))
            Me.BalCOthAmt = IIf(IsDBNull(.Rows(0)("BalCOthAmt")) = True, 0, .Rows(0)("BalCOthAmt"))
        End With
    End Sub
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '......End of Fill Properties from Dataset.....
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '......Fill Dataset from Properties.....
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    Private Sub FillRs()
        ' Writes into the existing row 0 and never adds a row. InsertUpdateRecord makes sure a row
        ' exists before calling this. The columns must already be defined on the table, because
        ' assignment by column name throws for an unknown name.
        With rsMain
            ' Written unchanged, with no zero-to-null mapping, so DBNull.Value or a date goes
            ' straight into the row.
            .Rows(0)("TrnDate") = Me.TrnDate
            ' A zero goes out as null, which makes the round trip symmetric with FillProperties.
            ' For example, OpBalance 0 is stored as DBNull, and loading it later gives 0 again.
            ' Negative values are written as they are.
            .Rows(0)("OpBalance") = IIf(Me.OpBalance = 0, DBNull.Value, Me.OpBalance)
            ' Same rule for the counts: P1 = 0 stores null, while P1 = 25 stores 25. A stored null
            ' and an entered zero cannot be told apart after saving.
            .Rows(0)("P1") = IIf(Me.P1 = 0, DBNull.Value, Me.P1)
            .Rows(0)("P2") = IIf(Me.P2 = 0, DBNull.Value, Me.P2)
            .Rows(0)("P5") = IIf(Me.P5 = 0, DBNull.Value, Me.P5)
            .Rows(0)("P10") = IIf(Me.P10 = 0, DBNull.Value, Me.P10)
            .Rows(0)("P20") = IIf(Me.P20 = 0, DBNull.Value, Me.P20)
            .Rows(0)("P50") = IIf(Me.P50 = 0, DBNull.Value, Me.P50)
            .Rows(0)("P100") = IIf(Me.P100 = 0, DBNull.Value, Me.P100)
            .Rows(0)("P500") = IIf(Me.P500 = 0, DBNull.Value, Me.P500)
            .Rows(0)("P1000") = IIf(Me.P1000 = 0, DBNull.Value, Me.P1000)
            .Rows(0)("PC1") = IIf(Me.PC1 = 0, DBNull.Value, Me.PC1)
            .Rows(0)("PC2") = IIf(Me.PC2 = 0, DBNull.Value, Me.PC2)
            .Rows(0)("PC5") = IIf(Me.PC5 = 0, DBNull.Value, Me.PC5)
            .Rows(0)("PC10") = IIf(Me.PC10 = 0, DBNull.Value, Me.PC10)
            .Rows(0)("PCother") = IIf(Me.PCother = 0, DBNull.Value, Me.PCother)
            .Rows(0)("PCOthAmt") = IIf(Me.PCOthAmt = 0, DBNull.Value, Me.PCOthAmt)
            ' A genuine zero total is also stored as null.
            .Rows(0)("TotalDeposit") = IIf(Me.TotalDeposit = 0, DBNull.Value, Me.TotalDeposit)
            .Rows(0)("TotalWithdrawal") = IIf(Me.TotalWithdrawal = 0, DBNull.Value, Me.TotalWithdrawal)
            .Rows(0)("Closingbalance") = IIf(Me.Closingbalance = 0, DBNull.Value, Me.Closingbalance)
            ' The Bal and BalC columns follow the same zero-to-null rule as the fields above.
            .Rows(0)("Bal1") = IIf(Me.Bal1 = 0, DBNull.Value, Me.Bal1)
            .Rows(0)("Bal2") = IIf(Me.Bal2 = 0, DBNull.Value, Me.Bal2)
            .Rows(0)("Bal5") = IIf(Me.Bal5 = 0, DBNull.Value, Me.Bal5)
            .Rows(0)("Bal10") = IIf(Me.Bal10 = 0, DBNull.Value, Me.Bal10)
            .Rows(0)("Bal20") = IIf(Me.Bal20 = 0, DBNull.Value, Me.Bal20)
            .Rows(0)("Bal50") = IIf(Me.Bal50 = 0, DBNull.Value, Me.Bal50)
            .Rows(0)("Bal100") = IIf(Me.Bal100 = 0, DBNull.Value, Me.Bal100)
            .Rows(0)("Bal500") = IIf(Me.Bal500 = 0, DBNull.Value, Me.Bal500)
            .Rows(0)("Bal1000") = IIf(Me.Bal1000 = 0, DBNull.Value, Me.Bal1000)
            .Rows(0)("BalC1") = IIf(Me.BalC1 = 0, DBNull.Value, Me.BalC1)
            .Rows(0)("BalC2") = IIf(Me.BalC2 = 0, DBNull.Value, Me.BalC2)
            .Rows(0)("BalC5") = IIf(Me.BalC5 = 0, DBNull.Value, Me.BalC5)
            .Rows(0)("BalC10") = IIf(Me.BalC10 = 0, DBNull.Value, Me.BalC10)
            .Rows(0)("BalCother") = IIf(Me.BalCother = 0, DBNull.Value, Me.BalCother)
            .Rows(0)("BalCOthAmt") = IIf(Me.BalCOthAmt = 0, DBNull.Value, Me.BalCOthAmt)
        End With
    End Sub
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
    '......End of Fill Dataset from Properties.....
    '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

    Public Function GetRecord(ByVal TrnDate As Object, Optional ByVal dt As DataTable = Nothing) As Boolean
        ' Starts as False and is set True only when a row was found and loaded.
        Dim RetVal As Boolean
        Dim rs As dCurrencyChestBalance

        Try
            rs = New dCurrencyChestBalance


            ' The data-layer object whose GetRecord supplies the table for the given date.
            rs = New CBSData.dCurrencyChestBalance
            ' The result replaces rsMain even when it is Nothing or empty, so any earlier table is
            ' dropped. In that case FillProperties is not called and the fields keep whatever
            ' values they had before.
            rsMain = rs.GetRecord(TrnDate, Nothing)
            RetVal = False
            If Not rsMain Is Nothing Then
                ' Returns True for any non-empty table. Rows after the first are ignored, because
                ' FillProperties reads row 0 only.
                If rsMain.Rows.Count > 0 Then
                    Call FillProperties()
                    RetVal = True
                End If
            End If

            ' Drops the local reference to the data-layer object before returning.
            rs = Nothing
            Return RetVal
        Catch ex As Exception
            ' Failures are rethrown through LANVOVEXError with the method and module names, so callers
            ' never get a raw exception from here.
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' For Insert, this first prepares a table with a row, then saves. For any other mode it writes
    ''' the fields into the row 0 already held in rsMain, so a successful GetRecord must come first.
    ''' UpdateMode is not reassigned in this method even though it is passed ByRef.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim RetVal As Boolean
        Dim rs As dCurrencyChestBalance


        Try
            rs = New CBSData.dCurrencyChestBalance

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Gives the Insert path a table object when nothing has been loaded yet.
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If

            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the data layer's table for a TrnDate of 0. That table
                ' supplies the column layout that NewRow copies.
                Call GetRecord(0)
                Dim dr As DataRow
                ' NewRow builds a row with the table's columns. Adding it means that when the
                ' lookup returned an empty table, the new row becomes Rows(0), the row FillRs
                ' writes to.
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' Must run before the save so the table carries the current field values, with zeros
            ' already turned into nulls.
            Call FillRs()
            ' The whole table goes to the data layer, and its Boolean result is what this method
            ' returns.
            RetVal = rs.InsertUpdateRecord(rsMain)
            ' Reloads the fields from row 0 after the save. Any value the data layer left in that
            ' row is picked up, and nulls written for zero fields come back as 0.
            Call FillProperties()

            rs = Nothing

            Return RetVal
        Catch ex As Exception
            ' Same wrapping as in GetRecord, with this method's name recorded instead.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

End Class
