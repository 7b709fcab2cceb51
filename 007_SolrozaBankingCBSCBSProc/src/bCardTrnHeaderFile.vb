' Loads one header row through dCardTrnHeaderFile into the DataTable rsMain, copies its columns
' into private fields exposed as properties, and writes those fields back into the row for saving.
' GetRecord fetches by AutoNo and calls FillProperties. InsertUpdateRecord calls FillRs, hands the
' whole table to the data object, and calls FillProperties again when the save succeeds. Both
' directions touch only row 0 of rsMain, so an update needs an earlier GetRecord to have left a
' row there. Null handling is paired: four columns stored as DBNull are read as 0 or an empty
' string and written back as DBNull.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData

Public Class bCardTrnHeaderFile
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed with the method name to LANVOVEXError in every catch block, so a rethrown error
    ''' carries this class and the failing method.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCardTrnHeaderFile"

    ''' <summary>
    ''' Holds the table from the last GetRecord, or the one built for an insert; row 0 is the only
    ''' row the fill methods read or write.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Set only by GetRecord when no row is found, and nothing in this class clears it, so an old
    ''' message can remain after later calls succeed.
    ''' </summary>
    Public ErrorStr As String

    Private __objDB As dCardTrnHeaderFile
    ''' <summary>
    ''' Created on first use and kept for the life of this object, so every database call here goes
    ''' through the same dCardTrnHeaderFile instance.
    ''' </summary>
    Private ReadOnly Property objDB() As dCardTrnHeaderFile
        Get
            If IsNothing(__objDB) Then
                __objDB = New dCardTrnHeaderFile
            End If
            Return __objDB
        End Get
    End Property

    'local variable(s) to hold property value(s)
    Private mvarAutoNo As Integer 'local copy
    Private mvarFileLabel As String 'local copy
    Private mvarSequenceNumber As Integer 'local copy
    Private mvarNoOfTransactions As Integer 'local copy
    Private mvarRecordDate As Object 'local copy
    Private mvarIdentifier As String 'local copy
    Private mvarTotalAmount As Decimal 'local copy
    Private mvarTrnDate As Date 'local copy
    Private mvarFileName As String 'local copy
    Private mvarEntryOpr As Integer 'local copy
    Private mvarEntryTime As Date 'local copy
    Private mvarEntryNode As Integer 'local copy
    Private mvarFileCategory As Short 'local copy

    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property FileLabel() As String
        Get
            FileLabel = mvarFileLabel
        End Get
        Set(ByVal Value As String)
            mvarFileLabel = Value
        End Set
    End Property

    Public Property SequenceNumber() As Integer
        Get
            SequenceNumber = mvarSequenceNumber
        End Get
        Set(ByVal Value As Integer)
            mvarSequenceNumber = Value
        End Set
    End Property

    Public Property NoOfTransactions() As Integer
        Get
            NoOfTransactions = mvarNoOfTransactions
        End Get
        Set(ByVal Value As Integer)
            mvarNoOfTransactions = Value
        End Set
    End Property

    Public Property RecordDate() As Object
        Get
            RecordDate = mvarRecordDate
        End Get
        Set(ByVal Value As Object)
            mvarRecordDate = Value
        End Set
    End Property

    Public Property Identifier() As String
        Get
            Identifier = mvarIdentifier
        End Get
        Set(ByVal Value As String)
            mvarIdentifier = Value
        End Set
    End Property

    Public Property TotalAmount() As Decimal
        Get
            TotalAmount = mvarTotalAmount
        End Get
        Set(ByVal Value As Decimal)
            mvarTotalAmount = Value
        End Set
    End Property

    Public Property TrnDate() As Date
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal Value As Date)
            mvarTrnDate = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            FileName = mvarFileName
        End Get
        Set(ByVal Value As String)
            mvarFileName = Value
        End Set
    End Property

    Public Property EntryOpr() As Integer
        Get
            EntryOpr = mvarEntryOpr
        End Get
        Set(ByVal Value As Integer)
            mvarEntryOpr = Value
        End Set
    End Property

    Public Property EntryTime() As Date
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As Date)
            mvarEntryTime = Value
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

    Public Property FileCategory() As Short
        Get
            FileCategory = mvarFileCategory
        End Get
        Set(ByVal Value As Short)
            mvarFileCategory = Value
        End Set
    End Property

    ''' <summary>
    ''' With no table or no rows this returns without change, so the fields keep whatever they held
    ''' before.
    ''' </summary>
    Private Sub FillProperties()
        Dim dr As DataRow

        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            dr = rsMain.Rows(0)

            FillProperties(dr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    Private Sub FillProperties(ByVal dr As DataRow)

        Try
            If IsNothing(dr) Then Exit Sub

            ' AutoNo through TotalAmount are read without a null check. A DBNull in any of them
            ' makes the cast throw, and the error is rethrown through LANVOVEXError.
            mvarAutoNo = CType(dr.Item("AutoNo"), Integer)
            mvarFileLabel = CType(dr.Item("FileLabel"), String)
            mvarSequenceNumber = CType(dr.Item("SequenceNumber"), Integer)
            mvarNoOfTransactions = CType(dr.Item("NoOfTransactions"), Integer)
            mvarRecordDate = GetDateFromDB(dr.Item("RecordDate"))
            mvarIdentifier = CType(dr.Item("Identifier"), String)
            mvarTotalAmount = CType(dr.Item("TotalAmount"), Decimal)
            mvarTrnDate = GetDateFromDB(dr.Item("TrnDate"))
            ' FileName, EntryOpr, EntryNode and FileCategory map DBNull to an empty string or 0,
            ' and FillRs maps those values back to DBNull; for example, an EntryNode stored as
            ' null reads as 0 and is saved again as null.
            mvarFileName = CType(IIf(IsDBNull(dr.Item("FileName")) = True, "", dr.Item("FileName")), String)
            mvarEntryOpr = CType(IIf(IsDBNull(dr.Item("EntryOpr")) = True, 0, dr.Item("EntryOpr")), Integer)
            mvarEntryTime = GetDateFromDB(dr.Item("EntryTime"))
            mvarEntryNode = CType(IIf(IsDBNull(dr.Item("EntryNode")) = True, 0, dr.Item("EntryNode")), Integer)
            If dr.IsNull("FileCategory") Then
                mvarFileCategory = 0
            Else
                mvarFileCategory = CType(dr.Item("FileCategory"), Short)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' With no table or no rows this returns without writing, so an update on an object that never
    ''' loaded a row sends the data layer a table with nothing in it.
    ''' </summary>
    Private Sub FillRs()
        Dim dr As DataRow

        Try
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            dr = rsMain.Rows(0)

            FillRs(dr)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    Private Sub FillRs(ByVal dr As DataRow)

        Try
            If IsNothing(dr) Then Exit Sub

            ' AutoNo through TotalAmount are written as they stand, so zeros and empty strings in
            ' these columns are saved as values, not as null.
            dr.Item("AutoNo") = mvarAutoNo
            dr.Item("FileLabel") = mvarFileLabel
            dr.Item("SequenceNumber") = mvarSequenceNumber
            dr.Item("NoOfTransactions") = mvarNoOfTransactions
            dr.Item("RecordDate") = GetDateForDB(mvarRecordDate)
            dr.Item("Identifier") = mvarIdentifier
            dr.Item("TotalAmount") = mvarTotalAmount
            dr.Item("TrnDate") = GetDateForDB(mvarTrnDate)
            ' This is the reverse of the FillProperties mapping: 0 or an empty name in these four
            ' columns is always stored as null.
            dr.Item("FileName") = IIf(mvarFileName = "", DBNull.Value, mvarFileName)
            dr.Item("EntryOpr") = IIf(mvarEntryOpr = 0, DBNull.Value, mvarEntryOpr)
            dr.Item("EntryTime") = GetDateForDB(mvarEntryTime)
            dr.Item("EntryNode") = IIf(mvarEntryNode = 0, DBNull.Value, mvarEntryNode)
            dr.Item("FileCategory") = IIf(mvarFileCategory = 0, DBNull.Value, mvarFileCategory)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try

    End Sub

    ''' <summary>
    ''' Replaces rsMain with the data layer's result for pAutoNo. When that result is Nothing or
    ''' empty, the method returns False with the fields untouched, but rsMain still holds the empty
    ''' result.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
        Try
            rsMain = objDB.GetRecord(pAutoNo)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = "Record not found"
                Return False
            End If

            FillProperties()

            Return True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try

    End Function

    ''' <summary>
    ''' Insert mode reloads rsMain with GetRecord(0) and appends a blank row for FillRs; any other
    ''' mode writes over row 0 of the table already held.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                ' The row appended next takes the columns of the table GetRecord(0) leaves in
                ' rsMain; this call can also set ErrorStr.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            FillRs()

            InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
            ' Only a successful save copies row 0 back into the fields, so values the data layer
            ' left in the row become visible through the properties.
            If InsertUpdateRecord = True Then
                FillProperties()
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function
End Class
