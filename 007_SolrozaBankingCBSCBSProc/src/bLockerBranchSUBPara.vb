' Holds one locker rent parameter row, keyed by branch, locker type and rent period, and moves it
' between a data-layer table and typed properties. GETRECORD asks CBSData.dLockerBranchSUBPara for
' the table, keeps it in RSMAIN and copies its first row into the properties through
' FILLPROPERTIES. INSERTUPDATERECORD reuses that table, or fetches one with zero keys and adds a
' row to it. It then copies the properties back with FILLRS and hands the table to the data layer
' to save. Both directions share RSMAIN, so an update is expected to follow a GETRECORD on the
' same instance.
Imports Solroza.Banking.CBS
Imports Microsoft.VisualBasic.Compatibility
Public Class bLockerBranchSubPara
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed with each wrapped exception, so errors can be traced to this class.
    ''' </summary>
    Const G_MODNAME As String = "SOLROZA.BANKING.CBS.CBSPROC.BLOCKERBRANCHSUBPARA"

    Private MVARBRANCHCODE As Integer
    Private MVARLOCKERTYPE As String
    Private MVARRENTPERIOD As Short
    Private MVARLOCKERRENT As Decimal
    Private MVARYEARLYRENT As Decimal
    Private mvarOpr As Integer
    Private mvarEntryNode As Integer
    Private mvarEffectiveDate As Object
    Private mvarExpiryDate As Object
    Private mvarStaffRent As Decimal
    Private mvarCorrOpr As Integer
    Private mvarCorrNode As Integer


    ''' <summary>
    ''' Table from the last GETRECORD, shared by FILLPROPERTIES, FILLRS and INSERTUPDATERECORD; it
    ''' is Nothing until the first fetch.
    ''' </summary>
    Private RSMAIN As DataTable
    Private DR As DataRow
    Public ADDEDIT As Enums.EnumClass.AcAddEditEnum

    Public Property BRANCHCODE() As Integer
        Get
            BRANCHCODE = MVARBRANCHCODE
        End Get
        Set(ByVal Value As Integer)
            MVARBRANCHCODE = Value
        End Set
    End Property

    Public Property LOCKERTYPE() As String
        Get
            LOCKERTYPE = MVARLOCKERTYPE
        End Get
        Set(ByVal Value As String)
            MVARLOCKERTYPE = Value
        End Set
    End Property

    Public Property LOCKERRENT() As Decimal
        Get
            LOCKERRENT = MVARLOCKERRENT
        End Get
        Set(ByVal Value As Decimal)
            MVARLOCKERRENT = Value
        End Set
    End Property

    Public Property RentPERIOD() As Short
        Get
            RentPERIOD = MVARRENTPERIOD
        End Get
        Set(ByVal Value As Short)
            MVARRENTPERIOD = Value
        End Set
    End Property
    Public Property OPR() As Integer
        Get
            OPR = mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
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
    Public Property EffectiveDate() As Object
        Get
            EffectiveDate = mvarEffectiveDate
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveDate = Value
        End Set
    End Property
    Public Property ExpiryDate() As Object
        Get
            ExpiryDate = mvarExpiryDate
        End Get
        Set(ByVal Value As Object)
            mvarExpiryDate = Value
        End Set
    End Property
    Public Property StaffRent() As Decimal
        Get
            StaffRent = mvarStaffRent
        End Get
        Set(ByVal Value As Decimal)
            mvarStaffRent = Value
        End Set
    End Property
    Public Property CorrOpr() As Integer
        Get
            CorrOpr = mvarCorrOpr
        End Get
        Set(ByVal Value As Integer)
            mvarCorrOpr = Value
        End Set
    End Property
    Public Property CorrNode() As Integer
        Get
            CorrNode = mvarCorrNode
        End Get
        Set(ByVal Value As Integer)
            mvarCorrNode = Value

        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of RSMAIN into the properties, turning database nulls into 0 or an empty
    ''' string, while the two dates keep DBNull.Value. RSMAIN must hold at least one row, otherwise
    ''' the row lookup fails and the error is wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FILLPROPERTIES()
        Try
            BRANCHCODE = IIf(IsDBNull(RSMAIN.Rows(0).Item("BRANCHCODE")), 0, RSMAIN.Rows(0).Item("BRANCHCODE"))
            LOCKERTYPE = IIf(IsDBNull(RSMAIN.Rows(0).Item("LOCKERTYPE")), "", RSMAIN.Rows(0).Item("LOCKERTYPE"))
            LOCKERRENT = IIf(IsDBNull(RSMAIN.Rows(0).Item("LOCKERRENT")), 0, RSMAIN.Rows(0).Item("LOCKERRENT"))
            RentPERIOD = IIf(IsDBNull(RSMAIN.Rows(0).Item("RentPERIOD")), 0, RSMAIN.Rows(0).Item("RentPERIOD"))
            OPR = IIf(IsDBNull(RSMAIN.Rows(0).Item("OPR")), 0, RSMAIN.Rows(0).Item("OPR"))
            EntryNode = IIf(IsDBNull(RSMAIN.Rows(0).Item("EntryNode")), 0, RSMAIN.Rows(0).Item("EntryNode"))
            EffectiveDate = IIf(IsDBNull(RSMAIN.Rows(0).Item("EffectiveDate")), System.DBNull.Value, RSMAIN.Rows(0).Item("EffectiveDate"))
            ExpiryDate = IIf(IsDBNull(RSMAIN.Rows(0).Item("ExpiryDate")), System.DBNull.Value, RSMAIN.Rows(0).Item("ExpiryDate"))
            StaffRent = IIf(IsDBNull(RSMAIN.Rows(0).Item("StaffRent")), 0, RSMAIN.Rows(0).Item("StaffRent"))
            CorrOpr = IIf(IsDBNull(RSMAIN.Rows(0).Item("CorrOpr")), 0, RSMAIN.Rows(0).Item("CorrOpr"))
            CorrNode = IIf(IsDBNull(RSMAIN.Rows(0).Item("CorrNode")), 0, RSMAIN.Rows(0).Item("CorrNode"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FILLPROPERTIES", G_MODNAME)
        End Try
    End Sub

    ''' <summary>
    ''' Works the other way from FILLPROPERTIES: it writes the properties into row 0 of RSMAIN,
    ''' storing 0 and empty strings as database nulls. For example, a StaffRent of 0 is saved as
    ''' null and comes back as 0 on the next read, so zero and null are not told apart. Dates become
    ''' null only when they are Nothing; a DBNull.Value date is written unchanged.
    ''' </summary>
    Private Sub FILLRS()
        Try
            DR = RSMAIN.Rows(0)

            DR("BRANCHCODE") = IIf(BRANCHCODE = 0, DBNull.Value, BRANCHCODE)
            DR("LOCKERTYPE") = IIf(LOCKERTYPE = "", DBNull.Value, LOCKERTYPE)
            DR("LOCKERRENT") = IIf(LOCKERRENT = 0, DBNull.Value, LOCKERRENT)
            DR("RentPERIOD") = IIf(RentPERIOD = 0, DBNull.Value, RentPERIOD)
            DR("OPR") = IIf(OPR = 0, DBNull.Value, OPR)
            DR("ENTRYNODE") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
            DR("EffectiveDate") = IIf(IsNothing(EffectiveDate), DBNull.Value, EffectiveDate)
            DR("ExpiryDate") = IIf(IsNothing(ExpiryDate), DBNull.Value, ExpiryDate)
            DR("StaffRent") = IIf(StaffRent = 0, DBNull.Value, StaffRent)
            DR("CorrOpr") = IIf(CorrOpr = 0, DBNull.Value, CorrOpr)
            DR("CorrNode") = IIf(CorrNode = 0, DBNull.Value, CorrNode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FILLRS", G_MODNAME)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row is found. No row gives False; an error from the data layer is
    ''' raised to the caller.
    ''' </summary>
    Public Function GETRECORD(ByVal BRANCHCODE As Integer, ByVal LOCKERTYPE As String, ByVal RentPeriod As Integer) As Boolean
        Dim MAINDB As CBSData.dLockerBranchSUBPara = Nothing
        Try
            MAINDB = New CBSData.dLockerBranchSUBPara()
            ' Inside this method the parameters shadow the BRANCHCODE and LOCKERTYPE properties.
            ' The fetched table replaces RSMAIN even when it has no rows, and INSERTUPDATERECORD
            ' later adds a new row to that empty table.
            RSMAIN = MAINDB.GetRecord(BRANCHCODE, LOCKERTYPE, RentPeriod, Nothing)
            If RSMAIN.Rows.Count <> 0 Then
                FILLPROPERTIES()
                GETRECORD = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GETRECORD", G_MODNAME)
        Finally
            MAINDB = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties and returns the data layer's result. UPDATEMODE is ByRef
    ''' because it is switched to Insert when a new row had to be created, so the caller sees which
    ''' operation was actually performed.
    ''' </summary>
    Public Function INSERTUPDATERECORD(ByRef UPDATEMODE As Enums.EnumClass.DataUpdateEnum) As Boolean
        INSERTUPDATERECORD = False
        Dim MAINDB As CBSData.dLockerBranchSUBPara = Nothing
        Try
            MAINDB = New CBSData.dLockerBranchSUBPara()
            ' When no table is loaded, or on an explicit Insert, a fetch with zero keys supplies a
            ' table with the right columns and a fresh row is appended. FILLRS fills Rows(0),
            ' which is that new row only when the zero-key fetch returns no rows.
            If RSMAIN Is Nothing Or UPDATEMODE = Enums.EnumClass.DataUpdateEnum.Insert Then
                GETRECORD(0, "", 0)
                UPDATEMODE = Enums.EnumClass.DataUpdateEnum.Insert
                DR = RSMAIN.NewRow()
                RSMAIN.Rows.Add(DR)
            End If
            If Not RSMAIN Is Nothing Then
                ' An Update whose last GETRECORD found nothing falls back to Insert on the empty
                ' table, so saving after a failed lookup creates the record.
                If UPDATEMODE = Enums.EnumClass.DataUpdateEnum.Update Then
                    If RSMAIN.Rows.Count = 0 Then
                        UPDATEMODE = Enums.EnumClass.DataUpdateEnum.Insert
                        DR = RSMAIN.NewRow()
                        RSMAIN.Rows.Add(DR)
                    End If
                End If
            End If
            If UPDATEMODE = Enums.EnumClass.DataUpdateEnum.Update Then
            End If
            FILLRS()
            INSERTUPDATERECORD = MAINDB.InsertUpdateRecord(RSMAIN)
            MAINDB = Nothing
            If INSERTUPDATERECORD = True Then
                ' Reloads the properties from the saved row, so values written as null read back
                ' as 0 or an empty string.
                FILLPROPERTIES()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "INSERTUPDATERECORD", G_MODNAME)
        Finally
            MAINDB = Nothing
        End Try
    End Function

End Class
