' Maps one option-list record between a data-layer DataTable and typed properties covering menu
' position, rights strings, a program id and several allow flags. GetRecord looks a record up by
' option code and GetRecordByProgID by program id. Each stores the table in the shared rsMain
' field and, when it has a row, lets FillProperties copy row 0 into the properties.
' InsertUpdateRecord prepares a table with a new row for inserts or when nothing is loaded. It
' then lets FillRs copy the properties into row 0 and passes the table to the data layer to save.
Option Strict On
Option Explicit On
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports iCBSBusiness.businessHelper
Imports Solroza.Banking.CBS.CBSProc.BusinessCommon

Public Class bOptionList
    Inherits BusinessCommon
    ''' <summary>
    ''' Module name passed to LANVOVEXError with each method name, so wrapped errors identify both.
    ''' </summary>
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bOptionList"
    '**** Property Variables ****
    Private mvarCode As Integer
    Private mvarFunctionName As String
    Private mvarMenuID As Short
    Private mvarSubMenuID As Short
    Private mvarUserRights As String
    Private mvarTermRights As String
    ''' <summary>
    ''' ProgId is Integer like Code, while the menu ids and allow flags are Short, which decides
    ''' whether CInt or CShort loads each column.
    ''' </summary>
    Private mvarProgId As Integer
    Private mvarAllowedByBank As Short
    Private mvarAllowOtherBranchDefault As Short
    Private mvarAllowOtherBranch As Short
    Private mvarAllowOfflineDefault As Short
    ''' <summary>
    ''' This spelling matches the column name read in FillProperties and written in FillRs, so
    ''' renaming the column means changing both places.
    ''' </summary>
    Private mvarAllowOffiline As Short


#Region " Property Definition "
    Public Property Code() As Integer
        Get
            Code = mvarCode
        End Get
        Set(ByVal Value As Integer)
            mvarCode = Value
        End Set
    End Property
    Public Property FunctionName() As String
        Get
            FunctionName = mvarFunctionName
        End Get
        Set(ByVal Value As String)
            mvarFunctionName = Value
        End Set
    End Property
    Public Property MenuID() As Short
        Get
            MenuID = mvarMenuID
        End Get
        Set(ByVal Value As Short)
            mvarMenuID = Value
        End Set
    End Property
    Public Property SubMenuID() As Short
        Get
            SubMenuID = mvarSubMenuID
        End Get
        Set(ByVal Value As Short)
            mvarSubMenuID = Value
        End Set
    End Property
    Public Property UserRights() As String
        Get
            UserRights = mvarUserRights
        End Get
        Set(ByVal Value As String)
            mvarUserRights = Value
        End Set
    End Property
    Public Property TermRights() As String
        Get
            TermRights = mvarTermRights
        End Get
        Set(ByVal Value As String)
            mvarTermRights = Value
        End Set
    End Property
    Public Property ProgID() As Integer
        Get
            ProgID = mvarProgId
        End Get
        Set(ByVal Value As Integer)
            mvarProgId = Value
        End Set
    End Property
    Public Property AllowedByBank() As Short
        Get

            AllowedByBank = mvarAllowedByBank

        End Get
        Set(ByVal Value As Short)
            mvarAllowedByBank = Value
        End Set
    End Property
    Public Property AllowOtherBranchDefault() As Short
        Get

            AllowOtherBranchDefault = mvarAllowOtherBranchDefault
        End Get
        Set(ByVal Value As Short)
            mvarAllowOtherBranchDefault = Value
        End Set
    End Property
    Public Property AllowOtherBranch() As Short
        Get

            AllowOtherBranch = mvarAllowOtherBranch
        End Get
        Set(ByVal Value As Short)
            mvarAllowOtherBranch = Value
        End Set
    End Property
    Public Property AllowOfflineDefault() As Short
        Get

            AllowOfflineDefault = mvarAllowOfflineDefault
        End Get
        Set(ByVal Value As Short)
            mvarAllowOfflineDefault = Value
        End Set
    End Property
    Public Property AllowOffiline() As Short
        Get

            AllowOffiline = mvarAllowOffiline
        End Get
        Set(ByVal Value As Short)
            mvarAllowOffiline = Value
        End Set
    End Property


#End Region
    ''' <summary>
    ''' rsMain and dr are shared by the load and save methods, so a save after a successful load
    ''' writes into the same table and row 0 that were read.
    ''' </summary>
    Dim rsMain As DataTable
    Dim dr As DataRow
    Private Sub FillProperties()
        ' **********************************************************************************
        '   Routine Name 	    : FillProperties
        '   Description         : Populates Class variables with field values
        '                         from the database
        ' **********************************************************************************

        Try
            ' Only row 0 is read, and callers check Rows.Count first. Null numbers load as 0 and
            ' null strings as empty. Code and ProgId use CInt. The other numeric columns use
            ' CShort, which throws on values outside -32768 to 32767, and the error is rethrown
            ' through LANVOVEXError.
            Code = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("Code")), 0, rsMain.Rows(0).Item("Code")))
            FunctionName = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("FunctionName")), "", rsMain.Rows(0).Item("FunctionName")))
            MenuID = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("MenuID")), 0, rsMain.Rows(0).Item("MenuID")))
            SubMenuID = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("SubMenuID")), 0, rsMain.Rows(0).Item("SubMenuID")))
            ' Both rights values are kept as the stored strings, with null loading as empty;
            ' nothing here parses them.
            UserRights = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("UserRights")), "", rsMain.Rows(0).Item("UserRights")))
            TermRights = CStr(IIf(IsDBNull(rsMain.Rows(0).Item("TermRights")), "", rsMain.Rows(0).Item("TermRights")))
            ' ProgId uses CInt, so it accepts the full Integer range; e.g. 40000 loads here, but
            ' the same value in a CShort column such as MenuID would throw.
            ProgID = CInt(IIf(IsDBNull(rsMain.Rows(0).Item("ProgId")), 0, rsMain.Rows(0).Item("ProgId")))
            AllowedByBank = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("AllowedByBank")), 0, rsMain.Rows(0).Item("AllowedByBank")))
            AllowOtherBranchDefault = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("AllowOtherBranchDefault")), 0, rsMain.Rows(0).Item("AllowOtherBranchDefault")))
            AllowOtherBranch = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("AllowOtherBranch")), 0, rsMain.Rows(0).Item("AllowOtherBranch")))
            AllowOfflineDefault = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("AllowOfflineDefault")), 0, rsMain.Rows(0).Item("AllowOfflineDefault")))
            AllowOffiline = CShort(IIf(IsDBNull(rsMain.Rows(0).Item("AllowOffiline")), 0, rsMain.Rows(0).Item("AllowOffiline")))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        ' **********************************************************************************
        '   Routine Name 	    : FillRs
        '   Description         : Populates the record set with Class variables
        '                         values before storing in the database
        ' **********************************************************************************

        Try
            ' Rows(0) throws on an empty table, and the error is rethrown through LANVOVEXError.
            dr = rsMain.Rows(0)
            ' Each zero number and each empty or Nothing string is stored as DBNull, the reverse
            ' of FillProperties. For example, AllowedByBank = 0 saves as null and a null
            ' AllowedByBank reloads as 0, so 0 and null look the same after a round trip.
            dr.Item("Code") = IIf(Code = 0, DBNull.Value, Code)
            dr.Item("FunctionName") = IIf(FunctionName = "", DBNull.Value, FunctionName)
            dr.Item("MenuID") = IIf(MenuID = 0, DBNull.Value, MenuID)
            dr.Item("SubMenuID") = IIf(SubMenuID = 0, DBNull.Value, SubMenuID)
            dr.Item("UserRights") = IIf(UserRights = "", DBNull.Value, UserRights)
            dr.Item("TermRights") = IIf(TermRights = "", DBNull.Value, TermRights)
            dr.Item("ProgId") = IIf(ProgID = 0, DBNull.Value, ProgID)
            dr.Item("AllowedByBank") = IIf(AllowedByBank = 0, DBNull.Value, AllowedByBank)
            dr.Item("AllowOtherBranchDefault") = IIf(AllowOtherBranchDefault = 0, DBNull.Value, AllowOtherBranchDefault)
            dr.Item("AllowOtherBranch") = IIf(AllowOtherBranch = 0, DBNull.Value, AllowOtherBranch)
            dr.Item("AllowOfflineDefault") = IIf(AllowOfflineDefault = 0, DBNull.Value, AllowOfflineDefault)
            dr.Item("AllowOffiline") = IIf(AllowOffiline = 0, DBNull.Value, AllowOffiline)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True after filling the properties when a row matches OptionCode. With no row the
    ''' properties keep their previous values and the function returns the default False, but rsMain
    ''' is still replaced by the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal OptionCode As Integer) As Boolean
        ' **********************************************************************************
        '   Routine Name 	    : GetRecord
        '   Description         : This method returns a record based on the option code
        ' **********************************************************************************
        Dim objOptionList As Solroza.Banking.CBS.CBSData.dOptionList
        Try
            objOptionList = New Solroza.Banking.CBS.CBSData.dOptionList
            rsMain = objOptionList.GetRecord(OptionCode, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            objOptionList = Nothing
        End Try
    End Function

    Public Function GetRecordByProgID(ByVal iProgID As Integer) As Boolean
        ' **********************************************************************************
        '   Routine Name 	    : GetRecordByProgID
        '   Description         : This method returns a record based on the program id
        ' **********************************************************************************
        Dim objOptionList As Solroza.Banking.CBS.CBSData.dOptionList
        Try
            objOptionList = New Solroza.Banking.CBS.CBSData.dOptionList
            ' Unlike GetRecord, the data-layer call takes only the program id. The result replaces
            ' rsMain in the same way, so a following save writes into the row found here.
            rsMain = objOptionList.GetRecordByProgID(iProgID)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByProgID", g_modName)
        Finally
            objOptionList = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        ' **********************************************************************************
        '   Routine Name 	    : InsertUpdateRecord
        '   Description         : This method does the actual insertion or updation in the 
        '                         database
        ' **********************************************************************************
        Dim InsertUpdateRecordRet As Boolean
        Dim objOptionList As Solroza.Banking.CBS.CBSData.dOptionList
        Try
            objOptionList = New Solroza.Banking.CBS.CBSData.dOptionList

            ' Or evaluates both sides. For an insert, or when no table is loaded yet, GetRecord(0)
            ' reloads the table for option code 0 and a blank row is appended before FillRs runs;
            ' in every other case the table from the last load is reused as it is.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                GetRecord(0)
                dr = rsMain.NewRow
                rsMain.Rows.Add(dr)
            End If
            FillRs()

            ' The Boolean from the data-layer save is returned unchanged.
            InsertUpdateRecordRet = objOptionList.InsertUpdateRecord(rsMain)

            Return InsertUpdateRecordRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            ' Runs after Return and after a throw, so the data-layer reference is dropped either
            ' way.
            objOptionList = Nothing
        End Try
    End Function
End Class
