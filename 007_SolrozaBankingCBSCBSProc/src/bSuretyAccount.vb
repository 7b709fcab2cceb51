' Business-layer wrapper for surety-account records: it loads a row through dSuretyAccount into
' rsMain, copies its columns into the properties, and later writes the properties back into that
' same row before the data layer saves it. rsMain is shared state, so an update relies on a prior
' GetRecord, while Insert mode builds a fresh row itself. ReverseSuretyDetails reuses GetRecord
' and rsMain to restore old column values from history rows. Every failure is rethrown through
' LANVOVEXError with the method name and g_modName.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Public Class bSuretyAccount
    Inherits BusinessCommon


    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bSuretyAccount"

    Private mvarAuto As Integer 'local copy
    Private mvarAcno As Double 'local copy
    Private mvarBranchCode As Integer 'local copy
    Private mvarSuretyCode As Integer 'local copy
    Private mvarStatus As Short 'local copy
    'local variable to hold the recordset for this instance
    Private rsMain As DataTable
    Private dr As DataRow
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property Acno() As Double
        Get
            Acno = mvarAcno
        End Get
        Set(ByVal Value As Double)
            mvarAcno = Value
        End Set
    End Property

    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal Value As Integer)
            mvarBranchCode = Value
        End Set
    End Property

    Public Property SuretyCode() As Integer
        Get
            SuretyCode = mvarSuretyCode
        End Get
        Set(ByVal Value As Integer)
            mvarSuretyCode = Value
        End Set
    End Property

    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal Value As Short)
            mvarStatus = Value
        End Set
    End Property

    Private Sub FillProperties()
        Try

            ' Null columns become 0, so a null SuretyCode shows as SuretyCode = 0; this needs at
            ' least one row, which GetRecord checks before calling.
            Auto_Renamed = IIf(IsDBNull(rsMain.Rows(0)("Auto")), 0, rsMain.Rows(0)("Auto"))
            Acno = IIf(IsDBNull(rsMain.Rows(0)("Acno")), 0, rsMain.Rows(0)("Acno"))
            BranchCode = IIf(IsDBNull(rsMain.Rows(0)("BranchCode")), 0, rsMain.Rows(0)("BranchCode"))
            SuretyCode = IIf(IsDBNull(rsMain.Rows(0)("SuretyCode")), 0, rsMain.Rows(0)("SuretyCode"))
            Status = IIf(IsDBNull(rsMain.Rows(0)("Status")), 0, rsMain.Rows(0)("Status"))
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FillRs()
        Try

            ' Mirrors FillProperties in reverse: a zero Acno, BranchCode or SuretyCode is stored
            ' as DBNull, while Status is written even when 0, and Auto is never written back.
            dr = rsMain.Rows(0)
            dr("Acno") = IIf(Acno = 0, DBNull.Value, Acno)
            dr("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
            dr("SuretyCode") = IIf(SuretyCode = 0, DBNull.Value, SuretyCode)
            dr("Status") = Status
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", g_modName)
        End Try
    End Sub


    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal iAutoNo As Integer) As Boolean
        Dim obj As dSuretyAccount
        Try
            obj = New dSuretyAccount
            ' rsMain is replaced even when no row is found; the function then returns the default
            ' False and the properties keep their earlier values.
            rsMain = obj.GetRecord(pBranchCode, iAutoNo, Nothing)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecord = True
                Exit Function
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As EnumClass.DataUpdateEnum) As Boolean
        Dim obj As dSuretyAccount
        Try
            obj = New dSuretyAccount

            'if recordset is nothing then call get record
            If (rsMain Is Nothing) Or (UpdateMode = EnumClass.DataUpdateEnum.Insert) Then
                ' then set the recordset to a row added to the table.
                GetRecord(mvarBranchCode, 0)
                ' With auto number 0, GetRecord is used to obtain the table's columns; the new row
                ' is inserted at position 0 so FillRs and the save both act on it as row 0. In
                ' update mode the row from the previous GetRecord is reused.
                dr = rsMain.NewRow
                rsMain.Rows.InsertAt(dr, 0)
            End If

            FillRs()

            ' The result of the save is whatever the data layer reports for the whole table.
            InsertUpdateRecord = obj.InsertUpdateRecord(rsMain)

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    Public Function RemoveContents(ByVal AcnoID As Double) As Boolean
        Dim obj As dSuretyAccount
        Try
            obj = New dSuretyAccount
            ' The account number goes straight to the data layer; rsMain and the properties are
            ' not touched.
            Return obj.RemoveContents(AcnoID)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "RemoveContents", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the account number as is, without loading it into rsMain.
    ''' </summary>
    Public Function GetList(ByVal pAcNo As Double) As DataTable
        Dim obj As dSuretyAccount
        Dim rs As DataTable
        Try
            obj = New dSuretyAccount
            rs = obj.GetList(pAcNo)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", g_modName)
        Finally
            obj = Nothing
            rs = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Deletes by the same branch and auto-number key GetRecord uses; rsMain is left unchanged.
    ''' </summary>
    Public Function DeleteRecord(ByVal pBranchCode As Integer, ByVal lgAuto As Integer) As Boolean
        Dim obj As dSuretyAccount
        Try
            obj = New dSuretyAccount
            DeleteRecord = obj.DeleteRecord(pBranchCode, lgAuto)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        Finally
            obj = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Each history row names a record (BranchCode, FirstCode as its auto number), a column ordinal
    ''' (FieldCode) and the OldValue to put back.
    ''' </summary>
    Public Function ReverseSuretyDetails(ByRef rsHist As DataTable) As Boolean
        Dim Obj As dSuretyAccount
        Dim i As Short
        Dim rsTemp As DataRow
        Try
            Obj = New dSuretyAccount                        '// Create Object for Data Processing

            ' Set up front, so the function returns True whenever no exception occurs, even if
            ' some history rows match no record.
            ReverseSuretyDetails = True

            If rsHist.Rows.Count > 0 Then
                For Each rsTemp In rsHist.Rows
                    ' History rows whose record cannot be loaded are skipped silently.
                    If GetRecord(rsTemp("BranchCode"), rsTemp("FirstCode")) Then
                        ' Scans ordinals for the one equal to FieldCode; for example, FieldCode 3
                        ' restores column 3 of row 0.
                        For i = 0 To rsMain.Columns.Count - 1

                            If rsTemp("FieldCode") = i Then
                                ' An OldValue of "NEW RECORD", in any case and with surrounding
                                ' spaces, writes 9 instead of the text.
                                If UCase(Trim(rsTemp("OldValue") & "")) = "NEW RECORD" Then
                                    rsMain.Rows(0).Item(i) = 9
                                Else
                                    rsMain.Rows(0).Item(i) = rsTemp("OldValue")
                                End If
                                ' Each history row is saved on its own, so several rows for one
                                ' record cause several saves.
                                Obj.InsertUpdateRecord(rsMain)
                                Exit For
                            End If
                        Next
                    End If
                Next
            End If

            Exit Function               '// If no error then Exit Function

        Catch ex As Exception           '// Any error Occured, throw the error to UI
            Throw LANVOVEXError(ex, "ReverseSuretyDetails", g_modName)
        Finally
            Obj = Nothing
        End Try
    End Function

End Class
