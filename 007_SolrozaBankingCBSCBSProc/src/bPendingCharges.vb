' Holds one pending-charges record in properties and moves it to and from a DataTable obtained
' from dPendingCharges, with the data namespace imported chosen at compile time by TARGET_DB.
' GetRecord loads rsMain and copies its first row into the properties through FillProperties.
' InsertUpdateRecord makes sure rsMain holds a row, recomputes PendingAmount, copies the
' properties back through FillRs and hands the table to dPendingCharges. rsMain and dr are the
' state these methods share, so whatever GetRecord last loaded decides which row an update writes.
' The other functions are pass-throughs that create a fresh dPendingCharges per call, and every
' failure is rethrown wrapped by LANVOVEXError with routine and module names.
Option Strict Off
Option Explicit On

#If TARGET_DB = "INFORMIX" Then
Imports Solroza.Banking.CBS.CBSDataIfx
#ElseIf TARGET_DB = "ORACLE" Then
Imports Solroza.Banking.CBS.CBSData
#ElseIf TARGET_DB = "SQLSVR" Then
imports Solroza.Banking.CBS.CBSData
#End If
Imports Solroza.Banking.CBS.Enums
Imports System.Math


Public Class bPendingCharges
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with each routine's conRoutineName to LANVOVEXError, so a wrapped error carries the
    ''' module where it arose.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPendingCharges"
    ''' <summary>
    ''' Neither FillProperties nor FillRs reads or writes this value, so it keeps whatever the
    ''' caller set and GetRecord does not refresh it.
    ''' </summary>
    Private mvarAuto As Integer 'local copy
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    ''' <summary>
    ''' Like the other integer and account fields, 0 here stands for no value: FillRs writes 0 as
    ''' NULL and FillProperties reads NULL back as 0.
    ''' </summary>
    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarAcno As Double 'local copy
    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property
    Private mvarPLAcNo As Double 'local copy
    Public Property PLAcNo() As Double
        Get
            PLAcNo = mvarPLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarPLAcNo = Value
        End Set
    End Property
    ''' <summary>
    ''' Typed Object so it can hold either a date or DBNull.Value; FillProperties stores
    ''' DBNull.Value for a NULL column, and FillRs passes that straight back as NULL because
    ''' IsNothing is False for it.
    ''' </summary>
    Private mvarChargesDate As Object 'local copy
    Public Property ChargesDate() As Object
        Get
            ChargesDate = mvarChargesDate
        End Get
        Set(ByVal Value As Object)
            mvarChargesDate = Value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the integer fields, Amount, CollectedAmount and PendingAmount are written by FillRs
    ''' even when 0, so a zero amount is stored as 0 rather than NULL.
    ''' </summary>
    Private mvarAmount As Decimal 'local copy
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarAmount = Value
        End Set
    End Property
    Private mvarChargesNo As Integer 'local copy
    Public Property ChargesNo() As Integer
        Get
            ChargesNo = mvarChargesNo
        End Get
        Set(ByVal Value As Integer)
            mvarChargesNo = Value
        End Set
    End Property
    Private mvarOperator As Integer 'local copy
    Public Property OperatorID() As Integer
        Get
            OperatorID = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Private mvarSupervisor As Integer 'local copy
    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Private mvarEntryNode As Integer 'local copy
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    ''' <summary>
    ''' FillRs stores 0 as NULL, so after a save through this class the column never holds 0; any
    ''' nonzero Short is written as given.
    ''' </summary>
    Private mvarIsCollected As Short 'local copy
    Public Property IsCollected() As Short
        Get
            IsCollected = mvarIsCollected
        End Get
        Set(ByVal Value As Short)
            mvarIsCollected = Value
        End Set
    End Property
    Private mvarCollectionDate As Object 'local copy
    Public Property CollectionDate() As Object
        Get
            CollectionDate = mvarCollectionDate
        End Get
        Set(ByVal Value As Object)
            mvarCollectionDate = Value
        End Set
    End Property
    Private mvarCollectOperator As Integer 'local copy
    Public Property CollectOperator() As Integer
        Get
            CollectOperator = mvarCollectOperator
        End Get
        Set(ByVal Value As Integer)
            mvarCollectOperator = Value
        End Set
    End Property
    Private mvarCollectSupervisor As Integer 'local copy
    Public Property CollectSupervisor() As Integer
        Get
            CollectSupervisor = mvarCollectSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarCollectSupervisor = Value
        End Set
    End Property
    ''' <summary>
    ''' InsertUpdateRecord overwrites this with Amount minus CollectedAmount before each save, so a
    ''' value set by the caller is never what gets stored.
    ''' </summary>
    Private mvarPendingAmount As Decimal
    Public Property PendingAmount() As Decimal
        Get
            PendingAmount = mvarPendingAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPendingAmount = Value
        End Set
    End Property
    Private mvarCollectedAmount As Decimal
    Public Property CollectedAmount() As Decimal
        Get
            CollectedAmount = mvarCollectedAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarCollectedAmount = Value
        End Set
    End Property
    Private mvarTrnType As Short
    Public Property TrnType() As Short
        Get
            TrnType = mvarTrnType
        End Get
        Set(ByVal Value As Short)
            mvarTrnType = Value
        End Set
    End Property

    ''' <summary>
    ''' Shared by GetRecord, InsertUpdateRecord, FillProperties and FillRs; it stays Nothing until
    ''' GetRecord runs, and both fill routines work only on Rows(0).
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set by InsertUpdateRecord to the row it adds, then reset by FillRs to Rows(0) before
    ''' writing.
    ''' </summary>
    Dim dr As DataRow

    ''' <summary>
    ''' Copies only the first row of rsMain into the properties. NULL numeric columns become 0 and
    ''' NULL dates become DBNull.Value, so a property read back as 0 may have been NULL in the
    ''' table. With Option Strict Off each value is converted implicitly, and a failed conversion is
    ''' wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Const conRoutineName As String = "FillProperties"
        Try
            With Me
                ' IIf evaluates both arguments, so the column value is fetched even when it is
                ' NULL; only the test decides which one is assigned, and the Object result is
                ' converted to the property's type.
                .Acno = IIf(IsDbNull(rsMain.Rows(0)("AcNo")), 0, rsMain.Rows(0)("AcNo"))
                .ChargesDate = IIf(IsDbNull(rsMain.Rows(0)("ChargesDate")), DBNull.Value, rsMain.Rows(0)("ChargesDate"))
                .Amount = IIf(IsDbNull(rsMain.Rows(0)("Amount")), 0, rsMain.Rows(0)("Amount"))
                .ChargesNo = IIf(IsDbNull(rsMain.Rows(0)("ChargesNo")), 0, rsMain.Rows(0)("ChargesNo"))
                .OperatorID = IIf(IsDbNull(rsMain.Rows(0)("Operator")), 0, rsMain.Rows(0)("Operator"))
                .Supervisor = IIf(IsDbNull(rsMain.Rows(0)("Supervisor")), 0, rsMain.Rows(0)("Supervisor"))
                .EntryNode = IIf(IsDbNull(rsMain.Rows(0)("EntryNode")), 0, rsMain.Rows(0)("EntryNode"))
                .IsCollected = IIf(IsDbNull(rsMain.Rows(0)("IsCollected")), 0, rsMain.Rows(0)("IsCollected"))
                .CollectionDate = IIf(IsDbNull(rsMain.Rows(0)("CollectionDate")), DBNull.Value, rsMain.Rows(0)("CollectionDate"))
                .CollectOperator = IIf(IsDbNull(rsMain.Rows(0)("CollectOperator")), 0, rsMain.Rows(0)("CollectOperator"))
                .CollectSupervisor = IIf(IsDbNull(rsMain.Rows(0)("CollectSupervisor")), 0, rsMain.Rows(0)("CollectSupervisor"))
                .CollectedAmount = IIf(IsDbNull(rsMain.Rows(0)("CollectedAmount")), 0, rsMain.Rows(0)("CollectedAmount"))
                .PendingAmount = IIf(IsDbNull(rsMain.Rows(0)("PendingAmount")), 0, rsMain.Rows(0)("PendingAmount"))
                .BranchCode = IIf(IsDbNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
                .PLAcNo = IIf(IsDbNull(rsMain.Rows(0)("PLAcNo")), 0, rsMain.Rows(0)("PLAcNo"))
                .TrnType = IIf(IsDbNull(rsMain.Rows(0)("TrnType")), 0, rsMain.Rows(0)("TrnType"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Const conRoutineName As String = "FillRs"
        Try

            ' Writes go to the first row only; on the insert path that is the row just added when
            ' the table returned for key 0 was empty.
            dr = rsMain.Rows(0)

            ' Storing 0 as NULL mirrors FillProperties, so a record read and saved again keeps its
            ' NULLs, e.g. Supervisor NULL becomes 0 on load and NULL again on save.
            dr("AcNo") = IIf(Acno = 0, DBNull.Value, Acno)
            ' ChargesDate is written as set by the caller, and Nothing is stored as NULL.
            dr("ChargesDate") = IIf(IsNothing(ChargesDate), DBNull.Value, ChargesDate)
            ' Written with no zero check, so an Amount of 0 stays 0 in the row.
            dr("Amount") = Amount
            dr("ChargesNo") = IIf(ChargesNo = 0, DBNull.Value, ChargesNo)
            dr("Operator") = IIf(OperatorID = 0, DBNull.Value, OperatorID)
            dr("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            dr("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            dr("IsCollected") = IIf(IsCollected = 0, DBNull.Value, IsCollected)
            dr("CollectionDate") = IIf(IsNothing(CollectionDate), DBNull.Value, CollectionDate)
            dr("CollectOperator") = IIf(CollectOperator = 0, DBNull.Value, CollectOperator)
            dr("CollectSupervisor") = IIf(CollectSupervisor = 0, DBNull.Value, CollectSupervisor)
            dr("CollectedAmount") = CollectedAmount
            dr("PendingAmount") = PendingAmount
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("PLAcNo") = IIf(PLAcNo = 0, DBNull.Value, PLAcNo)
            dr("TrnType") = IIf(TrnType = 0, DBNull.Value, TrnType)

        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        End Try
    End Sub

    Public Sub SaveAll()

    End Sub

    ''' <summary>
    ''' Returns True only when the fetch yields at least one row; otherwise it returns False and
    ''' leaves the properties unchanged.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Const conRoutineName As String = "GetRecord"
        Dim dpc As dPendingCharges
        Try
            dpc = New dPendingCharges
            ' rsMain is replaced even by an empty result, so an update-mode InsertUpdateRecord
            ' needs a GetRecord that found a row first; with no rows, FillRs fails on Rows(0) and
            ' the error is rethrown.
            rsMain = dpc.GetRecord(pAuto, Nothing)
            ' A nonzero row count converts to True under Option Strict Off; the count is not
            ' checked to be exactly one.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        Finally
            dpc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns whatever dpc.InsertUpdateRecord reports. Every error is rethrown through LANVOVEXError
    ''' rather than returned as False.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Const conRoutineName As String = "InsertUpdateRecord"
        Dim dpc As dPendingCharges
        Dim lOk As Boolean
        Try
            dpc = New dPendingCharges

            ' Or evaluates both sides; a table never loaded or an explicit Insert mode both lead
            ' to a fresh fetch and a new row, so an Insert always appends to a newly fetched
            ' table, not to one left by an earlier GetRecord.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' Replaces rsMain with the table returned for key 0, whose columns NewRow uses for
                ' the row added next.
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            ' IsDBNull on a Decimal is never true, so this is plain Amount minus CollectedAmount;
            ' e.g. Amount 500 and CollectedAmount 200 give PendingAmount 300, and a collection
            ' above the amount gives a negative value.
            PendingAmount = IIf(IsDBNull(Amount), 0, Amount) - IIf(IsDBNull(CollectedAmount), 0, CollectedAmount)

            ' Must come after the PendingAmount step so the recomputed value is the one copied
            ' into the row.
            FillRs()
            ' The whole table is passed, with the new row in Added state on the insert path, or
            ' the loaded row changed by FillRs otherwise.
            lOk = dpc.InsertUpdateRecord(rsMain)

            InsertUpdateRecord = lOk
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        Finally
            dpc = Nothing
        End Try
    End Function

    ''' <summary>
    ''' A new dPendingCharges serves just this call and its Decimal result is returned unchanged;
    ''' the instance's properties and rsMain are not used.
    ''' </summary>
    Function GetPendingChargesAsOnForAcNo(ByVal pAsOn As Object, ByVal pAcNo As Double) As Decimal
        Const conRoutineName As String = "GetPendingChargesAsOnForAcNo"
        Dim dpc As dPendingCharges
        Try
            dpc = New dPendingCharges

            GetPendingChargesAsOnForAcNo = dpc.GetPendingChargesAsOnForAcNo(pAsOn, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        Finally
            dpc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' The data layer's DataTable is returned directly, not loaded into rsMain, so the record held
    ''' by this instance is undisturbed.
    ''' </summary>
    Function GetListOfPendingChgForAcNo(ByVal pAsOn As Object, ByVal pAcNo As Double) As DataTable
        Const conRoutineName As String = "GetPendingChargesAsOnForAcNo"
        Dim dpc As dPendingCharges
        Try
            dpc = New dPendingCharges

            GetListOfPendingChgForAcNo = dpc.GetListOfPendingChgForAcNo(pAsOn, pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        Finally
            dpc = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pass-through for every account on one date; the result does not depend on the current
    ''' properties.
    ''' </summary>
    Function GetListOfPendingChgForDate(ByVal pAsOn As Object) As DataTable
        Const conRoutineName As String = "GetPendingChargesAsOnForAcNo"
        Dim dpc As dPendingCharges
        Try
            dpc = New dPendingCharges

            GetListOfPendingChgForDate = dpc.GetListOfPendingChgForDate(pAsOn)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        Finally
            dpc = Nothing
        End Try
    End Function


    ''' <summary>
    ''' The data layer's total is returned as Double rather than Decimal, so combining it with
    ''' Amount or PendingAmount needs a conversion.
    ''' </summary>
    Function GetTotalPendingChargesForAcNo(ByVal pAcNo As Double) As Double
        Const conRoutineName As String = "GetPendingChargesAsOnForAcNo"
        Dim dpc As dPendingCharges
        Try
            dpc = New dPendingCharges

            GetTotalPendingChargesForAcNo = dpc.GetTotalPendingChargesForAcNo(pAcNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutineName, g_modName)
        End Try
    End Function

End Class
