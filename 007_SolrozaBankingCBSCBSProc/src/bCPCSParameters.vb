' Holds one parameter record, keyed by account type and currency code, with a margin, five
' day/rate pairs and entry details, and moves it between a DataTable and private fields. GetRecord
' asks the dCPCSParameters data layer for the table, keeps it in rsMain and copies its first row
' into the fields. InsertUpdateRecord does the reverse: it writes the fields into rsMain's first
' row and passes the whole table back to the data layer. An insert builds a fresh empty row first,
' while an update writes into whatever row an earlier GetRecord left in rsMain. Every method wraps
' a caught exception with LANVOVEXError, giving its own name and gModuleName, and rethrows it.
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums

Public Class bCPCSParameters : Inherits BusinessCommon
    ''' <summary>
    ''' Passed to LANVOVEXError in every catch block, so a wrapped error names this class.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCPCSParameters"
    ''' <summary>
    ''' Table from the last GetRecord, or the one rebuilt by an insert; FillProperties and FillRs
    ''' read and write only its first row.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' GetRecord sets this only when no row is found and never clears it, so it can still hold a
    ''' message from an earlier miss.
    ''' </summary>
    Public ErrorStr As String
    ''' <summary>
    ''' Each business object creates its own data-layer object, and every database call goes through
    ''' it.
    ''' </summary>
    Private __objData As dCPCSParameters = New dCPCSParameters
    Private ReadOnly Property objData() As dCPCSParameters
        Get
            Return __objData
        End Get
    End Property

    ' ----------------------Remaining Code for Properties---------------------
    Public Property AcType() As Integer
        Get
            Return mvarAcType
        End Get
        Set(ByVal Value As Integer)
            mvarAcType = Value
        End Set
    End Property
    Private mvarAcType As Integer

    ''' <summary>
    ''' Together with AcType this forms the key that GetRecord looks up.
    ''' </summary>
    Public Property CurrencyCode() As String
        Get
            Return mvarCurrencyCode
        End Get
        Set(ByVal Value As String)
            mvarCurrencyCode = Value
        End Set
    End Property
    Private mvarCurrencyCode As String

    Public Property Margin() As Decimal
        Get
            Return mvarMargin
        End Get
        Set(ByVal Value As Decimal)
            mvarMargin = Value
        End Set
    End Property
    Private mvarMargin As Decimal

    ''' <summary>
    ''' Days1 to Days5 and Rate1 to Rate5 are five separate pairs; nothing here sorts or checks
    ''' them, and a null column loads as 0.
    ''' </summary>
    Public Property Days1() As Integer
        Get
            Return mvarDays1
        End Get
        Set(ByVal Value As Integer)
            mvarDays1 = Value
        End Set
    End Property
    Private mvarDays1 As Integer

    Public Property Rate1() As Decimal
        Get
            Return mvarRate1
        End Get
        Set(ByVal Value As Decimal)
            mvarRate1 = Value
        End Set
    End Property
    Private mvarRate1 As Decimal

    Public Property Days2() As Integer
        Get
            Return mvarDays2
        End Get
        Set(ByVal Value As Integer)
            mvarDays2 = Value
        End Set
    End Property
    Private mvarDays2 As Integer

    Public Property Rate2() As Decimal
        Get
            Return mvarRate2
        End Get
        Set(ByVal Value As Decimal)
            mvarRate2 = Value
        End Set
    End Property
    Private mvarRate2 As Decimal

    Public Property Days3() As Integer
        Get
            Return mvarDays3
        End Get
        Set(ByVal Value As Integer)
            mvarDays3 = Value
        End Set
    End Property
    Private mvarDays3 As Integer

    Public Property Rate3() As Decimal
        Get
            Return mvarRate3
        End Get
        Set(ByVal Value As Decimal)
            mvarRate3 = Value
        End Set
    End Property
    Private mvarRate3 As Decimal

    Public Property Days4() As Integer
        Get
            Return mvarDays4
        End Get
        Set(ByVal Value As Integer)
            mvarDays4 = Value
        End Set
    End Property
    Private mvarDays4 As Integer

    Public Property Rate4() As Decimal
        Get
            Return mvarRate4
        End Get
        Set(ByVal Value As Decimal)
            mvarRate4 = Value
        End Set
    End Property
    Private mvarRate4 As Decimal

    Public Property Days5() As Integer
        Get
            Return mvarDays5
        End Get
        Set(ByVal Value As Integer)
            mvarDays5 = Value
        End Set
    End Property
    Private mvarDays5 As Integer

    Public Property Rate5() As Decimal
        Get
            Return mvarRate5
        End Get
        Set(ByVal Value As Decimal)
            mvarRate5 = Value
        End Set
    End Property
    Private mvarRate5 As Decimal

    ''' <summary>
    ''' Typed as Object because it holds whatever GetDateFromDB returns, and it goes back through
    ''' GetDateForDB on save.
    ''' </summary>
    Public Property EntryDate() As Object
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal Value As Object)
            mvarEntryDate = Value
        End Set
    End Property
    Private mvarEntryDate As Object

    Public Property EntryNode() As Integer
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property
    Private mvarEntryNode As Integer

    Public Property Opr() As Integer
        Get
            Return mvarOpr
        End Get
        Set(ByVal Value As Integer)
            mvarOpr = Value
        End Set
    End Property
    Private mvarOpr As Integer

    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal Value As Integer)
            mvarStatus = Value
        End Set
    End Property
    Private mvarStatus As Integer

    ' ----------------------End: Remaining Code for Properties---------------------


    '*** 
    '*** Private Function to fill Business Properties from DB
    '***
    Private Sub FillProperties()
        Try
            ' With no table or no row this returns at once, so the properties keep their earlier
            ' values.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            ' Only the first row is used; any further rows in rsMain are ignored.
            FillProperties(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    '*** 
    '*** Private Function to fill Business Properties from DB
    '***
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' AcType is not null-checked, so a DBNull key fails here and is rethrown through
            ' LANVOVEXError.
            mvarAcType = dr("AcType")
            ' ToString turns a DBNull currency code into an empty string instead of failing.
            mvarCurrencyCode = dr("CurrencyCode").ToString
            ' Each nullable numeric column loads as 0 when null, so after loading a stored 0 and a
            ' null cannot be told apart; for example, a null Rate1 reads back as 0.
            If dr.IsNull("Margin") Then
                mvarMargin = 0
            Else
                mvarMargin = dr("Margin")
            End If
            If dr.IsNull("Days1") Then
                mvarDays1 = 0
            Else
                mvarDays1 = dr("Days1")
            End If
            If dr.IsNull("Rate1") Then
                mvarRate1 = 0
            Else
                mvarRate1 = dr("Rate1")
            End If
            If dr.IsNull("Days2") Then
                mvarDays2 = 0
            Else
                mvarDays2 = dr("Days2")
            End If
            If dr.IsNull("Rate2") Then
                mvarRate2 = 0
            Else
                mvarRate2 = dr("Rate2")
            End If
            If dr.IsNull("Days3") Then
                mvarDays3 = 0
            Else
                mvarDays3 = dr("Days3")
            End If
            If dr.IsNull("Rate3") Then
                mvarRate3 = 0
            Else
                mvarRate3 = dr("Rate3")
            End If
            If dr.IsNull("Days4") Then
                mvarDays4 = 0
            Else
                mvarDays4 = dr("Days4")
            End If
            If dr.IsNull("Rate4") Then
                mvarRate4 = 0
            Else
                mvarRate4 = dr("Rate4")
            End If
            If dr.IsNull("Days5") Then
                mvarDays5 = 0
            Else
                mvarDays5 = dr("Days5")
            End If
            If dr.IsNull("Rate5") Then
                mvarRate5 = 0
            Else
                mvarRate5 = dr("Rate5")
            End If
            ' The raw value, null included, goes straight to GetDateFromDB, which handles the
            ' conversion instead of an IsNull check here.
            mvarEntryDate = GetDateFromDB(dr("EntryDate"))
            If dr.IsNull("EntryNode") Then
                mvarEntryNode = 0
            Else
                mvarEntryNode = dr("EntryNode")
            End If
            If dr.IsNull("Opr") Then
                mvarOpr = 0
            Else
                mvarOpr = dr("Opr")
            End If
            If dr.IsNull("Status") Then
                mvarStatus = 0
            Else
                mvarStatus = dr("Status")
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    '***
    '*** Private Function to fill Recordset from Properties
    '***
    Private Sub FillRs()
        Try
            ' If rsMain has no row, nothing is written and no error is raised, so the save later
            ' receives the table unchanged.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
            FillRs(rsMain.Rows(0))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    '*** 
    '*** Private Function to fill DB Recordset from Business Properties
    '***
    Private Sub FillRs(ByVal dr As DataRow)
        Try
            If IsNothing(dr) Then Exit Sub
            ' Every column is written, including the key fields, so changing AcType or
            ' CurrencyCode before an update changes the key in the row.
            dr("AcType") = mvarAcType
            dr("CurrencyCode") = mvarCurrencyCode
            ' Values loaded as 0 from a null column are written back as 0, not as DBNull.
            dr("Margin") = mvarMargin
            dr("Days1") = mvarDays1
            dr("Rate1") = mvarRate1
            dr("Days2") = mvarDays2
            dr("Rate2") = mvarRate2
            dr("Days3") = mvarDays3
            dr("Rate3") = mvarRate3
            dr("Days4") = mvarDays4
            dr("Rate4") = mvarRate4
            dr("Days5") = mvarDays5
            dr("Rate5") = mvarRate5
            ' GetDateForDB converts the stored Object back into the form the column expects.
            dr("EntryDate") = GetDateForDB(mvarEntryDate)
            dr("EntryNode") = mvarEntryNode
            dr("Opr") = mvarOpr
            dr("Status") = mvarStatus
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    '***
    '*** This function is used to retrieve a record depending
    '*** on the Key passed
    '***
    '*** Key Field/s: 
    '*** AcType, CurrencyCode
    '***
    '*** If no record is found then Function returns False.  
    '*** The Class Property Values remain unaltered
    '***
    '*** If record found then function returns True.
    '*** Updated rsMain Recordset 
    '*** and the Class Property Values
    '*** Error Raised if Error Encountered
    '***
    Public Function GetRecord(ByVal pAcType As Integer, ByVal pCurrencyCode As String) As Boolean
        ' Stays False on a miss, and that is the value returned when the function exits early.
        Dim blnGetRecord As Boolean = False
        Try
            ' rsMain is replaced even on a miss, so after a failed lookup it no longer holds the
            ' earlier row, although the properties still hold the earlier values.
            rsMain = objData.GetRecord(pAcType, pCurrencyCode)
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ' Exit Function returns False here, and the properties are not touched.
                ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551") : Exit Function
            End If
            ' Copies the first loaded row into the fields before True is returned.
            FillProperties() ' Fill To the Properties
            blnGetRecord = True
            Return blnGetRecord
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    '***
    '*** This routine may be used for either inserting a new record
    '*** or updating an existing record depending upon the 
    '*** UpdateMode parameter
    '***
    Public Function InsertUpdateRecord(ByVal UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Try
            ' Makes sure an update always has a table to pass on; if no row was ever loaded,
            ' FillRs writes nothing into it.
            If IsNothing(rsMain) Then rsMain = New DataTable
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                ' This reloads rsMain through the data layer so the new row has the table's
                ' columns. The properties are left as set and any loaded rows are dropped.
                rsMain = objData.GetRecord(0, "")
                ' Clear removes the rows but keeps the column layout from the data layer.
                rsMain.Clear()
                ' FillRs writes only Rows(0), which is the added row.
                rsMain.Rows.Add(rsMain.NewRow)
            End If
            ' For an insert this fills the single new row; for an update it overwrites the row
            ' that GetRecord loaded.
            FillRs() ' Fill Recorset from Properties
            ' The Boolean from the data layer is returned as it is.
            Return objData.InsertUpdateRecord(rsMain)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    '***
    '*** This function returns a disconnected recordset
    '***
    Public Function GetList() As DataTable
        ' Starts as Nothing so the function has a defined result before the data layer is called.
        GetList = Nothing
        Try
            ' The data layer's table is returned unchanged and is not copied into rsMain or the
            ' properties.
            GetList = objData.GetList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
