' Holds one document-mapping record in memory: a security nature, twenty document ids, an
' operator, a supervisor, an authorised flag and a status, each behind a plain property backed by
' an mvar field. The Get methods ask dDocumentMasterMapping for a DataTable, keep it in rsMain and
' copy its first row into the properties through FillProperties. InsertUpdateRecord goes the other
' way: FillRs writes the properties into row 0 of rsMain, the data layer saves that table, and
' FillProperties reloads the properties from it. rsMain is the state all these steps share, so an
' update works on whichever row the last Get call loaded. IsValidMain checks only the security
' nature against the statistics data and reports a failure through ErrorStr.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Public Class bDocumentMasterMapping
    Inherits BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError as the module name in every catch block, so a wrapped exception
    ''' names this class.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bDocumentMasterMapping"

    ''' <summary>
    ''' Key of the record. FillProperties reads it, but FillRs never writes it back, so setting
    ''' Auto_Renamed does not change the Auto column of the stored row.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarSecurityNature As Short
    ''' <summary>
    ''' Twenty document slots. In the table a zero id and a null column mean the same thing, since
    ''' FillRs writes 0 as null and FillProperties reads null back as 0.
    ''' </summary>
    Private mvarDocument1Id As Integer
    Private mvarDocument2Id As Integer
    Private mvarDocument3Id As Integer
    Private mvarDocument4Id As Integer
    Private mvarDocument5Id As Integer
    Private mvarDocument6Id As Integer
    Private mvarDocument7Id As Integer
    Private mvarDocument8Id As Integer
    Private mvarDocument9Id As Integer
    Private mvarDocument10Id As Integer
    Private mvarDocument11Id As Integer
    Private mvarDocument12Id As Integer
    Private mvarDocument13Id As Integer
    Private mvarDocument14Id As Integer
    Private mvarDocument15Id As Integer
    Private mvarDocument16Id As Integer
    Private mvarDocument17Id As Integer
    Private mvarDocument18Id As Integer
    Private mvarDocument19Id As Integer
    Private mvarDocument20Id As Integer
    Private mvarOperator As Integer
    Private mvarSupervisor As Integer
    ''' <summary>
    ''' Authorised follows the same zero-to-null rule as the document ids, but Status is written to
    ''' the row even when it is 0.
    ''' </summary>
    Private mvarAuthorised As Short
    Private mvarStatus As Short

    ''' <summary>
    ''' Filled only by IsValidMain when the security nature is found; otherwise it keeps whatever
    ''' value it had before.
    ''' </summary>
    Public SecurityNatureDesc As String
    ''' <summary>
    ''' Each failing check in IsValidMain replaces this with one message followed by a "|"
    ''' separator; a passing check leaves it untouched.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Table last returned by the data layer. FillProperties and FillRs both work on its row 0, so
    ''' it links loading and saving. Each Get call replaces it, even with an empty table.
    ''' </summary>
    Private rsMain As New DataTable

    Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property
    Property SecurityNature() As Short
        Get
            SecurityNature = mvarSecurityNature
        End Get
        Set(ByVal Value As Short)
            mvarSecurityNature = Value
        End Set
    End Property
    Property Document1Id() As Integer
        Get
            Document1Id = mvarDocument1Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument1Id = Value
        End Set
    End Property
    Property Document2Id() As Integer
        Get
            Document2Id = mvarDocument2Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument2Id = Value
        End Set
    End Property
    Property Document3Id() As Integer
        Get
            Document3Id = mvarDocument3Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument3Id = Value
        End Set
    End Property
    Property Document4Id() As Integer
        Get
            Document4Id = mvarDocument4Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument4Id = Value
        End Set
    End Property
    Property Document5Id() As Integer
        Get
            Document5Id = mvarDocument5Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument5Id = Value
        End Set
    End Property
    Property Document6Id() As Integer
        Get
            Document6Id = mvarDocument6Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument6Id = Value
        End Set
    End Property
    Property Document7Id() As Integer
        Get
            Document7Id = mvarDocument7Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument7Id = Value
        End Set
    End Property
    Property Document8Id() As Integer
        Get
            Document8Id = mvarDocument8Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument8Id = Value
        End Set
    End Property
    Property Document9Id() As Integer
        Get
            Document9Id = mvarDocument9Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument9Id = Value
        End Set
    End Property
    Property Document10Id() As Integer
        Get
            Document10Id = mvarDocument10Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument10Id = Value
        End Set
    End Property
    Property Document11Id() As Integer
        Get
            Document11Id = mvarDocument11Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument11Id = Value
        End Set
    End Property
    Property Document12Id() As Integer
        Get
            Document12Id = mvarDocument12Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument12Id = Value
        End Set
    End Property
    Property Document13Id() As Integer
        Get
            Document13Id = mvarDocument13Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument13Id = Value
        End Set
    End Property
    Property Document14Id() As Integer
        Get
            Document14Id = mvarDocument14Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument14Id = Value
        End Set
    End Property
    Property Document15Id() As Integer
        Get
            Document15Id = mvarDocument15Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument15Id = Value
        End Set
    End Property
    Property Document16Id() As Integer
        Get
            Document16Id = mvarDocument16Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument16Id = Value
        End Set
    End Property
    Property Document17Id() As Integer
        Get
            Document17Id = mvarDocument17Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument17Id = Value
        End Set
    End Property
    Property Document18Id() As Integer
        Get
            Document18Id = mvarDocument18Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument18Id = Value
        End Set
    End Property
    Property Document19Id() As Integer
        Get
            Document19Id = mvarDocument19Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument19Id = Value
        End Set
    End Property
    Property Document20Id() As Integer
        Get
            Document20Id = mvarDocument20Id
        End Get
        Set(ByVal Value As Integer)
            mvarDocument20Id = Value
        End Set
    End Property
    Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property
    Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property
    Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property
    Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into every property, including Auto_Renamed. Runs after each
    ''' successful Get and again after a save.
    ''' </summary>
    Private Sub FillProperties()
        Dim rs As DataTable

        Try
            rs = rsMain

            ' Reads row 0 only, so rsMain must hold at least one row. Null columns become 0.
            ' Because IIf returns Object and Option Strict is off, each value is converted to the
            ' property type on assignment. A value that does not fit, such as more than 32767 in a
            ' Short property, raises an exception, which is rethrown through LANVOVEXError.
            Auto_Renamed = IIf(IsDBNull(rs.Rows(0).Item("Auto")), 0, rs.Rows(0).Item("Auto"))
            SecurityNature = IIf(IsDBNull(rs.Rows(0).Item("SecurityNature")), 0, rs.Rows(0).Item("SecurityNature"))
            Document1Id = IIf(IsDBNull(rs.Rows(0).Item("Document1Id")), 0, rs.Rows(0).Item("Document1Id"))
            Document2Id = IIf(IsDBNull(rs.Rows(0).Item("Document2Id")), 0, rs.Rows(0).Item("Document2Id"))
            Document3Id = IIf(IsDBNull(rs.Rows(0).Item("Document3Id")), 0, rs.Rows(0).Item("Document3Id"))
            Document4Id = IIf(IsDBNull(rs.Rows(0).Item("Document4Id")), 0, rs.Rows(0).Item("Document4Id"))
            Document5Id = IIf(IsDBNull(rs.Rows(0).Item("Document5Id")), 0, rs.Rows(0).Item("Document5Id"))
            Document6Id = IIf(IsDBNull(rs.Rows(0).Item("Document6Id")), 0, rs.Rows(0).Item("Document6Id"))
            Document7Id = IIf(IsDBNull(rs.Rows(0).Item("Document7Id")), 0, rs.Rows(0).Item("Document7Id"))
            Document8Id = IIf(IsDBNull(rs.Rows(0).Item("Document8Id")), 0, rs.Rows(0).Item("Document8Id"))
            Document9Id = IIf(IsDBNull(rs.Rows(0).Item("Document9Id")), 0, rs.Rows(0).Item("Document9Id"))
            Document10Id = IIf(IsDBNull(rs.Rows(0).Item("Document10Id")), 0, rs.Rows(0).Item("Document10Id"))
            Document11Id = IIf(IsDBNull(rs.Rows(0).Item("Document11Id")), 0, rs.Rows(0).Item("Document11Id"))
            Document12Id = IIf(IsDBNull(rs.Rows(0).Item("Document12Id")), 0, rs.Rows(0).Item("Document12Id"))
            Document13Id = IIf(IsDBNull(rs.Rows(0).Item("Document13Id")), 0, rs.Rows(0).Item("Document13Id"))
            Document14Id = IIf(IsDBNull(rs.Rows(0).Item("Document14Id")), 0, rs.Rows(0).Item("Document14Id"))
            Document15Id = IIf(IsDBNull(rs.Rows(0).Item("Document15Id")), 0, rs.Rows(0).Item("Document15Id"))
            Document16Id = IIf(IsDBNull(rs.Rows(0).Item("Document16Id")), 0, rs.Rows(0).Item("Document16Id"))
            Document17Id = IIf(IsDBNull(rs.Rows(0).Item("Document17Id")), 0, rs.Rows(0).Item("Document17Id"))
            Document18Id = IIf(IsDBNull(rs.Rows(0).Item("Document18Id")), 0, rs.Rows(0).Item("Document18Id"))
            Document19Id = IIf(IsDBNull(rs.Rows(0).Item("Document19Id")), 0, rs.Rows(0).Item("Document19Id"))
            Document20Id = IIf(IsDBNull(rs.Rows(0).Item("Document20Id")), 0, rs.Rows(0).Item("Document20Id"))
            Operator_Renamed = IIf(IsDBNull(rs.Rows(0).Item("Operator")), 0, rs.Rows(0).Item("Operator"))
            Supervisor = IIf(IsDBNull(rs.Rows(0).Item("Supervisor")), 0, rs.Rows(0).Item("Supervisor"))
            Authorised = IIf(IsDBNull(rs.Rows(0).Item("Authorised")), 0, rs.Rows(0).Item("Authorised"))
            Status = IIf(IsDBNull(rs.Rows(0).Item("Status")), 0, rs.Rows(0).Item("Status"))

            ' Clears only the local reference; rsMain still holds the table for a later FillRs or
            ' save.
            rs = Nothing

        Catch excep As Exception
            Throw LANVOVEXError(excep, "FillProperties", g_modName)

        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties for every column except Auto: writes each property into row 0 of
    ''' rsMain and turns 0 into DBNull. For example Document3Id = 0 stores null, which a later
    ''' FillProperties reads back as 0, while Authorised = 1 stores 1.
    ''' </summary>
    Private Sub FillRs()
        Dim rs As DataTable

        Try
            rs = rsMain

            rs.Rows(0).Item("SecurityNature") = IIf(SecurityNature = 0, DBNull.Value, SecurityNature)
            rs.Rows(0).Item("Document1Id") = IIf(Document1Id = 0, DBNull.Value, Document1Id)
            rs.Rows(0).Item("Document2Id") = IIf(Document2Id = 0, DBNull.Value, Document2Id)
            rs.Rows(0).Item("Document3Id") = IIf(Document3Id = 0, DBNull.Value, Document3Id)
            rs.Rows(0).Item("Document4Id") = IIf(Document4Id = 0, DBNull.Value, Document4Id)
            rs.Rows(0).Item("Document5Id") = IIf(Document5Id = 0, DBNull.Value, Document5Id)
            rs.Rows(0).Item("Document6Id") = IIf(Document6Id = 0, DBNull.Value, Document6Id)
            rs.Rows(0).Item("Document7Id") = IIf(Document7Id = 0, DBNull.Value, Document7Id)
            rs.Rows(0).Item("Document8Id") = IIf(Document8Id = 0, DBNull.Value, Document8Id)
            rs.Rows(0).Item("Document9Id") = IIf(Document9Id = 0, DBNull.Value, Document9Id)
            rs.Rows(0).Item("Document10Id") = IIf(Document10Id = 0, DBNull.Value, Document10Id)
            rs.Rows(0).Item("Document11Id") = IIf(Document11Id = 0, DBNull.Value, Document11Id)
            rs.Rows(0).Item("Document12Id") = IIf(Document12Id = 0, DBNull.Value, Document12Id)
            rs.Rows(0).Item("Document13Id") = IIf(Document13Id = 0, DBNull.Value, Document13Id)
            rs.Rows(0).Item("Document14Id") = IIf(Document14Id = 0, DBNull.Value, Document14Id)
            rs.Rows(0).Item("Document15Id") = IIf(Document15Id = 0, DBNull.Value, Document15Id)
            rs.Rows(0).Item("Document16Id") = IIf(Document16Id = 0, DBNull.Value, Document16Id)
            rs.Rows(0).Item("Document17Id") = IIf(Document17Id = 0, DBNull.Value, Document17Id)
            rs.Rows(0).Item("Document18Id") = IIf(Document18Id = 0, DBNull.Value, Document18Id)
            rs.Rows(0).Item("Document19Id") = IIf(Document19Id = 0, DBNull.Value, Document19Id)
            rs.Rows(0).Item("Document20Id") = IIf(Document20Id = 0, DBNull.Value, Document20Id)
            rs.Rows(0).Item("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
            rs.Rows(0).Item("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
            rs.Rows(0).Item("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
            ' Status is the one column stored as it stands, so Status = 0 is saved as 0, not as
            ' null.
            rs.Rows(0).Item("Status") = Status

            rs = Nothing

        Catch excep As Exception
            Throw LANVOVEXError(excep, "FillProperties", g_modName)

        End Try
    End Sub

    ''' <summary>
    ''' Loads the record with key AutoNo. When a row comes back, it fills the properties and returns
    ''' True. With no rows the function ends without a Return, so it yields False; the properties
    ''' keep their old values while rsMain now holds the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim obj As New dDocumentMasterMapping

        Try
            obj = New dDocumentMasterMapping
            rsMain = obj.GetRecord(AutoNo, "", Nothing)

            ' Only row 0 is read, so when several rows come back the rest are ignored.
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            obj = Nothing

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecord", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' Same pattern as GetRecord but keyed on a security nature. On success Auto_Renamed holds the
    ''' key of the row found, and a later update in Update mode writes over that row.
    ''' </summary>
    Public Function GetRecordBySecurityNature(ByVal intSecNat As Short, Optional ByVal dt As DataTable = Nothing) As Boolean

        Dim obj As New dDocumentMasterMapping

        Try
            obj = New dDocumentMasterMapping
            rsMain = obj.GetRecordBySecurityNature(intSecNat, "", Nothing)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            obj = Nothing

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecordBySecurityNature", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' Saves the current properties. In Update mode they are written over row 0 of the table from
    ''' the last Get call, so a Get must have succeeded first. The result is whatever the data
    ''' layer's InsertUpdateRecord returns.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim obj As New dDocumentMasterMapping

        Try
            obj = New dDocumentMasterMapping()

            ' For an insert, rsMain is fetched again with key 0 to obtain the table's columns.
            ' Properties set by the caller survive this only when key 0 returns no rows, because a
            ' returned row would be copied over them by FillProperties.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable()
                GetRecord(0)
            End If

            If UpdateMode = DataUpdateEnum.Insert Then
                ' The new row is added at the end. FillRs writes row 0, so this row receives the
                ' values only when the table was empty before the Add.
                rsMain.Rows.Add(rsMain.NewRow)
            End If

            ' Needs at least one row in rsMain: on an empty table Rows(0) throws, and the error is
            ' rethrown through LANVOVEXError.
            FillRs()

            Dim bRet As Boolean = obj.InsertUpdateRecord(rsMain)

            ' Reloads the properties from row 0 after the save, so they show what the table holds
            ' at that point; for example a column stored as null comes back as 0.
            FillProperties()

            obj = Nothing

            If bRet Then

            End If

            Return bRet

        Catch excep As Exception
            Throw LANVOVEXError(excep, "InsertUpdateRecord", g_modName)

        End Try

    End Function

    ''' <summary>
    ''' Checks only the security nature; the document ids, operator, supervisor and status are not
    ''' examined. Returns True when the security nature is non-zero and found in the statistics data
    ''' under IDX_CTRLSECURITYNATURE.
    ''' </summary>
    Public Function IsValidMain() As Boolean
        Dim oCtrlData As bStatistics = New bStatistics()
        Try
            IsValidMain = True
            ' A zero security nature fails at once with Msg0592 and skips the lookup. This is also
            ' the case after FillProperties has read a null column.
            If SecurityNature = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0592") & "|"
                IsValidMain = False 'Invalid Security Nature
                Exit Function
            Else
                ' On a match the description becomes SecurityNatureDesc; a non-zero value with no
                ' match fails with Msg0593.
                If oCtrlData.GetRecord(Enums.iEnumClass.spStatictics.IDX_CTRLSECURITYNATURE, SecurityNature, Nothing, "") Then
                    SecurityNatureDesc = oCtrlData.Descr
                Else
                    ErrorStr = GetBusinessMessage(BusinessResource.CommonResource, "Msg0593") & "|"
                    IsValidMain = False 'Invalid Security Nature
                    Exit Function
                End If
            End If

            IsValidMain = True

        Catch excep As Exception
            Throw LANVOVEXError(excep, "IsValidMain", g_modName)

        End Try
    End Function

    ''' <summary>
    ''' Loads by security nature together with pCustBankDoc and follows the same return rules as
    ''' GetRecord: True with the properties filled when a row comes back, False with rsMain left
    ''' empty otherwise.
    ''' </summary>
    Public Function GetRecordBySecNatBanCustDocu(ByVal intSecNat As Short, ByVal pCustBankDoc As Integer) As Boolean

        Dim obj As New dDocumentMasterMapping

        Try
            obj = New dDocumentMasterMapping
            rsMain = obj.GetRecordBySecNatBanCustDocu(intSecNat, pCustBankDoc)

            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If

            obj = Nothing

        Catch excep As Exception
            Throw LANVOVEXError(excep, "GetRecordBySecNatBanCustDocu", g_modName)

        End Try

    End Function
End Class
