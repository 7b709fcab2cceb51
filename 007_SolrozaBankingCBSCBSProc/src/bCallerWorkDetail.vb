' Moves one call-detail row between a DataTable from dCallerWorkDetail and typed properties, keyed
' by Callid. GetRecord loads the table into rsMain and copies its first row into the properties
' through FillProperties. InsertUpdateRecord goes the other way: FillRs writes the properties into
' that first row, the table is handed to the data class to save, and the row is read back into the
' properties. rsMain is the state all these methods share, so an update needs a prior GetRecord
' that loaded a row, while an insert builds its own row.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.CBSData
Partial Public Class bCallerWorkDetail
    Inherits BusinessCommon
    ''' <summary>
    ''' Every Catch in the class passes this name, together with the method name, to LANVOVEXError,
    ''' so a wrapped error identifies where it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCallerWorkDetail"

    Private mvarCallid As Integer
    ''' <summary>
    ''' FillProperties reads this from the row, but FillRs never writes it, so setting it does not
    ''' change which row a save touches; that depends on what rsMain already holds.
    ''' </summary>
    Public Property Callid() As Integer
        Get
            Callid = mvarCallid
        End Get
        Set(ByVal Value As Integer)
            mvarCallid = Value
        End Set
    End Property

    Private mvarBatchid As Integer
    Public Property Batchid() As Integer
        Get
            Batchid = mvarBatchid
        End Get
        Set(ByVal Value As Integer)
            mvarBatchid = Value
        End Set
    End Property

    Private mvarCalldate As Object
    ''' <summary>
    ''' The date properties are typed Object so they can carry DBNull.Value straight from the row,
    ''' which a Date could not hold.
    ''' </summary>
    Public Property Calldate() As Object
        Get
            Calldate = mvarCalldate
        End Get
        Set(ByVal Value As Object)
            mvarCalldate = Value
        End Set
    End Property

    Private mvarPhoneNo As String
    Public Property PhoneNo() As String
        Get
            PhoneNo = mvarPhoneNo
        End Get
        Set(ByVal Value As String)
            mvarPhoneNo = Value
        End Set
    End Property

    Private mvarcallto As String
    Public Property callto() As String
        Get
            callto = mvarcallto
        End Get
        Set(ByVal Value As String)
            mvarcallto = Value
        End Set
    End Property

    Private mvarcalltime As Object
    ''' <summary>
    ''' FillRs overwrites the calltime column with Now on every save, so a value set here is not
    ''' stored; after the save, FillProperties reads the stamped time back into this property.
    ''' </summary>
    Public Property calltime() As Object
        Get
            calltime = mvarcalltime
        End Get
        Set(ByVal Value As Object)
            mvarcalltime = Value
        End Set
    End Property

    Private mvarIsPromise As Short
    Public Property IsPromise() As Short
        Get
            IsPromise = mvarIsPromise
        End Get
        Set(ByVal Value As Short)
            mvarIsPromise = Value
        End Set
    End Property

    Private mvarNotContacted As Short
    Public Property NotContacted() As Short
        Get
            NotContacted = mvarNotContacted
        End Get
        Set(ByVal Value As Short)
            mvarNotContacted = Value
        End Set
    End Property

    Private mvarPromise1 As String
    ''' <summary>
    ''' Promise1 to Promise3 each pair with a DateN and a PromiseAmtN property, and all three sets
    ''' are loaded and saved the same way.
    ''' </summary>
    Public Property Promise1() As String
        Get
            Promise1 = mvarPromise1
        End Get
        Set(ByVal Value As String)
            mvarPromise1 = Value
        End Set
    End Property

    Private mvarDate1 As Object
    Public Property Date1() As Object
        Get
            Date1 = mvarDate1
        End Get
        Set(ByVal Value As Object)
            mvarDate1 = Value
        End Set
    End Property

    Private mvarPromiseAmt1 As Decimal
    Public Property PromiseAmt1() As Decimal
        Get
            PromiseAmt1 = mvarPromiseAmt1
        End Get
        Set(ByVal Value As Decimal)
            mvarPromiseAmt1 = Value
        End Set
    End Property

    Private mvarPromise2 As String
    Public Property Promise2() As String
        Get
            Promise2 = mvarPromise2
        End Get
        Set(ByVal Value As String)
            mvarPromise2 = Value
        End Set
    End Property

    Private mvarDate2 As Object
    Public Property Date2() As Object
        Get
            Date2 = mvarDate2
        End Get
        Set(ByVal Value As Object)
            mvarDate2 = Value
        End Set
    End Property

    Private mvarPromiseAmt2 As Decimal
    Public Property PromiseAmt2() As Decimal
        Get
            PromiseAmt2 = mvarPromiseAmt2
        End Get
        Set(ByVal Value As Decimal)
            mvarPromiseAmt2 = Value
        End Set
    End Property

    Private mvarPromise3 As String
    Public Property Promise3() As String
        Get
            Promise3 = mvarPromise3
        End Get
        Set(ByVal Value As String)
            mvarPromise3 = Value
        End Set
    End Property

    Private mvarDate3 As Object
    Public Property Date3() As Object
        Get
            Date3 = mvarDate3
        End Get
        Set(ByVal Value As Object)
            mvarDate3 = Value
        End Set
    End Property

    Private mvarPromiseAmt3 As Decimal
    Public Property PromiseAmt3() As Decimal
        Get
            PromiseAmt3 = mvarPromiseAmt3
        End Get
        Set(ByVal Value As Decimal)
            mvarPromiseAmt3 = Value
        End Set
    End Property

    Private mvarNextContactDate As Object
    Public Property NextContactDate() As Object
        Get
            NextContactDate = mvarNextContactDate
        End Get
        Set(ByVal Value As Object)
            mvarNextContactDate = Value
        End Set
    End Property

    Private mvarRemarks As String
    Public Property Remarks() As String
        Get
            Remarks = mvarRemarks
        End Get
        Set(ByVal Value As String)
            mvarRemarks = Value
        End Set
    End Property

    Private mvarstatus As Short
    Public Property status() As Short
        Get
            status = mvarstatus
        End Get
        Set(ByVal Value As Short)
            mvarstatus = Value
        End Set
    End Property

    Private mvaropr As Integer
    ''' <summary>
    ''' The backing field is Integer but the property is Short, so only values from -32768 to 32767
    ''' can pass through it.
    ''' </summary>
    Public Property opr() As Short
        Get
            opr = mvaropr
        End Get
        Set(ByVal Value As Short)
            mvaropr = Value
        End Set
    End Property

    Private mvarentrynode As Integer
    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarentrynode
        End Get
        Set(ByVal Value As Integer)
            mvarentrynode = Value
        End Set
    End Property

#Region " Custom Mapped Fields "
    Private mvarAcNo As Long 'NUMBER(13)
    ''' <summary>
    ''' A Long comfortably holds a numeric(13) value, whose largest value is 9,999,999,999,999.
    ''' </summary>
    Public Property AcNo() As Long
        Get
            Return mvarAcNo
        End Get
        Set(ByVal Value As Long)
            mvarAcNo = Value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' GetRecord sets this to "Record Not Found" when its lookup returns no rows, and
    ''' InsertUpdateRecord clears it at entry.
    ''' </summary>
    Public message As String
    Public AddEdit As AcAddEditEnum

    ''' <summary>
    ''' This is the table shared by all four methods. Only Rows(0) is ever read or written, and
    ''' GetRecord replaces the whole table.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Requires rsMain to hold at least one row, because Rows(0) throws otherwise and the error
    ''' comes back wrapped. Null int, short and decimal columns become 0 and null strings become "",
    ''' while date columns are copied as they are, DBNull included. The Object returned by IIf is
    ''' converted to each property's type by late binding.
    ''' </summary>
    Private Sub FillProperties()

        Try
            With rsMain
                ' IIf evaluates both branches before it chooses one, which is harmless here
                ' because both only read the same cell.
                Callid = IIf(IsDBNull(.Rows(0)("Callid")), 0, .Rows(0)("Callid")) 'int(10)
                Batchid = IIf(IsDBNull(.Rows(0)("Batchid")), 0, .Rows(0)("Batchid")) 'int(10)
                Calldate = .Rows(0)("Calldate") 'datetime(8)
                PhoneNo = IIf(IsDBNull(.Rows(0)("PhoneNo")), "", .Rows(0)("PhoneNo")) 'char(50)
                callto = IIf(IsDBNull(.Rows(0)("callto")), "", .Rows(0)("callto")) 'char(50)
                calltime = .Rows(0)("calltime") 'datetime(8)
                IsPromise = IIf(IsDBNull(.Rows(0)("IsPromise")), 0, .Rows(0)("IsPromise")) 'smallint(2)
                NotContacted = IIf(IsDBNull(.Rows(0)("NotContacted")), 0, .Rows(0)("NotContacted")) 'smallint(2)
                Promise1 = IIf(IsDBNull(.Rows(0)("Promise1")), "", .Rows(0)("Promise1")) 'char(10)
                Date1 = .Rows(0)("Date1") 'datetime(8)
                PromiseAmt1 = IIf(IsDBNull(.Rows(0)("PromiseAmt1")), 0, .Rows(0)("PromiseAmt1")) 'decimal(18)
                Promise2 = IIf(IsDBNull(.Rows(0)("Promise2")), "", .Rows(0)("Promise2")) 'char(10)
                Date2 = .Rows(0)("Date2") 'datetime(8)
                PromiseAmt2 = IIf(IsDBNull(.Rows(0)("PromiseAmt2")), 0, .Rows(0)("PromiseAmt2")) 'decimal(18)
                Promise3 = IIf(IsDBNull(.Rows(0)("Promise3")), "", .Rows(0)("Promise3")) 'char(10)
                Date3 = .Rows(0)("Date3") 'datetime(8)
                PromiseAmt3 = IIf(IsDBNull(.Rows(0)("PromiseAmt3")), 0, .Rows(0)("PromiseAmt3")) 'decimal(18)
                NextContactDate = .Rows(0)("NextContactDate") 'datetime(8)
                Remarks = IIf(IsDBNull(.Rows(0)("Remarks")), "", .Rows(0)("Remarks")) 'char(200)
                status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status")) 'smallint(2)
                opr = IIf(IsDBNull(.Rows(0)("Opr")), 0, .Rows(0)("Opr")) 'smallint(2)
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode")) 'int(10)
                AcNo = IIf(IsDBNull(.Rows(0)("AcNo")), 0, .Rows(0)("AcNo")) 'numeric(13)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the properties into Rows(0) of rsMain; Callid is left untouched, and calltime is
    ''' stamped with the current time instead of taken from its property.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("Batchid") = Batchid 'int(10)
                .Rows(0)("PhoneNo") = PhoneNo 'char(50)
                .Rows(0)("callto") = callto 'char(50)
                .Rows(0)("CallDate") = Calldate
                ' Now is the local time of the machine running this code at the moment of the
                ' save.
                .Rows(0)("calltime") = Now 'datetime(8)
                .Rows(0)("IsPromise") = IsPromise 'smallint(2)
                .Rows(0)("NotContacted") = NotContacted 'smallint(2)
                .Rows(0)("Promise1") = Promise1 'char(10)
                ' The three promise dates are sent as DBNull when IsDateNull judges them empty.
                ' CallDate and NextContactDate are written as stored, so a DBNull loaded by
                ' FillProperties goes back as DBNull.
                If IsDateNull(Date1) Then
                    .Rows(0)("Date1") = DBNull.Value 'datetime(8)
                Else
                    .Rows(0)("Date1") = Date1 'datetime(8)
                End If
                .Rows(0)("PromiseAmt1") = PromiseAmt1 'decimal(18)
                .Rows(0)("Promise2") = Promise2 'char(10)
                If IsDateNull(Date2) Then
                    .Rows(0)("Date2") = DBNull.Value 'datetime(8)
                Else
                    .Rows(0)("Date2") = Date2 'datetime(8)
                End If
                .Rows(0)("PromiseAmt2") = PromiseAmt2 'decimal(18)
                .Rows(0)("Promise3") = Promise3 'char(10)
                If IsDateNull(Date3) Then
                    .Rows(0)("Date3") = DBNull.Value 'datetime(8)
                Else
                    .Rows(0)("Date3") = Date3 'datetime(8)
                End If
                .Rows(0)("PromiseAmt3") = PromiseAmt3 'decimal(18)
                .Rows(0)("NextContactDate") = NextContactDate 'datetime(8)
                .Rows(0)("Remarks") = Remarks 'char(200)
                .Rows(0)("status") = status 'smallint(2)
                .Rows(0)("Opr") = opr 'smallint(2)
                .Rows(0)("EntryNode") = EntryNode 'int(10)
                .Rows(0)("AcNo") = AcNo 'numeric(13)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try

    End Sub

    ''' <summary>
    ''' Asks the data class for the rows matching pCallid, passing "" as the second argument. rsMain
    ''' is replaced even when the result is empty; in that case the properties keep their earlier
    ''' values and only message changes.
    ''' </summary>
    Public Function GetRecord(ByVal pCallid As Integer) As Boolean

        Try
            Dim objData As New dCallerWorkDetail
            rsMain = objData.GetRecord(pCallid, "")
            ' A nonzero row count converts to True, so any returned row counts as found and only
            ' the first one is used.
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            Else
                message = "Record Not Found"
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is only read here even though it is ByRef. On the update path, rsMain must
    ''' already hold the row from an earlier GetRecord. Returns the data class's own success flag.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        message = ""
        Try
            Dim objData As New dCallerWorkDetail
            ' With no prior GetRecord, an update gets this empty table, so FillRs fails at Rows(0)
            ' and the error comes back wrapped.
            If rsMain Is Nothing Then rsMain = New DataTable
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) swaps rsMain for the table the data class returns for id 0, and
                ' NewRow then takes that table's columns. FillRs and FillProperties use Rows(0),
                ' so the appended row is the one filled only when that lookup returned no rows.
                GetRecord(0)
                ' Clears the "Record Not Found" that an empty id-0 lookup sets, so a normal insert
                ' does not report it.
                message = ""
                Dim dtrow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(dtrow)
            End If
            FillRs()
            Dim b As Boolean = objData.InsertUpdateRecord(rsMain)
            ' Reads the row back after the save so the properties match the table as left by
            ' objData.InsertUpdateRecord; calltime, for example, now shows the time stamped by
            ' FillRs.
            FillProperties()
            objData = Nothing
            Return b
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

End Class
