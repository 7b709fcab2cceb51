Option Strict On
Option Explicit On

Imports Solroza.Banking.CBS.Enums

''' <summary>
''' Front object for a whole interest-rate scheme. It combines the master, category, slab and
''' limit helpers, keeps the four tables handed in through SetRsFor*, and saves them together in
''' UpdateDBInBatch. ErrorStr only grows. Each failed check appends one message followed by "|",
''' and nothing here clears it.
''' </summary>
Public Class bIntRatePickUpGen : Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bIntRatePickUpGen"
    Private pobjIntRtPkMst As bIntRatePickMaster
    Private pobjIntRtPkCat As bIntRatePickCategory
    Private pobjIntRtPkSlab As bIntRatePickSlab
    Private pobjIntRtPkLmt As bIntRatePickLmtSlab
    Private mvarRsMst As DataTable
    Private mvarRsCat As DataTable
    Private mvarRsSlab As DataTable
    Private mvarRsLmt As DataTable
    Private mvarCode As String 'local copy
    Private mvarEffFromDate As Object 'local copy
    Private mvarEffToDate As Object 'local copy
    Private mvarDescription As String 'local copy
    Public ErrorStr As String
    ''' <summary>
    ''' The four helpers are created once per instance and reused by every lookup and by
    ''' UpdateDBInBatch.
    ''' </summary>
    Public Sub New()
        pobjIntRtPkMst = New bIntRatePickMaster()
        pobjIntRtPkCat = New bIntRatePickCategory
        pobjIntRtPkSlab = New bIntRatePickSlab
        pobjIntRtPkLmt = New bIntRatePickLmtSlab
    End Sub

    Public Function AbortTrn() As Object
        Return Nothing
    End Function

    Public Property Code() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Code
            Code = mvarCode
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Code = 5
            mvarCode = Value
        End Set
    End Property
    Public Property Description() As String
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.Description
            Description = mvarDescription
        End Get
        Set(ByVal Value As String)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.Description = 5
            mvarDescription = Value
        End Set
    End Property

    Public Property EffFromDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.EffFromDate
            EffFromDate = mvarEffFromDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EffFromDate = 5
            mvarEffFromDate = Value
        End Set
    End Property


    Public Property EffToDate() As Object
        Get
            'used when retrieving value of a property, on the right side of an assignment.
            'Syntax: Debug.Print X.EffToDate
            EffToDate = mvarEffToDate
        End Get
        Set(ByVal Value As Object)
            'used when assigning a value to the property, on the left side of an assignment.
            'Syntax: X.EffToDate = 5
            mvarEffToDate = Value
        End Set
    End Property


    Public Function GetCategoryForCode(ByVal pCode As String) As DataTable
        Try
            GetCategoryForCode = pobjIntRtPkCat.GetCategoryForCode(pCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCategoryForCode", g_modName)
        End Try
    End Function
    Public Function GetSlabForCategory(ByVal pCatCode As String) As DataTable
        Try
            Return pobjIntRtPkSlab.GetSlabForCategory(pCatCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabForCategory", g_modName)
        End Try
    End Function
    Public Function GetLimitForSlab(ByVal pSlabCode As String) As DataTable
        Try
            Return pobjIntRtPkLmt.GetLimitForSlab(pSlabCode)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitForSlab", g_modName)
        End Try
    End Function

    Public Function GetCategoryByFullKey(ByVal pFullKey As String) As DataTable
        Try
            Return pobjIntRtPkCat.GetCategoryByFullKey(pFullKey)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCategoryByFullKey", g_modName)
        End Try
    End Function
    Public Function GetSlabByFullKey(ByVal pFullKey As String) As DataTable
        Try
            Return pobjIntRtPkSlab.GetSlabByFullKey(pFullKey)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabByFullKey", g_modName)
        End Try
    End Function
    Public Function GetLimitByFullKey(ByVal pFullKey As String) As DataTable
        Try
            Return pobjIntRtPkLmt.GetLimitByFullKey(pFullKey)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitByFullKey", g_modName)
        End Try
    End Function

    Public Function GetCategoryByBasicKey(ByVal pBasicKey As String) As DataTable
        Try
            Return pobjIntRtPkCat.GetCategoryByBasicKey(pBasicKey)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCategoryByBasicKey", g_modName)
        End Try
    End Function
    Public Function GetSlabByBasicKey(ByVal pBasicKey As String) As DataTable
        Try
            Return pobjIntRtPkSlab.GetSlabByBasicKey(pBasicKey)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabByBasicKey", g_modName)
        End Try
    End Function
    Public Function GetLimitByBasicKey(ByVal pBasicKey As String) As DataTable
        Try
            Return pobjIntRtPkLmt.GetLimitByBasicKey(pBasicKey)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLimitByBasicKey", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Only the reference is stored, not a copy. Changes the caller makes to the table after
    ''' this call are what UpdateDBInBatch saves.
    ''' </summary>
    Public Function SetRsForMaster(ByVal pRS As DataTable) As Object
        Try
            mvarRsMst = pRS
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetRsForMaster", g_modName)
        End Try
    End Function
    Public Function SetRsForCategory(ByRef pRS As DataTable) As Object
        Try
            mvarRsCat = pRS
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetRsForCategory", g_modName)
        End Try
    End Function
    Public Function SetRsForSlab(ByRef pRS As DataTable) As Object
        Try
            mvarRsSlab = pRS
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetRsForSlab", g_modName)
        End Try
    End Function
    Public Function SetRsForLmtSlab(ByRef pRS As DataTable) As Object
        Try
            mvarRsLmt = pRS
            Return Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "SetRsForLmtSlab", g_modName)
        End Try
    End Function
    ''' <summary>
    ''' Code must be set before calling. Any value of pChkForInsOrUpd other than 1 always
    ''' passes.
    ''' </summary>
    Public Function IsValidMasterCode(ByVal pChkForInsOrUpd As Byte) As Boolean
        Dim objIROMst As bIntRatePickMaster
        Try
            ' A separate master object is used for the check. If the shared pobjIntRtPkMst
            ' read the record, its rsMain would be filled, and its InsertUpdateRecord would
            ' then skip adding a new row.
            objIROMst = New bIntRatePickMaster
            If pChkForInsOrUpd = 1 Then 'pChkForInsOrUpd=1 means new code creating.
                ' An existing code is rejected for a new scheme, with Msg0945 appended to
                ' ErrorStr.
                If objIROMst.GetRecord(Code) = True Then
                    ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0945") & "|"
                    Return False
                End If
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValidMasterCode", g_modName)
        Finally
            objIROMst = Nothing
        End Try
    End Function
    ''' <summary>
    ''' SetRsForCategory, SetRsForSlab and SetRsForLmtSlab must be called first. If one of the
    ''' tables is Nothing, Rows.Count throws and the error is rethrown through LANVOVEXError.
    ''' Returns False without saving anything when any table is empty.
    ''' </summary>
    Public Function UpdateDBInBatch(ByVal isNewCode As Boolean) As Boolean
        Dim tmpRes As Boolean
        Try
            tmpRes = True
            ' All three emptiness checks run before returning, so ErrorStr lists every empty
            ' table at once. For example, with no categories and no limits it gains both
            ' Msg0946 and Msg0948.
            If mvarRsCat.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0946") & "|"
                tmpRes = False
            End If
            If mvarRsSlab.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0947") & "|"
                tmpRes = False
            End If
            If mvarRsLmt.Rows.Count = 0 Then
                ErrorStr = ErrorStr & GetBusinessMessage(BusinessResource.CommonResource, "Msg0948") & "|"
                tmpRes = False
            End If
            If tmpRes = False Then
                Return False
            End If
            ' The master row is written only for a new code. For an existing code, Description
            ' changes are not saved here.
            If isNewCode = True Then
                With pobjIntRtPkMst
                    .Code = Code
                    .Description = Description
                    tmpRes = .InsertUpdateRecord(EnumClass.DataUpdateEnum.Insert)
                End With
            Else
                tmpRes = True
            End If

            ' Saves run in a fixed order: master, then categories, slabs and limits. Each step
            ' runs only if the previous one returned True, and the first False is returned as
            ' the result.
            If tmpRes = True Then
                With pobjIntRtPkCat
                    tmpRes = .InsertByRs(EnumClass.DataUpdateEnum.Insert, mvarRsCat)
                End With
            End If
            If tmpRes = True Then
                With pobjIntRtPkCat
                    tmpRes = pobjIntRtPkSlab.InsertByRs(EnumClass.DataUpdateEnum.Insert, mvarRsSlab)
                End With
            End If
            If tmpRes = True Then
                With pobjIntRtPkCat
                    tmpRes = pobjIntRtPkLmt.InsertByRs(EnumClass.DataUpdateEnum.Insert, mvarRsLmt)
                End With
            End If
            Return tmpRes
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateDBInBatch", g_modName)
        Finally
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing rather than an empty table when no slab fits the amount and date, so
    ''' callers must test for Nothing before reading rows.
    ''' </summary>
    Public Function GetSlabByNonCodeAndAmount(ByVal pKeyCode As String, ByVal pCurLoanAmt As Decimal, ByVal pForDate As Object) As DataTable
        Dim rsTmp As DataTable
        Try
            rsTmp = pobjIntRtPkSlab.GetSlabForAcMaster(pKeyCode, pCurLoanAmt, pForDate)
            If rsTmp Is Nothing OrElse rsTmp.Rows.Count = 0 Then
                Return Nothing
            End If
            Return rsTmp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSlabByNonCodeAndAmount", g_modName)
        Finally
            ' Clearing rsTmp in Finally does not change the table already returned.
            rsTmp = Nothing
        End Try
    End Function
End Class
