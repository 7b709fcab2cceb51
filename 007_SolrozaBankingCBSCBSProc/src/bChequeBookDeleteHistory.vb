' Keeps one cheque book delete history record as properties, loading it from and saving it to a
' one-row DataTable through dChequeBookDeleteHistory. GetRecord fetches a row by key into rsMain
' and copies each column into the properties, turning nulls into 0, an empty string or DBNull.
' InsertUpdateRecord makes sure rsMain holds a table, adds a row on insert, copies the properties
' back with FillRs and passes the table to the data layer. An update relies on rsMain already
' holding the row loaded by an earlier GetRecord. Every failure is rethrown through LANVOVEXError
' with the method and module name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Public Class bChequeBookDeleteHistory
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bChequeBookDeleteHistory"

    Private mvarAuto As Integer
    ''' <summary>
    ''' Declared as Object so it can hold DBNull when the stored transaction date is null.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarAcno As Double
    Private mvarStartNo As Integer
    Private mvarPages As Short
    Private mvarSeries As String
    Private mvarIssueDate As Object
    Private mvarIssOpr As Integer
    Private mvarIssSpr As Integer
    Private mvarDelOpr As Integer
    Private mvarDelSpr As Integer
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Shared by GetRecord, FillRs and InsertUpdateRecord; only its first row is ever read or
    ''' written.
    ''' </summary>
    Private rsMain As DataTable


    Public Property AutoID() As Integer
        Get
            AutoID = mvarAuto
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

    Public Property StartNo() As Integer
        Get
            StartNo = mvarStartNo
        End Get
        Set(ByVal Value As Integer)
            mvarStartNo = Value
        End Set
    End Property

    Public Property Pages() As Short
        Get
            Pages = mvarPages
        End Get
        Set(ByVal Value As Short)
            mvarPages = Value
        End Set
    End Property

    Public Property Series() As String
        Get
            Series = mvarSeries
        End Get
        Set(ByVal Value As String)
            mvarSeries = Value
        End Set
    End Property

    Public Property IssueDate() As Object
        Get
            IssueDate = mvarIssueDate
        End Get
        Set(ByVal Value As Object)
            mvarIssueDate = Value
        End Set
    End Property


    Public Property DelOpr() As Integer
        Get
            DelOpr = mvarDelOpr
        End Get
        Set(ByVal Value As Integer)
            mvarDelOpr = Value
        End Set
    End Property


    Public Property DelSpr() As Integer
        Get
            DelSpr = mvarDelSpr
        End Get
        Set(ByVal Value As Integer)
            mvarDelSpr = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property IssOpr() As Integer
        Get
            IssOpr = mvarIssOpr
        End Get
        Set(ByVal Value As Integer)
            mvarIssOpr = Value
        End Set
    End Property

    Public Property IssSpr() As Integer
        Get
            IssSpr = mvarIssSpr
        End Get
        Set(ByVal Value As Integer)
            mvarIssSpr = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf returns Object, and it is narrowed to each property's type on assignment
                ' because Option Strict is Off; a null column becomes 0.
                AutoID = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))

                ' Keeps DBNull instead of a default date, and FillRs writes the value back
                ' unchanged.
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")), System.DBNull.Value, .Rows(0)("TrnDate"))

                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))

                Acno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))

                StartNo = IIf(IsDBNull(.Rows(0)("StartNo")), 0, .Rows(0)("StartNo"))

                ' With Option Strict Off, the late-bound result is narrowed to Short here, so a
                ' stored value outside the Short range raises an overflow that is rethrown through
                ' LANVOVEXError.
                Pages = IIf(IsDBNull(.Rows(0)("Pages")), 0, .Rows(0)("Pages"))

                ' A null series becomes an empty string, which FillRs turns back into DBNull.
                Series = IIf(IsDBNull(.Rows(0)("Series")), "", .Rows(0)("Series"))

                IssueDate = IIf(IsDBNull(.Rows(0)("IssueDate")), System.DBNull.Value, .Rows(0)("IssueDate"))

                IssOpr = IIf(IsDBNull(.Rows(0)("IssOpr")), 0, .Rows(0)("IssOpr"))

                IssSpr = IIf(IsDBNull(.Rows(0)("IssSpr")), 0, .Rows(0)("IssSpr"))

                DelOpr = IIf(IsDBNull(.Rows(0)("DelOpr")), 0, .Rows(0)("DelOpr"))

                DelSpr = IIf(IsDBNull(.Rows(0)("DelSpr")), 0, .Rows(0)("DelSpr"))

                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))

                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))

            End With
        Catch ex As Exception
            ' A missing row 0 or column also ends up here, rethrown with the method name.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain

                ' Written as held, so a DBNull read by FillProperties round-trips as null.
                .Rows(0)("TrnDate") = TrnDate

                ' Zero stands for "no value": BranchCode 0 is stored as DBNull and read back as 0,
                ' so a real value of 0 cannot be kept.
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, System.DBNull.Value, BranchCode)

                .Rows(0)("Acno") = IIf(Acno = 0, System.DBNull.Value, Acno)

                .Rows(0)("StartNo") = IIf(StartNo = 0, System.DBNull.Value, StartNo)

                .Rows(0)("Pages") = IIf(Pages = 0, System.DBNull.Value, Pages)

                .Rows(0)("Series") = IIf(Series = "", System.DBNull.Value, Series)

                ' IsDate sends anything that is not a date, such as DBNull or Nothing, to a null
                ' column.
                If IsDate(IssueDate) = True Then
                    .Rows(0)("IssueDate") = IssueDate
                Else
                    .Rows(0)("IssueDate") = System.DBNull.Value
                End If

                .Rows(0)("IssOpr") = IIf(IssOpr = 0, System.DBNull.Value, IssOpr)

                .Rows(0)("IssSpr") = IIf(IssSpr = 0, System.DBNull.Value, IssSpr)

                .Rows(0)("DelOpr") = IIf(DelOpr = 0, System.DBNull.Value, DelOpr)

                .Rows(0)("DelSpr") = IIf(DelSpr = 0, System.DBNull.Value, DelSpr)

                ' Status and Authorised are stored even when 0, unlike the columns above.
                .Rows(0)("Status") = Status

                ' AutoID is never copied into the row, so the key column keeps whatever the table
                ' or data layer gives it.
                .Rows(0)("Authorised") = Authorised

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub


    Public Function GetRecord(ByVal pAuto As Integer) As Boolean
        Dim rsTemp As dChequeBookDeleteHistory
        Try
            rsTemp = New dChequeBookDeleteHistory
            ' The second optional argument of the data layer call is left out.
            rsMain = rsTemp.GetRecord(pAuto,)
            ' With no matching row the function returns False, leaves the properties unchanged and
            ' keeps the empty table in rsMain.
            If rsMain.Rows.Count = 0 Then
                Exit Function
            End If
            Call FillProperties()
            ' Returns True only after the found row has been copied into the properties.
            GetRecord = True
            rsTemp = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Try
            Dim rsTemp As New dChequeBookDeleteHistory
            Dim rsNew As DataRow
            ' An insert always reloads, and so does a call made before any GetRecord; Or evaluates
            ' both conditions.
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' Loads the table for key 0 so that rsMain has the columns the new row needs.
                GetRecord(0)
            End If


            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' FillRs writes only Rows(0), so this new row gets the property values only when
                ' the table for key 0 has no rows.
                rsNew = rsMain.NewRow
                rsMain.Rows.Add(rsNew)
            End If

            ' On an update this overwrites the row that the last GetRecord loaded.
            FillRs()

            ' The result comes straight from the data layer's save of the whole table.
            InsertUpdateRecord = rsTemp.InsertUpdateRecord(rsMain)
            rsTemp = Nothing

            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function
End Class
