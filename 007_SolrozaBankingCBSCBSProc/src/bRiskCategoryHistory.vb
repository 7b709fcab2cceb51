''' <summary>
''' Keeps one risk category history record, keyed by an integer AutoNo, as typed properties mirrored
''' to and from row 0 of the DataTable in rsMain. GetRecord converts the key string to Integer,
''' loads the row through CBSData.dRiskCategoryHistory and copies it into the properties.
''' InsertUpdateRecord copies the properties back, saves the table and re-reads the row; after a
''' successful insert it passes AutoNo and AcNo to the data layer's UpdateLastAutoNo. No change
''' history is written on update. Errors in these routines are rethrown through LANVOVEXError with
''' the method name.
''' </summary>
Public Class bRiskCategoryHistory
    Inherits BusinessCommon

    Private mvarAutoNo As Integer         'dim
    Private mvarAcNo As Long              'dim
    ''' <summary>
    ''' The Old and New Dr, Cr and Tran categories are stored exactly as given: nothing here
    ''' compares an old value with its new one or checks its range beyond the Short type (-32768 to
    ''' 32767).
    ''' </summary>
    Private mvarOldDrRiskCategory As Short  'dim
    Private mvarNewDrRiskCategory As Short  'dim
    Private mvarDrTurnOver As Decimal     'dim
    Private mvarOldCrRiskCategory As Short  'dim
    Private mvarNewCrRiskCategory As Short  'dim
    Private mvarCrTurnOver As Decimal     'dim
    Private mvarChangeBy As Short         'dim
    Private mvarEntryOpr As Integer       'dim
    Private mvarEntryNode As Integer      'dim
    Private mvarEntryDate As Date         'dim
    Private mvarEntryTime As Date         'dim
    ''' <summary>
    ''' Held only in memory: FillProperties and FillRs never read or write a LastAutoNo column, so
    ''' it keeps whatever a caller last set.
    ''' </summary>
    Private mvarLastAutoNo As Integer     'dim
    Private mvarOldRiskCategoryTran As Short  'dim
    Private mvarNewRiskCategoryTran As Short  'dim
    Private mvarDailyAuto As Integer      'dim

    ''' <summary>
    ''' Starts as an empty DataTable with no columns or rows, so calling InsertUpdateRecord in
    ''' update mode before a successful GetRecord fails on Rows(0) inside FillRs.
    ''' </summary>
    Private rsMain As New DataTable       'Main recordset

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bRiskCategoryParameters"
    Public ErrorStr As String

    Public Property AutoNo As Integer              'Public Properties
        Get
            Return mvarAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarAutoNo = value
        End Set
    End Property
    Public Property AcNo As Long              'Public Properties
        Get
            Return mvarAcNo
        End Get
        Set(ByVal value As Long)
            mvarAcNo = value
        End Set
    End Property
    Public Property OldDrRiskCategory As Short              'Public Properties
        Get
            Return mvarOldDrRiskCategory
        End Get
        Set(ByVal value As Short)
            mvarOldDrRiskCategory = value
        End Set
    End Property
    Public Property NewDrRiskCategory As Short              'Public Properties
        Get
            Return mvarNewDrRiskCategory
        End Get
        Set(ByVal value As Short)
            mvarNewDrRiskCategory = value
        End Set
    End Property
    Public Property DrTurnOver As Decimal              'Public Properties
        Get
            Return mvarDrTurnOver
        End Get
        Set(ByVal value As Decimal)
            mvarDrTurnOver = value
        End Set
    End Property
    Public Property OldCrRiskCategory As Short              'Public Properties
        Get
            Return mvarOldCrRiskCategory
        End Get
        Set(ByVal value As Short)
            mvarOldCrRiskCategory = value
        End Set
    End Property
    Public Property NewCrRiskCategory As Short              'Public Properties
        Get
            Return mvarNewCrRiskCategory
        End Get
        Set(ByVal value As Short)
            mvarNewCrRiskCategory = value
        End Set
    End Property
    Public Property CrTurnOver As Decimal              'Public Properties
        Get
            Return mvarCrTurnOver
        End Get
        Set(ByVal value As Decimal)
            mvarCrTurnOver = value
        End Set
    End Property
    Public Property ChangeBy As Short              'Public Properties
        Get
            Return mvarChangeBy
        End Get
        Set(ByVal value As Short)
            mvarChangeBy = value
        End Set
    End Property
    Public Property EntryOpr As Integer              'Public Properties
        Get
            Return mvarEntryOpr
        End Get
        Set(ByVal value As Integer)
            mvarEntryOpr = value
        End Set
    End Property
    Public Property EntryNode As Integer              'Public Properties
        Get
            Return mvarEntryNode
        End Get
        Set(ByVal value As Integer)
            mvarEntryNode = value
        End Set
    End Property
    Public Property EntryDate As Date              'Public Properties
        Get
            Return mvarEntryDate
        End Get
        Set(ByVal value As Date)
            mvarEntryDate = value
        End Set
    End Property
    Public Property EntryTime As Date              'Public Properties
        Get
            Return mvarEntryTime
        End Get
        Set(ByVal value As Date)
            mvarEntryTime = value
        End Set
    End Property
    Public Property LastAutoNo As Integer              'Public Properties
        Get
            Return mvarLastAutoNo
        End Get
        Set(ByVal value As Integer)
            mvarLastAutoNo = value
        End Set
    End Property
    Public Property OldRiskCategoryTran As Short              'Public Properties
        Get
            Return mvarOldRiskCategoryTran
        End Get
        Set(ByVal value As Short)
            mvarOldRiskCategoryTran = value
        End Set
    End Property
    Public Property NewRiskCategoryTran As Short              'Public Properties
        Get
            Return mvarNewRiskCategoryTran
        End Get
        Set(ByVal value As Short)
            mvarNewRiskCategoryTran = value
        End Set
    End Property
    Public Property DailyAuto As Integer              'Public Properties
        Get
            Return mvarDailyAuto
        End Get
        Set(ByVal value As Integer)
            mvarDailyAuto = value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                ' AutoNo has no DBNull fallback, so a null here fails the conversion and is
                ' rethrown through LANVOVEXError. Every other numeric column reads a null as 0.
                AutoNo = .Rows(0).Item("AutoNo")                                    'int
                ' A null becomes 0 here, and FillRs then writes 0 back, so after a round trip a
                ' stored null cannot be told apart from a stored 0. IIf returns Object, which is
                ' narrowed to each property's type on assignment.
                AcNo = IIf(IsDBNull(.Rows(0).Item("AcNo")), 0, .Rows(0).Item("AcNo"))                  'bigint
                OldDrRiskCategory = IIf(IsDBNull(.Rows(0).Item("OldDrRiskCategory")), 0, .Rows(0).Item("OldDrRiskCategory"))     'smallint
                NewDrRiskCategory = IIf(IsDBNull(.Rows(0).Item("NewDrRiskCategory")), 0, .Rows(0).Item("NewDrRiskCategory"))     'smallint
                DrTurnOver = IIf(IsDBNull(.Rows(0).Item("DrTurnOver")), 0, .Rows(0).Item("DrTurnOver"))             'decimal
                OldCrRiskCategory = IIf(IsDBNull(.Rows(0).Item("OldCrRiskCategory")), 0, .Rows(0).Item("OldCrRiskCategory"))     'smallint
                NewCrRiskCategory = IIf(IsDBNull(.Rows(0).Item("NewCrRiskCategory")), 0, .Rows(0).Item("NewCrRiskCategory"))     'smallint
                CrTurnOver = IIf(IsDBNull(.Rows(0).Item("CrTurnOver")), 0, .Rows(0).Item("CrTurnOver"))             'decimal
                ChangeBy = IIf(IsDBNull(.Rows(0).Item("ChangeBy")), 0, .Rows(0).Item("ChangeBy"))                  'smallint
                EntryOpr = IIf(IsDBNull(.Rows(0).Item("EntryOpr")), 0, .Rows(0).Item("EntryOpr"))                  'int
                EntryNode = IIf(IsDBNull(.Rows(0).Item("EntryNode")), 0, .Rows(0).Item("EntryNode"))               'int
                ' The two datetime columns go through GetDateFromDB instead of the IIf pattern,
                ' and FillRs pairs them with GetDateForDB, so any conversion for dates is left to
                ' those helpers.
                EntryDate = GetDateFromDB(.Rows(0).Item("EntryDate"))                                 'datetime
                EntryTime = GetDateFromDB(.Rows(0).Item("EntryTime"))                                  'datetime
                OldRiskCategoryTran = IIf(IsDBNull(.Rows(0).Item("OldRiskCategoryTran")), 0, .Rows(0).Item("OldRiskCategoryTran"))               'smallint
                NewRiskCategoryTran = IIf(IsDBNull(.Rows(0).Item("NewRiskCategoryTran")), 0, .Rows(0).Item("NewRiskCategoryTran"))               'smallint
                DailyAuto = IIf(IsDBNull(.Rows(0).Item("DailyAuto")), 0, .Rows(0).Item("DailyAuto"))                      'int
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every column of row 0 from the current properties, AutoNo included; at least one
    ''' row and every named column must exist, or the indexer throws.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0).Item("AutoNo") = AutoNo                     'int
                .Rows(0).Item("AcNo") = AcNo                   'bigint
                .Rows(0).Item("OldDrRiskCategory") = OldDrRiskCategory     'smallint
                .Rows(0).Item("NewDrRiskCategory") = NewDrRiskCategory     'smallint
                .Rows(0).Item("DrTurnOver") = DrTurnOver             'decimal
                .Rows(0).Item("OldCrRiskCategory") = OldCrRiskCategory     'smallint
                .Rows(0).Item("NewCrRiskCategory") = NewCrRiskCategory     'smallint
                .Rows(0).Item("CrTurnOver") = CrTurnOver              'decimal
                .Rows(0).Item("ChangeBy") = ChangeBy                  'smallint
                .Rows(0).Item("EntryOpr") = EntryOpr                  'int
                .Rows(0).Item("EntryNode") = EntryNode               'int
                .Rows(0).Item("EntryDate") = GetDateForDB(EntryDate)                              'datetime
                .Rows(0).Item("EntryTime") = GetDateForDB(EntryTime)                               'datetime
                .Rows(0).Item("OldRiskCategoryTran") = OldRiskCategoryTran               'smallint
                .Rows(0).Item("NewRiskCategoryTran") = NewRiskCategoryTran               'smallint
                .Rows(0).Item("DailyAuto") = DailyAuto                      'int
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' The key arrives as a String and is converted with CInt, so a non-numeric key such as "abc"
    ''' raises an InvalidCastException that is rethrown wrapped, while "12" loads AutoNo 12. Returns
    ''' True only when a row comes back; otherwise it falls through to the default False with the
    ''' properties untouched.
    ''' </summary>
    Public Function GetRecord(ByVal pAutoNo As String) As Boolean
        Try
            Dim objData As New CBSData.dRiskCategoryHistory
            rsMain = objData.GetRecord(CInt(pAutoNo))
            If rsMain.Rows.Count Then
                FillProperties()
                Return True
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Solroza.Banking.CBS.Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objData As New CBSData.dRiskCategoryHistory
            ' Insert mode, or a missing table, asks GetRecord for key -1, which Visual Basic
            ' passes as the string "-1" and CInt turns back into -1. A blank row built from the
            ' returned table's columns is then appended.
            If rsMain Is Nothing Or UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(-1)
                Dim NewRow As DataRow = rsMain.NewRow
                rsMain.Rows.Add(NewRow)
            End If
            ' There is no ElseIf branch here: update mode writes straight over the loaded row, and
            ' no change history is recorded.
            FillRs()

            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            ' Re-reading row 0 after the save makes mvarAutoNo hold whatever AutoNo the row
            ' carries once objData.InsertUpdateRecord returns, and that value is the one passed to
            ' UpdateLastAutoNo below.
            FillProperties()
            ' UpdateLastAutoNo runs only for a successful insert; a failed save or any update
            ' leaves it uncalled. And evaluates both sides, which is harmless here since both are
            ' plain comparisons.
            If InsertUpdateRecord = True And UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                objData.UpdateLastAutoNo(mvarAutoNo, mvarAcNo)
            End If

            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
