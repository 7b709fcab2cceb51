' Holds one customer photo and signature change entry and moves it between its properties, a
' working DataTable (rsMain) and the dCustSignHistory data layer. GetRecord and
' GetRecordUnAuthorised load the first matching row into rsMain and copy it into the properties
' through FillProperties. InsertUpdateRecord goes the other way through FillRs, saves rsMain and,
' on success, writes a change-history entry. Pass first archives any current customer signature
' row through dOldSignPhoto, then copies the entry's images into that row and marks the entry
' authorised. Reject marks the entry authorised with status 9 without touching the signature row.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.CBSData.dCustomer
Imports Solroza.Banking.CBS.CBSData.dCustomerSignatures
Public Class bCustSignHistory
    Inherits BusinessCommon
    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bCustSignHistory"
    Dim mvarBranchCode As Integer ' Branch Code
    Dim mvarAuto As Integer 'Auto
    Dim mvarCustNo As String 'Varchar(20)
    ''' <summary>
    ''' Holds the signature image; after a load it is the column's Byte array, and FillRs writes it
    ''' back to the row unchanged.
    ''' </summary>
    Dim mvarPhoto As Object 'Image
    Dim mvarSign As Object 'Image
    Dim mvarStatus As Short 'TINYINT
    Dim mvarAuthorised As Short 'TINYINT
    Dim mvarOperator As Integer 'INTEGER
    Dim mvarSupervisor As Integer 'INTEGER
    Dim mvarEntryNode As Integer 'INTEGER
    Dim mvarAuthoNode As Integer 'INTEGER
    Dim mvarEntryTime As Date 'datetime
    Dim mvarAuthorisedDateTime As Date 'datetime
    Dim mvarIndicator As Short 'TINYINT
    Public CustomerName As String
    ''' <summary>
    ''' Working table shared by the load, fill and save methods; every one of them reads or writes
    ''' only its first row.
    ''' </summary>
    Dim rsMain As New DataTable
    ''' <summary>
    ''' Piece size used by the chunked image copy methods below.
    ''' </summary>
    Private Const conChunkSize As Short = 5000
    ''' <summary>
    ''' Set by Pass when authorisation is refused; each message ends with a "|" separator.
    ''' </summary>
    Public strError As String
    Public PhotoFilePath As String
    Public SignFilePath As String
    Public mvarPhotoText As String
    Public mvarSignText As String

    Public Property PhotoText() As String
        Get
            PhotoText = mvarPhotoText
        End Get
        Set(ByVal Value As String)
            mvarPhotoText = Value
        End Set
    End Property

    Public Property SignText() As String
        Get
            SignText = mvarSignText
        End Get
        Set(ByVal Value As String)
            mvarSignText = Value
        End Set
    End Property

    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal Value As Integer)
            mvarAuto = Value
        End Set
    End Property

    Public Property CustNo() As String
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal Value As String)
            mvarCustNo = Value
        End Set
    End Property

    Public Property Photo() As Object
        Get
            Photo = mvarPhoto
        End Get
        Set(ByVal Value As Object)
            mvarPhoto = Value
        End Set
    End Property

    Public Property Sign() As Object
        Get
            Sign = mvarSign
        End Get
        Set(ByVal Value As Object)
            mvarSign = Value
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

    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal Value As Short)
            mvarAuthorised = Value
        End Set
    End Property

    Public Property Operator_Renamed() As Integer
        Get
            Operator_Renamed = mvarOperator
        End Get
        Set(ByVal Value As Integer)
            mvarOperator = Value
        End Set
    End Property

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSupervisor
        End Get
        Set(ByVal Value As Integer)
            mvarSupervisor = Value
        End Set
    End Property

    Public Property EntryNode() As Integer
        Get
            EntryNode = mvarEntryNode
        End Get
        Set(ByVal Value As Integer)
            mvarEntryNode = Value
        End Set
    End Property

    Public Property AuthoNode() As Integer
        Get
            AuthoNode = mvarAuthoNode
        End Get
        Set(ByVal Value As Integer)
            mvarAuthoNode = Value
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

    Public Property EntryTime() As DateTime
        Get
            EntryTime = mvarEntryTime
        End Get
        Set(ByVal Value As DateTime)
            mvarEntryTime = Value
        End Set
    End Property

    Public Property AuthorisedDateTime() As DateTime
        Get
            AuthorisedDateTime = mvarAuthorisedDateTime
        End Get
        Set(ByVal Value As DateTime)
            mvarAuthorisedDateTime = Value
        End Set
    End Property

    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal Value As Short)
            mvarIndicator = Value
        End Set
    End Property

    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row. Null
    ''' numeric columns become 0 and null text columns become "". Null sign or photo columns leave
    ''' Sign and Photo unchanged, so they keep whatever a previous load put there.
    ''' </summary>
    Private Sub FillProperties()
        Const conRoutine As String = "FillProperties"
        Try
            With rsMain
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")), 0, .Rows(0)("BranchCode"))
                Auto_Renamed = IIf(IsDBNull(.Rows(0)("Auto")), 0, .Rows(0)("Auto"))
                CustNo = IIf(IsDBNull(.Rows(0)("CustNo")), "", .Rows(0)("CustNo"))
                If Not IsDBNull(rsMain.Rows(0)("sign")) Then
                    Sign = CType(rsMain.Rows(0)("sign"), Byte())
                End If
                If Not IsDBNull(rsMain.Rows(0)("photo")) Then
                    Photo = CType(rsMain.Rows(0)("photo"), Byte())
                End If

                Status = IIf(IsDBNull(.Rows(0)("Status")), 0, .Rows(0)("Status"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")), 0, .Rows(0)("Authorised"))
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("Operator")), 0, .Rows(0)("Operator"))
                Supervisor = IIf(IsDBNull(.Rows(0)("Supervisor")), 0, .Rows(0)("Supervisor"))
                EntryNode = IIf(IsDBNull(.Rows(0)("EntryNode")), 0, .Rows(0)("EntryNode"))
                AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")), 0, .Rows(0)("AuthoNode"))
                EntryTime = GetDateFromDB(.Rows(0)("EntryTime"))
                AuthorisedDateTime = GetDateFromDB(.Rows(0)("AuthorisedDateTime"))
                Indicator = IIf(IsDBNull(.Rows(0)("Indicator")), 0, .Rows(0)("Indicator"))
                ' The column name PhotText is used as it stands; FillRs writes to the same name.
                PhotoText = IIf(IsDBNull(.Rows(0)("PhotText")), "", .Rows(0)("PhotText"))
                SignText = IIf(IsDBNull(.Rows(0)("SignText")), "", .Rows(0)("SignText"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Writes the properties back into row 0 of rsMain, roughly the reverse of FillProperties. A 0
    ''' in Operator, Supervisor, EntryNode or AuthoNode and an empty CustNo are stored as DBNull.
    ''' This mirrors the load, which turns those nulls back into 0 and "".
    ''' </summary>
    Private Sub FillRs()
        Const conRoutine As String = "FillRs"
        Try
            With rsMain
                .Rows(0)("BranchCode") = mvarBranchCode
                .Rows(0)("CustNo") = IIf(CustNo = "", DBNull.Value, CustNo)
                .Rows(0)("sign") = mvarSign
                .Rows(0)("Photo") = mvarPhoto
                .Rows(0)("Status") = Status
                .Rows(0)("Authorised") = Authorised
                .Rows(0)("Operator") = IIf(Operator_Renamed = 0, DBNull.Value, Operator_Renamed)
                .Rows(0)("Supervisor") = IIf(Supervisor = 0, DBNull.Value, Supervisor)
                .Rows(0)("EntryNode") = IIf(EntryNode = 0, DBNull.Value, EntryNode)
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Rows(0)("EntryTime") = GetDateForDB(.Rows(0)("EntryTime"))
                .Rows(0)("AuthorisedDateTime") = GetDateForDB(.Rows(0)("AuthorisedDateTime"))
                ' An unauthorised entry with no entry time gets the current time. An entry already
                ' stamped keeps its original time.
                If Me.Authorised = 0 AndAlso Me.IsDateNull(Me.EntryTime) Then
                    .Rows(0)("EntryTime") = Now()
                End If
                ' Authorising stamps the authorisation time on every save. InsertUpdateRecord
                ' stamps it again after this call.
                If Authorised = 1 Then
                    .Rows(0)("AuthorisedDateTime") = Now()
                End If
                .Rows(0)("Indicator") = Indicator
                .Rows(0)("PhotText") = IIf(IsDBNull(PhotoText), "", PhotoText)
                .Rows(0)("SignText") = IIf(IsDBNull(SignText), "", SignText)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Loads an entry by branch and auto number, optionally through the caller's DataTable. Returns
    ''' True and fills the properties and CustomerName when a row is found. Otherwise it returns
    ''' False and leaves the properties as they were.
    ''' </summary>
    Public Function GetRecord(ByVal pBranchCode As Integer, ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Const conRoutine As String = "GetRecord"
        Dim mData As New dCustSignHistory
        Dim cData As New dCustomer
        Try
            mData = New dCustSignHistory
            rsMain = mData.GetRecord(pBranchCode, pAuto, "", dt)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                cData = New dCustomer
                ' CustomerName is looked up from the customer data layer by the loaded customer
                ' number; it is not read from the history row.
                Me.CustomerName = cData.GetCustomerName(mvarCustNo)
                Return True
            End If
            mData = Nothing
            cData = Nothing
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties as a new entry, or over the row already in rsMain. Returns the
    ''' data layer's result and logs the change only when that result is True.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Const conRoutine As String = "GetRecord"
        Dim mData As New dCustSignHistory
        Dim rs1 As New DataTable
        Dim rsRow As DataRow
        Dim pData As New dCustomerSignatures
        Try
            mData = New dCustSignHistory
            ' For an insert, or when no table is loaded, the lookup with auto number 0 supplies a
            ' table with the right columns. A blank row is then added so FillRs has a row 0 to
            ' write into.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                rsMain = New DataTable
                GetRecord(mvarBranchCode, 0, Nothing)
                rsRow = rsMain.NewRow
                rsMain.Rows.Add(rsRow)
            End If
            FillRs()
            If Authorised = 1 Then
                ' Re-applies the authorising node and time directly on the row after FillRs. This
                ' keeps them set however FillRs mapped the values.
                rsMain.Rows(0)("AuthoNode") = AuthoNode
                rsMain.Rows(0)("AuthorisedDateTime") = Now()
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Inserts always carry the entry node and a fresh entry time, overriding what
                ' FillRs copied.
                rsMain.Rows(0)("EntryNode") = EntryNode
                rsMain.Rows(0)("EntryTime") = Now()
            End If
            Dim myRet As Boolean = mData.InsertUpdateRecord(rsMain)

            If myRet Then
                ' Logged with the customer number as the key, and only after a successful save.
                ADDChangeHistory(BranchCode, "CustSignHistory", "CustNo", _
                                                "Photo-Sign Add/Change " _
                                                , "Photo-Sign Add/Change For Customer :" & CustNo, CustNo, 0, Operator_Renamed, 0, 0, EntryNode, CustNo, 0, Nothing, Nothing, 0)
            End If
            Return myRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            mData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reads the sign (type 1) or photo (type 2) column of row 0 piece by piece and joins the
    ''' pieces into myImage. A null column yields DBNull. Any other type leaves the size at 0, so
    ''' myImage becomes "".
    ''' </summary>
    Private Sub FillImageFromRS(ByRef myImage As Object, ByVal ImageType As Short)
        Const conRoutine As String = "FillImageFromRS"
        Dim rsSize As Integer
        Dim Chunk As Object = ""
        Dim i As Integer

        Try
            i = 0

            If ImageType = 1 Then
                If IsDBNull(rsMain.Rows(0)("sign")) Then
                    myImage = DBNull.Value
                    Exit Sub
                End If
                rsSize = rsMain.Rows(0)("sign").ActualSize
            ElseIf ImageType = 2 Then
                If IsDBNull(rsMain.Rows(0)("photo")) Then
                    myImage = DBNull.Value
                    Exit Sub
                End If
                rsSize = rsMain.Rows(0)("photo").ActualSize
            End If
            myImage = ""

            ' With a 12000-byte image, i takes the values 0, 5000 and 10000, so three pieces are
            ' read before i reaches 15000 and stops.
            Do While (i < rsSize)
                If ImageType = 1 Then
                    Chunk = rsMain.Rows(0)("sign").GetChunk(conChunkSize)
                ElseIf ImageType = 2 Then
                    Chunk = rsMain.Rows(0)("photo").GetChunk(conChunkSize)
                End If
                myImage = myImage & Chunk
                i = i + conChunkSize
            Loop
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillImageFromRS: splits myImage into 5000-character pieces and appends each piece
    ''' to the sign or photo column. Null or Nothing input writes nothing.
    ''' </summary>
    Private Sub FillRsWithImages(ByRef myImage As Object, ByVal ImageType As Short)
        Const conRoutine As String = "FillRsWithImages"
        Dim rsSize As Integer
        Dim Chunk As Object
        Dim i As Integer
        Try
            i = 0
            If IsDBNull(myImage) Or IsNothing(myImage) Then Exit Sub
            rsSize = Len(myImage)
            Do While (i < rsSize)
                ' Mid is one-based, hence i + 1. For a 12000-character value the pieces start at
                ' 1, 5001 and 10001, and the last one holds 2000 characters.
                Chunk = Mid(myImage, i + 1, conChunkSize)
                If ImageType = 1 Then
                    rsMain.Rows(0)("sign").AppendChunk(Chunk)
                ElseIf ImageType = 2 Then
                    rsMain.Rows(0)("photo").AppendChunk(Chunk)
                End If
                i = i + conChunkSize
            Loop
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Sub
    ''' <summary>
    ''' Authorises the pending entry pAutoNo by supervisor pSpr from node pAuthoNode. Returns True
    ''' only when the final save of the entry succeeds. It returns False when the entry is missing,
    ''' when the passing-level check fails, or when the operator and supervisor match.
    ''' </summary>
    Public Function Pass(ByVal pBranchCode As Integer, _
                         ByVal pAutoNo As Integer, _
                          ByVal pSpr As Integer, _
                          ByVal pAuthoNode As Integer) As Boolean
        Const conRoutine As String = "Pass"
        Dim tempRs As New DataTable
        Dim tRow As DataRow
        Dim rs As DataTable
        Dim PhotoRs As DataTable
        Dim tData As dCustSignHistory
        Dim uData As dCustomerSignatures
        Dim tCustNo As String
        Dim pOper As Integer
        Dim pRet As Boolean
        Dim tPhoto As DataRow
        Dim oData As dOldSignPhoto
        Try
            tData = New dCustSignHistory
            tempRs = tData.GetRecord(pBranchCode, pAutoNo, "", Nothing)
            If Not tempRs Is Nothing AndAlso tempRs.Rows.Count > 0 Then
                ' A null entry operator leaves pOper at 0, so the checks below use operator 0.
                If Not tempRs.Rows(0).IsNull("Operator") Then
                    pOper = CInt(tempRs.Rows(0)("Operator"))
                End If
                ' Refuses when the entry operator's passing level is lower than the supervisor's.
                ' Exit Function goes through Finally and returns False.
                If gPassingLevel(pOper) < gPassingLevel(pSpr) Then
                    pRet = False
                    strError = GetBusinessMessage(BusinessResource.CommonResource, "Msg1408") & "|"
                    Exit Function
                End If
                ' The same user may not both enter and authorise an entry.
                If pSpr = pOper Then
                    strError = "Entry Operator and Authoriser can not be same|"
                    Exit Function
                End If
                tCustNo = tempRs.Rows(0)("CustNo").ToString
                uData = New dCustomerSignatures

                ' The customer number is converted with CInt, so a non-numeric customer number
                ' fails here and is rethrown.
                rs = uData.GetRecord(CInt(tCustNo), "", Nothing)
                If rs.Rows.Count > 0 Then


                    ' An existing signature row is copied into the old-sign table before it is
                    ' overwritten. The prior images and audit fields are kept there.
                    tPhoto = rs.Rows(0)
                    oData = New dOldSignPhoto
                    ' The table returned for key 0 provides the columns for the new archive row.
                    PhotoRs = oData.GetRecord(0)
                    tRow = PhotoRs.NewRow
                    tRow("BranchCode") = pBranchCode
                    tRow("CustNo") = CInt(tCustNo)
                    tRow("Operator") = tPhoto("Operator")
                    tRow("Supervisor") = tPhoto("Supervisor")
                    tRow("NodeID") = tPhoto("EntryNode")
                    tRow("AuthorisedDateTime") = tPhoto("AuthorisedDateTime")
                    tRow("EntryTime") = tPhoto("EntryTime")
                    tRow("AuthoNode") = tPhoto("AuthoNode")

                    ' The archive time combines the branch working date with the current clock
                    ' time. For example, the working date followed by " 14:05:09".
                    tRow("NowDateTime") = FetchWorkingDate(CInt(tRow("BranchCode")))
                    tRow("NowDateTime") = CDate(tRow("NowDateTime")) & " " & Now.ToString("HH:mm:ss")
                    ' Concatenating "" before Val turns a null indicator into 0 instead of
                    ' failing.
                    tRow("Indicator") = Val(tempRs.Rows(0)("Indicator") & "")

                    tRow("Sign") = tPhoto("Sign")
                    tRow("Photo") = tPhoto("Photo")
                    PhotoRs.Rows.Add(tRow)
                    oData.InsertUpdateRecord(PhotoRs)
                    oData = Nothing
                Else
                    ' With no existing signature row, a detached new row is filled instead. It is
                    ' added to rs only further down.
                    tPhoto = rs.NewRow
                End If

                ' The signature row takes the entry's images and its entry operator, node and
                ' time. The supervisor, authorising node and time come from this call.
                tPhoto("CustNo") = CInt(tCustNo)
                tPhoto("photo") = tempRs.Rows(0)("Photo")
                tPhoto("Sign") = tempRs.Rows(0)("Sign")
                tPhoto("Authorised") = 1
                tPhoto("Status") = 0
                tPhoto("Operator") = tempRs.Rows(0)("Operator")
                tPhoto("Supervisor") = pSpr
                tPhoto("EntryNode") = tempRs.Rows(0)("EntryNode")
                tPhoto("AuthoNode") = pAuthoNode
                tPhoto("AuthorisedDateTime") = Now()
                tPhoto("EntryTime") = tempRs.Rows(0)("EntryTime")
                tPhoto("AuthorisedDateTime") = Now()
                ' Only the new detached row needs adding; an existing row was changed in place.
                If rs.Rows.Count = 0 Then
                    rs.Rows.Add(tPhoto)
                End If
                ' The signature store is saved before the entry itself is marked authorised. If
                ' this throws, the entry stays pending.
                uData.InsertUpdateRecord(rs)
                ' The pending entry is marked authorised with status 0. Reject sets status 9
                ' instead, and these values tell the two outcomes apart.
                tRow = tempRs.Rows(0)
                tRow("Authorised") = 1
                tRow("AuthorisedDateTime") = Now()
                tRow("Status") = 0
                tRow("AuthoNode") = pAuthoNode
                tRow("Supervisor") = pSpr
                pRet = tData.InsertUpdateRecord(tempRs)

                If pRet Then
                    ' Passes 1 as the outcome flag; Reject passes 0 in the same position.
                    UpdateChangeHistory(Val(tRow("BranchCode") & ""), "CustSignHistory", Val(tRow("CustNo") & ""), pSpr, 1, pAuthoNode, Val(tRow("CustNo") & ""), 0, Nothing)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            ' rs and PhotoRs are only assigned on some paths, so each table is checked before it
            ' is cleared and disposed.
            If tempRs IsNot Nothing Then
                tempRs.Rows.Clear()
                tempRs.Dispose()
                tempRs = Nothing
            End If
            If rs IsNot Nothing Then
                rs.Rows.Clear()
                rs.Dispose()
                rs = Nothing
            End If
            If PhotoRs IsNot Nothing Then
                PhotoRs.Rows.Clear()
                PhotoRs.Dispose()
                PhotoRs = Nothing
            End If
        End Try
        Return pRet
    End Function

    ''' <summary>
    ''' Rejects the pending entry by marking it authorised with status 9 and recording the
    ''' supervisor, node and time. The customer signature store is not touched. Returns False when
    ''' the entry is not found.
    ''' </summary>
    Public Function Reject(ByVal pBranchCode As Integer, ByVal pAutoNo As Integer, _
                         ByVal pSpr As Integer, _
                          ByVal pAuthoNode As Integer) As Boolean
        Const conRoutine As String = "Reject"
        Dim tempRs As DataTable
        Dim tRow As DataRow
        Dim tData As dCustSignHistory
        Dim pRet As Boolean
        Try
            tData = New dCustSignHistory
            tempRs = tData.GetRecord(pBranchCode, pAutoNo, "", Nothing)
            If tempRs IsNot Nothing AndAlso tempRs.Rows.Count > 0 Then
                tRow = tempRs.Rows(0)
                tRow("Authorised") = 1
                tRow("Status") = 9
                tRow("AuthoNode") = pAuthoNode
                tRow("AuthorisedDateTime") = Now()
                tRow("Supervisor") = pSpr
                pRet = tData.InsertUpdateRecord(tempRs)
                If pRet Then
                    UpdateChangeHistory(Val(tRow("BranchCode") & ""), "CustSignHistory", Val(tRow("CustNo") & ""), pSpr, 0, pAuthoNode, Val(tRow("CustNo") & ""), 0, Nothing)
                End If
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            If tempRs IsNot Nothing Then
                tempRs.Rows.Clear()
                tempRs.Dispose()
                tempRs = Nothing
            End If
        End Try
        Return pRet
    End Function
    ''' <summary>
    ''' Delegates to the data layer to report whether the customer has an entry still awaiting
    ''' authorisation.
    ''' </summary>
    Public Function CheckUnAuthoEntryExists(ByVal pCustNo As Integer) As Boolean
        Const conRoutine As String = "CheckUnAuthoEntryExists"
        Dim cData As New dCustSignHistory
        Dim pRet As Boolean
        Try
            cData = New dCustSignHistory
            pRet = cData.CheckUnAuthoEntryExists(pCustNo)
            Return pRet
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Loads the customer's pending entry into rsMain and the properties, as GetRecord does.
    ''' Returns False when there is none.
    ''' </summary>
    Public Function GetRecordUnAuthorised(ByVal pCustNo As Integer) As Boolean
        Const conRoutine As String = "GetRecordUnAuthorised"
        Dim mData As New dCustSignHistory
        Dim cData As dCustomer
        Try
            mData = New dCustSignHistory
            rsMain = mData.GetRecordUnAuthorised(pCustNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                cData = New dCustomer
                Me.CustomerName = cData.GetCustomerName(mvarCustNo)
                Return True
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        Finally
            mData = Nothing
            cData = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list of pending entries for the branch. pSpr is passed through
    ''' unchanged, with a default of 0.
    ''' </summary>
    Public Function GetUnAuthoList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Const conRoutine As String = "GetUnAuthoList"
        Try
            Dim mData As New dCustSignHistory
            Return mData.GetUnAuthoList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, conRoutine, g_modName)
        End Try
    End Function
End Class
