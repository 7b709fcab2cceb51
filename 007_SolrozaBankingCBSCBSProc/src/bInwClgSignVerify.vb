' Business-layer wrapper for one inward clearing signature verification row: GetRecord loads a
' table through the data object into rsMain, FillProperties copies row 0 into the properties, and
' FillRs writes the properties back into row 0 before InsertUpdateRecord saves. A row must exist
' in rsMain before FillRs runs, so callers load with GetRecord or use Insert mode first. Zero and
' empty strings stand for database nulls in both directions. Option Strict Off lets the Object
' results of IIf convert implicitly to the typed properties.
Option Strict Off
Imports Solroza.Banking.CBS.Enums.EnumClass

Imports Solroza.Banking.CBS.CBSData
Public Class bInwClgSignVerify
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bInwClgSignVerify"

    ''' <summary>
    ''' Holds the table last loaded or saved; only its first row is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    ''' <summary>
    ''' Set by GetRecord when nothing is found; none of the methods here clears it.
    ''' </summary>
    Public strError As String

    Private mvarBranchCode As Integer
    Private mvarTrnDate As Object
    Private mvarAuto As Integer
    Private mvarOpr As Integer
    Private mvarVerifyTime As Object
    Private mvarverifyNode As Integer
    Private mvarClientIP As String
    Private mvarVerifyStatus As Integer

    Private WithEvents objData As New Solroza.Banking.CBS.CBSData.dInwClgSignVerify

    Public Property BranchCode() As Integer
        Get
            Return mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property

    Public Property TrnDate() As Object
        Get
            Return mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property

    Public Property Auto() As Integer
        Get
            Return mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property

    Public Property Opr() As Integer
        Get
            Return mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property

    Public Property VerifyTime() As Object
        Get
            Return mvarVerifyTime
        End Get
        Set(ByVal value As Object)
            mvarVerifyTime = value
        End Set
    End Property

    Public Property verifyNode() As Integer
        Get
            Return mvarverifyNode
        End Get
        Set(ByVal value As Integer)
            mvarverifyNode = value
        End Set
    End Property

    Public Property ClientIP() As String
        Get
            Return mvarClientIP
        End Get
        Set(ByVal value As String)
            mvarClientIP = value
        End Set
    End Property

    Public Property VerifyStatus() As Integer
        Get
            Return mvarVerifyStatus
        End Get
        Set(ByVal value As Integer)
            mvarVerifyStatus = value
        End Set
    End Property

    Private Sub FillProperties()

        ' Only a missing table is skipped; an empty table makes Rows(0) throw, which is rewrapped
        ' below, so GetRecord checks the row count before calling this.
        If Not rsMain Is Nothing Then
            Dim dr As DataRow = rsMain.Rows(0)
            Try
                ' Null columns become 0 or an empty string, matching how FillRs turns those values
                ' back into DBNull.
                BranchCode = IIf(IsDBNull(dr("BranchCode")), 0, dr("BranchCode"))
                TrnDate = GetDateForDB(dr("TrnDate"))
                Auto = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
                Opr = IIf(IsDBNull(dr("Opr")), 0, dr("Opr"))
                VerifyTime = GetDateForDB(dr("VerifyTime"))
                verifyNode = IIf(IsDBNull(dr("verifyNode")), 0, dr("verifyNode"))
                ClientIP = IIf(IsDBNull(dr("ClientIP")), "", dr("ClientIP"))
                VerifyStatus = IIf(IsDBNull(dr("VerifyStatus")), 0, dr("VerifyStatus"))

            Catch ex As Exception
                Throw LANVOVEXError(ex, "FillProperties", gModuleName)
            End Try
        End If
    End Sub

    Private Sub FillRs()
        Try


            With rsMain.Rows(0)
                ' Zero is saved as DBNull, so a real value of 0 round-trips as null, e.g.
                ' VerifyStatus 0 is stored as null and reloads as 0.
                .Item("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                .Item("TrnDate") = GetDateForDB(TrnDate)
                .Item("Auto") = IIf(Auto = 0, DBNull.Value, Auto)
                .Item("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Item("VerifyTime") = GetDateForDB(VerifyTime)
                .Item("verifyNode") = IIf(verifyNode = 0, DBNull.Value, verifyNode)
                .Item("ClientIP") = IIf(ClientIP = "", DBNull.Value, ClientIP)
                .Item("VerifyStatus") = IIf(VerifyStatus = 0, DBNull.Value, VerifyStatus)

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Returns False with strError set when nothing is found. Other failures are rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Long, ByVal pTrnDate As Object, ByVal pBrCode As Integer) As Boolean
        Try
            rsMain = objData.GetRecord(pAuto, pTrnDate, pBrCode)

            ' A Nothing or empty result returns False with message Trn0551 and leaves the
            ' properties unchanged.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                strError = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0551")
                Return False
            Else
                FillProperties()
                Return True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByVal UpdateMode As DataUpdateEnum) As Boolean
        Try
            ' In update mode the table must already hold the row loaded by GetRecord; a fresh
            ' empty table here would make FillRs fail on Rows(0).
            If IsNothing(rsMain) Then
                rsMain = New DataTable
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain for Auto 0 with the current date and branch and ignores the
                ' Boolean result, then appends a blank row for FillRs to fill.
                GetRecord(0, TrnDate, BranchCode)
                rsMain.Rows.Add(rsMain.NewRow)


            End If
            FillRs()
            ' Assigning to the function name sets the return value; after a successful save the
            ' properties are re-read from rsMain so they match the table the data layer was given.
            InsertUpdateRecord = objData.InsertUpdateRecord(rsMain)
            If InsertUpdateRecord = True Then
                FillProperties()
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    Public Function GetList() As DataTable
        GetList = Nothing
        Try
            ' Returns the data layer's table as is; on failure the wrapped error is thrown instead
            ' of returning Nothing.
            GetList = objData.GetList
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
