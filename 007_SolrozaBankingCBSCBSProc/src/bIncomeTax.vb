' Loads one income tax record into properties, and writes property values back through the data
' layer, logging field changes first when editing. GetRecord asks CBSData.dIncomeTax for the row,
' keeps the returned table in rsMain and copies row 0 into the properties. InsertUpdateRecord
' later sends the same table back to the data layer. When AddEdit is Modify, RecordChanges
' compares the row's loaded values with the properties before FillRs overwrites row 0. So
' GetRecord must run before an edit is saved, or no old values exist to compare against.
Imports Solroza.Banking.CBS.Enums.EnumClass
Public Class bIncomeTax
    Inherits BusinessCommon

    ''' <summary>
    ''' Module name passed to LANVOVEXError in every handler, so wrapped errors carry this class as
    ''' their source.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIncomeTax"
    Private mvarCode As Short
    Public Property Code() As Short
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Short)
            mvarCode = Value
        End Set
    End Property
    Private mvarDescr As String
    Public Property Descr() As String
        Get
            Descr = mvarDescr
        End Get
        Set(ByVal Value As String)
            mvarDescr = Value
        End Set
    End Property
    Private mvarLimit As Decimal
    Public Property Limit() As Decimal
        Get
            Limit = mvarLimit
        End Get
        Set(ByVal Value As Decimal)
            mvarLimit = Value

        End Set
    End Property
    Private mvarMember As Short
    Public Property Member() As Short
        Get
            Member = mvarMember
        End Get
        Set(ByVal Value As Short)
            mvarMember = Value
        End Set
    End Property
    Private mvarRate As Decimal
    Public Property Rate_Renamed() As Decimal
        Get
            Rate_Renamed = mvarRate

        End Get
        Set(ByVal Value As Decimal)

            mvarRate = Value
        End Set
    End Property
    Private mvarFormType As Short
    Public Property FormType() As Short
        Get
            FormType = mvarFormType
        End Get
        Set(ByVal Value As Short)
            mvarFormType = Value
        End Set
    End Property
    ''' <summary>
    ''' Set by RecordChanges to a fresh change-history batch number, which every change entry of one
    ''' save shares.
    ''' </summary>
    Public iBatchID As Integer
    ''' <summary>
    ''' Passed as the operator of each change entry; the caller sets it before saving.
    ''' </summary>
    Public LastCorrectionOpr As Integer
    Private bDataChanged As Boolean
    ''' <summary>
    ''' Table last returned by the data layer; row 0 is the working row that every fill and compare
    ''' method reads or writes.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Only the Modify value makes InsertUpdateRecord log field changes before saving.
    ''' </summary>
    Public AddEdit As AcAddEditEnum
    Private dr As DataRow

    ''' <summary>
    ''' Database nulls become 0 or an empty string, so the properties never hold DBNull.
    ''' </summary>
    Private Sub FillProperties()

        Try
            Code = IIf(IsDBNull(rsMain.Rows(0).Item("code")), 0, rsMain.Rows(0).Item("code"))
            Descr = IIf(IsDBNull(rsMain.Rows(0).Item("descr")), "", rsMain.Rows(0).Item("descr"))
            Limit = IIf(IsDBNull(rsMain.Rows(0).Item("Limit")), 0, rsMain.Rows(0).Item("Limit"))
            Rate_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Rate")), 0, rsMain.Rows(0).Item("Rate"))
            Member = IIf(IsDBNull(rsMain.Rows(0).Item("member")), 0, rsMain.Rows(0).Item("member"))
            FormType = IIf(IsDBNull(rsMain.Rows(0).Item("FormType")), 0, rsMain.Rows(0).Item("FormType"))


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: an empty Descr and a zero Limit or Rate are stored as DBNull,
    ''' while Member and FormType store 0 either way. For example, Limit 0 is written as DBNull and
    ''' reads back as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            dr = rsMain.Rows(0)

            dr.Item("code") = Code
            dr.Item("descr") = IIf(Descr = "", DBNull.Value, Descr)
            dr.Item("Limit") = IIf(Limit = 0, DBNull.Value, Limit)
            dr.Item("Rate") = IIf(Rate_Renamed = 0, DBNull.Value, Rate_Renamed)
            dr.Item("Member") = IIf(Member = 0, 0, Member)
            dr.Item("FormType") = IIf(FormType = 0, 0, FormType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the data layer finds a row. Otherwise it returns False and leaves the
    ''' properties untouched, though rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal TaxCode As Short) As Boolean
        Try

            Dim datIncomeTax As New CBSData.dIncomeTax
            rsMain = datIncomeTax.GetRecord(TaxCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True


            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Try

            Dim datIncomeTax As New CBSData.dIncomeTax
            ' With no table loaded, or on insert, a table is fetched with code 0 and a new row is
            ' appended to it before being filled.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(0)
                dr = rsMain.NewRow

                rsMain.Rows.Add(dr)
            End If
            ' Must run before FillRs, because RecordChanges reads the old values from row 0, which
            ' FillRs then overwrites.
            If AddEdit = AcAddEditEnum.Modify Then RecordChanges()

            FillRs()
            ' The result is whatever the data layer returns for saving the whole table.
            InsertUpdateRecord = datIncomeTax.InsertUpdateRecord(rsMain)

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' The default of 0 is passed through to the data layer unchanged.
    ''' </summary>
    Public Function GetList(Optional ByVal pFormType As Short = 0) As DataTable
        Try
            Dim datIncomeTax As New CBSData.dIncomeTax
            GetList = datIncomeTax.GetList(pFormType)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Each call takes the next number from the ChangeHistoryBatchID series, so calling it twice
    ''' consumes two numbers.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer
        Dim busRunningNumbers As New bRunningNumbers

        Try
            GetCorrectionBatchID = busRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", g_modName)
        End Try
    End Function
    Private Sub RecordChanges()
        '*****************************************************************************************
        'Purpose: Records changes to income tax details
        '*****************************************************************************************
        Dim lCorrectionLogNo As Short
        Dim lCorrectionID As Short
        Dim dWorkingDate As Object

        Dim busChangeHistory As bChangeHistory
        Dim lngCode As Short
        Dim strDescr As String
        Dim strLimit As Decimal
        Dim lngMember As Short
        Dim strRate As Decimal
        Dim lngFormtype As Short
        Dim lngAccountId As Short

        Try


            ' Every change entry gets the fixed correction ID 9999 and log number 1, and that ID
            ' also selects the working date.
            lCorrectionID = 9999
            lCorrectionLogNo = 1

            dWorkingDate = FetchWorkingDate(lCorrectionID)

            ' Fetched once per save, before any comparison, so a batch number is consumed even
            ' when no field differs.
            iBatchID = GetCorrectionBatchID()

            With rsMain
                ' Old values use the same null defaults as FillProperties. A null column and a
                ' zero or empty property therefore compare equal and log nothing; for example, a
                ' DBNull Limit against a Limit of 0 gives 0 <> 0, which is False.
                lngCode = IIf(IsDBNull(rsMain.Rows(0).Item("code")), 0, rsMain.Rows(0).Item("code"))

                strDescr = IIf(IsDBNull(rsMain.Rows(0).Item("descr")), "", rsMain.Rows(0).Item("descr"))

                strLimit = IIf(IsDBNull(rsMain.Rows(0).Item("Limit")), 0, rsMain.Rows(0).Item("Limit"))

                strRate = IIf(IsDBNull(rsMain.Rows(0).Item("Rate")), 0, rsMain.Rows(0).Item("Rate"))

                lngMember = IIf(IsDBNull(rsMain.Rows(0).Item("member")), 0, rsMain.Rows(0).Item("member"))

                lngFormtype = IIf(IsDBNull(rsMain.Rows(0).Item("FormType")), 0, rsMain.Rows(0).Item("FormType"))

                busChangeHistory = New bChangeHistory

                ' Each differing field adds one entry with the raw old and new values plus
                ' labelled text, keyed by the new Code. lngAccountId is never assigned, so 0 is
                ' passed.
                If lngCode <> Code Then
                    bDataChanged = True
                    busChangeHistory.AddChanges(lCorrectionID, iBatchID, "IncomeTax", "Code", lngCode & "", "Old Code: " & lngCode, Code & "", _
                                                   "New Code: " & Code, Code, 0, dWorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lngAccountId, 0, Val(lCorrectionLogNo))
                End If

                ' Compared after trimming, so "Tax " against "Tax" logs no change.
                If strDescr.Trim <> Descr.Trim Then
                    bDataChanged = True
                    busChangeHistory.AddChanges(lCorrectionID, iBatchID, "IncomeTax", "Descr", strDescr, "Old Descr : " & strDescr, Descr, _
                                                     "New Descr : " & Descr, Code, 0, dWorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lngAccountId, 0, Val(lCorrectionLogNo))
                End If

                If strLimit <> Limit Then
                    bDataChanged = True
                    busChangeHistory.AddChanges(lCorrectionID, iBatchID, "IncomeTax", "Limit", CStr(strLimit), "Old Limit : " & strLimit, CStr(Limit), _
                                                     "New Limit : " & Limit, Code, 0, dWorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lngAccountId, 0, Val(lCorrectionLogNo))
                End If

                If strRate <> Rate_Renamed Then
                    bDataChanged = True
                    busChangeHistory.AddChanges(lCorrectionID, iBatchID, "IncomeTax", "Rate", CStr(strRate), "Old Rate : " & strRate, CStr(Rate_Renamed), _
                                                     "New Rate : " & Rate_Renamed, Code, 0, dWorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lngAccountId, 0, Val(lCorrectionLogNo))
                End If


                If lngMember <> Member Then
                    bDataChanged = True
                    busChangeHistory.AddChanges(lCorrectionID, iBatchID, "IncomeTax", "Member", CStr(lngMember), "Old Member : " & lngMember, CStr(Member), _
                                                     "New Member : " & Member, Code, 0, dWorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lngAccountId, 0, Val(lCorrectionLogNo))
                End If


                ' FormType is the last field checked; fields that are all equal add no entries,
                ' but the batch number above is still used up.
                If lngFormtype <> FormType Then
                    bDataChanged = True
                    busChangeHistory.AddChanges(lCorrectionID, iBatchID, "IncomeTax", "FormType", CStr(lngFormtype), "Old FormType : " & lngFormtype, CStr(FormType), _
                                                     "New FormType : " & FormType, Code, 0, dWorkingDate, LastCorrectionOpr, 0, 0, 0, DBNull.Value, lngAccountId, 0, Val(lCorrectionLogNo))
                End If

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", g_modName)
        End Try


    End Sub
End Class
