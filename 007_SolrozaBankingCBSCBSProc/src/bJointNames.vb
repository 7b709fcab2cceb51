' Wraps dJointNames to load, save, list, delete and roll back joint-holder name rows for an
' account. GetRecord puts a fetched table in rsMain and copies row 0 into the properties through
' FillProperties; InsertUpdateRecord copies the properties back through FillRs before passing
' rsMain to dJointNames to save. The list, removal and delete methods pass their arguments
' straight to a new dJointNames. ReverseJointDetails reuses GetRecord and rsMain to write old
' values from history rows back into stored records. Errors caught in each Try block are rethrown
' through LANVOVEXError with the module name.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.Data

Public Class bJointNames
    Inherits BusinessCommon

    'Declaration part
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bJointNames"

    Private mvarAuto As Integer
    Private mvarBranchCode As Integer
    Private mvarAcNo As Double
    Private mvarName As String
    Private mvarBirthDate As Object
    Private mvarDepositNumber As Short
    Private mvarCustNo As Integer
    ''' <summary>
    ''' The field is a Short while the Status property is an Integer, so values set through the
    ''' property are narrowed to the Short range when stored.
    ''' </summary>
    Private mvarStatus As Short
    ''' <summary>
    ''' rsMain is shared by GetRecord, InsertUpdateRecord and ReverseJointDetails. FillProperties
    ''' and FillRs only ever read or write row 0 of it.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property
    Public Property DepositNumber() As Short
        Get
            DepositNumber = mvarDepositNumber
        End Get
        Set(ByVal value As Short)
            mvarDepositNumber = value
        End Set
    End Property
    Public Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property
    Public Property BirthDate() As Object
        Get
            BirthDate = mvarBirthDate
        End Get
        Set(ByVal value As Object)
            mvarBirthDate = value
        End Set
    End Property
    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal value As Integer)
            mvarCustNo = value
        End Set
    End Property
    Public Property Status() As Integer
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property


    ''' <summary>
    ''' Null columns become 0 for numbers and "" for Name. BirthDate keeps DBNull, so callers must
    ''' test it with IsDBNull rather than IsNothing.
    ''' </summary>
    Private Sub FillProperties()
        'Purpose : This function will set the values from rs to all properties
        Try

            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")) = True, 0, rsMain.Rows(0).Item("Auto"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0).Item("BranchCode")) = True, 0, rsMain.Rows(0).Item("BranchCode"))
            AcNo = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")) = True, 0, rsMain.Rows(0).Item("Acno"))
            DepositNumber = IIf(IsDBNull(rsMain.Rows(0).Item("depositnumber")) = True, 0, rsMain.Rows(0).Item("depositnumber"))
            Name = IIf(IsDBNull(rsMain.Rows(0).Item("Name")) = True, "", rsMain.Rows(0).Item("Name"))
            BirthDate = IIf(IsDBNull(rsMain.Rows(0).Item("BirthDate")) = True, DBNull.Value, rsMain.Rows(0).Item("BirthDate"))
            CustNo = IIf(IsDBNull(rsMain.Rows(0).Item("CustNo")) = True, 0, rsMain.Rows(0).Item("CustNo"))
            Status = IIf(IsDBNull(rsMain.Rows(0).Item("status")) = True, 0, rsMain.Rows(0).Item("status"))

            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Auto is not written here, so the row keeps whatever Auto it already had: the fetched value,
    ''' or the default of a newly added row.
    ''' </summary>
    Private Sub FillRs()
        'Purpose : This function will set the values from properties to rs
        Try
            dr = rsMain.Rows(0)
            dr("BranchCode") = BranchCode
            dr("Acno") = AcNo
            dr("depositnumber") = DepositNumber
            ' This mirrors FillProperties: an empty Name is saved as null, and a null Name reads
            ' back as "".
            dr("Name") = IIf(Name = "", DBNull.Value, Name)
            ' When BirthDate is Nothing, the property is changed to DBNull and the column is left
            ' as it is. Any other value, DBNull included, is written to the column.
            If IsNothing(BirthDate) Then
                BirthDate = DBNull.Value
            Else
                dr("BirthDate") = BirthDate
            End If
            dr("CustNo") = CustNo
            dr("Status") = Status
            Exit Sub
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when no row matches. The properties then keep their earlier values, but
    ''' rsMain is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal RecordNumber As Integer) As Boolean
        'Purpose : This function will get the data
        'Inputs  : It takes the key field values
        'Outputs : If Function returns true then sucessful. The data is in respective properites
        '          If Function returns false, then there is error. Properties data is to be ignored
        Dim dbRecord As dJointNames
        Try
            dbRecord = New dJointNames
            rsMain = dbRecord.GetRecord(pBranchCode, RecordNumber, Nothing)
            If rsMain.Rows.Count = 0 Then Exit Function
            FillProperties()
            GetRecord = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        'Purpose : This function will Insert/update the data
        'Inputs  : It takes the key field values
        'Outputs : If Function returns true then sucessful. The data is in respective properites
        '          If Function returns false, then there is error. Properties data is to be ignored
        Dim dbRecord As dJointNames
        Try
            dbRecord = New dJointNames
            ' Fetching record number 0 gives rsMain a table to add the new row to. FillRs writes
            ' Rows(0), so the added row is the one saved only when that fetch returned no rows. A
            ' matching row would also overwrite the properties through FillProperties before
            ' FillRs copies them back.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                GetRecord(mvarBranchCode, 0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()
            InsertUpdateRecord = dbRecord.InsertUpdateRecord(rsMain)
            ' The properties are reloaded from row 0 whether the save returned True or False.
            FillProperties()
            dbRecord = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    ''' <summary>
    ''' An omitted SerialNumber is sent as 0. Any other value is converted to a Short, so
    ''' SerialNumber 2 calls dJointNames.GetList(AcNo, 2).
    ''' </summary>
    Public Function GetList(ByVal AcNo As Double, Optional ByRef SerialNumber As Object = Nothing) As DataTable
        Dim lngSerial As Short
        Dim dbRecord As dJointNames
        Try
            If IsNothing(SerialNumber) Then
                lngSerial = 0
            Else
                lngSerial = SerialNumber
            End If
            dbRecord = New dJointNames
            GetList = dbRecord.GetList(AcNo, lngSerial)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    ''' <summary>
    ''' SerialNumber is defaulted and converted in the same way as in GetList.
    ''' </summary>
    Public Function RemoveContents(ByRef AcnoID As Double, Optional ByRef SerialNumber As Object = Nothing) As Boolean
        Dim lngSerial As Short
        Dim dbRecord As dJointNames
        Try
            If IsNothing(SerialNumber) Then
                lngSerial = 0
            Else
                lngSerial = SerialNumber
            End If
            dbRecord = New dJointNames
            Return dbRecord.RemoveContents(AcnoID, lngSerial)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Dim dbRecord As dJointNames
        Try
            dbRecord = New dJointNames
            DeleteRecord = dbRecord.DeleteRecord(pBranchCode, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    Public Function GetListOfAcByCustNo(ByVal lngCustNo As Integer) As DataTable
        Dim dbRecord As dJointNames
        Dim rsTmp As DataTable
        Try
            dbRecord = New dJointNames
            rsTmp = dbRecord.GetListOfAcByCustNo(lngCustNo)
            ' An empty result comes back as Nothing rather than as an empty table, so callers must
            ' test for Nothing.
            If rsTmp.Rows.Count > 0 Then
                GetListOfAcByCustNo = rsTmp
                Exit Function
            End If
            GetListOfAcByCustNo = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListOfAcByCustNo", g_modName)
        Finally
            ' Clearing the local variable does not clear the function's return value, because that
            ' return value already holds its own reference to the table.
            rsTmp = Nothing
            dbRecord = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Each history row names a record by BranchCode and FirstCode, a column index by FieldCode,
    ''' and a value to restore by OldValue. An empty rsHist changes nothing and still returns True.
    ''' </summary>
    Public Function ReverseJointDetails(ByRef rsHist As DataTable) As Boolean
        Dim drTmp As DataRow
        Dim i As Short
        Dim dbRecord As dJointNames

        Try
            dbRecord = New dJointNames
            If rsHist.Rows.Count > 0 Then
                For Each drTmp In rsHist.Rows
                    ' FirstCode is passed as the record number. History rows whose record is not
                    ' found are skipped without an error.
                    If GetRecord(drTmp("BranchCode"), drTmp("FirstCode")) Then
                        ' The scan only matches a FieldCode from 0 to Columns.Count - 1. For
                        ' example, with 9 columns, FieldCode 3 updates column 3, while FieldCode
                        ' 12 updates nothing and saves nothing.
                        For i = 0 To rsMain.Columns.Count - 1
                            If drTmp("FieldCode") = i Then
                                ' Appending "" turns a null OldValue into an empty string before
                                ' the comparison. So " new record" matches after Trim and UCase,
                                ' and Status is set to 9 instead of a column being restored.
                                If UCase(Trim(drTmp("OldValue") & "")) = "NEW RECORD" Then
                                    rsMain.Rows(0).Item("Status") = 9
                                Else
                                    rsMain.Rows(0).Item(i) = drTmp("OldValue")
                                End If
                                ' rsMain is saved directly without FillRs, so only the one changed
                                ' column differs from the stored row. Each call to GetRecord in
                                ' this loop also overwrites the properties.
                                dbRecord.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next
                    End If

                Next
            End If
            ' True only means that no exception was raised. It does not mean that any history row
            ' was applied.
            ReverseJointDetails = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseJointDetails", g_modName)
        Finally
            dbRecord = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Unlike GetValidJointDetails, this returns the table as it is, even when it has no rows.
    ''' </summary>
    Public Function GetValidJointList(ByVal pAcno As Double, ByVal pDepNo As Short) As DataTable
        Dim dbRecord As dJointNames
        Dim rsTmp As DataTable
        Try
            dbRecord = New dJointNames
            rsTmp = dbRecord.GetValidJointList(pAcno, pDepNo)
            GetValidJointList = rsTmp
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidJointList", g_modName)
        Finally
            rsTmp = Nothing
            dbRecord = Nothing
        End Try
    End Function
    Public Function GetValidJointDetails(ByVal pAcno As Double, ByVal pDepNo As Short) As DataTable
        Dim dbRecord As dJointNames
        Dim rsTmp As DataTable
        Try
            dbRecord = New dJointNames
            rsTmp = dbRecord.GetValidJointDetails(pAcno, pDepNo)
            If rsTmp.Rows.Count > 0 Then
                GetValidJointDetails = rsTmp
                Exit Function
            End If
            GetValidJointDetails = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetValidJointDetails", g_modName)
        Finally
            rsTmp = Nothing
            dbRecord = Nothing
        End Try
    End Function


End Class
