' Holds one record with party, reference, tax-period and challan fields, and moves it between its
' properties and a DataTable from the data layer's dTrnGovernment. GetRecord loads the table by
' auto number, date and branch, then copies its first row into the properties. InsertUpdateRecord
' copies the properties back into the first row, hands the table to the data layer to save, and
' rereads the row on success. rsMain and dr are shared between these steps; when rsMain is still
' Nothing, or in Insert mode, InsertUpdateRecord first fetches a table and appends a row.
' GetNextChallanNo only queries the data layer, and Dispose clears and releases the table.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums

Public Class bTrnGovernment
    Inherits BusinessCommon
    Implements IDisposable

    ''' <summary>
    ''' Set by the first Dispose call so that later calls do nothing.
    ''' </summary>
    Dim disposed As Boolean = False
    Private Const g_modName = "Solroza.Banking.CBS.CBSProc.bTrnGovernment"

    Private mvarAuto As Integer 'local copy
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value as well as a date; FillProperties stores DBNull for
    ''' a null column, and FillRs writes the value back unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarHead As Short 'local copy
    Private mvarSubHead As Short 'local copy
    Private mvarPartyName As String 'local copy
    Private mvarRefNo As String 'local copy
    Private mvarRefDescr As String 'local copy
    Private mvarTaxPeriodFrom As Object
    Private mvarTaxPeriodTo As Object
    Private mvarChallanNo As Short 'local copy
    Private mvarValid As Short 'local copy
    Private mvarPanNo As String
    Private mvarTANNo As String
    Private mvarRegNumber As String
    Private mvarLocation As String

    ''' <summary>
    ''' Table from the most recent GetRecord. FillProperties and FillRs both work only on its first
    ''' row, and it stays Nothing until GetRecord or InsertUpdateRecord runs.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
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

    Public Property Head() As Short
        Get
            Head = mvarHead
        End Get
        Set(ByVal Value As Short)
            mvarHead = Value
        End Set
    End Property

    Public Property SubHead() As Short
        Get
            SubHead = mvarSubHead
        End Get
        Set(ByVal Value As Short)
            mvarSubHead = Value
        End Set
    End Property

    Public Property PartyName() As String
        Get
            PartyName = mvarPartyName
        End Get
        Set(ByVal Value As String)
            mvarPartyName = Value
        End Set
    End Property

    Public Property RefNo() As String
        Get
            RefNo = mvarRefNo
        End Get
        Set(ByVal Value As String)
            mvarRefNo = Value
        End Set
    End Property
    Public Property RefDescr() As String
        Get
            RefDescr = mvarRefDescr
        End Get
        Set(ByVal Value As String)
            mvarRefDescr = Value
        End Set
    End Property

    Public Property TaxPeriodFrom() As Object
        Get
            TaxPeriodFrom = mvarTaxPeriodFrom
        End Get
        Set(ByVal Value As Object)
            mvarTaxPeriodFrom = Value
        End Set
    End Property

    Public Property TaxPeriodTo() As Object
        Get
            TaxPeriodTo = mvarTaxPeriodTo
        End Get
        Set(ByVal Value As Object)
            mvarTaxPeriodTo = Value
        End Set
    End Property

    Public Property ChallanNo() As Short
        Get
            ChallanNo = mvarChallanNo
        End Get
        Set(ByVal Value As Short)
            mvarChallanNo = Value
        End Set
    End Property

    Public Property Valid() As Short
        Get
            Valid = mvarValid
        End Get
        Set(ByVal Value As Short)
            mvarValid = Value
        End Set
    End Property

    Public Property PanNo() As String
        Get
            PanNo = mvarPanNo
        End Get
        Set(ByVal Value As String)
            mvarPanNo = Value
        End Set
    End Property

    Public Property TANNo() As String
        Get
            TANNo = mvarTANNo
        End Get
        Set(ByVal Value As String)
            mvarTANNo = Value
        End Set
    End Property

    Public Property RegNumber() As String
        Get
            RegNumber = mvarRegNumber
        End Get
        Set(ByVal Value As String)
            mvarRegNumber = Value
        End Set
    End Property

    Public Property Location() As String
        Get
            Location = mvarLocation
        End Get
        Set(ByVal Value As String)
            mvarLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' Needs rsMain to have at least one row, which GetRecord checks first. A null column becomes 0
    ''' for numbers, an empty string for text, and DBNull.Value for the three date fields. Under
    ''' Option Strict Off each value is converted on assignment, so a stored number outside the
    ''' property's range (a Head above 32767, for example) raises an error that is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")) = True, 0, rsMain.Rows(0).Item("Auto"))
            TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")) = True, System.DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")) = True, 0, rsMain.Rows(0).Item("BranchCode"))
            Acno = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")) = True, 0, rsMain.Rows(0).Item("Acno"))
            Head = IIf(IsDBNull(rsMain.Rows(0).Item("Head")) = True, 0, rsMain.Rows(0).Item("Head"))
            SubHead = IIf(IsDBNull(rsMain.Rows(0).Item("SubHead")) = True, 0, rsMain.Rows(0).Item("SubHead"))
            PartyName = IIf(IsDBNull(rsMain.Rows(0).Item("PartyName")) = True, "", rsMain.Rows(0).Item("PartyName"))
            RefNo = IIf(IsDBNull(rsMain.Rows(0).Item("RefNo")) = True, "", rsMain.Rows(0).Item("RefNo"))
            RefDescr = IIf(IsDBNull(rsMain.Rows(0).Item("RefDescr")) = True, "", rsMain.Rows(0).Item("RefDescr"))

            TaxPeriodFrom = IIf(IsDBNull(rsMain.Rows(0).Item("TaxPeriodFrom")) = True, System.DBNull.Value, rsMain.Rows(0).Item("TaxPeriodFrom"))
            TaxPeriodTo = IIf(IsDBNull(rsMain.Rows(0).Item("TaxPeriodTo")) = True, System.DBNull.Value, rsMain.Rows(0).Item("TaxPeriodTo"))

            ChallanNo = IIf(IsDBNull(rsMain.Rows(0).Item("ChallanNo")) = True, 0, rsMain.Rows(0).Item("ChallanNo"))
            Valid = IIf(IsDBNull(rsMain.Rows(0).Item("Valid")) = True, 0, rsMain.Rows(0).Item("Valid"))
            PanNo = IIf(IsDBNull(rsMain.Rows(0).Item("PanNo")) = True, "", rsMain.Rows(0).Item("PanNo"))
            TANNo = IIf(IsDBNull(rsMain.Rows(0).Item("TANNo")) = True, "", rsMain.Rows(0).Item("TANNo"))
            RegNumber = IIf(IsDBNull(rsMain.Rows(0).Item("RegNumber")) = True, "", rsMain.Rows(0).Item("RegNumber"))
            Location = IIf(IsDBNull(rsMain.Rows(0).Item("Location")) = True, "", rsMain.Rows(0).Item("Location"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties into the first row of rsMain. Empty strings go to the table as DBNull,
    ''' while numeric properties are written as they are, zero included.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)
            dr.Item("Auto") = IIf(Auto_Renamed = 0, 0, Auto_Renamed)
            dr.Item("TrnDate") = TrnDate
            dr.Item("BranchCode") = IIf(BranchCode = 0, 0, BranchCode)
            dr.Item("Acno") = IIf(Acno = 0, 0, Acno)
            dr.Item("Head") = IIf(Head = 0, 0, Head)
            dr.Item("SubHead") = IIf(SubHead = 0, 0, SubHead)
            dr.Item("PartyName") = IIf(PartyName = "", System.DBNull.Value, PartyName)
            dr.Item("RefNo") = IIf(RefNo = "", System.DBNull.Value, RefNo)
            dr.Item("RefDescr") = IIf(RefDescr = "", System.DBNull.Value, RefDescr)
            dr.Item("ChallanNo") = IIf(ChallanNo = 0, 0, ChallanNo)

            ' A Nothing period leaves the column with whatever the row already had and only sets
            ' the property to DBNull.Value; any other value, DBNull included, is written through.
            If IsNothing(TaxPeriodFrom) Then
                TaxPeriodFrom = System.DBNull.Value
            Else
                dr.Item("TaxPeriodFrom") = TaxPeriodFrom
            End If

            If IsNothing(TaxPeriodTo) Then
                TaxPeriodTo = System.DBNull.Value
            Else
                dr.Item("TaxPeriodTo") = TaxPeriodTo
            End If

            dr.Item("Valid") = (Valid)
            dr.Item("PanNo") = IIf(mvarPanNo = "", System.DBNull.Value, mvarPanNo)
            dr.Item("TANNo") = IIf(mvarTANNo = "", System.DBNull.Value, mvarTANNo)
            dr.Item("RegNumber") = IIf(mvarRegNumber = "", System.DBNull.Value, mvarRegNumber)
            dr.Item("Location") = IIf(mvarLocation = "", System.DBNull.Value, mvarLocation)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when the data layer gives back at least one row, after copying the first
    ''' row into the properties. With no rows the result is False and the properties keep their
    ''' earlier values, though rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer, ByVal pTrnDate As Object, ByVal pBranchCode As Integer) As Boolean
        Dim dTrnGovernment As Solroza.Banking.CBS.CBSData.dTrnGovernment

        Try
            dTrnGovernment = New Solroza.Banking.CBS.CBSData.dTrnGovernment
            rsMain = dTrnGovernment.GetRecord(pAutoNo, pTrnDate, pBranchCode, "")

            ' Rows.Count is used as the condition, so any nonzero count means the record was
            ' found.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dTrnGovernment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is checked only for Insert; any other value updates the row already in rsMain
    ''' when a table has been loaded.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim dTrnGovernment As Solroza.Banking.CBS.CBSData.dTrnGovernment

        Try
            dTrnGovernment = New Solroza.Banking.CBS.CBSData.dTrnGovernment
            If (rsMain Is Nothing) Or UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' GetRecord with auto number 0 replaces rsMain with a table from the data layer,
                ' and the appended row gives FillRs a row to write. FillRs writes row 0, which is
                ' this new row only when that table came back empty.
                Call GetRecord(0, TrnDate, BranchCode)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If

            Call FillRs()

            InsertUpdateRecord = dTrnGovernment.InsertUpdateRecord(rsMain)
            ' On a successful save the properties are reloaded from the first row, so they show
            ' what the data layer left in it.
            If InsertUpdateRecord Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dTrnGovernment = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer for the next challan number for the account, date and branch. The result
    ''' is not stored in ChallanNo, so callers assign it there themselves if it is to be saved.
    ''' </summary>
    Public Function GetNextChallanNo(ByVal pAcNo As Double, ByVal pTrnDate As Object, ByVal pBranchId As Integer) As Integer
        Dim dTrnGvtChallanNo As Solroza.Banking.CBS.CBSData.dTrnGovernment

        Try
            dTrnGvtChallanNo = New Solroza.Banking.CBS.CBSData.dTrnGovernment
            GetNextChallanNo = dTrnGvtChallanNo.GetNextChallanNo(pAcNo, pTrnDate, pBranchId)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetNextChallanNo", g_modName)
        Finally
            dTrnGvtChallanNo = Nothing
        End Try
    End Function
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Rows are cleared before the table is disposed, and rsMain and dr are set to Nothing. A later
    ''' GetRecord or InsertUpdateRecord therefore starts from a newly fetched table.
    ''' </summary>
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            disposed = True

            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count Then
                    Call rsMain.Rows.Clear()
                End If
                Call rsMain.Dispose()
            End If
            rsMain = Nothing
            dr = Nothing
        End If
    End Sub
End Class
