#Region "Namespace Inclusion"


Imports System.Data
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums


#End Region

''' <summary>
''' Holds one balance-sheet group row. Edits are logged field by field through RecordChanges, and
''' additions are logged as one history entry.
''' </summary>
Public Class bBalanceSheetGroupMst
    Inherits BusinessCommon

#Region "Private Variables"
    '*************************************************
    'Class Name     bBalanceSheetGroupMst
    'Project Name   CBS
    'Type           Class Module
    'Date Created   Wednesday, February 15, 2006
    'Purpose        This Class Module has two waiys of working
    '               1) Single Moethod : In this the class will handle everything
    '                   from its own.Eg : Insert and retriving the records
    '               2) Collection of records : Here you will have to accept a record set and
    '               then recursively have to call this class to get the records.A method to insert
    '               /update all the records present in the collection class is also present
    '               This will deal with addition of new records, update of all the existing records
    '               and deletion of the selected records
    'ChangeLog      Created
    '*************************************************


    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bBalanceSheetGroupMst"

    Private mvarCode As Long
    Private mvarDescr As String
    Private mvarBalanceSheetType As Integer
    Private mvarIndexID As Long
    Private iBatchID As Integer

    Private bDataChanged As Boolean

    ''' <summary>
    ''' The Corrected fields are set by the caller before saving. They are copied into every
    ''' change-history entry.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer

    ''' <summary>
    ''' A value of 0 is replaced by 9999 before any history is written, and that replacement stays
    ''' on the object.
    ''' </summary>
    Public CorrectedBranchCode As Integer


    ''' <summary>
    ''' Stays Nothing until GetRecord runs or RecordChanges is given a table.
    ''' </summary>
    Private rsMain As DataTable

#End Region

#Region "Public Property Procedures"

    Public Property Code() As Long
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Long)
            mvarCode = Value
        End Set
    End Property

    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property

    Public Property BalanceSheetType() As Integer
        Get
            BalanceSheetType = mvarBalanceSheetType
        End Get
        Set(ByVal Value As Integer)
            mvarBalanceSheetType = Value
        End Set
    End Property

    Public Property IndexID() As Long
        Get
            IndexID = mvarIndexID
        End Get
        Set(ByVal Value As Long)
            mvarIndexID = Value
        End Set
    End Property


#End Region

