' Keeps one record per account number (Acno) and moves it between the properties and row 0 of a
' table supplied by dSkipCharges. GetRecord loads an account's row into the properties.
' InsertUpdateRecord fills row 0 from the properties, adding a row first for an insert, and passes
' the table to the data layer. Zero and database null are treated as the same value in both
' directions, so a field set to 0 is stored as null and a null reads back as 0.
Imports System.Transactions
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Public Class bSkipcharges
  Inherits BusinessCommon
  Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bSkipcharges"

#Region " Properties "
  ''' <summary>
  ''' This is the key that GetRecord and the reload in InsertUpdateRecord look up.
  ''' </summary>
  Private mvarAcno As Double
  Private mvarMobCharges As Int16
  Private mvarchg1 As Int16
  Private mvarchg2 As Int16
  Private mvarchg3 As Int16
  Private mvarOpr As Integer
  Private mvarEntrynode As Integer
  Private mvarCorropr As Integer
  Private mvarCorrEntrynode As Integer
  Private mvarStatus As Int16

  Public Property Acno() As Double
    Get
      Acno = mvarAcno
    End Get
    Set(ByVal value As Double)
      mvarAcno = value
    End Set
  End Property

  Public Property MobCharges() As Int16
    Get
      MobCharges = mvarMobCharges
    End Get
    Set(ByVal value As Int16)
      mvarMobCharges = value
    End Set
  End Property

  Public Property chg1() As Int16
    Get
      chg1 = mvarchg1
    End Get
    Set(ByVal value As Int16)
      mvarchg1 = value
    End Set
  End Property

  Public Property chg2() As Int16
    Get
      chg2 = mvarchg2
    End Get
    Set(ByVal value As Int16)
      mvarchg2 = value
    End Set
  End Property

  Public Property chg3() As Int16
    Get
      chg3 = mvarchg3
    End Get
    Set(ByVal value As Int16)
      mvarchg3 = value
    End Set
  End Property

  Public Property opr() As Integer
    Get
      opr = mvarOpr
    End Get
    Set(ByVal value As Integer)
      mvarOpr = value
    End Set
  End Property

  Public Property Entrynode() As Integer
    Get
      Entrynode = mvarEntrynode
    End Get
    Set(ByVal value As Integer)
      mvarEntrynode = value
    End Set
  End Property

  Public Property Corropr() As Integer
    Get
      Corropr = mvarCorropr
    End Get
    Set(ByVal value As Integer)
      mvarCorropr = value
    End Set
  End Property

  Public Property CorrEntrynode() As Integer
    Get
      CorrEntrynode = mvarCorrEntrynode
    End Get
    Set(ByVal value As Integer)
      mvarCorrEntrynode = value
    End Set
  End Property

  Public Property Status() As Int16
    Get
      Status = mvarStatus
    End Get
    Set(ByVal value As Int16)
      mvarStatus = value
    End Set
  End Property


#End Region

  Dim rsMain As DataTable
  Public ErrorStr As String
  Private bDataChanged As Boolean
  Public iBatchID As Integer
  Public LastCorrectionOpr As Integer

  ''' <summary>
  ''' Has no empty-table check, so it is only called after GetRecord has confirmed that a row
  ''' exists. Each null column becomes 0.
  ''' </summary>
  Private Sub FillProperties()
    Try
      With rsMain
        mvarAcno = IIf(IsDBNull(.Rows(0)("Acno")), 0, .Rows(0)("Acno"))
        mvarMobCharges = IIf(IsDBNull(.Rows(0)("MobCharges")), 0, .Rows(0)("MobCharges"))
        mvarchg1 = IIf(IsDBNull(.Rows(0)("chg1")), 0, .Rows(0)("chg1"))
        mvarchg2 = IIf(IsDBNull(.Rows(0)("chg2")), 0, .Rows(0)("chg2"))
        mvarchg3 = IIf(IsDBNull(.Rows(0)("chg3")), 0, .Rows(0)("chg3"))
        mvarOpr = IIf(IsDBNull(.Rows(0)("opr")), 0, .Rows(0)("opr"))
        mvarEntrynode = IIf(IsDBNull(.Rows(0)("Entrynode")), 0, .Rows(0)("Entrynode"))
        mvarCorropr = IIf(IsDBNull(.Rows(0)("Corropr")), 0, .Rows(0)("Corropr"))
        mvarCorrEntrynode = IIf(IsDBNull(.Rows(0)("CorrEntrynode")), 0, .Rows(0)("CorrEntrynode"))
        mvarStatus = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))

      End With
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillProperties", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Every field except Acno turns 0 into DBNull. For example, chg2 = 0 stores null and chg2 = 5
  ''' stores 5, while Acno is written as it is. Rows(0) must exist, so an update against an empty
  ''' table fails here.
  ''' </summary>
  Private Sub FillRs(ByVal UpdateMode As DataUpdateEnum)
    Try

      With rsMain
        .Rows(0)("Acno") = mvarAcno
        .Rows(0)("MobCharges") = IIf(mvarMobCharges = 0, DBNull.Value, mvarMobCharges)
        .Rows(0)("chg1") = IIf(mvarchg1 = 0, DBNull.Value, mvarchg1)
        .Rows(0)("chg2") = IIf(mvarchg2 = 0, DBNull.Value, mvarchg2)
        .Rows(0)("chg3") = IIf(mvarchg3 = 0, DBNull.Value, mvarchg3)
        .Rows(0)("opr") = IIf(mvarOpr = 0, DBNull.Value, mvarOpr)
        .Rows(0)("Entrynode") = IIf(mvarEntrynode = 0, DBNull.Value, mvarEntrynode)
        ' EntryTime and CorrTime are stamped with the local clock only on insert. An update keeps
        ' whatever times the loaded row already holds.
        If UpdateMode = DataUpdateEnum.Insert Then
          .Rows(0)("EntryTime") = Now
        End If
        .Rows(0)("Corropr") = IIf(mvarCorropr = 0, DBNull.Value, mvarCorropr)
        .Rows(0)("CorrEntrynode") = IIf(mvarCorrEntrynode = 0, DBNull.Value, mvarCorrEntrynode)
        If UpdateMode = DataUpdateEnum.Insert Then
          .Rows(0)("CorrTime") = Now
        End If
        .Rows(0)("Status") = IIf(mvarStatus = 0, DBNull.Value, mvarStatus)
      End With
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillRs", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Returns True only when a row is found for the account. Otherwise the properties keep their old
  ''' values while rsMain holds the empty table.
  ''' </summary>
  Public Function GetRecord(ByVal pAcno As Double) As Boolean
    Dim ds As dSkipCharges
    Try
      ds = New dSkipCharges
      rsMain = ds.GetRecord(pAcno, "")


      If rsMain.Rows.Count <> 0 Then
        FillProperties()
        GetRecord = True
      End If
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName)
    Finally
      ds = Nothing
    End Try
  End Function

  Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean

    Dim ds As dSkipCharges
    Dim nRow As DataRow
    Try
      ds = New dSkipCharges
      With rsMain
        ' Without an earlier GetRecord, the table is loaded by the current Acno. This gives it the
        ' columns that NewRow needs.
        If rsMain Is Nothing Then
          rsMain = New DataTable
          rsMain = ds.GetRecord(Acno, "")
        End If
        ' An insert puts a new row at row 0, which FillRs fills. An update writes into the loaded
        ' row 0, so one must already exist.
        If UpdateMode = DataUpdateEnum.Insert Then
          nRow = rsMain.NewRow
          ' If GetRecord had already loaded a row, that row moves to index 1 and stays in the
          ' table passed to the data layer.
          rsMain.Rows.InsertAt(nRow, 0)
        End If
        FillRs(UpdateMode)
        ' The data layer receives the table, not the properties, so FillRs must run before this
        ' call.
        InsertUpdateRecord = ds.InsertUpdateRecord(rsMain)
      End With
    Catch ex As Exception
      Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
    Finally
      ds = Nothing
    End Try
  End Function

End Class
