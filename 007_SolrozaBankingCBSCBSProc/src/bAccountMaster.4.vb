' Loads and saves an account record through the dAccountMaster data layer, with rsMain as the
' table both methods share. GetRecord fills rsMain and then the object's properties, optionally
' adding shadow credit and debit balances. InsertUpdateRecord prepares rsMain, writes it back
' through the data layer, schedules QIS on inserts and refills properties from rsMain. Every
' method rethrows errors wrapped by basGen.LANVOVEXError with its own name.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Data.SqlClient

Partial Public Class bAccountMaster
    Inherits BusinessCommon
    Implements IDisposable

#Region " Private Class Variables "
    
#End Region

    '*** Variable to denote if any data has been changed from the original ***

    Public Function GetRecord(ByRef AccountNumber As Double, _
                              Optional ByVal blnGetShadowBalance As Boolean = True) As Boolean
        Try
            Dim objMain As New dAccountMaster

            rsMain = objMain.GetRecord(AccountNumber, "")
            ' With Option Strict Off the row count converts to Boolean, so 0 rows gives False and
            ' the function ends without a Return, yielding the default False.
            If rsMain.Rows.Count Then
                FillProperties()

                If blnGetShadowBalance Then
                    ' Shadow balances are passed by reference so the data layer writes them
                    ' directly into mvarShadowCr and mvarShadowDr.
                    objMain.GetShadowBalances(AccountNumber, mvarShadowCr, mvarShadowDr)
                End If

                Return True
            Else
                objMain = Nothing
            End If

        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    Public Function GetBalanceInterestList(ByRef AccountNo As Double, ByRef AcStatus As Short) As DataTable
        Try
            Return New dAccountMaster().GetBalanceInterestList(AccountNo, AcStatus, "")
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "GetBalanceInterestList", gModuleName)
        End Try
    End Function
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            Dim objMain As New dAccountMaster
            If rsMain Is Nothing Or UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                rsMain = New DataTable
                ' GetRecord replaces rsMain with the table returned for Acno, so the blank row
                ' added next takes that table's columns.
                GetRecord(Acno)
                Dim drMain As DataRow
                drMain = rsMain.NewRow
                rsMain.Rows.Add(drMain)
            End If

            If AddEdit = EnumClass.AcAddEditEnum.Modify Then
                bDataChanged = False
                Call RecordChanges()
            End If

            FillRs()

            'call the insert/update function in the data section
            InsertUpdateRecord = objMain.InsertUpdateRecord(rsMain)

            'Generate QIS post - update 
            If UpdateMode = EnumClass.DataUpdateEnum.Insert AndAlso QISApplicable = YesNoEnum.Yes Then
                ' Runs only after the data-layer save and only for inserts; modifications never
                ' regenerate it.
                Call GenerateQISSchedule()
            End If

            FillProperties()

            objMain = Nothing
            If InsertUpdateRecord Then
            End If

            Exit Function
        Catch ex As Exception
            Throw basGen.LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

End Class
