' Holds one caption definition for a security base code and moves it between its properties and a
' DataTable. The fields include field number, caption, data and input types, length and value
' limits, mandatory flag, variable name, tab index and group. GetRecord loads a row through
' dSecurityCaption and copies it into the properties with FillProperties. InsertUpdateRecord
' copies the properties back into the table with FillRs and hands the table to dSecurityCaption to
' save. rsMain is the state these steps share. The list and lookup functions pass straight through
' to dSecurityCaption and leave rsMain and the properties untouched.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass

Public Class bSecurityCaption

    Private mvarSecurityBaseCode As Short
    Private mvarFieldNumber As Short
    Private mvarCaption As String
    Private mvarDataType As Short
    Private mvarInputType As Short
    Private mvarDataFetchFunction As String
    Private mvarMaxLength As Short
    Private mvarMinValue As Decimal
    Private mvarMaxvalue As Decimal
    Private mvarMandatory As Short
    Private mvarVariableName As String
    Private mvarTabIndex As Short
    Private mvarGroupName As String
    ''' <summary>
    ''' Holds the table last returned by GetRecord or built by InsertUpdateRecord. FillProperties
    ''' and FillRs touch only its first row, so it must hold at least one row before either runs, or
    ''' Rows(0) throws.
    ''' </summary>
    Private rsMain As New DataTable

    Const g_modName As String = "iCBSProc.bSecurityCaption"

#Region "Property Procedures"
    ''' <summary>
    ''' Every property is a plain accessor over its backing field with no validation. The only
    ''' limits are the Short and Decimal types themselves.
    ''' </summary>
    Public Property SecurityBaseCode() As Short
        Get
            SecurityBaseCode = mvarSecurityBaseCode
        End Get
        Set(ByVal Value As Short)
            mvarSecurityBaseCode = Value
        End Set
    End Property
    Public Property FieldNumber() As Short
        Get
            FieldNumber = mvarFieldNumber
        End Get
        Set(ByVal Value As Short)

            mvarFieldNumber = Value
        End Set
    End Property
    Public Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property
    Public Property DataType() As Short
        Get
            DataType = mvarDataType
        End Get
        Set(ByVal Value As Short)
            mvarDataType = Value
        End Set
    End Property
    Public Property InputType() As Short
        Get
            InputType = mvarInputType
        End Get
        Set(ByVal Value As Short)
            mvarInputType = Value
        End Set
    End Property
    Public Property DataFetchFunction() As String
        Get
            DataFetchFunction = mvarDataFetchFunction
        End Get
        Set(ByVal Value As String)
            mvarDataFetchFunction = Value
        End Set
    End Property
    Public Property MaxLength() As Short
        Get
            MaxLength = mvarMaxLength
        End Get
        Set(ByVal Value As Short)
            mvarMaxLength = Value
        End Set
    End Property
    Public Property MinValue() As Decimal
        Get
            MinValue = mvarMinValue
        End Get
        Set(ByVal Value As Decimal)
            mvarMinValue = Value
        End Set
    End Property
    Public Property Maxvalue() As Decimal
        Get
            Maxvalue = mvarMaxvalue
        End Get
        Set(ByVal Value As Decimal)
            mvarMaxvalue = Value
        End Set
    End Property
    Public Property Mandatory() As Short
        Get
            Mandatory = mvarMandatory
        End Get
        Set(ByVal Value As Short)
            mvarMandatory = Value
        End Set
    End Property
    Public Property VariableName() As String
        Get
            VariableName = mvarVariableName
        End Get
        Set(ByVal Value As String)
            mvarVariableName = Value
        End Set
    End Property
    Public Property TabIndex() As Short
        Get
            TabIndex = mvarTabIndex
        End Get
        Set(ByVal Value As Short)
            mvarTabIndex = Value
        End Set
    End Property
    Public Property GroupName() As String
        Get
            GroupName = mvarGroupName
        End Get
        Set(ByVal Value As String)
            mvarGroupName = Value
        End Set
    End Property

#End Region
    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0 or "". With Option Strict Off, each
    ''' Object value is converted to the property type at run time, so a stored number outside the
    ''' Short range throws here. IIf evaluates both branches, so each column is read whether or not
    ''' it is null.
    ''' </summary>
    Private Sub FillProperties()
        With rsMain
            SecurityBaseCode = IIf(IsDBNull(.Rows(0)("SecurityBaseCode")), 0, .Rows(0)("SecurityBaseCode"))
            FieldNumber = IIf(IsDBNull(.Rows(0)("FieldNumber")), 0, .Rows(0)("FieldNumber"))
            Caption = IIf(IsDBNull(.Rows(0)("Caption")), "", .Rows(0)("Caption"))
            DataType = IIf(IsDBNull(.Rows(0)("DataType")), 0, .Rows(0)("DataType"))
            InputType = IIf(IsDBNull(.Rows(0)("InputType")), 0, .Rows(0)("InputType"))
            DataFetchFunction = IIf(IsDBNull(.Rows(0)("DataFetchFunction")), "", .Rows(0)("DataFetchFunction"))
            MaxLength = IIf(IsDBNull(.Rows(0)("MaxLength")), 0, .Rows(0)("MaxLength"))
            MinValue = IIf(IsDBNull(.Rows(0)("MinValue")), 0, .Rows(0)("MinValue"))
            Maxvalue = IIf(IsDBNull(.Rows(0)("Maxvalue")), 0, .Rows(0)("Maxvalue"))
            Mandatory = IIf(IsDBNull(.Rows(0)("Mandatory")), 0, .Rows(0)("Mandatory"))
            VariableName = IIf(IsDBNull(.Rows(0)("VariableName")), "", .Rows(0)("VariableName"))
            TabIndex = IIf(IsDBNull(.Rows(0)("TabIndex")), 0, .Rows(0)("TabIndex"))
            GroupName = IIf(IsDBNull(.Rows(0)("GroupName")), "", .Rows(0)("GroupName"))
        End With
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties: a 0 or "" property is written as DBNull. A stored 0 therefore
    ''' cannot be kept. For example, a MinValue of 0 in the row is read as 0 and then written back
    ''' as NULL. A NULL Caption is read as "" and written back as NULL.
    ''' </summary>
    Private Sub FillRs()
        With rsMain
            .Rows(0)("SecurityBaseCode") = IIf(SecurityBaseCode = 0, DBNull.Value, SecurityBaseCode)
            .Rows(0)("FieldNumber") = IIf(FieldNumber = 0, DBNull.Value, FieldNumber)
            .Rows(0)("Caption") = IIf(Caption = "", DBNull.Value, Caption)
            .Rows(0)("DataType") = IIf(DataType = 0, DBNull.Value, DataType)
            .Rows(0)("InputType") = IIf(InputType = 0, DBNull.Value, InputType)
            .Rows(0)("DataFetchFunction") = IIf(DataFetchFunction = "", DBNull.Value, DataFetchFunction)
            .Rows(0)("MaxLength") = IIf(MaxLength = 0, DBNull.Value, MaxLength)
            .Rows(0)("MinValue") = IIf(MinValue = 0, DBNull.Value, MinValue)
            .Rows(0)("Maxvalue") = IIf(Maxvalue = 0, DBNull.Value, Maxvalue)
            .Rows(0)("Mandatory") = IIf(Mandatory = 0, DBNull.Value, Mandatory)
            .Rows(0)("VariableName") = IIf(VariableName = "", DBNull.Value, VariableName)
            .Rows(0)("TabIndex") = IIf(TabIndex = 0, DBNull.Value, TabIndex)
            .Rows(0)("GroupName") = IIf(GroupName = "", DBNull.Value, GroupName)
        End With
    End Sub

    ''' <summary>
    ''' Returns the data layer's table for the given base code unchanged. Any error is rethrown
    ''' through LANVOVEXError.
    ''' </summary>
    Public Function GetHTMLTagList(ByVal pSecurityBaseCode As Short) As DataTable
        Dim dRs As DataTable
        Dim lObjAD As dSecurityCaption
        Const conRoutine As String = "GetHTMLTagList"

        Try
            lObjAD = New dSecurityCaption
            dRs = lObjAD.GetHTMLTagList(pSecurityBaseCode)
            GetHTMLTagList = dRs
        Catch ex As Exception
            ' Rethrown through LANVOVEXError with the routine and module name, so the source of the
            ' error can be traced.
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            ' Clearing the locals does not affect the result, because the function return value
            ' already holds its own reference to the table.
            lObjAD = Nothing
            dRs = Nothing

        End Try
    End Function

    ''' <summary>
    ''' rsMain is replaced by the query result even when it is empty. The function returns True only
    ''' when at least one row came back. Otherwise it falls through and returns False, and the
    ''' properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal mSecurityBaseCode As Integer, ByVal mtxtFieldNo As Integer) As Boolean
        Const conRoutine As String = "GetRecord"

        Try
            With Me
                rsMain = (New dSecurityCaption).GetRecord(mSecurityBaseCode, mtxtFieldNo)
                If rsMain.Rows.Count <> 0 Then
                    FillProperties()
                    GetRecord = True
                    Exit Function
                End If
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Function
    ''' <summary>
    ''' For Insert, the table returned by GetRecord(0, 0) supplies the columns, and a new blank row
    ''' is appended to it. FillRs writes into row 0, which is that new row only when the lookup
    ''' returned no rows. For any other mode, the stored row is reloaded by the current
    ''' SecurityBaseCode and FieldNumber, so both properties must already hold the record's keys.
    ''' FillRs then overwrites every column of that row. UpdateMode is taken ByRef but never
    ''' changed.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim lobjAD As New dSecurityCaption
        Dim mblnResult As Boolean
        Const msubRoutineName As String = "InsertUpdateRecord"
        ' Guards against rsMain having been set to Nothing by an earlier GetRecord. Without it,
        ' the Insert path would fail when it reached rsMain.NewRow.
        If rsMain Is Nothing Then
            rsMain = New DataTable
        End If

        If UpdateMode = DataUpdateEnum.Insert Then
            ' This call also runs FillProperties if rows come back, which replaces the caller's
            ' property values before FillRs reads them.
            Call Me.GetRecord(0, 0)

            Dim dRow As DataRow
            dRow = rsMain.NewRow
            rsMain.Rows.Add(dRow)

        Else
            ' If no row matches the keys, FillRs throws when it reaches Rows(0).
            rsMain = lobjAD.GetRecord(Me.SecurityBaseCode, Me.FieldNumber)
        End If

        FillRs()
        ' This routine has no Try block, so errors here reach the caller unwrapped, unlike the
        ' other routines, which pass errors through LANVOVEXError.
        mblnResult = lobjAD.InsertUpdateRecord(rsMain)
        lobjAD = Nothing

        ' The result is whatever the data layer reports for the save. This routine adds no check
        ' of its own.
        InsertUpdateRecord = mblnResult
        Exit Function
    End Function
    ''' <summary>
    ''' Pass-through to the data layer for the variable list of a base code. Errors are wrapped by
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetVariableList(ByVal pSecurityBaseCode As Short) As DataTable
        Dim mobjVariableList As dSecurityCaption
        Dim mVariableList As DataTable
        Const conRoutine As String = "GetVariableList"

        Try
            mobjVariableList = New dSecurityCaption
            mVariableList = mobjVariableList.GetVariableList(pSecurityBaseCode)
            Return mVariableList
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            mobjVariableList = Nothing
            mVariableList = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Same pattern as GetVariableList, but for the caption list of a base code.
    ''' </summary>
    Public Function GetCaptionList(ByVal pSecurityBaseCode As Short) As DataTable
        Dim mobjCaptionList As dSecurityCaption
        Dim mCaptionList As New DataTable
        Const conRoutine As String = "GetCaptionList"

        Try
            mobjCaptionList = New dSecurityCaption
            mCaptionList = mobjCaptionList.GetCaptionList(pSecurityBaseCode)
            Return mCaptionList
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            mobjCaptionList = Nothing
            mCaptionList = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Looks up a field number from a base code and a variable name through the data layer. There
    ''' is no Try block, so errors reach the caller unwrapped. The number is returned exactly as the
    ''' data layer gives it.
    ''' </summary>
    Public Function GetSpecificFieldNumber(ByVal pSecurityBaseCode As Short, ByVal pVariableName As String) As Short
        Dim objDAO As New dSecurityCaption
        Dim mFieldNumber As Short

        mFieldNumber = objDAO.GetSpecificFieldNumber(pSecurityBaseCode, pVariableName)

        objDAO = Nothing
        Return mFieldNumber

    End Function


    ''' <summary>
    ''' Takes no argument and returns the data layer's base-code table. Errors reach the caller
    ''' unwrapped, and neither rsMain nor the properties change.
    ''' </summary>
    Public Function GetSecurityBaseCode() As DataTable
        Dim objDAO As New dSecurityCaption
        Dim dtsecurityBasecode As DataTable

        dtsecurityBasecode = objDAO.GetSecurityBaseCode

        objDAO = Nothing
        Return dtsecurityBasecode

    End Function

End Class
