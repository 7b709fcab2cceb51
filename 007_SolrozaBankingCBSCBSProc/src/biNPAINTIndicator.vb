' Loads, edits and saves one parameter row keyed by account type: AcType plus eleven Short reason
' codes, through the diNPAIntIndicator data class. GetRecord pulls the row into rsMain and copies
' it into the properties. The caller then changes the properties and calls InsertUpdateRecord,
' which copies them back into row 0 and passes the table to the data class to save. In LogChanges
' mode every column that differs is first written to change history under one batch number, so the
' row must already be loaded. In Update mode a new row is appended and one history entry names the
' new AcType.
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports System.Transactions


Public Class biNPAINTIndicator
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch block, with the method name, so each rethrown error
    ''' names this class and the failing method.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.biNPAINTIndicator"
    ' Value logged in the authorised slot of the change history of this parameter screen; the
    ' sibling NPA parameter screen (biNPAParameter) logs 1 there.
    Private Const MDL_PARAMETERS As Short = 1

    ''' <summary>
    ''' Backing fields for the public properties; FillProperties and FillRs copy them to and from
    ''' row 0 of rsMain.
    ''' </summary>
    Private mvarAcType As Short
    Private mvarReason1 As Short
    Private mvarReason2 As Short
    Private mvarReason3 As Short
    Private mvarReason4 As Short
    Private mvarReason5 As Short
    Private mvarReason6 As Short
    Private mvarReason7 As Short
    Private mvarReason8 As Short
    Private mvarReason9 As Short
    Private mvarReason10 As Short
    Private mvarReason11 As Short
    ''' <summary>
    ''' Set once per RecordChanges call and passed to every AddChanges call in it, so all column
    ''' changes from one save share one batch number.
    ''' </summary>
    Private iBatchID As Integer
    ''' <summary>
    ''' Set to True whenever RecordChanges finds a column whose stored value differs from its
    ''' property.
    ''' </summary>
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Set by the caller before InsertUpdateRecord. CorrectedOpr fills both operator arguments of
    ''' each history entry. A CorrectedBranchCode of 0 is replaced by 9999, and the field keeps that
    ''' value afterwards.
    ''' </summary>
    Public CorrectedOpr As Integer
    Public CorrectedNode As Integer
    Public CorrectedBranchCode As Integer

    ''' <summary>
    ''' Holds the table returned by the data class between GetRecord and InsertUpdateRecord; every
    ''' fill and compare step reads or writes only Rows(0).
    ''' </summary>
    Private rsMain As DataTable

    Public Property AcType() As Short
        Get
            AcType = mvarAcType
        End Get
        Set(ByVal Value As Short)
            mvarAcType = Value
        End Set
    End Property
    ''' <summary>
    ''' A reason value of 0 means none: FillRs stores it as a database null, and FillProperties
    ''' turns a null back into 0.
    ''' </summary>
    Public Property Reason1() As Short
        Get
            Reason1 = mvarReason1
        End Get
        Set(ByVal Value As Short)
            mvarReason1 = Value
        End Set
    End Property
    Public Property Reason2() As Short
        Get
            Reason2 = mvarReason2
        End Get
        Set(ByVal Value As Short)
            mvarReason2 = Value
        End Set
    End Property
    Public Property Reason3() As Short
        Get
            Reason3 = mvarReason3
        End Get
        Set(ByVal Value As Short)
            mvarReason3 = Value
        End Set
    End Property
    Public Property Reason4() As Short
        Get
            Reason4 = mvarReason4
        End Get
        Set(ByVal Value As Short)
            mvarReason4 = Value
        End Set
    End Property
    Public Property Reason5() As Short
        Get
            Reason5 = mvarReason5
        End Get
        Set(ByVal Value As Short)
            mvarReason5 = Value
        End Set
    End Property
    Public Property Reason6() As Short
        Get
            Reason6 = mvarReason6
        End Get
        Set(ByVal Value As Short)
            mvarReason6 = Value
        End Set
    End Property
    Public Property Reason7() As Short
        Get
            Reason7 = mvarReason7
        End Get
        Set(ByVal Value As Short)
            mvarReason7 = Value
        End Set
    End Property
    Public Property Reason8() As Short
        Get
            Reason8 = mvarReason8
        End Get
        Set(ByVal Value As Short)
            mvarReason8 = Value
        End Set
    End Property
    Public Property Reason9() As Short
        Get
            Reason9 = mvarReason9
        End Get
        Set(ByVal Value As Short)
            mvarReason9 = Value
        End Set
    End Property
    Public Property Reason10() As Short
        Get
            Reason10 = mvarReason10
        End Get
        Set(ByVal Value As Short)
            mvarReason10 = Value
        End Set
    End Property
    Public Property Reason11() As Short
        Get
            Reason11 = mvarReason11
        End Get
        Set(ByVal Value As Short)
            mvarReason11 = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the backing fields, so the table must have at least one row;
    ''' GetRecord calls it only when rows exist.
    ''' </summary>
    Private Sub FillProperties()

        Dim rsDetl As DataTable
        Try

            rsDetl = rsMain

            ' A null column gives 0; otherwise the value is converted to Short. For example, a
            ' null Reason1 column makes Reason1 read 0.
            mvarAcType = IIf(IsDBNull(rsDetl.Rows(0)("AcType")), 0, rsDetl.Rows(0)("AcType"))
            mvarReason1 = IIf(IsDBNull(rsDetl.Rows(0)("Reason1")), 0, rsDetl.Rows(0)("Reason1"))
            mvarReason2 = IIf(IsDBNull(rsDetl.Rows(0)("Reason2")), 0, rsDetl.Rows(0)("Reason2"))
            mvarReason3 = IIf(IsDBNull(rsDetl.Rows(0)("Reason3")), 0, rsDetl.Rows(0)("Reason3"))
            mvarReason4 = IIf(IsDBNull(rsDetl.Rows(0)("Reason4")), 0, rsDetl.Rows(0)("Reason4"))
            mvarReason5 = IIf(IsDBNull(rsDetl.Rows(0)("Reason5")), 0, rsDetl.Rows(0)("Reason5"))
            mvarReason6 = IIf(IsDBNull(rsDetl.Rows(0)("Reason6")), 0, rsDetl.Rows(0)("Reason6"))
            mvarReason7 = IIf(IsDBNull(rsDetl.Rows(0)("Reason7")), 0, rsDetl.Rows(0)("Reason7"))
            mvarReason8 = IIf(IsDBNull(rsDetl.Rows(0)("Reason8")), 0, rsDetl.Rows(0)("Reason8"))
            mvarReason9 = IIf(IsDBNull(rsDetl.Rows(0)("Reason9")), 0, rsDetl.Rows(0)("Reason9"))
            mvarReason10 = IIf(IsDBNull(rsDetl.Rows(0)("Reason10")), 0, rsDetl.Rows(0)("Reason10"))
            mvarReason11 = IIf(IsDBNull(rsDetl.Rows(0)("Reason11")), 0, rsDetl.Rows(0)("Reason11"))

            rsDetl = Nothing

        Catch ex As Exception
            ' Any failure, including a missing column or an empty table, is wrapped with the
            ' method and module names and rethrown.
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties. It writes the backing fields into row 0 of rsMain so that the
    ''' table handed to the data class carries the edited values.
    ''' </summary>
    Private Sub FillRs()

        Dim rsDetl As DataTable
        Try

            rsDetl = rsMain

            ' AcType is written as-is, so 0 is stored as 0, while the reason columns below turn 0
            ' into null.
            rsDetl.Rows(0)("AcType") = IIf(mvarAcType = 0, 0, mvarAcType)
            ' Reason1 = 0 stores a database null and Reason1 = 7 stores 7; FillProperties maps
            ' that null back to 0.
            rsDetl.Rows(0)("Reason1") = IIf(mvarReason1 = 0, DBNull.Value, mvarReason1)
            rsDetl.Rows(0)("Reason2") = IIf(mvarReason2 = 0, DBNull.Value, mvarReason2)
            rsDetl.Rows(0)("Reason3") = IIf(mvarReason3 = 0, DBNull.Value, mvarReason3)
            rsDetl.Rows(0)("Reason4") = IIf(mvarReason4 = 0, DBNull.Value, mvarReason4)
            rsDetl.Rows(0)("Reason5") = IIf(mvarReason5 = 0, DBNull.Value, mvarReason5)
            rsDetl.Rows(0)("Reason6") = IIf(mvarReason6 = 0, DBNull.Value, mvarReason6)
            rsDetl.Rows(0)("Reason7") = IIf(mvarReason7 = 0, DBNull.Value, mvarReason7)
            rsDetl.Rows(0)("Reason8") = IIf(mvarReason8 = 0, DBNull.Value, mvarReason8)
            rsDetl.Rows(0)("Reason9") = IIf(mvarReason9 = 0, DBNull.Value, mvarReason9)
            rsDetl.Rows(0)("Reason10") = IIf(mvarReason10 = 0, DBNull.Value, mvarReason10)
            rsDetl.Rows(0)("Reason11") = IIf(mvarReason11 = 0, DBNull.Value, mvarReason11)

            rsDetl = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the data class returns a non-empty table for pAcType, in which case
    ''' the properties are refreshed from its first row. When it returns False the properties keep
    ''' their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal pAcType As Short, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim objSaving As Solroza.Banking.CBS.CBSData.diNPAIntIndicator
        Dim objException As System.Exception

        objSaving = New Solroza.Banking.CBS.CBSData.diNPAIntIndicator
        Try
            objSaving = New Solroza.Banking.CBS.CBSData.diNPAIntIndicator

            ' rsMain is replaced even when the result is Nothing or empty, so a later
            ' InsertUpdateRecord works on this table.
            rsMain = objSaving.GetRecord(pAcType)

            GetRecord = False

            If Not rsMain Is Nothing Then

                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If

            objSaving = Nothing
            Exit Function

        Catch ex As Exception
            objException = ex
            Throw LANVOVEXError(objException, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Writes the current properties to storage and returns the data class's result. In LogChanges
    ''' mode the existing row must already be loaded into rsMain by GetRecord.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objSaving As Solroza.Banking.CBS.CBSData.diNPAIntIndicator
        Dim objException As System.Exception
        Dim DR As DataRow

        objSaving = New Solroza.Banking.CBS.CBSData.diNPAIntIndicator
        Try
            objSaving = New Solroza.Banking.CBS.CBSData.diNPAIntIndicator
            ' Update mode starts a new record: rsMain is reloaded through GetRecord and a blank
            ' row is appended to it.
            If UpdateMode = DataUpdateEnum.Update Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Update Then
                ' Nothing converts to 0 for the Short parameter, so this loads the data class's
                ' table for AcType 0 into rsMain.
                GetRecord(Nothing)
                DR = rsMain.NewRow
                rsMain.Rows.Add(DR)
            End If
            ' RecordChanges must run before FillRs. Until then row 0 still holds the stored values
            ' it compares against the properties; after FillRs no difference would be found.
            If UpdateMode = DataUpdateEnum.LogChanges Then
                RecordChanges()
            End If
            FillRs()
            ' The data class receives the whole table, with row 0 updated by FillRs.
            InsertUpdateRecord = objSaving.InsertUpdateRecord(rsMain)
            ' Reloads the properties from row 0 after the save, so they match what was written;
            ' for example, a reason set to 0 reads back as 0 after its null round trip.
            FillProperties()
            If UpdateMode = DataUpdateEnum.Update Then
                ' Same default as RecordChanges: a branch code of 0 is logged as 9999.
                If CorrectedBranchCode = 0 Then
                    CorrectedBranchCode = 9999
                End If
                ' In Update mode one history entry is logged for the new AcType, rather than one
                ' per column as in LogChanges mode.
                ADDChangeHistory(CorrectedBranchCode, "iNPAIntIndicator", "AcType", CStr(AcType), "New AcType " & CStr(AcType), AcType, 0, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, AcType, Nothing, Nothing, Nothing)
            End If
            objSaving = Nothing
            Exit Function

        Catch ex As Exception
            objException = ex
            Throw LANVOVEXError(objException, "InsertUpdateRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Returns the data class's list table unchanged. Clearing the local variables in Finally does
    ''' not affect the table already assigned as the result.
    ''' </summary>
    Public Function GetList() As DataTable

        Dim objSaving As Solroza.Banking.CBS.CBSData.diNPAIntIndicator
        Dim rsTemp As New DataTable
        Dim objException As System.Exception

        Try

            objSaving = New Solroza.Banking.CBS.CBSData.diNPAIntIndicator

            rsTemp = objSaving.GetList

            GetList = rsTemp

        Catch ex As Exception
            objException = ex
            Throw LANVOVEXError(objException, "GetList", gModuleName)
        Finally
            rsTemp = Nothing
            objSaving = Nothing
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Compares each stored column in row 0 of rsMain with its property, and adds a change-history
    ''' entry for each difference, holding the old and new values and their descriptions.
    ''' </summary>
    Private Sub RecordChanges()

        Dim WorkingDate As Object
        Dim ObjHistory As bChangeHistory
        Dim objException As System.Exception

        Try

            ' A branch code of 0 becomes 9999 before it is used for the working date and for every
            ' history entry.
            If CorrectedBranchCode = 0 Then
                CorrectedBranchCode = 9999
            End If

            ' Fetched once, so all entries from this call carry the same working date for the
            ' branch.
            WorkingDate = FetchWorkingDate(CorrectedBranchCode)
            ' A new batch number is drawn on every call, even when no column has changed.
            iBatchID = New bRunningNumbers().NextNumber(RunningNumbersEnum.BatchID)
            With rsMain
                ObjHistory = New bChangeHistory
                ' Each column is compared on its own. For example, stored Reason3 = 2 against
                ' property Reason3 = 5 adds one entry, "Old Reason3 : 2" and "New Reason3: 5",
                ' while columns that are equal add nothing. AcType itself is compared as well, and
                ' every entry is keyed by the new AcType.
                If GetShortValue(rsMain.Rows(0)("AcType")) <> AcType Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "AcType", GetShortValue(rsMain.Rows(0)("AcType")), "Old AcType : " & GetShortValue(rsMain.Rows(0)("AcType")), AcType, "New AcType: " & AcType, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason1")) <> Reason1 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason1", GetShortValue(rsMain.Rows(0)("Reason1")), "Old Reason1 : " & GetShortValue(rsMain.Rows(0)("Reason1")), Reason1, "New Reason1: " & Reason1, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason2")) <> Reason2 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason2", GetShortValue(rsMain.Rows(0)("Reason2")), "Old Reason2 : " & GetShortValue(rsMain.Rows(0)("Reason2")), Reason2, "New Reason2: " & Reason2, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason3")) <> Reason3 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason3", GetShortValue(rsMain.Rows(0)("Reason3")), "Old Reason3 : " & GetShortValue(rsMain.Rows(0)("Reason3")), Reason3, "New Reason3: " & Reason3, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason4")) <> Reason4 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason4", GetShortValue(rsMain.Rows(0)("Reason4")), "Old Reason4 : " & GetShortValue(rsMain.Rows(0)("Reason4")), Reason4, "New Reason4: " & Reason4, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason5")) <> Reason5 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason5", GetShortValue(rsMain.Rows(0)("Reason5")), "Old Reason5 : " & GetShortValue(rsMain.Rows(0)("Reason5")), Reason5, "New Reason5: " & Reason5, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason6")) <> Reason6 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason6", GetShortValue(rsMain.Rows(0)("Reason6")), "Old Reason6 : " & GetShortValue(rsMain.Rows(0)("Reason6")), Reason6, "New Reason6: " & Reason6, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason7")) <> Reason7 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason7", GetShortValue(rsMain.Rows(0)("Reason7")), "Old Reason7 : " & GetShortValue(rsMain.Rows(0)("Reason7")), Reason7, "New Reason7: " & Reason7, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason8")) <> Reason8 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason8", GetShortValue(rsMain.Rows(0)("Reason8")), "Old Reason8 : " & GetShortValue(rsMain.Rows(0)("Reason8")), Reason8, "New Reason8: " & Reason8, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason9")) <> Reason9 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason9", GetShortValue(rsMain.Rows(0)("Reason9")), "Old Reason9 : " & GetShortValue(rsMain.Rows(0)("Reason9")), Reason9, "New Reason9: " & Reason9, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason10")) <> Reason10 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason10", GetShortValue(rsMain.Rows(0)("Reason10")), "Old Reason10 : " & GetShortValue(rsMain.Rows(0)("Reason10")), Reason10, "New Reason10: " & Reason10, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
                If GetShortValue(rsMain.Rows(0)("Reason11")) <> Reason11 Then
                    bDataChanged = True
                    ObjHistory.AddChanges(CorrectedBranchCode, iBatchID, "iNPAIntIndicator", "Reason11", GetShortValue(rsMain.Rows(0)("Reason11")), "Old Reason11 : " & GetShortValue(rsMain.Rows(0)("Reason11")), Reason11, "New Reason11: " & Reason11, AcType, 0, WorkingDate, CorrectedOpr, CorrectedOpr, MDL_PARAMETERS, CorrectedNode, DBNull.Value, AcType, Nothing, Nothing, Nothing)
                End If
            End With

            Exit Sub

        Catch ex As Exception
            objException = ex
            Throw LANVOVEXError(objException, "RecordChanges", gModuleName)
        End Try

    End Sub

End Class
