' Maps a CPCS account number to a current account number through a business object over the
' data-layer class dCPCSAccountsMapping. GetRecord loads the table for one key into rsMain and
' copies its first row into the mvar fields behind the public properties. InsertUpdateRecord
' copies those fields back into row 0 of rsMain and hands the whole table to the data layer. An
' update therefore needs a prior successful GetRecord on the same instance, while an insert builds
' its own row. Every method rethrows failures through LANVOVEXError, passing its own name and
' gModuleName.
Option Strict Off
Option Explicit On

Imports iCBSCommon.Common
Imports Solroza.Banking.CBS.Enums.EnumClass


Public Class bCPCSAccountsMapping
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCPCSAccountsMapping"
    ''' <summary>
    ''' Table from the last data-layer lookup. Only its first row is read or written, and it stays
    ''' between calls, which lets an update save the row that was loaded.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String
    Private mobjData As New CBSData.dCPCSAccountsMapping

    Private ReadOnly Property objData() As CBSData.dCPCSAccountsMapping
        Get
            objData = mobjData
        End Get
    End Property

    Private mvarCPCSAcNo As Long
    Private mvarCurrentAcNo As Long
    ''' <summary>
    ''' Declared without a type, so it is an Object. It holds whatever GetDateFromDB returns or the
    ''' caller assigns, and it passes through GetDateForDB when saved.
    ''' </summary>
    Private mvarEntryDate
    Private mvarEntryNode As Integer
    Private mvarOpr As Integer
    Private mvarStatus As Integer

    Public Property CPCSAcNo() As Long
        Get
            CPCSAcNo = mvarCPCSAcNo
        End Get
        Set(value As Long)
            mvarCPCSAcNo = value
        End Set
    End Property

    Public Property CurrentAcNo() As Long
        Get
            CurrentAcNo = mvarCurrentAcNo
        End Get
        Set(value As Long)
            mvarCurrentAcNo = value
        End Set
    End Property

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarEntryDate
        End Get
        Set(value As Object)
            mvarEntryDate = value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(value As Integer)
            mvarEntryNode = value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(value As Integer)
            mvarOpr = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(value As Integer)
            mvarStatus = value
        End Set
    End Property

    Private Sub FillProperties()
        Try

            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillProperties(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillProperties(dr As DataRow)
        Try

            If IsNothing(dr) = True Then Exit Sub
            ' CPCSAcNo and CurrentAcNo are assigned without a null check, so a DBNull in either
            ' column makes the implicit conversion to Long throw. The three nullable columns below
            ' read as 0 instead.
            mvarCPCSAcNo = dr("CPCSAcNo")
            mvarCurrentAcNo = dr("CurrentAcNo")
            mvarEntryDate = GetDateFromDB(dr("EntryDate"))
            If dr.IsNull("EntryNode") = True Then
                mvarEntryNode = 0
            Else
                mvarEntryNode = dr("EntryNode")
            End If
            If dr.IsNull("Opr") = True Then
                mvarOpr = 0
            Else
                mvarOpr = dr("Opr")
            End If
            If dr.IsNull("Status") = True Then
                mvarStatus = 0
            Else
                mvarStatus = dr("Status")
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Private Sub FillRs(dr As DataRow)
        Try

            If IsNothing(dr) = True Then Exit Sub
            dr("CPCSAcNo") = mvarCPCSAcNo
            dr("CurrentAcNo") = mvarCurrentAcNo
            dr("EntryDate") = GetDateForDB(mvarEntryDate)
            dr("EntryNode") = mvarEntryNode
            dr("Opr") = mvarOpr
            dr("Status") = mvarStatus

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(pCPCSAcNo As Long) As Boolean
        GetRecord = False
        Try

            rsMain = objData.GetRecord(pCPCSAcNo)
            ' A missing or empty result leaves the properties at their earlier values, sets
            ' ErrorStr to the not-found message and returns False.
            If IsNothing(rsMain) = True OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                GetRecord = False
            Else
                FillProperties()
                GetRecord = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(UpdateMode As DataUpdateEnum) As Boolean
        Try

            ' In update mode without an earlier GetRecord, this fresh table has no rows. FillRs
            ' then writes nothing, and the data layer receives an empty table.
            If IsNothing(rsMain) = True Then rsMain = New DataTable()
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Replaces rsMain with the lookup for key 0 and leaves ErrorStr holding the
                ' not-found message when nothing matches. In that case the row added next is row
                ' 0, the one FillRs fills. If the lookup returns Nothing, the next line throws and
                ' the failure is rethrown through LANVOVEXError.
                GetRecord(0)
                rsMain.Rows.Add(rsMain.NewRow())
            End If
            FillRs()
            ' The result is whatever the data layer reports for saving the table.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        GetList = Nothing
        Try

            GetList = objData.GetList

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function

    Public Function GetListWithAcNames() As DataTable
        GetListWithAcNames = Nothing
        Try

            GetListWithAcNames = objData.GetListWithAcNames

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListWithAcNames", gModuleName)
        End Try
    End Function

End Class
