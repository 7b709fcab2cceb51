' Reads and writes rows of guarantee extension history through dGuaranteeExtendHistory, with
' rsMain as the buffer between the properties and the data layer. GetRecord loads a row by auto
' number and GetRecordToRestoreOrgData by account and guarantee number, and both copy the first
' row into the properties through FillProperties. InsertUpdateRecord copies the properties into
' that row through FillRs and saves the table. On success it reads the row back, so the properties
' show what was stored. Zero acts as the null marker in both directions: most columns go out as
' DBNull when the property is 0 and come back as 0 when null.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData

Public Class bGuaranteeExtendHistory
    Inherits BusinessCommon

    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bGuaranteeExtendHistory"
    ''' <summary>
    ''' Shared by every method. Whichever load ran last decides which row FillRs writes and
    ''' InsertUpdateRecord saves.
    ''' </summary>
    Private rsMain As DataTable

    Private mvarAuto As Integer
    ''' <summary>
    ''' Maps to the Auto column. FillProperties reads it, but FillRs never writes it, so the row
    ''' keeps the auto number it was loaded with.
    ''' </summary>
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Private mvarBranchCode As Integer
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property
    Private mvarAcNo As Double
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal Value As Double)
            mvarAcNo = Value
        End Set
    End Property
    Private mvarGuaranteeNo As Integer
    Public Property GuaranteeNo() As Integer
        Get
            GuaranteeNo = mvarGuaranteeNo
        End Get
        Set(ByVal Value As Integer)
            mvarGuaranteeNo = Value
        End Set
    End Property
    ''' <summary>
    ''' ExtPrdMM, ExtPrdDD, ExtClPrdMM and ExtClPrdDD each have their own column, and a 0 in any of
    ''' them is saved as DBNull.
    ''' </summary>
    Private mvarExtPrdMM As Short
    Public Property ExtPrdMM() As Short
        Get
            ExtPrdMM = mvarExtPrdMM
        End Get
        Set(ByVal Value As Short)
            mvarExtPrdMM = Value
        End Set
    End Property
    Private mvarExtPrdDD As Short
    Public Property ExtPrdDD() As Short
        Get
            ExtPrdDD = mvarExtPrdDD
        End Get
        Set(ByVal Value As Short)
            mvarExtPrdDD = Value
        End Set
    End Property
    Private mvarExtClPrdMM As Short
    Public Property ExtClPrdMM() As Short
        Get
            ExtClPrdMM = mvarExtClPrdMM
        End Get
        Set(ByVal Value As Short)
            mvarExtClPrdMM = Value
        End Set
    End Property
    Private mvarExtClPrdDD As Short
    Public Property ExtClPrdDD() As Short
        Get
            ExtClPrdDD = mvarExtClPrdDD
        End Get
        Set(ByVal Value As Short)
            mvarExtClPrdDD = Value
        End Set
    End Property
    Private mvarOperator As Integer
    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Private mvarStatus As Short
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property
    Private mvarExtendOpr As Integer
    Public Property ExtendOpr() As Integer
        Get
            ExtendOpr = mvarExtendOpr
        End Get
        Set(ByVal Value As Integer)
            mvarExtendOpr = Value
        End Set
    End Property
    Private mvarFDAcno As Double
    Public Property FDAcno() As Double
        Get
            FDAcno = mvarFDAcno
        End Get
        Set(ByVal Value As Double)
            mvarFDAcno = Value
        End Set
    End Property
    Private mvarCommPattern As Short
    Public Property CommPattern() As Short
        Get
            CommPattern = mvarCommPattern
        End Get
        Set(ByVal Value As Short)
            mvarCommPattern = Value
        End Set
    End Property
    Private mvarValidInd As Short
    Public Property ValidInd() As Short
        Get
            ValidInd = mvarValidInd
        End Get
        Set(ByVal Value As Short)
            mvarValidInd = Value
        End Set
    End Property
    Private mvarAuthoSpr As Integer
    Public Property AuthoSpr() As Integer
        Get
            AuthoSpr = mvarAuthoSpr
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoSpr = Value
        End Set
    End Property
    ''' <summary>
    ''' ExtendDate and AuthoDate are Object so they can carry DBNull from the row as well as a date.
    ''' FillProperties copies them without conversion.
    ''' </summary>
    Private mvarExtendDate As Object
    Public Property ExtendDate() As Object
        Get
            ExtendDate = mvarExtendDate
        End Get
        Set(ByVal Value As Object)
            mvarExtendDate = Value
        End Set
    End Property
    Private mvarAuthoDate As Object
    Public Property AuthoDate() As Object
        Get
            AuthoDate = mvarAuthoDate
        End Get
        Set(ByVal Value As Object)
            mvarAuthoDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns quietly when nothing is loaded, leaving the properties untouched. Example: a row
    ''' with Status null and ExtPrdMM 6 gives Status 0 and ExtPrdMM 6.
    ''' </summary>
    Private Sub FillProperties()
        If IsNothing(rsMain) Then Exit Sub
        If rsMain.Rows.Count = 0 Then Exit Sub

        Try
            With rsMain.Rows(0)
                Auto_Renamed = IIf(IsDBNull(!Auto), 0, !Auto)
                BranchCode = IIf(IsDBNull(!BranchCode), 0, !BranchCode)
                AcNo = IIf(IsDBNull(.Item("Acno")), 0, .Item("Acno"))
                GuaranteeNo = IIf(IsDBNull(!GuaranteeNo), 0, !GuaranteeNo)
                ExtPrdMM = IIf(IsDBNull(.Item("ExtPrdMM")), 0, .Item("ExtPrdMM"))
                ExtPrdDD = IIf(IsDBNull(.Item("ExtPrdDD")), 0, .Item("ExtPrdDD"))
                ExtClPrdMM = IIf(IsDBNull(.Item("ExtClPrdMM")), 0, .Item("ExtClPrdMM"))
                ExtClPrdDD = IIf(IsDBNull(.Item("ExtClPrdDD")), 0, .Item("ExtClPrdDD"))
                Operator_Renamed = IIf(IsDBNull(!Operator), 0, !Operator)
                Status = IIf(IsDBNull(!Status), 0, !Status)
                ExtendOpr = IIf(IsDBNull(.Item("ExtendOpr")), 0, .Item("ExtendOpr"))
                FDAcno = IIf(IsDBNull(!FDAcno), 0, !FDAcno)
                CommPattern = IIf(IsDBNull(.Item("CommPattern")), 0, .Item("CommPattern"))
                ValidInd = IIf(IsDBNull(.Item("ValidInd")), 0, .Item("ValidInd"))
                AuthoSpr = IIf(IsDBNull(.Item("AuthoSpr")), 0, .Item("AuthoSpr"))
                ' Dates are copied raw, so, unlike the numeric fields, a null column leaves DBNull
                ' in the property rather than a default.
                ExtendDate = !ExtendDate
                AuthoDate = !AuthoDate
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Also does nothing when rsMain has no rows, and in that case InsertUpdateRecord sends the
    ''' table to the data layer unchanged.
    ''' </summary>
    Private Sub FillRs()
        If IsNothing(rsMain) Then Exit Sub
        If rsMain.Rows.Count = 0 Then Exit Sub

        Try
            ' Every numeric field except ValidInd turns 0 into DBNull, while ValidInd is written
            ' as is, so 0 is stored as 0. Dates go out as DBNull when IsDateNull reports them
            ' null. Example: CommPattern 0 and ValidInd 0 are stored as null and 0.
            With rsMain.Rows(0)
                !BranchCode = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                !Acno = IIf(AcNo = 0, DBNull.Value, AcNo)
                !GuaranteeNo = IIf(GuaranteeNo = 0, DBNull.Value, GuaranteeNo)
                !ExtPrdMM = IIf(ExtPrdMM = 0, DBNull.Value, ExtPrdMM)
                !ExtPrdDD = IIf(ExtPrdDD = 0, DBNull.Value, ExtPrdDD)
                !ExtClPrdMM = IIf(ExtClPrdMM = 0, DBNull.Value, ExtClPrdMM)
                !ExtClPrdDD = IIf(ExtClPrdDD = 0, DBNull.Value, ExtClPrdDD)
                !Operator = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                !Status = IIf(Status = 0, DBNull.Value, Status)
                !ExtendOpr = IIf(ExtendOpr = 0, DBNull.Value, ExtendOpr)
                !FDAcno = IIf(FDAcno = 0, DBNull.Value, FDAcno)
                !CommPattern = IIf(CommPattern = 0, DBNull.Value, CommPattern)
                !ValidInd = mvarValidInd
                !AuthoSpr = IIf(mvarAuthoSpr = 0, DBNull.Value, mvarAuthoSpr)
                !ExtendDate = IIf(IsDateNull(mvarExtendDate), DBNull.Value, mvarExtendDate)
                !AuthoDate = IIf(IsDateNull(mvarAuthoDate), DBNull.Value, mvarAuthoDate)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the table returned for pAutoNo. On an empty result it returns False and
    ''' the properties keep their old values, but rsMain now holds that empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Dim oBusiness As dGuaranteeExtendHistory
        Const modProcedureName As String = "GetRecord"

        GetRecord = False
        Try
            oBusiness = New dGuaranteeExtendHistory
            rsMain = oBusiness.GetRecord(pAutoNo, Nothing)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count = 0 Then Exit Function
                FillProperties()
                GetRecord = True
            End If

            oBusiness = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim oBusiness As dGuaranteeExtendHistory
        Const modProcedureName As String = "InsertUpdateRecord"

        InsertUpdateRecord = False
        Try
            oBusiness = New dGuaranteeExtendHistory
            ' An Update after an earlier load keeps that loaded row, so the properties are written
            ' over the record last fetched. On Insert, or with nothing loaded, the new DataTable
            ' is at once replaced by whatever GetRecord(0) loads.
            If rsMain Is Nothing OrElse UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(0)
            End If

            ' On Insert a new row is added before FillRs. When the reload came back empty, this
            ' new row is Rows(0) and is the one filled.
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then rsMain.Rows.Add(rsMain.NewRow)
            FillRs()
            InsertUpdateRecord = oBusiness.InsertUpdateRecord(rsMain)
            oBusiness = Nothing
            ' Reading back after a save normalises the properties: a field sent as DBNull because
            ' it was 0 returns as 0, and Auto_Renamed takes whatever Rows(0) now holds for Auto.
            If InsertUpdateRecord = True Then FillProperties()
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Follows the same pattern as GetRecord, but the row is chosen by account and guarantee
    ''' number. Whichever row the data layer returns first is the one loaded into the properties.
    ''' </summary>
    Public Function GetRecordToRestoreOrgData(ByVal pAcno As Double, ByVal pGuaranteeNo As Integer) As Boolean
        Dim oBusiness As dGuaranteeExtendHistory
        Const modProcedureName As String = "GetRecordToRestoreOrgData"

        GetRecordToRestoreOrgData = False
        Try
            oBusiness = New dGuaranteeExtendHistory
            rsMain = oBusiness.GetRecordToRestoreOrgData(pAcno, pGuaranteeNo)
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count = 0 Then Exit Function
                FillProperties()
                GetRecordToRestoreOrgData = True
            End If

            oBusiness = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, modProcedureName, gModuleName)
        End Try
    End Function
End Class
