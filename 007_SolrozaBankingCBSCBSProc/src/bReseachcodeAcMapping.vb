' Loads, edits and saves the link between one account number and a research code through a
' dReseachcodeAcMapping data object. GetRecord pulls the row for an account into rsMain and copies
' its columns into AcNo and ResearchCode. InsertUpdateRecord writes those properties back into row
' 0 of the same table and hands the table to the data layer, so a record must be loaded, or an
' insert begun, before saving. Failures are wrapped with the method and module name by
' LANVOVEXError and rethrown.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData


Public Class bReseachcodeAcMapping
    Inherits BusinessCommon

    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bReseachcodeAcMapping"
    ''' <summary>
    ''' Single-row table shared by GetRecord, FillProperties, FillRs and InsertUpdateRecord; only
    ''' row 0 is ever read or written.
    ''' </summary>
    Private rsMain As DataTable
    Public ErrorStr As String

    Private __objData As New dReseachcodeAcMapping
    Private ReadOnly Property objData() As dReseachcodeAcMapping
        Get
            Return __objData
        End Get
    End Property

    Dim mvarAcNo As Double
    Public Property AcNo() As Double
        Get
            Return mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property

    Dim mvarResearchCode As Integer
    Public Property ResearchCode() As Integer
        Get
            Return mvarResearchCode
        End Get
        Set(ByVal value As Integer)
            mvarResearchCode = value
        End Set
    End Property

    Private Sub FillProperties()
        Try
            With rsMain
                AcNo = IIf(IsDBNull((.Rows(0)("AcNo"))) = True, 0, .Rows(0)("AcNo"))

                ResearchCode = IIf(IsDBNull((.Rows(0)("ResearchCode"))) = True, 0, .Rows(0)("ResearchCode"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    Private Sub FillRs()
        Try
            With rsMain
                ' Zero is the null sentinel both ways: a ResearchCode of 0 is stored as DBNull and
                ' reloads as 0, so 0 itself can't be saved as a value.
                .Rows(0)("AcNo") = IIf(AcNo = 0, DBNull.Value, AcNo)
                .Rows(0)("ResearchCode") = IIf(ResearchCode = 0, DBNull.Value, ResearchCode)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    Public Function GetList() As DataTable
        Dim rsTemp As DataTable
        Try
            rsTemp = objData.GetList()
            Return rsTemp

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
        Return Nothing
    End Function

    Public Function GetRecord(ByVal pAcno As Double, Optional ByVal dt As DataTable = Nothing) As Boolean
        Try

            rsMain = objData.GetRecord(pAcno, Nothing)
            ' A missing table or an empty one leaves the properties untouched and reports the
            ' failure through ErrorStr instead of throwing.
            If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
                ErrorStr = GetBusinessMessage(BusinessResource.TransResource, "Trn0551")
                Return False
            End If
            FillProperties()
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim rslt As Boolean


        Try


            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then rsMain = New DataTable
            End If


            If UpdateMode = 1 Then
                ' Account 0 is fetched to get a table to add the row to; the new row only becomes
                ' row 0, where FillRs writes, if that fetch returns no rows.
                GetRecord(0, Nothing)
                Dim dr As DataRow
                dr = rsMain.NewRow()
                rsMain.Rows.Add(dr)

            End If

            FillRs()

            rslt = objData.InsertUpdateRecord(rsMain)
            ' Properties are re-read from row 0 after the save so they match what is in the table.
            FillProperties()
            Return rslt

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
