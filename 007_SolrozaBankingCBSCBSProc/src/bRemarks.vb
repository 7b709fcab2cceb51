' Loads, edits and saves a single account remarks row, and reverses logged changes to such rows.
' GetRecord asks dRemarks for a table, keeps it in rsMain and copies row 0 into the properties.
' InsertUpdateRecord writes the properties back into that table through FillRs and hands it to
' dRemarks. The list, removal and delete calls pass straight through to a new dRemarks. GetRecord
' and ReverseRemarksDetails both replace rsMain and the properties of this instance.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Public Class bRemarks
    Inherits BusinessCommon
    ''' <summary>
    ''' Passed with the method name to LANVOVEXError whenever a caught exception is rethrown.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRemarks"

    Private mvarAuto As Int32
    Private mvarBranchCode As Int32
    Private mvarAcno As Double
    Private mvarRemarks As String
    Private mvarType As Short
    Private mvarDepositNumber As Short
    Private mvarStatus As Int32
    ''' <summary>
    ''' Table from the last GetRecord call. FillRs edits it and InsertUpdateRecord sends it to the
    ''' data layer, so it must be loaded before an update.
    ''' </summary>
    Private rsMain As DataTable
    Private dr As DataRow

    Public Property Auto() As Int32
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Int32)
            mvarAuto = value
        End Set
    End Property

    Public Property BranchCode() As Int32
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Int32)
            mvarBranchCode = value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Return mvarAcno
        End Get
        Set(ByVal value As Double)
            mvarAcno = value
        End Set
    End Property
    Public Property DepositNumber() As Short
        Get
            Return mvarDepositNumber
        End Get
        Set(ByVal value As Short)
            mvarDepositNumber = value
        End Set
    End Property
    Public Property Remarks() As String
        Get
            Return mvarRemarks
        End Get
        Set(ByVal value As String)
            mvarRemarks = value
        End Set
    End Property
    Public Property rType() As Short
        Get
            Return mvarType
        End Get
        Set(ByVal value As Short)
            mvarType = value
        End Set
    End Property

    ''' <summary>
    ''' Kept as Int32 but the setter only takes Short, so the CShort in the getter cannot overflow.
    ''' </summary>
    Public Property Status() As Short
        Get
            Return CShort(mvarStatus)
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Appending "" turns DBNull into an empty string, and Val("") is 0, so a null numeric column
    ''' becomes 0 and a null Remarks becomes "".
    ''' </summary>
    Private Sub FillProperties(ByVal dr As DataRow)
        Try
            Auto = Val(dr("Auto") & "")
            BranchCode = Val(dr("BranchCode") & "")
            Acno = Val(dr("Acno") & "")
            DepositNumber = Val(dr("depositnumber") & "")
            Remarks = IIf(IsDBNull(dr("Remarks")), "", dr("Remarks").ToString)
            rType = Val(dr("Type") & "")
            Status = Val(dr("Status") & "")
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes the mapping of FillProperties: a zero Auto, an empty Remarks and a zero Type are
    ''' stored as DBNull. It only ever writes row 0 of rsMain.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Rows(0).Item("BranchCode") = BranchCode
                .Rows(0).Item("Acno") = Acno
                .Rows(0).Item("depositnumber") = DepositNumber
                .Rows(0).Item("Remarks") = IIf(Remarks = "", DBNull.Value, Remarks)
                .Rows(0).Item("Type") = IIf(rType = 0, DBNull.Value, rType)
                .Rows(0).Item("Status") = Status
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' When no row matches, it returns False and leaves the properties as they were, but rsMain
    ''' still becomes the empty table.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Int32, ByVal pAuto As Int32) As Boolean
        Try
            rsMain = New dRemarks().GetRecord(pBranchCode, pAuto, Nothing)
            If rsMain.Rows.Count = 0 Then
                Return False
            Else
                FillProperties(rsMain.Rows(0))
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        ' TIP: UpdateMode 1 for inserting new record
        ' UpdateMode 2 for updating existing record
        Try
            With New dRemarks()
                ' Or does not short-circuit, so both tests always run. Insert mode, or no earlier
                ' load, fetches the table with Auto 0, and the result of that call is ignored.
                If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                    'Make a new record..
                    GetRecord(mvarBranchCode, 0)
                End If
                'DataUpdation
                
                If UpdateMode = DataUpdateEnum.Insert Then
                    ' The new row is added to the table before FillRs fills row 0.
                    dr = rsMain.NewRow
                    rsMain.Rows.Add(dr)
                Else
                    ' Update mode edits the row left by the earlier GetRecord for this record.
                    dr = rsMain.Rows(0)
                End If

                ' The properties are refreshed from dr after the save, so they show the row as it
                ' was sent.
                FillRs()

                'DataUpdation to Database
                Dim blnReturnValue As Boolean = .InsertUpdateRecord(rsMain)

                'Properties Reset
                FillProperties(dr)
                If blnReturnValue Then
                End If
                Return blnReturnValue
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' A SerialNumber of 0 is the default when the caller omits it.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double, Optional ByVal SerialNumber As Int16 = 0) As DataTable
        Dim objRemarks As dRemarks
        Try
            objRemarks = New dRemarks()
            Return objRemarks.GetList(pAcNo, SerialNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objRemarks = Nothing
        End Try
    End Function
    ''' <summary>
    ''' SerialNumber is ByRef and is handed on to dRemarks. Errors here are tagged "GetList".
    ''' </summary>
    Public Function GetListDisplay(ByVal pAcNo As Double, Optional ByRef SerialNumber As Int16 = 0) As DataTable
        Dim objRemarks As dRemarks
        Try
            objRemarks = New dRemarks()
            Return objRemarks.GetListDisplay(pAcNo, SerialNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            objRemarks = Nothing
        End Try
    End Function
    Public Function RemoveContents(ByVal AcnoID As Double, Optional ByRef SerialNumber As Object = Nothing) _
            As Boolean
        Try
            ' A missing SerialNumber is set to 0, and the caller's variable is also updated
            ' because the parameter is ByRef. CShort throws for a value outside the Short range or
            ' one that is not numeric, and the Catch rethrows it.
            If IsNothing(SerialNumber) Then
                SerialNumber = 0
            Else
                SerialNumber = SerialNumber
            End If

            Dim objRemarks As New dRemarks()
            Return objRemarks.RemoveContents(AcnoID, CShort(SerialNumber))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", gModuleName)
        End Try
    End Function
    Public Function DeleteRecord(ByVal pBranchCode As Int32, ByVal lgAuto As Int32) As Boolean
        Try
            Return New dRemarks().DeleteRecord(pBranchCode, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Each history row names a record by BranchCode and FirstCode, a column index by FieldCode,
    ''' and an old value. Rows whose record is not found are skipped. The result stays True unless
    ''' an exception is thrown.
    ''' </summary>
    Public Function ReverseRemarksDetails(ByRef rsHist As DataTable) As Boolean
        Dim clsRemarks As dRemarks
        Try
            Dim dr As DataRow
            clsRemarks = New dRemarks

            Dim fld As Short

            ReverseRemarksDetails = True

            For Each dr In rsHist.Rows
                If GetRecord(CInt(dr("BranchCode")), CInt(dr("FirstCode"))) Then
                    ' This loop only finds the column whose index equals FieldCode, so a FieldCode
                    ' outside the column range changes nothing. For example, FieldCode 4 restores
                    ' column 4.
                    For fld = 0 To rsMain.Columns.Count - 1
                        If dr("FieldCode") = fld Then
                            ' An OldValue of "NEW RECORD", in any case and with surrounding spaces
                            ' trimmed, sets Status to 9 instead of restoring a column.
                            If UCase(Trim(dr("OldValue") & "")) = "NEW RECORD" Then
                                rsMain.Rows(0).Item("Status") = 9
                            Else
                                rsMain.Rows(0).Item(fld) = dr("OldValue")
                            End If
                            ' Each matched history row is saved at once, so several rows for one
                            ' record mean several saves.
                            clsRemarks.InsertUpdateRecord(rsMain)
                            Exit For
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            Throw LANVOVEXError(ex, "ReverseRemarksDetails", gModuleName)
        Finally
            clsRemarks = Nothing
        End Try
    End Function
End Class
