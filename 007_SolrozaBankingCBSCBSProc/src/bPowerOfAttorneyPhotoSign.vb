' Handles the photo and signature images attached to a power-of-attorney record, passing data
' between callers and the data class dPowerOfAttorneyPhotoSign. The shared DataTable rsMain holds
' the loaded row: FillProperties copies its first row into the public properties, and FillRs
' copies them back before the data class saves the table. Changes follow a maker-checker cycle.
' InsertUpdateRecord saves an edit and keeps the previous images in OldPhoto and OldSign while the
' row is unauthorised. Pass or Reject later reload the row by its number, set Authorised to 1 and
' save it again; Reject first restores the old images or sets Status to 9. Each call of
' InsertUpdateRecord that completes without error also writes a change-history entry.
Imports Solroza.Banking.CBS.CBSData

Public Class bPowerOfAttorneyPhotoSign
    Inherits BusinessCommon

    ''' <summary>
    ''' Every catch block passes this to LANVOVEXError along with the method name, so a rethrown
    ''' exception names this class and the method it came from.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bPowerOfAttorneyPhotoSign"

    Public Property AutoNo As Integer
    Public Property PowerOfAttorneyAuto As Integer
    Public Property Sign As Byte()
    Public Property Photo As Byte()
    Public Property Opr As Integer
    Public Property EntryDate As Object
    Public Property EntryNode As Integer
    Public Property Spr As Integer
    Public Property AuthoDate As Object
    Public Property AuthoNode As Integer
    Public Property Status As Short
    Public Property Authorised As Short
    Public Property OldSign As Byte()
    Public Property OldPhoto As Byte()
    Public Property Branchcode As Integer

    ''' <summary>
    ''' Shared by every load and save method. Only Rows(0) is ever read or written, and a later
    ''' GetRecord or GetRecordByPowerOfAttorneyAuto replaces the whole table.
    ''' </summary>
    Dim rsMain As DataTable
    ''' <summary>
    ''' Holds a message when a lookup, validation or authorisation check fails and the method
    ''' returns False. InsertUpdateRecord blanks it at the start of each save.
    ''' </summary>
    Public ErrorStr As String

    ''' <summary>
    ''' Does nothing when rsMain is Nothing or empty. DBNull numbers become 0 and DBNull images
    ''' become Nothing, so after a load a stored null cannot be told apart from a stored zero.
    ''' </summary>
    Private Sub FillProperties()
        Try

            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                ' The key comes from the "Auto" column. FillRs never writes that column back, so
                ' the stored key is left to the data class.
                AutoNo = IIf(IsDBNull(.Item("Auto")), 0, .Item("Auto"))
                PowerOfAttorneyAuto = IIf(IsDBNull(.Item("PowerOfAttorneyAuto")), 0, .Item("PowerOfAttorneyAuto"))
                Sign = IIf(IsDBNull(.Item("Sign")), Nothing, .Item("Sign"))
                Photo = IIf(IsDBNull(.Item("Photo")), Nothing, .Item("Photo"))
                Opr = IIf(IsDBNull(.Item("Opr")), 0, .Item("Opr"))
                EntryDate = IIf(IsDateNull(.Item("EntryDate")), Nothing, .Item("EntryDate"))
                EntryNode = IIf(IsDBNull(.Item("EntryNode")), 0, .Item("EntryNode"))
                Spr = IIf(IsDBNull(.Item("Spr")), 0, .Item("Spr"))
                AuthoDate = IIf(IsDateNull(.Item("AuthoDate")), Nothing, .Item("AuthoDate"))
                AuthoNode = IIf(IsDBNull(.Item("AuthoNode")), 0, .Item("AuthoNode"))
                Status = IIf(IsDBNull(.Item("Status")), 0, .Item("Status"))
                Authorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                OldSign = IIf(IsDBNull(.Item("OldSign")), Nothing, .Item("OldSign"))
                OldPhoto = IIf(IsDBNull(.Item("OldPhoto")), Nothing, .Item("OldPhoto"))
                Branchcode = IIf(IsDBNull(.Item("Branchcode")), 0, .Item("Branchcode"))

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' Reverse of FillProperties. Any number at or below zero and any Nothing image is stored as
    ''' DBNull. For example, Status 0 is saved as DBNull and read back as 0. PowerOfAttorneyAuto and
    ''' Branchcode are written exactly as held, even when zero.
    ''' </summary>
    Private Sub FillRs()
        Try
            If IsNothing(rsMain) Then Exit Sub
            If rsMain.Rows.Count = 0 Then Exit Sub

            With rsMain.Rows(0)
                .Item("PowerOfAttorneyAuto") = PowerOfAttorneyAuto
                .Item("Sign") = IIf(IsNothing(Sign), DBNull.Value, Sign)
                .Item("Photo") = IIf(IsNothing(Photo), DBNull.Value, Photo)
                .Item("Opr") = IIf(Opr <= 0, DBNull.Value, Opr)
                .Item("EntryDate") = IIf(IsDateNull(EntryDate), DBNull.Value, EntryDate)
                .Item("EntryNode") = IIf(EntryNode <= 0, DBNull.Value, EntryNode)
                .Item("Spr") = IIf(Spr <= 0, DBNull.Value, Spr)
                .Item("AuthoDate") = IIf(IsDateNull(AuthoDate), DBNull.Value, AuthoDate)
                .Item("AuthoNode") = IIf(AuthoNode <= 0, DBNull.Value, AuthoNode)
                .Item("Status") = IIf(Status <= 0, DBNull.Value, Status)
                .Item("Authorised") = IIf(Authorised <= 0, DBNull.Value, Authorised)
                .Item("OldSign") = IIf(IsNothing(OldSign), DBNull.Value, OldSign)
                .Item("OldPhoto") = IIf(IsNothing(OldPhoto), DBNull.Value, OldPhoto)
                .Item("Branchcode") = Branchcode

            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
    ''' <summary>
    ''' The parameter hides the AutoNo property; the property is set from the row by FillProperties
    ''' only when a row is found. On a miss the other properties keep their earlier values.
    ''' </summary>
    Public Function GetRecord(ByVal AutoNo As Integer) As Boolean
        Try

            With New dPowerOfAttorneyPhotoSign
                rsMain = .GetRecord(AutoNo)
            End With
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                ErrorStr = "Record not found"
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks the row up by power-of-attorney number within one branch, with the same success and
    ''' failure handling as GetRecord.
    ''' </summary>
    Public Function GetRecordByPowerOfAttorneyAuto(ByVal PowerOfAttorneyAuto As Integer, ByVal mBranchCode As Integer) As Boolean

        Try

            With New dPowerOfAttorneyPhotoSign
                rsMain = .GetRecordByPowerOfAttorneyAuto(PowerOfAttorneyAuto, mBranchCode)
            End With
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                Return True
            Else
                ErrorStr = "Record not found"
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPowerOfAttorneyAuto", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the branch and supervisor filters to the data class unchanged; pSpr defaults to 0.
    ''' Exceptions are wrapped and the table is returned as received.
    ''' </summary>
    Public Function GetUnAuthorisedList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim rsTemp As DataTable = Nothing
        Try
            rsTemp = New dPowerOfAttorneyPhotoSign().GetUnAuthorisedList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedList", gModuleName)
        End Try
        Return rsTemp
    End Function

    ''' <summary>
    ''' Returns the data class's save result. The history entry is written after the save whatever
    ''' that result was. FillProperties then reloads row 0 so the properties match what the data
    ''' class left in it.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
        Try
            ErrorStr = ""
            With New dPowerOfAttorneyPhotoSign
                If rsMain Is Nothing Then rsMain = New DataTable
                ' For an insert, GetRecord(0) replaces rsMain with the data class's table for
                ' number 0, which supplies the columns. A blank row is then added for FillRs to
                ' fill.
                If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                    GetRecord(0)
                    rsMain.Rows.Add(rsMain.NewRow)
                End If

                ' When an unauthorised row is updated, the stored row is read fresh before FillRs
                ' overwrites it, and its images are kept in OldPhoto and OldSign so Reject can
                ' restore them. When Authorised is 1, as it is inside Pass and Reject, this step
                ' is skipped and the old images keep whatever the caller set.
                If UpdateMode = Enums.EnumClass.DataUpdateEnum.Update AndAlso Authorised <> 1 Then
                    Dim rsTemp As DataTable = .GetRecord(AutoNo)
                    If Not rsTemp Is Nothing AndAlso rsTemp.Rows.Count > 0 Then
                        OldPhoto = IIf(IsDBNull(rsTemp.Rows(0).Item("Photo")), Nothing, rsTemp.Rows(0).Item("Photo"))
                        OldSign = IIf(IsDBNull(rsTemp.Rows(0).Item("Sign")), Nothing, rsTemp.Rows(0).Item("Sign"))
                    End If
                End If

                FillRs()
                InsertUpdateRecord = .InsertUpdateRecord(rsMain)

                ' Logs Opr and EntryNode from the current properties, so a save made from Pass or
                ' Reject still records the maker's operator here.
                ADDChangeHistory(Branchcode, "PowerOfAttorneyPhotoSign", "PowerOfAttorneyAuto", "Sign-Photo Add/Updatefor POA ", "Sign-Photo Add/Update For POA  :" & PowerOfAttorneyAuto, _
                   PowerOfAttorneyAuto, 0, Opr, 0, 0, EntryNode, PowerOfAttorneyAuto, 0, Nothing, Nothing, 0)

                FillProperties()
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' The only check is PowerOfAttorneyAuto above zero. InsertUpdateRecord does not call this
    ''' method.
    ''' </summary>
    Public Function IsValid() As Boolean
        Try
            If PowerOfAttorneyAuto <= 0 Then ErrorStr = "PowerOfAttorney auto is required." : Return False
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "IsValid", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Runs in this order: load the row, refuse when the maker Opr equals the supervisor pSpr, then
    ''' refuse a row that is already authorised. Both old images are then cleared; because
    ''' Authorised becomes 1, the update skips recapturing them and FillRs stores DBNull in OldPhoto
    ''' and OldSign.
    ''' </summary>
    Public Function Pass(ByVal pAuto As Integer, ByVal pSpr As Integer, ByVal pAuthoDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Try
            If Not GetRecord(pAuto) Then ErrorStr = "Record not found for authorisation" : Return False
            If Opr = pSpr Then ErrorStr = "Operator and supervisor can not be same" : Return False
            If Authorised = 1 Then ErrorStr = "Record is already authorised" : Return False


            OldPhoto = Nothing
            OldSign = Nothing

            Spr = pSpr
            Authorised = 1
            AuthoNode = pAuthoNode
            AuthoDate = pAuthoDate
            ' The pass is recorded in change history only after the save returns True.
            If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then

                UpdateChangeHistory(Branchcode, "PowerOfAttorneyPhotoSign", PowerOfAttorneyAuto, pSpr, EnumClass.TransactionPassRejectEnum.Pass, pAuthoNode, PowerOfAttorneyAuto, 0, Nothing)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Pass", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' When Authorised is 2, Photo and Sign are restored from the images kept at the last
    ''' unauthorised update. Any other unauthorised value leaves the images as they are and sets
    ''' Status to 9; for example, Authorised 0 gives Status 9 with the photo unchanged.
    ''' </summary>
    Public Function Reject(ByVal pAuto As Integer, ByVal pSpr As Integer, ByVal pAuthoDate As Object, ByVal pAuthoNode As Integer) As Boolean
        Try
            If Not GetRecord(pAuto) Then ErrorStr = "Record not found for authorisation" : Return False
            If Authorised = 1 Then ErrorStr = "Record is already authorised" : Return False
            If Authorised = 2 Then
                Me.Photo = OldPhoto
                Me.Sign = OldSign
            Else
                Me.Status = 9
            End If

            ' From here the steps match Pass: record the supervisor, clear the old images and set
            ' Authorised to 1, so the save does not recapture the images.
            Me.Spr = pSpr
            Me.OldPhoto = Nothing
            Me.OldSign = Nothing
            Me.Authorised = 1
            Me.AuthoNode = pAuthoNode
            Me.AuthoDate = pAuthoDate
            If Me.InsertUpdateRecord(Enums.EnumClass.DataUpdateEnum.Update) Then


                UpdateChangeHistory(Branchcode, "PowerOfAttorneyPhotoSign", PowerOfAttorneyAuto, pSpr, EnumClass.TransactionPassRejectEnum.Reject, pAuthoNode, PowerOfAttorneyAuto, 0, Nothing)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "Reject", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Forwards the account number, date and limit to the data class; the limit defaults to 0.
    ''' </summary>
    Public Function GetPhotoSignByAcNo(pAcNo As Long, pWDate As Date, Optional pLimit As Double = 0) As DataTable
        Try
            Return New dPowerOfAttorneyPhotoSign().GetPhotoSignByAcNo(pAcNo, pWDate, pLimit)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPhotoSignByAcNo", gModuleName)
        End Try
    End Function
End Class
