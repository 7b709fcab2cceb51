Imports Solroza.Banking.CBS.Enums
''' <summary>
''' Holds the collateral detail entries of one credit line as a 1-based VB Collection, keyed by
''' a number that no other held item uses. SecDataObj is the staging object that Add
''' copies from.
''' </summary>
Public Class bCustomerSecDataColl
    Inherits BusinessCommon
    ' ** module level constants
    '    *** private constants
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustoemerSecurityColl"

    ' ** module level variables / objects
    '    *** private variables / objects
    Private mcolSecDataColl As Collection

    '    *** public objects
    Public SecDataObj As New bCustomerSecurityData

    '***********************************************************
    '** *** class procedures and functions ***
    '***********************************************************

    ''' <summary>
    ''' Constructor : Initialise the class object
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub Class_Initialize_Renamed()
        ' The collection must exist before any other member runs, because none of them check
        ' it for Nothing.
        mcolSecDataColl = New Collection
    End Sub

    ''' <summary>
    ''' Constructor : Initialise the class object
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New()
        Class_Initialize_Renamed()
    End Sub

    ''' <summary>
    ''' Get the collection property total number of items in collection
    ''' </summary>
    ''' <returns>collection.count</returns>
    ''' <remarks>Returns the count property of collection object 
    ''' </remarks>
    Public ReadOnly Property Count() As Short
        Get
            ' The Integer count is narrowed to Short, so more than 32767 items would overflow
            ' here.
            Return mcolSecDataColl.Count
        End Get
    End Property

    ''' <summary>
    ''' Perform the item function of collection class
    ''' </summary>
    ''' <param name="Index">Object to be retrieved</param>
    ''' <returns>if index is greater than count then returns a new object else the appropriate object</returns>
    ''' <remarks>Returns the object by index</remarks>
    Public Function Item(ByRef Index As Object) As bCustomerSecurityData
        ' An index past the end gives an empty object rather than an error. Zero or a negative
        ' index still goes to the Collection and throws.
        If Index > mcolSecDataColl.Count Then
            Return New bCustomerSecurityData
        Else
            Return CType(mcolSecDataColl.Item(Index), bCustomerSecurityData)
        End If
    End Function

    ''' <summary>
    ''' Perform the remove function of collection class
    ''' </summary>
    ''' <param name="Index">Object Index to be removed</param>
    ''' <returns>true</returns>
    ''' <remarks>remove the object </remarks>
    Public Function Delete(ByVal Index As Short) As Boolean
        ' Remove by position shifts every later item down by one. That is why RemoveContents
        ' deletes from the end.
        mcolSecDataColl.Remove(Index)
        Delete = True
    End Function

    ''' <summary>
    ''' update the current information in the flexigrid into the database
    ''' </summary>
    ''' <param name="UpdateMode"></param>
    ''' <returns>true</returns>
    ''' <remarks>
    ''' call the insert record
    ''' </remarks>
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim iCtrIndex As Short
        Dim iSerialNumber As Short
        Dim I_BUSINESSObj As New bCustomerSecurityData
        Dim I_BUSINESSDataObj As New CBSData.dCustomerSecurityData
        Try
            '------------------------------------------------------------------------------------
            'Insert Business Data
            '------------------------------------------------------------------------------------
            I_BUSINESSObj = New bCustomerSecurityData
            I_BUSINESSDataObj = New CBSData.dCustomerSecurityData
            ' An empty collection saves nothing and still returns True.
            For iCtrIndex = 1 To mcolSecDataColl.Count
                If CType(UpdateMode, Enums.EnumClass.DataUpdateEnum) = EnumClass.DataUpdateEnum.Insert Then
                    I_BUSINESSObj = CType(mcolSecDataColl.Item(iCtrIndex), bCustomerSecurityData)
                    If iCtrIndex = 1 Then
                        ' The next serial number is fetched once, from the first item's
                        ' customer and credit line. Every item then gets that same number, so
                        ' all fields are saved as one entry. For example, if the stored
                        ' maximum gives 4, every field is saved under serial 4.
                        iSerialNumber = CType(I_BUSINESSDataObj.GetNextSerialNumber(I_BUSINESSObj.CustNo, I_BUSINESSObj.SecurityCrLineNo), Short)
                        ' The data object is released here, so only the first pass may use it.
                        I_BUSINESSDataObj = Nothing
                    End If
                    I_BUSINESSObj.SerialNumber = iSerialNumber
                ElseIf CType(UpdateMode, Enums.EnumClass.DataUpdateEnum) = EnumClass.DataUpdateEnum.Update Then
                    ' The stored record is reloaded by its full key, and only the three values
                    ' are copied onto it. The other stored columns keep their database values.
                    If I_BUSINESSObj.GetRecord(CType(mcolSecDataColl.Item(iCtrIndex).CustNo, Integer), CType(mcolSecDataColl.Item(iCtrIndex).SecurityCrLineNo, Short), CType(mcolSecDataColl.Item(iCtrIndex).SerialNumber, Short), CType(mcolSecDataColl.Item(iCtrIndex).FieldNumber, Short)) Then
                        I_BUSINESSObj.ValueD = mcolSecDataColl.Item(iCtrIndex).ValueD
                        I_BUSINESSObj.ValueN = CType(mcolSecDataColl.Item(iCtrIndex).ValueN, Decimal)
                        I_BUSINESSObj.ValueV = CType(mcolSecDataColl.Item(iCtrIndex).ValueV, String)
                    End If
                End If
                ' Runs for every item in every mode, after the mode-specific preparation
                ' above.
                I_BUSINESSObj.InsertUpdateRecord(UpdateMode)
            Next
            '------------------------------------------------------------------------------------
            InsertUpdateRecord = True
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Add the iteam to the collectiom for grid control
    ''' </summary>
    ''' <returns>true or exception</returns>
    ''' <remarks>adds the item and values to collection object</remarks>
    Public Function Add() As Boolean
        Dim iCtrIndex As Short
        Dim I_SecurityObj As bCustomerSecurityData
        Try
            I_SecurityObj = New bCustomerSecurityData
            ' The key starts at the current count plus one, for example "3" when two items are
            ' held, and moves up past any key that is already in use.
            iCtrIndex = CType(NextFreeKey(mcolSecDataColl), Short)
            With I_SecurityObj
                '------------------------------------------
                .CustNo = SecDataObj.CustNo
                .BranchCode = SecDataObj.BranchCode
                .SecurityCrLineNo = SecDataObj.SecurityCrLineNo
                .SerialNumber = SecDataObj.SerialNumber
                .SecurityBaseCode = SecDataObj.SecurityBaseCode
                .SecurityCode = SecDataObj.SecurityCode
                .FieldNumber = SecDataObj.FieldNumber
                .Caption = SecDataObj.Caption
                .ValueD = SecDataObj.ValueD
                .ValueN = SecDataObj.ValueN
                .ValueV = SecDataObj.ValueV
                .Status = SecDataObj.Status
                .SecurityType = SecDataObj.SecurityType
            End With
            Call mcolSecDataColl.Add(I_SecurityObj, CStr(iCtrIndex))
            Add = True
            I_SecurityObj = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Destructors Perform the closing activities
    ''' </summary>
    ''' <remarks>Removes the contents of the collection</remarks>
    Private Sub Class_Terminate_Renamed()
        RemoveContents()
    End Sub

    ''' <summary>
    ''' procedure to grid info from local object
    ''' </summary>
    ''' <param name="pCustNo"></param>
    ''' <param name="pSecCrLineNo"></param>
    ''' <param name="pSerialNumber"></param>
    ''' <remarks>
    ''' read info from local object and call new procedure to add to collection
    ''' </remarks>
    Public Sub GetRecords(ByVal pCustNo As Integer, ByVal pSecCrLineNo As Short, Optional ByRef pSerialNumber As Short = 0)

        Dim I_SecurityObj As New bCustomerSecurityData
        Dim StrList As String
        Try
            I_SecurityObj = New bCustomerSecurityData
            ' A serial number of 0 means all serial numbers of the credit line are loaded.
            If pSerialNumber = 0 Then
                StrList = GetStrings(I_SecurityObj.GetList(pCustNo, pSecCrLineNo), "^", "|")
                FillCollection(StrList)
            Else
                StrList = GetStrings(I_SecurityObj.GetList_SerialNo(pCustNo, pSecCrLineNo, pSerialNumber), "^", "|")
                FillCollectionBySerialNo(StrList, pSerialNumber)
            End If
            I_SecurityObj = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecords", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' split the objects to be added to the collection
    ''' </summary>
    ''' <param name="strList"></param>
    ''' <remarks>
    ''' the object values are splited and added to the collection object
    ''' </remarks>
    Private Sub FillCollection(ByRef strList As String)
        Dim I As Short
        Dim arrVal As Object
        Dim arrFields As Object
        Try
            ' Any earlier contents are cleared first, so each load replaces the collection
            ' rather than adding to it.
            RemoveContents()

            ' With an empty list the method exits before SecDataObj is reset, so it keeps its
            ' current value.
            If strList = "" Then Exit Sub
            '    ' Split the string at the rows level
            arrFields = Split(strList, "|")

            'Batch Customers Screen Changes
            '----------------------------------
            InitSecDataObj()
            '======================================
            For I = 0 To UBound(arrFields)
                ' Fields in each row are, in order: customer number, credit line number,
                ' serial number, field number. Val gives 0 for a non-numeric part.
                arrVal = Split(arrFields(I), "^")    ' values for each field
                ' load the temporary property with values 
                ' from the current field of the field array.
                With SecDataObj
                    ' Only rows whose record loads are added; each one is copied from
                    ' SecDataObj by Add.
                    If .GetRecord(CType(Val(arrVal(0)), Integer), CType(Val(arrVal(1)), Short), CType(Val(arrVal(2)), Short), CType(Val(arrVal(3)), Short)) Then
                        Me.Add()
                    End If
                End With
            Next I
            ' After a non-empty load SecDataObj is Nothing, so InitSecDataObj must be called
            ' before the next Add.
            SecDataObj = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' split and add each element in the string to the collection object
    ''' </summary>
    ''' <param name="strList">string to add in the collection object</param>
    ''' <param name="pSerialNumber">Serial number of the records to be read</param>
    ''' <remarks>
    ''' split the individual objects and add to the collection object
    ''' </remarks>
    Private Sub FillCollectionBySerialNo(ByRef strList As String, ByVal pSerialNumber As Short)

        Dim I As Short
        Dim arrVal As Object
        Dim arrFields As Object
        Try
            RemoveContents()

            If strList = "" Then Exit Sub
            '    ' Split the string at the rows level
            arrFields = Split(strList, "|")

            'Batch Customers Screen Changes
            '----------------------------------
            InitSecDataObj()
            '======================================
            For I = 0 To UBound(arrFields)
                arrVal = Split(arrFields(I), "^")    ' values for each field
                ' load the temporary property with values 
                ' from the current field of the field array.
                With SecDataObj
                    ' This list carries no serial number, so element 2 is the field number and
                    ' the serial comes from the caller.
                    If .GetRecord(CType(Val(arrVal(0)), Integer), CType(Val(arrVal(1)), Short), pSerialNumber, CType(Val(arrVal(2)), Short)) Then
                        Me.Add()
                    End If
                End With
            Next I
            SecDataObj = Nothing
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "FillCollectionBySerialNo", g_modName)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes the contents of the collection..
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub RemoveContents()
        Try
            If mcolSecDataColl.Count > 0 Then
                ' Deletes from the last position down, so every index stays valid while items
                ' shift.
                For iCtrIndex As Short = CType(mcolSecDataColl.Count, Short) To 1 Step -1
                    Me.Delete(iCtrIndex)
                Next
            End If
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "RemoveContents", g_modName)
        End Try

    End Sub

    '=========================================================
    'Subhead : Batch Customers screen changes
    '=====================================================================
    Public Sub InitSecDataObj()
        SecDataObj = New bCustomerSecurityData
    End Sub

End Class
