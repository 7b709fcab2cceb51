' Loads, edits and saves one third-party product transaction record, keyed by branch code,
' transaction date and an auto number, using a single-row DataTable held in rsMain. GetRecord
' fetches the table through the data class, copies its first row into the properties with
' FillProperties, then adds the product's description and account details from the product master.
' InsertUpdateRecord does the reverse: it makes sure rsMain has a row, copies the properties back
' with FillRs and hands the table to the data class to persist. Both directions turn null columns
' into zero or empty values and back, so the properties never hold DBNull except for the two date
' fields.
Option Strict Off
Option Explicit On


Imports Solroza.Banking.CBS.CBSData


Public Class bTrnThirdPartyProduct
	Inherits BusinessCommon
	Implements IDisposable

	''' <summary>
	''' Passed with the method name to LANVOVEXError in every Catch block, so a wrapped exception
	''' records which class and method it came from.
	''' </summary>
	Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTrnThirdPartyProduct"

	''' <summary>
	''' Set by the first Dispose call so later calls do nothing.
	''' </summary>
	Private disposed As Boolean = False

	Private mvarBranchCode As Integer
	''' <summary>
	''' Typed Object so it can hold either a date or DBNull.Value, which FillProperties stores when
	''' the column is null.
	''' </summary>
	Private mvarTrnDate As Object
	Private mvarAuto As Integer
	Private mvarProductCode As Integer
	Private mvarApplicantName As String 'local copy
	Private mvarApplicantAdd1 As String 'local copy
	Private mvarApplicantAdd2 As String 'local copy
	Private mvarApplicantAdd3 As String 'local copy
	Private mvarApplicantCity As String 'local copy
	Private mvarApplicantPin As Integer
	Private mvarFormNumber As Integer
	Private mvarApplicationDate As Object
	Private mvarPrincipalAmount As Decimal
	Private mvarAmountReceive As Decimal
	Private mvarPeriodYear As Short
	Private mvarPeriodMonth As Short
	Private mvarPeriodDays As Short
	Private mvarRate As Decimal
	Private mvarUnits As Integer
	Private mvarStatus As String
    ''' <summary>
    ''' Acno, AcName and ProdDescr have no setters; only FillOtherProperties fills them, from the
    ''' product master rather than from rsMain.
    ''' </summary>
    Private mvarAcno As Double
    Private mvarAcName As String
    Private mvarProdDescr As String
    Private mvarBrokerCode As Short

    ''' <summary>
    ''' Shared by GetRecord, FillRs, InsertUpdateRecord and Dispose; FillProperties and FillRs
    ''' always work on its first row, so it must hold at least one row before either is called.
    ''' </summary>
    Private rsMain As DataTable


    Public ReadOnly Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
    End Property

    Public ReadOnly Property AcName() As String
        Get
            AcName = mvarAcName
        End Get
    End Property

    Public ReadOnly Property ProdDescr() As String
        Get
            ProdDescr = mvarProdDescr
        End Get
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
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


    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property


    Public Property ProductCode() As Integer
        Get
            ProductCode = mvarProductCode
        End Get
        Set(ByVal Value As Integer)
            mvarProductCode = Value
        End Set
    End Property


    Public Property ApplicantName() As String
        Get
            ApplicantName = mvarApplicantName
        End Get
        Set(ByVal Value As String)
            mvarApplicantName = Value
        End Set
    End Property

    Public Property ApplicantAdd1() As String
        Get
            ApplicantAdd1 = mvarApplicantAdd1
        End Get
        Set(ByVal Value As String)
            mvarApplicantAdd1 = Value
        End Set
    End Property

    Public Property ApplicantAdd2() As String
        Get
            ApplicantAdd2 = mvarApplicantAdd2
        End Get
        Set(ByVal Value As String)
            mvarApplicantAdd2 = Value
        End Set
    End Property

    Public Property ApplicantAdd3() As String
        Get
            ApplicantAdd3 = mvarApplicantAdd3
        End Get
        Set(ByVal Value As String)
            mvarApplicantAdd3 = Value
        End Set
    End Property

    Public Property ApplicantCity() As String
        Get
            ApplicantCity = mvarApplicantCity
        End Get
        Set(ByVal Value As String)
            mvarApplicantCity = Value
        End Set
    End Property

    Public Property ApplicantPin() As Integer
        Get
            ApplicantPin = mvarApplicantPin
        End Get
        Set(ByVal Value As Integer)
            mvarApplicantPin = Value
        End Set
    End Property


    Public Property FormNumber() As Integer
        Get
            FormNumber = mvarFormNumber
        End Get
        Set(ByVal Value As Integer)
            mvarFormNumber = Value
        End Set
    End Property


    Public Property ApplicationDate() As Object
        Get
            ApplicationDate = mvarApplicationDate
        End Get
        Set(ByVal Value As Object)
            mvarApplicationDate = Value
        End Set
    End Property


    Public Property PrincipalAmount() As Decimal
        Get
            PrincipalAmount = mvarPrincipalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarPrincipalAmount = Value
        End Set
    End Property


    Public Property AmountReceive() As Decimal
        Get
            AmountReceive = mvarAmountReceive
        End Get
        Set(ByVal Value As Decimal)
            mvarAmountReceive = Value
        End Set
    End Property


    Public Property PeriodYear() As Short
        Get
            PeriodYear = mvarPeriodYear
        End Get
        Set(ByVal Value As Short)
            mvarPeriodYear = Value
        End Set
    End Property


    Public Property PeriodMonth() As Short
        Get
            PeriodMonth = mvarPeriodMonth
        End Get
        Set(ByVal Value As Short)
            mvarPeriodMonth = Value
        End Set
    End Property


    Public Property PeriodDays() As Short
        Get
            PeriodDays = mvarPeriodDays
        End Get
        Set(ByVal Value As Short)
            mvarPeriodDays = Value
        End Set
    End Property


    ''' <summary>
    ''' Backs the "Rate" column, despite the property's name.
    ''' </summary>
    Public Property RateID() As Decimal
        Get
            RateID = mvarRate
        End Get
        Set(ByVal Value As Decimal)
            mvarRate = Value
        End Set
    End Property


    Public Property Units() As Integer
        Get
            Units = mvarUnits
        End Get
        Set(ByVal Value As Integer)
            mvarUnits = Value
        End Set
    End Property


    Public Property Status() As String
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As String)
            mvarStatus = Value
        End Set
    End Property


    Public Property BrokerCode() As Short
        Get
            BrokerCode = mvarBrokerCode
        End Get
        Set(ByVal Value As Short)
            mvarBrokerCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, replacing DBNull with 0 for numbers and "" for
    ''' strings, while the two dates keep DBNull. IIf evaluates both branches and returns Object,
    ''' and Option Strict Off lets each result convert implicitly to the property type. A non-null
    ''' value of the wrong type fails that conversion, and the error is rethrown wrapped.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0).Item("BranchCode")) = True, 0, .Rows(0).Item("BranchCode"))
                TrnDate = IIf(IsDBNull(.Rows(0).Item("TrnDate")) = True, DBNull.Value, .Rows(0).Item("TrnDate"))
                AutoID = IIf(IsDBNull(.Rows(0).Item("Auto")) = True, 0, .Rows(0).Item("Auto"))
                ProductCode = IIf(IsDBNull(.Rows(0).Item("ProductCode")) = True, 0, .Rows(0).Item("ProductCode"))
                ApplicantName = IIf(IsDBNull(.Rows(0).Item("ApplicantName")) = True, "", .Rows(0).Item("ApplicantName"))
                ApplicantAdd1 = IIf(IsDBNull(.Rows(0).Item("ApplicantAdd1")) = True, "", .Rows(0).Item("ApplicantAdd1"))
                ApplicantAdd2 = IIf(IsDBNull(.Rows(0).Item("ApplicantAdd2")) = True, "", .Rows(0).Item("ApplicantAdd2"))
                ApplicantAdd3 = IIf(IsDBNull(.Rows(0).Item("ApplicantAdd3")) = True, "", .Rows(0).Item("ApplicantAdd3"))
                ApplicantCity = IIf(IsDBNull(.Rows(0).Item("ApplicantCity")) = True, "", .Rows(0).Item("ApplicantCity"))
                ApplicantPin = IIf(IsDBNull(.Rows(0).Item("ApplicantPin")) = True, 0, .Rows(0).Item("ApplicantPin"))
                FormNumber = IIf(IsDBNull(.Rows(0).Item("FormNumber")) = True, 0, .Rows(0).Item("FormNumber"))
                ApplicationDate = IIf(IsDBNull(.Rows(0).Item("ApplicationDate")) = True, DBNull.Value, .Rows(0).Item("ApplicationDate"))
                PrincipalAmount = IIf(IsDBNull(.Rows(0).Item("PrincipalAmount")) = True, 0, .Rows(0).Item("PrincipalAmount"))
                AmountReceive = IIf(IsDBNull(.Rows(0).Item("AmountReceive")) = True, 0, .Rows(0).Item("AmountReceive"))
                PeriodYear = IIf(IsDBNull(.Rows(0).Item("PeriodYear")) = True, 0, .Rows(0).Item("PeriodYear"))
                PeriodMonth = IIf(IsDBNull(.Rows(0).Item("PeriodMonth")) = True, 0, .Rows(0).Item("PeriodMonth"))
                PeriodDays = IIf(IsDBNull(.Rows(0).Item("PeriodDays")) = True, 0, .Rows(0).Item("PeriodDays"))
                RateID = IIf(IsDBNull(.Rows(0).Item("Rate")) = True, 0, .Rows(0).Item("Rate"))
                Units = IIf(IsDBNull(.Rows(0).Item("Units")) = True, 0, .Rows(0).Item("Units"))
                Status = IIf(IsDBNull(.Rows(0).Item("Status")) = True, "", .Rows(0).Item("Status"))
                BrokerCode = IIf(IsDBNull(.Rows(0).Item("BrokerCode")) = True, 0, .Rows(0).Item("BrokerCode"))

            End With

        Catch ex As Exception
            'LANVOVEXError
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0, mirroring FillProperties. The codes, Auto,
    ''' ApplicantPin and FormNumber go back as DBNull when 0, and the applicant strings go back as
    ''' DBNull when "". Example: a null ApplicantPin is read as 0 and written back as null. The
    ''' amounts, period parts, Rate, Units and Status are written as they stand, so a
    ''' PrincipalAmount that was null on load is saved as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain

                .Rows(0).Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' DBNull.Value is not Nothing, so a null date loaded earlier passes through
                ' unchanged; a date never set at all (Nothing) is also written as DBNull.
                .Rows(0).Item("TrnDate") = IIf(IsNothing(TrnDate) = True, DBNull.Value, TrnDate)
                .Rows(0).Item("Auto") = IIf(AutoID = 0, DBNull.Value, AutoID)
                ' ProductCode has no zero-to-null mapping, so 0 is stored as 0.
                .Rows(0).Item("ProductCode") = ProductCode
                .Rows(0).Item("ApplicantName") = IIf(ApplicantName = "", DBNull.Value, ApplicantName)
                .Rows(0).Item("ApplicantAdd1") = IIf(ApplicantAdd1 = "", DBNull.Value, ApplicantAdd1)
                .Rows(0).Item("ApplicantAdd2") = IIf(ApplicantAdd2 = "", DBNull.Value, ApplicantAdd2)
                .Rows(0).Item("ApplicantAdd3") = IIf(ApplicantAdd3 = "", DBNull.Value, ApplicantAdd3)
                .Rows(0).Item("ApplicantCity") = IIf(ApplicantCity = "", DBNull.Value, ApplicantCity)
                .Rows(0).Item("ApplicantPin") = IIf(ApplicantPin = 0, DBNull.Value, ApplicantPin)
                .Rows(0).Item("FormNumber") = IIf(FormNumber = 0, DBNull.Value, FormNumber)
                .Rows(0).Item("ApplicationDate") = IIf(IsNothing(ApplicationDate) = True, DBNull.Value, ApplicationDate)
                .Rows(0).Item("PrincipalAmount") = PrincipalAmount
                .Rows(0).Item("AmountReceive") = AmountReceive
                .Rows(0).Item("PeriodYear") = PeriodYear
                .Rows(0).Item("PeriodMonth") = PeriodMonth
                .Rows(0).Item("PeriodDays") = PeriodDays
                .Rows(0).Item("Rate") = RateID
                .Rows(0).Item("Units") = Units
                .Rows(0).Item("Status") = Status
                .Rows(0).Item("BrokerCode") = IIf(BrokerCode = 0, DBNull.Value, BrokerCode)

            End With

        Catch ex As Exception
            'LANVOVEXError
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data class yields at least one row; otherwise the function result
    ''' keeps its default of False and the properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pTrnDate As Object, ByVal pAuto As Integer) As Boolean
        Dim pData As dTrnThirdPartyProduct

        Try

            pData = New dTrnThirdPartyProduct
            ' Replaces any table already held, so an object reused for a second lookup no longer
            ' holds its earlier table.
            rsMain = pData.GetRecord(pBranchCode, pTrnDate, pAuto)

            ' A nonzero Count converts to True under Option Strict Off.
            If rsMain.Rows.Count Then
                FillProperties()
                ' Must follow FillProperties because the master lookup uses the ProductCode just
                ' loaded; its Boolean result is not checked.
                FillOtherProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            'LANVOVEXError
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            pData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Looks up the product master by the current product code. When the master has no such record,
    ''' ProdDescr, Acno and AcName keep whatever they held before. The function never assigns its
    ''' own result, so it returns False.
    ''' </summary>
    Private Function FillOtherProperties() As Boolean
        Dim pThirdPartyProductMaster As bThirdPartyProductMaster
        Try
            pThirdPartyProductMaster = New bThirdPartyProductMaster
            If pThirdPartyProductMaster.GetRecord(mvarProductCode) = True Then
                ' The master's property name is spelled "Descriptioin" and must be used as it
                ' stands.
                mvarProdDescr = pThirdPartyProductMaster.Descriptioin
                mvarAcno = pThirdPartyProductMaster.Acno
                mvarAcName = pThirdPartyProductMaster.AcName
            End If
        Catch ex As Exception
            'LANVOVEXError
            Throw LANVOVEXError(ex, "FillOtherProperties", gModuleName)

        Finally
            pThirdPartyProductMaster = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Returns whatever the data class reports from saving rsMain; UpdateMode is passed ByRef but
    ''' never changed here. In update mode with a table already loaded by GetRecord, the loaded row
    ''' is overwritten in place and saved.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim pData As dTrnThirdPartyProduct
        Dim lBoolean As Boolean
        Dim lRowNew As DataRow
        Try

            pData = New dTrnThirdPartyProduct


            ' Or evaluates both sides; the condition holds for every insert and for an update with
            ' no table loaded yet.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Auto 0 is passed as the key, and rsMain becomes whatever table the data class
                ' returns for it. This also refills the properties if a row comes back, because
                ' GetRecord calls FillProperties.
                Call GetRecord(mvarBranchCode, mvarTrnDate, 0)

            End If


            ' Inserts need a row for FillRs to write into, so a blank row is appended to the table
            ' obtained above.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                lRowNew = rsMain.NewRow
                rsMain.Rows.Add(lRowNew)
            End If

            ' FillRs writes into Rows(0), the first row of the table, whichever row that is.
            FillRs()

            lBoolean = pData.InsertUpdateRecord(rsMain)
            If lBoolean = True Then
            End If

            InsertUpdateRecord = lBoolean
        Catch ex As Exception
            ' Every failure, including one from the data class, reaches the caller wrapped with
            ' this method's name rather than as a False result.
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        Finally
            pData = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Suppressing finalization is harmless here because the class declares no finalizer.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Clears and disposes the table only once, guarded by the disposed flag; the disposing
    ''' argument does not change what is released.
    ''' </summary>
    Private Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then

            disposed = True

            'Release managed resources.
            If rsMain Is Nothing Then
            Else
                If rsMain.Rows.Count Then
                    rsMain.Rows.Clear()
                End If
                rsMain.Dispose()
            End If

            ' Leaves rsMain as Nothing, so an InsertUpdateRecord call after Dispose would build a
            ' new table rather than touch the disposed one.
            rsMain = Nothing

        End If
    End Sub

End Class