#Region "Fill Properties"


    Private Sub FillProperties()
        Try
            With rsMain
                Code = IIf(IsDBNull(.Rows(0).Item("Code")), 0, .Rows(0).Item("Code"))
                Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
                BalanceSheetType = IIf(IsDBNull(.Rows(0).Item("BalanceSheetType")), 0, .Rows(0).Item("BalanceSheetType"))
                IndexID = IIf(IsDBNull(.Rows(0).Item("IndexID")), 0, .Rows(0).Item("IndexID"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            With rsMain
                ' 0 and "" are stored as DBNull, and FillProperties turns DBNull back into 0 and
                ' "", so these values round-trip.
                .Rows(0).Item("Code") = IIf(Code = 0, DBNull.Value, Code)
                .Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
                .Rows(0).Item("BalanceSheetType") = IIf(BalanceSheetType = 0, DBNull.Value, BalanceSheetType)
                .Rows(0).Item("IndexID") = IIf(IndexID = 0, DBNull.Value, IndexID)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)

        End Try
    End Sub

#End Region

#Region "GetRecord"

    ''*************************************************
    ''Procedure Name    GetRecord
    ''Project Name      CBS
    ''Returns           Boolean
    ''Purpose           This function accepts a key.
    ''                  It returns the True or False on retrieving the records
    ''Date Created      Wednesday,February 15,2006
    ''*************************************************
    Public Function GetRecord(ByVal pCode As Integer, Optional ByVal sQuery As Object = Nothing) As Boolean

        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst
            rsMain = objDBalanceSheetGroupMst.GetRecord(pCode, "")

            ' Returns False when no row is found, and the properties keep their earlier values.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
            End If
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try

    End Function

#End Region


#Region "Insert Update Record"

#Region "Single Collection"


    ''*************************************************
    ''Procedure Name    : InsertUpdateRecord
    ''Project Name      : CBS
    ''Returns           : Boolean
    ''Parameters        : ByRef UpdateMode as DataUpdateEnum
    ''Purpose           : Inserts a new Record if called in the Add Mode. Updates All the fields
    ''                    of a record if called in the edit mode.
    ''Date Created      : Wednesday,February 15,2006
    '**************************************************
    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean

        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst()
            Dim blnResult As Boolean
            If rsMain Is Nothing Then
                rsMain = New DataTable
                ' Code is a Long narrowed to GetRecord's Integer parameter. A Code above
                ' 2,147,483,647 raises an OverflowException here.
                GetRecord(Code)
            End If


            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                Dim dRow As DataRow
                rsMain.Rows.Clear()
                dRow = rsMain.NewRow
                rsMain.Rows.Add(dRow)
            End If

            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Update Then
                ' This must run before FillRs. RecordChanges compares the row, which still holds
                ' the stored values, with the new property values. After FillRs the two would
                ' match and no change would be logged.
                Call RecordChanges()
            End If

            Call FillRs()

            blnResult = objDBalanceSheetGroupMst.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save. The history entry below uses the
            ' values the row holds at that point, not the ones set before the save.
            Call FillProperties()

            If UpdateMode = Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum.Insert Then
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ' Add mode writes a single "New Code" entry. Field-level entries are written only
                ' in edit mode, through RecordChanges.
                Call ADDChangeHistory(CorrectedBranchCode, "BalancesheetGroupMst", "Code", Code, "New Code " & Code, Code, 0, CorrectedOpr, CorrectedOpr, EnumClass.ActionTypeEnum.DML, CorrectedNode, Code, 0, Nothing, Nothing, 0)
            End If

            objDBalanceSheetGroupMst = Nothing

            Return blnResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try

    End Function

#End Region


#Region "Collection"


    ''*************************************************
    ''Procedure Name    : InsertUpdateRecord
    ''Project Name      : CBS
    ''Returns           : Boolean
    ''Parameters        : ByRef dt as DataTable
    ''Purpose           : Inserts or updates all the records of the table passed.
    ''Date Created      : Wednesday,February 15,2006
    '**************************************************
    Public Function InsertUpdateRecord(ByRef dt As DataTable) As Boolean

        ' This path records no change history.
        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst()
            Dim blnResult As Boolean

            blnResult = objDBalanceSheetGroupMst.InsertUpdateRecord(dt)
            objDBalanceSheetGroupMst = Nothing

            Return blnResult

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try

    End Function


#End Region

#End Region

#Region "GetList"

    ''*************************************************
    ''Procedure Name    GetList
    ''Project Name      CBS
    ''Returns           dataTable
    ''Parameters        ByVal enBSType as EnumClass.BalanceSheetEnum
    ''Purpose           This function returns all the fields of a particular type of
    ''                  BalancesheetGroupMst in a data table
    ''Date Created      Wednesday,February 15,2006
    ''*************************************************
    Public Function GetList(ByVal enBSType As EnumClass.BalanceSheetEnum) As DataTable
        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst
            GetList = objDBalanceSheetGroupMst.GetList(enBSType)
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try
    End Function

#End Region

#Region "GetNextCode"

    ''*************************************************
    ''Procedure Name    GetNextCode
    ''Project Name      CBS
    ''Returns           long
    ''Purpose           This function returns the next code of BalanceSheetGroupMst
    ''Date Created      Wednesday,February 15,2006
    ''*************************************************
    Public Function GetNextCode() As Long
        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst
            GetNextCode = objDBalanceSheetGroupMst.GetNextCode
        Catch ex As Exception

            Throw LANVOVEXError(ex, "GetNextCode", gModuleName)
        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try
    End Function

#End Region

#Region "Balance Sheet Group Delete"

    ''' <summary>
    ''' No change history is recorded for a delete.
    ''' </summary>
    Public Function DeleteGroup(ByVal pGroupCode As Long) As Boolean
        'Following sub deletes a particular group
        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst
            DeleteGroup = objDBalanceSheetGroupMst.DeleteGroup(pGroupCode)
            objDBalanceSheetGroupMst = Nothing
        Catch ex As Exception

            Throw LANVOVEXError(ex, "DeleteGroup", gModuleName)
        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try

    End Function

    ''' <summary>
    ''' No change history is recorded when indexes are removed.
    ''' </summary>
    Public Function RemoveAllIndex(ByVal pGroupCode As Long) As Boolean
        'Following sub deletes all the indexes linked to the group entered

        Dim objDBalanceSheetGroupMst As dBalanceSheetGroupMst
        Try
            objDBalanceSheetGroupMst = New dBalanceSheetGroupMst
            RemoveAllIndex = objDBalanceSheetGroupMst.RemoveAllIndex(pGroupCode)
            objDBalanceSheetGroupMst = Nothing

        Catch ex As Exception

            Throw LANVOVEXError(ex, "RemoveAllIndex", gModuleName)
        Finally
            objDBalanceSheetGroupMst = Nothing
        End Try
    End Function
#End Region


#Region "General Route for Change History"
    ''' <summary>
    ''' Compares every row of rsMain with the same current property values. Any field that differs
    ''' adds an old/new entry, and bDataChanged is set. Nothing in this class clears bDataChanged.
    ''' </summary>
    Public Sub RecordChanges(Optional ByVal rsTmp As DataTable = Nothing)
        'Routine to record changes
        Dim dt As Object
        Dim objChangeHistory As bChangeHistory


        Try
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If
            ' The branch working date becomes the change date. A single batch ID is drawn per
            ' call, so all entries from one call share it.
            dt = FetchWorkingDate(CorrectedBranchCode)

            'Populate Batch Number
            iBatchID = (New bRunningNumbers).NextNumber(EnumClass.RunningNumbersEnum.ChangeHistoryBatchID)

            ' rsTmp replaces rsMain for good, so a later FillRs writes into the passed table.
            If rsTmp IsNot Nothing Then rsMain = rsTmp
            Dim rw As DataRow
            For Each rw In rsMain.Rows
                ' A new history object is created for each row. All of its entries are keyed on
                ' the current Code.
                objChangeHistory = New bChangeHistory
                'Code
                If GetIntegerValue(rw.Item("Code")) <> Code Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetGroupMst", "Code", GetIntegerValue(rw.Item("Code")), "Old Code : " & GetIntegerValue(rw.Item("Code")), Code, "New Code: " & Code, _
                  Code, 0, dt, CorrectedOpr, CorrectedOpr, EnumClass.ActionTypeEnum.DML, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                'Descr
                If rw("Descr").ToString.Trim <> (Descr & "").Trim Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetGroupMst", "Descr", rw("Descr").ToString.Trim, "Old Descr : " & rw("Descr").ToString.Trim, (Descr & "").Trim, "New Descr: " & (Descr & "").Trim, _
                  Code, 0, dt, CorrectedOpr, CorrectedOpr, EnumClass.ActionTypeEnum.DML, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                'BalanceSheetType
                If GetIntegerValue(rw.Item("BalanceSheetType")) <> BalanceSheetType Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetGroupMst", "BalanceSheetType", GetIntegerValue(rw.Item("BalanceSheetType")), "Old BalanceSheetType : " & GetIntegerValue(rw.Item("BalanceSheetType")), BalanceSheetType, "New BalanceSheetType: " & BalanceSheetType, _
                  Code, 0, dt, CorrectedOpr, CorrectedOpr, EnumClass.ActionTypeEnum.DML, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If

                'IndexID
                If GetIntegerValue(rw.Item("IndexID")) <> IndexID Then
                    bDataChanged = True
                    objChangeHistory.AddChanges(CorrectedBranchCode, iBatchID, "BalancesheetGroupMst", "IndexID", GetIntegerValue(rw.Item("IndexID")), "Old IndexID : " & GetIntegerValue(rw.Item("IndexID")), IndexID, "New IndexID: " & IndexID, _
                  Code, 0, dt, CorrectedOpr, CorrectedOpr, EnumClass.ActionTypeEnum.DML, CorrectedNode, System.DBNull.Value, Code, 0, Nothing, Nothing)
                End If


            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try


    End Sub

#End Region


End Class
