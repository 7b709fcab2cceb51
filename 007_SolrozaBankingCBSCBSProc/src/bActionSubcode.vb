' Holds one action subcode record (action code, subcode and description) and moves it between its
' properties and a DataTable. The DataTable comes from dActionSubcode, which does the actual reads
' and writes. GetRecord loads the table into rsMain and copies its first row into the properties.
' InsertUpdateRecord copies the properties back into that first row through FillRs and hands the
' table to dActionSubcode for saving, so rsMain is the state the two share. The list, next-number
' and existence calls pass straight through to dActionSubcode, and each method rethrows failures
' wrapped by LANVOVEXError.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.DateAndTime
Imports Microsoft.VisualBasic.Compatibility


Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.BusinessLayer
Imports Solroza.Banking.CBS.DataAccess
Imports Solroza.Banking.CBS.CBSData

Public Class bActionSubcode
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with each method's own name to LANVOVEXError so a wrapped error identifies the class
    ''' and method it came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bActionSubcode"
    ' Local variable(s) to hold property value(s)
    Private mvarActionCode As Short 'local copy
    Private mvarSubCode As Short 'local copy
    Private mvarDescr As String 'local copy
    
    ''' <summary>
    ''' Holds the table from the last GetRecord or a fresh insert row; FillProperties and FillRs
    ''' work only on its first row, so it must hold at least one row before either runs.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String

    'Property for Error Handling
    
    'following is used by the class to identify wheter any data has been changed
    'by the bActionSubcode()
    '
    Private bDataChanged As Boolean

    'audit trail
    Public iBatchID As Integer

    Public Property ActionCode() As Short
        Get
            ActionCode = mvarActionCode
        End Get
        Set(ByVal Value As Short)
            mvarActionCode = Value
        End Set
    End Property

    Public Property Subcode() As Short
        Get
            Subcode = mvarSubCode
        End Get
        Set(ByVal Value As Short)
            mvarSubCode = Value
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
        Try

            'function to set the field values into the class property

            With rsMain
                ' Null columns become 0 or an empty string, so a null ActionCode reads back as 0
                ' and cannot be told apart from a stored 0.
                Me.ActionCode = IIf(IsDBNull(.Rows(0).Item("ActionCode")), 0, .Rows(0).Item("ActionCode"))
                Me.Subcode = IIf(IsDBNull(.Rows(0).Item("SubCode")), 0, .Rows(0).Item("SubCode"))

                Me.Descr = IIf(IsDBNull(.Rows(0).Item("Descr")), "", .Rows(0).Item("Descr"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Mirrors FillProperties: 0 and empty string go back out as DBNull, so for example
                ' Descr = "" is saved as null and ActionCode 0 as null.
                .Rows(0).Item("ActionCode") = IIf(ActionCode = 0, DBNull.Value, ActionCode)
                ' Nothing for a Short is 0, so this test is the same as Subcode = 0.
                .Rows(0).Item("SubCode") = IIf(Subcode = Nothing, DBNull.Value, Subcode)
                .Rows(0).Item("Descr") = IIf(Descr = "", DBNull.Value, Descr)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetRecord(ByRef pActCode As Short, ByVal pSubCode As Short) As Boolean
        Try
            Dim objActionSubcodeD As dActionSubcode = New dActionSubcode

            'get a record from the recordset and convert to the class property
            rsMain = objActionSubcodeD.GetRecord(pActCode, pSubCode, "")

            ' With Option Strict Off a nonzero row count counts as True; with no rows the
            ' properties keep their earlier values and the function returns its default of False.
            If rsMain.Rows.Count Then
                FillProperties()
                GetRecord = True
            Else
            End If
            objActionSubcodeD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        Finally


        End Try
    End Function


    'Returns true if successfully insert/updated otherwise false
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

        Dim objActionSubcodeD As dActionSubcode
        Dim objNewRow As DataRow

        Try

            objActionSubcodeD = New dActionSubcode

            ' When nothing was loaded yet, GetRecord replaces this new table with whatever the
            ' data layer returns for the current ActionCode and Subcode, so an update can work on
            ' the stored row.
            If rsMain Is Nothing Then
                rsMain = New DataTable
                Call GetRecord(ActionCode, Subcode)
            End If


            ' Insert discards any loaded rows and adds one blank row built from the table's
            ' columns, giving FillRs a row 0 to write into; update writes over the row already
            ' loaded, so it needs a record to have been found.
            If UpdateMode = DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                objNewRow = rsMain.NewRow
                rsMain.Rows.Add(objNewRow)
            Else
                'UPDATE CHANGES
            End If

            Call FillRs()

            ' The result is whatever dActionSubcode reports for saving the table.
            InsertUpdateRecord = objActionSubcodeD.InsertUpdateRecord(rsMain)
            objActionSubcodeD = Nothing
            If InsertUpdateRecord = True Then
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally

        End Try

    End Function

    'Returns the recordset of the MODULEs
    Public Function GetList() As DataTable
        Try
            With New dActionSubcode
                GetList = .GetList
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)

        End Try
    End Function

    'Returns the recordset of the MODULEs
    Public Function GetListByActionCode(ByVal pActionCode As Short) As DataTable
        Try
            Dim objActionSubcodeD As dActionSubcode
            objActionSubcodeD = New dActionSubcode
            GetListByActionCode = objActionSubcodeD.GetListByActionCode(pActionCode)
            objActionSubcodeD = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetListByActionCode", gModuleName)
        Finally


        End Try
    End Function

    ''' <summary>
    ''' Returns the next number as worked out by dActionSubcode for the given action code.
    ''' </summary>
    Public Function AutoNo(ByVal pAcTCode As Short) As Integer
        Dim objActionSubcodeD As dActionSubcode
        Try


            objActionSubcodeD = New dActionSubcode
            AutoNo = objActionSubcodeD.AutoNo(pAcTCode)

        Catch ex As Exception


            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            objActionSubcodeD = Nothing

        End Try
    End Function


    Public Function IsExisting(ByVal pActCode As Short, ByVal pSubCode As Short) As Boolean
        Dim objActionSubcodeD As dActionSubcode
        Dim rsTemp As DataTable
        Try


            objActionSubcodeD = New dActionSubcode
            rsTemp = objActionSubcodeD.GetRecord(pActCode, pSubCode, "")

            ' A missing table and an empty one both mean no such record.
            If rsTemp Is Nothing Then
                IsExisting = False
                Exit Function
            End If

            If rsTemp.Rows.Count = 0 Then
                IsExisting = False
            Else
                IsExisting = True
            End If
            
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsExisting", gModuleName)
        Finally
            
        End Try
    End Function

    ''' <summary>
    ''' Gets the next change-history batch number from the running-number sequence kept by
    ''' bRunningNumbers.
    ''' </summary>
    Private Function GetCorrectionBatchID() As Integer

        Dim objRunningNumbers As New bRunningNumbers

        Try
            GetCorrectionBatchID = objRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)

        Finally


        End Try
    End Function
End Class
