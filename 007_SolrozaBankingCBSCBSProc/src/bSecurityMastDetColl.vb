Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
''' <summary>
''' Holds the detail fields of one pledged security as a 1-based Collection of bSecurityMastDet
''' items. It loads them by security id and, optionally, serial number, and saves them with a
''' history row per changed field and the gold item and weight lines.
''' </summary>
Public Class bSecurityMastDetColl
    Inherits BusinessCommon

    '---------------------------------------------------------------------------------------------
    'This data must be modified for each class module
    '---------------------------------------------------------------------------------------------
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSecurityMastDetColl"
    '---------------------------------------------------------------------------------------------
    Private mcolSecDataColl As Collection
    ''' <summary>
    ''' Staging object: a row is loaded into it and Add copies its values into a new item, so it can
    ''' be reloaded for the next row. It must be set through InitSecDataObj before Add is called,
    ''' because both fill routines leave it as Nothing.
    ''' </summary>
    Public SecDataObj As bSecurityMastDet
    Public InsuranceMasterUpdateList As String
    '*************************************************************************************************************
    Public Sub New()
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : Init The Class Module
        '
        '-----------------------------------------------------------------------------------------------------------

        Try
            mcolSecDataColl = New Collection

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Sub New", gModuleName)

        End Try
    End Sub
    '*************************************************************************************************************
    Public ReadOnly Property Count() As Short
        Get
            ' The Integer count is narrowed to Short, so more than 32767 items raises an
            ' OverflowException.
            Return mcolSecDataColl.Count
        End Get
    End Property
    '*************************************************************************************************************
    Public Sub RemoveContents()
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : Remvoes the contents of the collection to clear the decks
        '
        '-----------------------------------------------------------------------------------------------------------

        Try
            Dim i As Short
            If mcolSecDataColl.Count > 0 Then
                ' Items are removed from the last position down so the positions still to be
                ' removed stay valid.
                For i = mcolSecDataColl.Count To 1 Step -1
                    Call Delete(i)
                Next
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)

        End Try
    End Sub
    '*************************************************************************************************************
    Public Sub GetRecords(ByVal pSecurityId As Integer, Optional ByRef pSerialNumber As Short = 0)
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : This function fills the object and converts the result to a collection
        '          of objects
        '
        '-----------------------------------------------------------------------------------------------------------

        Try
            Dim bSecDataObj As New bSecurityMastDet
            Dim strList As String
            'Call helper function
            If pSerialNumber = 0 Then
                ' A serial number of 0 loads every detail row of the security; any other value
                ' loads only that serial number's rows.
                strList = GetStrings(bSecDataObj.GetList(pSecurityId), "^", "|")
                Call FillCollection(strList)
            Else
                strList = GetStrings(bSecDataObj.GetList_SerialNo(pSecurityId, pSerialNumber), "^", "|")
                Call FillCollectionBySerialNo(strList, pSerialNumber)
            End If

            bSecDataObj = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecords", gModuleName)

        End Try
    End Sub
    '*************************************************************************************************************
    Private Sub FillCollection(ByRef strList As String)
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : This function fills the collection with objects
        '
        '-----------------------------------------------------------------------------------------------------------

        Dim i As Short
        Dim strArray As Object
        Dim strSplit As Object
        ' Each row of the list is SecurityId^SecurityBaseCode^FieldNumber^SerialNumber, and rows
        ' are separated by "|". The loop stops at UBound - 1 because the list ends with "|". For
        ' example, "7^2^1^1|7^2^2^1|" splits into three elements and only elements 0 and 1 are
        ' read. An empty list leaves the collection empty, and non-numeric fields become 0 through
        ' Val. Rows whose GetRecord fails are skipped.
        Try
            'The colection has to be emptied first
            Call RemoveContents()
            'Return if nothing to process
            If strList = "" Then Exit Sub
            'First split the returned string
            strSplit = Split(strList, "|")
            'Create a child object
            Call InitSecDataObj()
            'Loop around to create the collection
            For i = 0 To UBound(strSplit) - 1
                'In String split into array separated by ^
                strArray = Split(CStr(strSplit(i)), "^")
                'Set child object values from return string
                If SecDataObj.GetRecord(CInt(Val(strArray(0))), CShort(Val(strArray(1))), CShort(Val(strArray(2))), CShort(Val(strArray(3)))) Then
                    'A record was retrieved, so add in collection
                    Call Add()
                End If
            Next
            ' Add fails from here on until InitSecDataObj is called again.
            SecDataObj = Nothing  'Clear the object
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try
    End Sub
    ''' <summary>
    ''' Parses the same row format and applies the same rules as FillCollection.
    ''' </summary>
    Private Sub FillCollectionBySerialNo(ByRef strList As String, ByVal pSerialNumber As Short)
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : This function fills the collection with objects
        '
        '-----------------------------------------------------------------------------------------------------------

        Dim i As Short
        Dim strArray As Object
        Dim strSplit As Object
        Try
            'The colection has to be emptied first
            Call RemoveContents()
            'Return if nothing to process
            If strList = "" Then Exit Sub
            'First split the returned string
            strSplit = Split(strList, "|")
            'Create a child object
            Call InitSecDataObj()
            'Loop around to create the collection
            For i = 0 To UBound(strSplit) - 1
                'In String split into array separated by ^
                strArray = Split(CStr(strSplit(i)), "^")
                'Set child object values from return string
                If SecDataObj.GetRecord(CInt(Val(strArray(0))), CShort(Val(strArray(1))), CShort(Val(strArray(2))), CShort(Val(strArray(3)))) Then
                    'A record was retrieved, so add in collection
                    Call Add()
                End If
            Next
            SecDataObj = Nothing  'Clear the object
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillCollectionBySerialNo", gModuleName)

        End Try
    End Sub

    '*************************************************************************************************************
    Public Function Item(ByRef Index As Object) As bSecurityMastDet
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : This function returns the object for access
        '
        '-----------------------------------------------------------------------------------------------------------
        Try
            ' A position above Count returns a new empty object instead of raising. Position 0 or
            ' below still reaches Collection.Item, which raises.
            If Index > mcolSecDataColl.Count Then
                Item = New bSecurityMastDet
            Else
                Item = CType(mcolSecDataColl.Item(Index), bSecurityMastDet)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "Item", gModuleName)

        End Try
    End Function
    '*************************************************************************************************************
    Public Function Delete(ByVal Index As Short) As Boolean
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : Delete a child object from the collection
        'We use the index for deletion, since the object is not storing the key
        'for identification
        '-----------------------------------------------------------------------------------------------------------
        Try
            'Remove from collection
            mcolSecDataColl.Remove(Index)
            'Return success
            Delete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Delete", gModuleName)

        End Try
    End Function
    'Insert or update
    '*************************************************************************************************************
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        '***********************************************************************
        'Purpose:   Updates entire collection. It also ensures that any objects
        '           deleted from the collection are reflected in the database
        'I/P Args:  UpdateMode-add or modify
        '***********************************************************************

        Dim CTR As Short
        Dim SecDataDetObj As bSecurityMastDet
        ' This local shadows the public SecDataObj field, so within this method the name refers to
        ' the data object, not to the staging object.
        Dim SecDataObj As dSecurityMastDet
        Dim SerialNum As Short
        Dim SecDataHist As bSecurityMastDetHistory
        Dim Mode As EnumClass.DataUpdateEnum
        Try
            SecDataDetObj = New bSecurityMastDet
            SecDataObj = New dSecurityMastDet
            For CTR = 1 To mcolSecDataColl.Count()
                If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                    SecDataDetObj = mcolSecDataColl(CTR)
                    ' In add mode one new serial number is fetched for the first item and given to
                    ' every item, so all fields saved in one call share a serial number. The data
                    ' object is cleared after that one call.
                    If CTR = 1 Then ' the data object is initialized only once. So if serial number is null then it is a new record to be added. So it calls the Function to create a serial Number for a given security Code 
                        SerialNum = SecDataObj.GetNextSerialNumber(SecDataDetObj.SecurityId)
                        SecDataObj = Nothing
                    End If
                    ' SecDataDetObj refers to the stored item here, so the item in the collection
                    ' itself gets the new serial number.
                    SecDataDetObj.SerialNumber = SerialNum
                    Mode = EnumClass.DataUpdateEnum.Insert
                ElseIf UpdateMode = EnumClass.DataUpdateEnum.Update Then ' if serial number is not null, It checks if the record already exists. If the record exists it fires a call to update the same
                    ' Loads the stored row for the item's key (id, base code, field number, serial
                    ' number) into SecDataDetObj, which then holds the values from before the
                    ' change.
                    If SecDataDetObj.GetRecord(CInt(mcolSecDataColl(CTR).SecurityId), CShort(mcolSecDataColl(CTR).SecurityBaseCode), CShort(mcolSecDataColl(CTR).FieldNumber), _
                                                                            CShort(mcolSecDataColl(CTR).SerialNumber)) Then
                        ' Each key keeps one history row. If the row exists it is overwritten with
                        ' the prior values; otherwise it is added.
                        SecDataHist = New bSecurityMastDetHistory
                        ' Adding record in History Table 
                        If SecDataHist.GetRecord(CInt(mcolSecDataColl(CTR).SecurityId), CShort(mcolSecDataColl(CTR).SecurityBaseCode), CShort(mcolSecDataColl(CTR).FieldNumber), _
                                                                           CShort(mcolSecDataColl(CTR).SerialNumber)) Then
                            SecDataHist.SecurityId = SecDataDetObj.SecurityId
                            SecDataHist.SecurityBaseCode = SecDataDetObj.SecurityBaseCode
                            SecDataHist.FieldNumber = SecDataDetObj.FieldNumber
                            SecDataHist.SerialNumber = SecDataDetObj.SerialNumber
                            SecDataHist.Caption = SecDataDetObj.Caption
                            SecDataHist.ValueV = SecDataDetObj.ValueV
                            SecDataHist.ValueN = SecDataDetObj.ValueN
                            SecDataHist.ValueD = SecDataDetObj.ValueD
                            Call SecDataHist.InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                        Else
                            SecDataHist.SecurityId = SecDataDetObj.SecurityId
                            SecDataHist.SecurityBaseCode = SecDataDetObj.SecurityBaseCode
                            SecDataHist.FieldNumber = SecDataDetObj.FieldNumber
                            SecDataHist.SerialNumber = SecDataDetObj.SerialNumber
                            SecDataHist.Caption = SecDataDetObj.Caption
                            SecDataHist.ValueV = SecDataDetObj.ValueV
                            SecDataHist.ValueN = SecDataDetObj.ValueN
                            SecDataHist.ValueD = SecDataDetObj.ValueD
                            Call SecDataHist.InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                        End If
                        SecDataHist = Nothing
                        'The record exists, so set update mode
                        Mode = EnumClass.DataUpdateEnum.Update
                        ' The new values are copied in only after the history row has been
                        ' written, so history keeps the old values. Only ValueD, ValueN and ValueV
                        ' come from the collection; Caption and Status stay as stored.
                        SecDataDetObj.ValueD = mcolSecDataColl(CTR).ValueD
                        SecDataDetObj.ValueN = (mcolSecDataColl(CTR).ValueN)
                        SecDataDetObj.ValueV = (mcolSecDataColl(CTR).ValueV)
                    Else
                        'Record does not exist, so set Add mode only
                        Mode = EnumClass.DataUpdateEnum.Insert
                        ' With no stored row, the collection item itself is added with its own
                        ' serial number.
                        SecDataDetObj = mcolSecDataColl(CTR)
                    End If
                End If

                Call SecDataDetObj.InsertUpdateRecord(Mode)

            Next

            ' The gold lines are saved only after every detail row, and only when a gold list was
            ' set.
            If GoldSubDetUpdateList <> "" Then
                Call UpdateInsuranceSlabDtl(UpdateMode)
            End If
            InsertUpdateRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try

    End Function
    '*************************************************************************************************************
    Public Function Add() As Boolean
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : Add contents of current child to the collection
        'This function will need to be copied and modifed for each child in parent
        '-----------------------------------------------------------------------------------------------------------
        Dim Index As Short
        Dim ObjSecMastDet As bSecurityMastDet


        Try
            ObjSecMastDet = New bSecurityMastDet
            ' Keys are the text of Count + 1, or of the next number no item holds.
            Index = NextFreeKey(mcolSecDataColl)
            'Add in collection
            With ObjSecMastDet
                .SecurityId = SecDataObj.SecurityId
                .SerialNumber = SecDataObj.SerialNumber
                .SecurityBaseCode = SecDataObj.SecurityBaseCode
                .FieldNumber = SecDataObj.FieldNumber
                .Caption = SecDataObj.Caption
                .ValueD = SecDataObj.ValueD
                .ValueN = SecDataObj.ValueN
                .ValueV = SecDataObj.ValueV
                .Status = SecDataObj.Status

            End With

            mcolSecDataColl.Add(ObjSecMastDet, CStr(Index))

            Add = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Add", gModuleName)

        End Try
    End Function
    Public Sub InitSecDataObj()
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : Initial the Child Class Object
        '-----------------------------------------------------------------------------------------------------------
        Try
            SecDataObj = New bSecurityMastDet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try
    End Sub

    Private Function UpdateInsuranceMasterDtl(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        '-----------------------------------------------------------------------------------------------------------
        'Purpose : Update Insurance details list 
        '
        '-----------------------------------------------------------------------------------------------------------
        Dim bInsuranceDetailsObj As bInsuranceDetails
        Dim RetVar As Short
        Dim UpdateStr As Object
        Dim strUpdateRecordList As Object
        Dim FlagRecExist As Boolean
        Try
            bInsuranceDetailsObj = New bInsuranceDetails
            strUpdateRecordList = Split(InsuranceMasterUpdateList, "|")

            For RetVar = 0 To UBound(strUpdateRecordList) - 1
                UpdateStr = Split(strUpdateRecordList(RetVar), "^")
                FlagRecExist = False
                'Check if record is modified or added new
                If bInsuranceDetailsObj.GetRecord(Val(UpdateStr(1)), CShort(Val(UpdateStr(2))), CShort(Val(UpdateStr(3))), CShort(Val(UpdateStr(4)))) Then
                    FlagRecExist = True
                End If
                With bInsuranceDetailsObj
                    .BranchCode = UpdateStr(0)
                    .Acno = UpdateStr(1)
                    .LimitNumber = UpdateStr(2)
                    .SecurityCode = UpdateStr(3)
                    .SecuritySrNo = UpdateStr(4)
                    .PolicyNo = UpdateStr(5)
                    .InsCompCode = UpdateStr(6)
                    .AgentCode = UpdateStr(7)
                    .InsuranceDate = UpdateStr(8)
                    .RenewalDate = UpdateStr(9)
                    .InsuranceAmount = Val(UpdateStr(10))
                    .Operator_Renamed = Val(UpdateStr(11))
                    .Status = CShort(Val(UpdateStr(12)))
                    .InsuranceBy = CShort(Val(UpdateStr(13)))
                    .OldSrNo = CShort(Val(UpdateStr(14)))
                    .OldPolicyNo = UpdateStr(15)
                    If FlagRecExist Then
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If

                End With

            Next
            UpdateInsuranceMasterDtl = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateInsuranceMasterDtl", gModuleName)

        End Try

    End Function
    ''' <summary>
    ''' Format SecurityId^SrNo^ItemName^Weight, one line per "|". The list must end with "|" or its
    ''' last line is ignored.
    ''' </summary>
    Public GoldSubDetUpdateList As String
    Private Function UpdateInsuranceSlabDtl(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean

        Dim FlagRecExist As Boolean
        Dim RetVar As Short
        Dim UpdateStr As Object
        Dim strUpdateRecordList As Object


        Dim bgoldSubdetObj As bSecuritySubdetails

        Try
            bgoldSubdetObj = New bSecuritySubdetails
            strUpdateRecordList = Split(GoldSubDetUpdateList, "|")


            For RetVar = 0 To UBound(strUpdateRecordList) - 1
                UpdateStr = Split(strUpdateRecordList(RetVar), "^")


                FlagRecExist = False
                ' Whether a line exists is checked by security id and the line's position in the
                ' list (1, 2, ...), not by the SrNo field. The same object is reused, and each
                ' GetRecord reloads it before the fields are overwritten.
                If bgoldSubdetObj.GetRecord(Val(UpdateStr(0)), RetVar + 1) Then
                    FlagRecExist = True
                End If

                With bgoldSubdetObj
                    ' The values are assigned from text and converted implicitly to the property
                    ' types, so a non-numeric weight raises here.
                    .SecurityId = UpdateStr(0)
                    .SrNo = UpdateStr(1)
                    .ItemName = UpdateStr(2)
                    .Weight = UpdateStr(3)

                    If FlagRecExist Then
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Update)
                    Else
                        .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                    End If


                End With
            Next

            UpdateInsuranceSlabDtl = True

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)

        End Try
    End Function

    
End Class
