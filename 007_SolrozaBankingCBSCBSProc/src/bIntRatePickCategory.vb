' Loads, saves and looks up interest rate pick category records, mapping one row's columns to
' string and date properties. GetRecord fetches by primary key through dIntRatePickCategory and
' copies row 0 into the properties. InsertUpdateRecord writes the properties into row 0 of the
' kept table and hands the table to the data layer. The lookup functions pass a key and a search
' basis to GetCategoryForCode and return the table it gives. InsertByRs saves a caller-supplied
' table instead of the properties.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bIntRatePickCategory
    Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRatePickCategory"
    Private mvarStaff As String
    Private mvarAge As String
    Private mvarGrade As String
    Private mvarSex As String
    Private mvarFKCode As String

    Private mvarPKCategory As String
    ''' <summary>
    ''' Held as Object, not Date, so DBNull can pass between the row and the property unchanged.
    ''' </summary>
    Private mvarEffectiveFrom As Object
    Private mvarEffectiveTo As Object
    Private rsMain As DataTable
    Private dr As DataRow


    Public Sub New()
        MyBase.New()
    End Sub

    Public Property EffectiveFrom() As Object
        Get
            EffectiveFrom = mvarEffectiveFrom
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveFrom = Value
        End Set
    End Property

    Public Property EffectiveTo() As Object
        Get
            EffectiveTo = mvarEffectiveTo
        End Get
        Set(ByVal Value As Object)
            mvarEffectiveTo = Value
        End Set
    End Property

    Public Property Staff() As String
        Get
            Staff = mvarStaff
        End Get
        Set(ByVal Value As String)
            mvarStaff = Value
        End Set
    End Property

    Public Property Age() As String
        Get
            Age = mvarAge
        End Get
        Set(ByVal Value As String)
            mvarAge = Value
        End Set
    End Property

    Public Property Grade() As String
        Get
            Grade = mvarGrade
        End Get
        Set(ByVal Value As String)
            mvarGrade = Value
        End Set
    End Property

    Public Property Sex() As String
        Get
            Sex = mvarSex
        End Get
        Set(ByVal Value As String)
            mvarSex = Value
        End Set
    End Property

    Public Property FKCode() As String
        Get
            FKCode = mvarFKCode
        End Get
        Set(ByVal Value As String)
            mvarFKCode = Value
        End Set
    End Property

    Public Property PKCategory() As String
        Get
            PKCategory = mvarPKCategory
        End Get
        Set(ByVal Value As String)
            mvarPKCategory = Value
        End Set
    End Property

    Private Sub FillProperties()
        Const cProcName As String = "FillProperties"
        Try
            ' String columns read DBNull as an empty string, which is the reverse of FillRs, so an
            ' unset value survives a load and save as NULL.
            Staff = IIf(IsDBNull(rsMain.Rows(0)("Staff")), "", rsMain.Rows(0)("Staff"))
            Age = IIf(IsDBNull(rsMain.Rows(0)("Age")), "", rsMain.Rows(0)("Age"))
            Grade = IIf(IsDBNull(rsMain.Rows(0)("Grade")), "", rsMain.Rows(0)("Grade"))
            Sex = IIf(IsDBNull(rsMain.Rows(0)("Sex")), "", rsMain.Rows(0)("Sex"))
            FKCode = IIf(IsDBNull(rsMain.Rows(0)("FKCode")), "", rsMain.Rows(0)("FKCode"))
            PKCategory = IIf(IsDBNull(rsMain.Rows(0)("PKCategory")), "", rsMain.Rows(0)("PKCategory"))
            ' Dates keep DBNull rather than a default, so a missing date stays missing instead of
            ' becoming a real date.
            EffectiveFrom = IIf(IsDBNull(rsMain.Rows(0)("EffFromDate")), System.DBNull.Value, rsMain.Rows(0)("EffFromDate"))
            EffectiveTo = IIf(IsDBNull(rsMain.Rows(0)("EffToDate")), System.DBNull.Value, rsMain.Rows(0)("EffToDate"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Const cProcName As String = "FillRS"
        Try
            dr = rsMain.Rows(0)

            ' Empty strings are written as DBNull. For example, Grade set to "" stores NULL, and
            ' the next GetRecord reads it back as "".
            dr("Staff") = IIf(Staff = "", System.DBNull.Value, Staff)
            dr("Age") = IIf(Age = "", System.DBNull.Value, Age)
            dr("Grade") = IIf(Grade = "", System.DBNull.Value, Grade)
            dr("Sex") = IIf(Sex = "", System.DBNull.Value, Sex)
            dr("FKCode") = IIf(FKCode = "", System.DBNull.Value, FKCode)
            dr("PKCategory") = IIf(PKCategory = "", System.DBNull.Value, PKCategory)
            ' Dates are written as held, with no empty-to-NULL mapping; after GetRecord, a missing
            ' date is already DBNull.
            dr("EffFromDate") = EffectiveFrom
            dr("EffToDAte") = EffectiveTo
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        End Try
    End Sub

    Public Function GetRecord(ByRef PrimKey As String) As Boolean
        Const cProcName As String = "GetRecord"
        Dim obj As dIntRatePickCategory
        Try
            obj = New dIntRatePickCategory
            rsMain = obj.GetRecord(PrimKey)

            ' When no row is found this returns False and keeps the old property values; rsMain
            ' still holds the empty table.
            If rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            Else
                GetRecord = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Insert reloads the table by PKCategory and adds a fresh row at position 0. Any other mode writes over
    ''' row 0 of the table from the last GetRecord, so an update needs a prior GetRecord that found
    ''' a row, or FillRs fails.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const cProcName As String = "InsertUpdateRecord"
        Dim obj As dIntRatePickCategory
        Try
            obj = New dIntRatePickCategory

            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' The fetch by PKCategory supplies the column layout. The new row goes in at
                ' position 0 so that FillRs fills it rather than any row returned for that key.
                rsMain = obj.GetRecord(PKCategory)
                dr = rsMain.NewRow()
                rsMain.Rows.InsertAt(dr, 0)

                'add record
            End If

            FillRs()

            ' The result is passed straight back; the properties are not reloaded from the row
            ' afterwards.
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)

            obj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Each lookup creates its own data object, so none needs a prior GetRecord and none touches
    ''' rsMain.
    ''' </summary>
    Public Function GetCategoryForCode(ByVal pCode As String) As DataTable
        Const cProcName As String = "GetCategoryForCode"
        Dim obj As dIntRatePickCategory
        Dim rstData As DataTable
        Try
            obj = New dIntRatePickCategory
            ' Fetches by common code; GetCategoryListForCode makes the same call with the same
            ' basis.
            rstData = obj.GetCategoryForCode(pCode, SearchBasisEnum.FETCH_BY_COMMONCODE)
            GetCategoryForCode = rstData
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            ' Clearing the local does not affect the result, which already refers to the same
            ' table.
            rstData = Nothing
        End Try
    End Function

    Public Function GetCategoryByFullKey(ByVal pFullKey As String) As DataTable
        Const cProcName As String = "GetCategoryByFullKey"
        Dim obj As dIntRatePickCategory

        Dim rstData As DataTable
        Try
            obj = New dIntRatePickCategory
            ' Same data call as the other lookups, differing only in the search basis passed.
            rstData = obj.GetCategoryForCode(pFullKey, SearchBasisEnum.FETCH_BY_FULLKEY)
            GetCategoryByFullKey = rstData
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            rstData = Nothing
        End Try
    End Function

    Public Function GetCategoryByBasicKey(ByVal pBasicKey As String) As DataTable
        Const cProcName As String = "GetCategoryByBasicKey"
        Dim obj As dIntRatePickCategory

        Dim rstData As DataTable
        Try
            obj = New dIntRatePickCategory
            rstData = obj.GetCategoryForCode(pBasicKey, SearchBasisEnum.FETCH_BY_BASICKEY)
            GetCategoryByBasicKey = rstData
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            rstData = Nothing
        End Try
    End Function

    Public Function GetCategoryListForCode(ByVal pCode As String) As DataTable
        Const cProcName As String = "GetCategoryListForCode"
        Dim obj As dIntRatePickCategory
        Try
            obj = New dIntRatePickCategory
            ' Returns the data call's table directly, with no local copy.
            GetCategoryListForCode = obj.GetCategoryForCode(pCode, SearchBasisEnum.FETCH_BY_COMMONCODE)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
        End Try
    End Function
    Public Function InsertByRs(ByRef UpdateMode As DataUpdateEnum, ByRef pRS As DataTable) As Boolean
        Const cProcName As String = "InsertByRs"

        Dim obj As dIntRatePickCategory
        Dim rstData As DataTable
        Try
            obj = New dIntRatePickCategory
            ' A fetch with the key "-1" supplies the second table for CopyUIRsToDBRs; the table
            ' saved afterwards is pRS itself.
            rstData = obj.GetRecord("-1")

            CopyUIRsToDBRs(pRS, rstData)

            InsertByRs = obj.InsertUpdateRecord(pRS)
        Catch ex As Exception
            Throw LANVOVEXError(ex, cProcName, g_modName)
        Finally
            obj = Nothing
            rstData = Nothing
        End Try
    End Function
End Class
