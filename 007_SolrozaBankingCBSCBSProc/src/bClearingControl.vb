' Holds one clearing-control record, a control code plus a set of GL account numbers, as class
' properties, and moves it between the database and those properties through the dClearingControl
' data class. GetRecord loads the record into rsMain and copies it into the properties with
' FillProperties. InsertUpdateRecord goes the other way: it copies the properties into rsMain with
' FillRs and hands the table to the data class. Both FillProperties and FillRs work only on the
' first row of rsMain, so a record must be loaded, or an insert row added, before either of them
' runs. Every method catches any exception and rethrows it through LANVOVEXError, tagged with the
' method name and gModuleName.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bClearingControl
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError together with each method name, so a rethrown error shows which
    ''' class and routine it came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bClearingControl"

    Dim mvarclearingcontrolcode As Integer
    Dim mvarinwardclgretglac As Integer
    ''' <summary>
    ''' Unlike the other account fields this one is a Double, so FillProperties reads it with CDbl
    ''' and FillRs compares it against 0.0 rather than the Integer 0.
    ''' </summary>
    Dim mvarbillsrecvglac As Double
    Dim mvarclearingtype1glaccount As Integer
    Dim mvarclearingtype2glaccount As Integer
    Dim mvarclearingtype3glaccount As Integer
    Dim mvarclearingtype4glaccount As Integer
    Dim mvarclearingtype5glaccount As Integer
    Dim mvarclearingtype6glaccount As Integer
    Dim mvarhomeclgglaccount As Integer

    ''' <summary>
    ''' Current record shared by the whole class. GetRecord and InsertUpdateRecord assign it, and
    ''' FillProperties and FillRs read and write its row 0. It stays Nothing until one of those two
    ''' public methods runs.
    ''' </summary>
    Dim rsMain As DataTable


    ''########################################################################################
    '' Properties exposed by 'bClearingControl' class
    ''########################################################################################

    Public Property ClearingControlCode() As Integer
        Get
            ClearingControlCode = mvarclearingcontrolcode
        End Get
        Set(ByVal Value As Integer)
            mvarclearingcontrolcode = Value
        End Set
    End Property

    Public Property InwardClgretglac() As Integer
        Get
            InwardClgretglac = mvarinwardclgretglac
        End Get
        Set(ByVal Value As Integer)
            mvarinwardclgretglac = Value
        End Set
    End Property

    Public Property BillsRecvglac() As Double
        Get
            BillsRecvglac = mvarbillsrecvglac
        End Get
        Set(ByVal Value As Double)
            mvarbillsrecvglac = Value
        End Set
    End Property

    Public Property Clearingtype1glaccount() As Integer
        Get
            Clearingtype1glaccount = mvarclearingtype1glaccount
        End Get
        Set(ByVal Value As Integer)
            mvarclearingtype1glaccount = Value
        End Set
    End Property

    Public Property Clearingtype2glaccount() As Integer
        Get
            Clearingtype2glaccount = mvarclearingtype2glaccount
        End Get
        Set(ByVal Value As Integer)
            mvarclearingtype2glaccount = Value
        End Set
    End Property

    Public Property Clearingtype3glaccount() As Integer
        Get
            Clearingtype3glaccount = mvarclearingtype3glaccount
        End Get
        Set(ByVal Value As Integer)
            mvarclearingtype3glaccount = Value
        End Set
    End Property

    Public Property Clearingtype4glaccount() As Integer
        Get
            Clearingtype4glaccount = mvarclearingtype4glaccount
        End Get
        Set(ByVal Value As Integer)
            mvarclearingtype4glaccount = Value
        End Set
    End Property

    Public Property Clearingtype5glaccount() As Integer
        Get
            Clearingtype5glaccount = mvarclearingtype5glaccount
        End Get
        Set(ByVal Value As Integer)
            mvarclearingtype5glaccount = Value
        End Set
    End Property

    Public Property Clearingtype6glaccount() As Integer
        Get
            Clearingtype6glaccount = mvarclearingtype6glaccount
        End Get
        Set(ByVal Value As Integer)
            mvarclearingtype6glaccount = Value
        End Set
    End Property

    Public Property Homeclgglaccount() As Integer
        Get
            Homeclgglaccount = mvarhomeclgglaccount
        End Get
        Set(ByVal Value As Integer)
            mvarhomeclgglaccount = Value
        End Set
    End Property


    ''########################################################################################
    '' This routine takes the values in the DB and copies them into the properties of the class
    ''########################################################################################
    Private Sub FillProperties()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain
            ' A DBNull column becomes 0. CInt rounds a fractional stored value to the nearest even
            ' integer (2.5 gives 2, 3.5 gives 4) and throws if the value is outside Integer range.
            ' When it throws, the properties assigned on earlier lines keep their new values and
            ' the error is rethrown.
            ClearingControlCode = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingcontrolcode")), 0, rsTemp.Rows(0)("clearingcontrolcode")))
            InwardClgretglac = CInt(IIf(IsDBNull(rsTemp.Rows(0)("inwardclgretglac")), 0, rsTemp.Rows(0)("inwardclgretglac")))
            ' CDbl keeps any fractional part, so this field is the only one read without rounding.
            BillsRecvglac = CDbl(IIf(IsDBNull(rsTemp.Rows(0)("billsrecvglac")), 0, rsTemp.Rows(0)("billsrecvglac")))
            Clearingtype1glaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingtype1glaccount")), 0, rsTemp.Rows(0)("clearingtype1glaccount")))
            Clearingtype2glaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingtype2glaccount")), 0, rsTemp.Rows(0)("clearingtype2glaccount")))
            Clearingtype3glaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingtype3glaccount")), 0, rsTemp.Rows(0)("clearingtype3glaccount")))
            Clearingtype4glaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingtype4glaccount")), 0, rsTemp.Rows(0)("clearingtype4glaccount")))
            Clearingtype5glaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingtype5glaccount")), 0, rsTemp.Rows(0)("clearingtype5glaccount")))
            Clearingtype6glaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("clearingtype6glaccount")), 0, rsTemp.Rows(0)("clearingtype6glaccount")))
            Homeclgglaccount = CInt(IIf(IsDBNull(rsTemp.Rows(0)("homeclgglaccount")), 0, rsTemp.Rows(0)("homeclgglaccount")))

            rsTemp = Nothing

        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillProperties", gModuleName)
        End Try


    End Sub


    ''########################################################################################
    '' This routine takes the values from the properties of the class and populates
    '' them in the recordset object
    ''########################################################################################
    Private Sub FillRs()
        Dim rsTemp As DataTable

        Try
            rsTemp = rsMain
            ' Zero is written as DBNull, the reverse of FillProperties, which reads DBNull as 0. A
            ' property left at 0 is therefore stored as null, not as 0. For example,
            ' Clearingtype3glaccount = 0 puts DBNull into clearingtype3glaccount, and the next
            ' load turns it back into 0.
            rsTemp.Rows(0)("clearingcontrolcode") = IIf(ClearingControlCode = 0, System.DBNull.Value, ClearingControlCode)
            rsTemp.Rows(0)("inwardclgretglac") = IIf(InwardClgretglac = 0, System.DBNull.Value, InwardClgretglac)
            ' The compare uses exact Double equality, so only exactly 0.0 becomes DBNull; any
            ' nonzero value, however small, is stored as is.
            rsTemp.Rows(0)("billsrecvglac") = IIf(BillsRecvglac = 0.0#, System.DBNull.Value, BillsRecvglac)
            rsTemp.Rows(0)("clearingtype1glaccount") = IIf(Clearingtype1glaccount = 0, System.DBNull.Value, Clearingtype1glaccount)
            rsTemp.Rows(0)("clearingtype2glaccount") = IIf(Clearingtype2glaccount = 0, System.DBNull.Value, Clearingtype2glaccount)
            rsTemp.Rows(0)("clearingtype3glaccount") = IIf(Clearingtype3glaccount = 0, System.DBNull.Value, Clearingtype3glaccount)
            rsTemp.Rows(0)("clearingtype4glaccount") = IIf(Clearingtype4glaccount = 0, System.DBNull.Value, Clearingtype4glaccount)
            rsTemp.Rows(0)("clearingtype5glaccount") = IIf(Clearingtype5glaccount = 0, System.DBNull.Value, Clearingtype5glaccount)
            rsTemp.Rows(0)("clearingtype6glaccount") = IIf(Clearingtype6glaccount = 0, System.DBNull.Value, Clearingtype6glaccount)
            rsTemp.Rows(0)("homeclgglaccount") = IIf(Homeclgglaccount = 0, System.DBNull.Value, Homeclgglaccount)

            rsTemp = Nothing

        Catch myError As Exception
            Throw LANVOVEXError(myError, "FillRs", gModuleName)
        End Try


    End Sub


    ''########################################################################################
    '' This routine updates all the master tables
    ''########################################################################################
    Private Sub SaveAll()
        Try


        Catch myError As Exception
            Throw LANVOVEXError(myError, "SaveAll", gModuleName)
        End Try
    End Sub


    ''########################################################################################
    '' This function retrieves a record from the database based on the primary
    '' key that is passed to it. After retrieving the record, it calls 'FillProperties()'
    '' to populate this class with the retrieved information.
    ''########################################################################################
    Function GetRecord(ByRef PrimKey As Short) As Boolean
        Dim myDB As dClearingControl

        ' PrimKey is a Short, so callers holding an Integer control code must convert it and stay
        ' within -32768 to 32767.
        Try
            myDB = New dClearingControl

            ' When no row matches, the function leaves without calling FillProperties and returns
            ' its default of False. The properties keep whatever values they held before, but
            ' rsMain now refers to the empty table.
            rsMain = myDB.GetRecord(PrimKey, "")
            If rsMain.Rows.Count = 0 Then
                ''The record with the given key does not exist in the database
                Exit Function
            End If

            FillProperties()

            GetRecord = True
        Catch myError As Exception
            Throw LANVOVEXError(myError, "GetRecord", gModuleName)
        Finally
            myDB = Nothing
        End Try
    End Function

    ''########################################################################################
    '' This function updates the database. The parameter 'UpdateMode' tells this functions
    '' whether the information in this class is to be updated or inserted as a
    '' new record. It calls the 'InsertUpdateRecord' function of the data class
    '' ('dClearingControl') to save the information in the database and returns True
    '' if the record is saved successfully.
    ''########################################################################################
    Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim myDB As dClearingControl
        Dim rsNew As DataRow

        Try

            myDB = New dClearingControl
            ' The table is fetched only when nothing has been loaded yet, and it is keyed by the
            ' current ClearingControlCode. The CShort conversion throws when that code is above
            ' 32767. If a record was already loaded, the existing rsMain is reused, whatever
            ' UpdateMode is.
            If rsMain Is Nothing Then
                'Create recordset for first time
                rsMain = New DataTable
                'To simplify, get the DB record also here itself
                rsMain = myDB.GetRecord(CShort(ClearingControlCode), "")
            End If

            ' Insert puts a fresh row at index 0, so FillRs writes into it rather than into any
            ' row already present. For example, after GetRecord loads code 5, an Insert with
            ' ClearingControlCode = 6 leaves row 0 as the new record and row 1 as code 5. Both
            ' rows are then passed to myDB.InsertUpdateRecord.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsNew = rsMain.NewRow
                rsMain.Rows.InsertAt(rsNew, 0)
            End If

            'Transfer properties to recordset
            FillRs()

            'Save the information in the database
            InsertUpdateRecord = myDB.InsertUpdateRecord(rsMain)

            myDB = Nothing
            Exit Function
        Catch myError As Exception
            Throw LANVOVEXError(myError, "InsertUpdateRecord", gModuleName)
        Finally
            myDB = Nothing
        End Try

    End Function


End Class
