' Business-layer wrapper that moves one item record between a CBSData.dIBITITEM data object and
' the AlphaCode and Descr properties. GetRecord loads rows into the shared rsMain table and copies
' the first row's fields into the properties. InsertUpdateRecord writes the properties back into
' rsMain and hands the table to the data object to save. An update therefore depends on an earlier
' GetRecord having filled rsMain, while an insert first loads the table for code 0 and appends a
' new row. Every method that calls the data layer rethrows failures through LANVOVEXError, tagged
' with its own name and g_modName.
Option Strict Off
Option Explicit On
Public Class bIBITITEM
    Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIBITITEM"
    ''' <summary>
    ''' Table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; it stays Nothing
    ''' until the first load.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow

    Public strError As String       'Error

    'local variable to hold property value(s)
    Private mvarCode As Integer
    Private mvarAlphaCode As String
    Private mvarDescr As String
    Public ErrorStr As String
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Public Property AlphaCode() As String
        Get
            AlphaCode = mvarAlphaCode
        End Get
        Set(ByVal Value As String)
            mvarAlphaCode = Value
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
    Private Sub FillProperties()
        With rsMain
            ' IIf evaluates both branches, so the column value is read either way, and a DBNull
            ' becomes an empty string. Code is not set from the row here.
            AlphaCode = IIf(IsDBNull(.Rows(0)("AlphaCode")), "", .Rows(0)("AlphaCode"))
            Descr = IIf(IsDBNull(.Rows(0)("Descr")), "", .Rows(0)("Descr"))
        End With
    End Sub
    Private Sub FillRs()
        Try
            With rsMain
                ' Only the first row of rsMain receives the property values.
                dr = .Rows(0)

                dr("AlphaCode") = AlphaCode
                dr("Descr") = Descr
            End With
        Catch exp As Exception
            Throw LANVOVEXError(exp, "FillRs", g_modName)
        End Try
    End Sub
    Public Function GetRecord(ByVal pCode As Integer) As Boolean
        Dim objCBSDB As CBSData.dIBITITEM
        Try
            objCBSDB = New CBSData.dIBITITEM
            rsMain = objCBSDB.GetRecord(pCode, "")

            ' With Option Strict Off, a nonzero row count counts as True. With zero rows the
            ' function returns False and the properties keep their earlier values.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            End If
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetRecord", g_modName)
        Finally
            objCBSDB = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Dim blnRetVal As Boolean
        Dim dbIBITITEM As CBSData.dIBITITEM
        Try
            dbIBITITEM = New CBSData.dIBITITEM
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                ' Loading code 0 gives rsMain its column layout before the new row is appended.
                Call GetRecord(0)                               'open records
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)
                ' The new key comes from a separate data-layer call, not from the Code property.
                dr("Code") = GetAutoNo()
            End If
            FillRs()                                        'fill records
            blnRetVal = dbIBITITEM.InsertUpdateRecord(rsMain)

            If blnRetVal Then

            End If
            InsertUpdateRecord = blnRetVal
        Catch exp As Exception
            Throw LANVOVEXError(exp, "InsertUpdateRecord", g_modName)
        Finally
            dbIBITITEM = Nothing
        End Try
    End Function
    Public Function GetAutoNo() As Integer
        Dim objIBITITEM As CBSData.dIBITITEM
        Try
            objIBITITEM = New CBSData.dIBITITEM
            GetAutoNo = objIBITITEM.GetAutoNo()
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetAutoNo", g_modName)
        Finally
            objIBITITEM = Nothing
        End Try
    End Function

    Public Function GetList() As DataTable
        Dim objIBITITEM As CBSData.dIBITITEM
        Try
            objIBITITEM = New CBSData.dIBITITEM
            GetList = objIBITITEM.GetList()
        Catch exp As Exception
            Throw LANVOVEXError(exp, "GetList", g_modName)
        Finally
            objIBITITEM = Nothing
        End Try
    End Function

End Class
