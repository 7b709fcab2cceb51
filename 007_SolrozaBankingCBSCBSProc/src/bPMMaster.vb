' Holds one PMMaster record as properties and moves it to and from the DataTable rsMain, which the
' dPMMaster data class supplies and saves. GetRecord, GetRecordByCustNo and GetRecordByPMID load a
' table and, when it has rows, copy row 0 into the properties through FillProperties.
' InsertUpdateRecord goes the other way: in Insert mode it adds a blank row, then it writes the
' properties into row 0 with FillRs, hands the table to dPMMaster and reads row 0 back. Zero and
' empty values become DBNull on the way out and come back as 0 or empty on the way in. Each method
' rethrows failures through LANVOVEXError, tagged with its own name and gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData

Public Class bPMMaster
    Inherits BusinessCommon
    Const gModuleName = "Solroza.Banking.CBS.CBSProc.bPMMaster"



    ''' <summary>
    ''' State shared by every method: the table last returned by a load, GetList or the insert
    ''' setup. FillProperties and FillRs work only on its row 0, so any method that replaces it
    ''' changes which row a later save writes.
    ''' </summary>
    Dim rsMain As DataTable
    Public Property Auto() As Integer
        Get
            Auto = mvarAuto
        End Get
        Set(ByVal vNewValue As Integer)
            mvarAuto = vNewValue
        End Set
    End Property
    Private mvarAuto As Integer

    Public Property REGISTRATIONDATE() As Object
        Get
            REGISTRATIONDATE = mvarREGISTRATIONDATE
        End Get
        Set(ByVal vNewValue As Object)
            mvarREGISTRATIONDATE = vNewValue
        End Set
    End Property
    Private mvarREGISTRATIONDATE As Object

    Public Property AMOUNT() As Decimal
        Get
            AMOUNT = mvarAMOUNT
        End Get
        Set(ByVal vNewValue As Decimal)
            mvarAMOUNT = vNewValue
        End Set
    End Property
    Private mvarAMOUNT As Decimal

    Public Property CustNo() As Integer
        Get
            CustNo = mvarCustNo
        End Get
        Set(ByVal vNewValue As Integer)
            mvarCustNo = vNewValue
        End Set
    End Property
    Private mvarCustNo As Integer

    Public Property UTILISED() As Decimal
        Get
            UTILISED = mvarUTILISED
        End Get
        Set(ByVal vNewValue As Decimal)
            mvarUTILISED = vNewValue
        End Set
    End Property
    Private mvarUTILISED As Decimal

    Public Property ACNO() As Double
        Get
            ACNO = mvarACNO
        End Get
        Set(ByVal vNewValue As Double)
            mvarACNO = vNewValue
        End Set
    End Property
    Private mvarACNO As Double

    Public Property RETURNOPT() As Short
        Get
            RETURNOPT = mvarRETURNOPT
        End Get
        Set(ByVal vNewValue As Short)
            mvarRETURNOPT = vNewValue
        End Set
    End Property
    Private mvarRETURNOPT As Short

    Public Property INVESTMENTOPT() As Short
        Get
            INVESTMENTOPT = mvarINVESTMENTOPT
        End Get
        Set(ByVal vNewValue As Short)
            mvarINVESTMENTOPT = vNewValue
        End Set
    End Property
    Private mvarINVESTMENTOPT As Short

    Public Property ASSIGNTO() As Integer
        Get
            ASSIGNTO = mvarASSIGNTO
        End Get
        Set(ByVal vNewValue As Integer)
            mvarASSIGNTO = vNewValue
        End Set
    End Property
    Private mvarASSIGNTO As Integer

    Public Property EntryDate() As Object
        Get
            EntryDate = mvarENTRYDATE
        End Get
        Set(ByVal vNewValue As Object)
            mvarENTRYDATE = vNewValue
        End Set
    End Property
    Private mvarENTRYDATE As Object

    Public Property LastUtilisedDate() As Object
        Get
            LastUtilisedDate = mvarLASTUTILISEDDATE
        End Get
        Set(ByVal vNewValue As Object)
            mvarLASTUTILISEDDATE = vNewValue
        End Set
    End Property
    Private mvarLASTUTILISEDDATE As Object


    Public Property Operator_ren() As Integer
        Get
            Operator_ren = mvarOPERATOR
        End Get
        Set(ByVal vNewValue As Integer)
            mvarOPERATOR = vNewValue
        End Set
    End Property
    Private mvarOPERATOR As Integer

    Public Property Supervisor() As Integer
        Get
            Supervisor = mvarSUPERVISOR
        End Get
        Set(ByVal vNewValue As Integer)
            mvarSUPERVISOR = vNewValue
        End Set
    End Property
    Private mvarSUPERVISOR As Integer


    Public Property Authorised() As Integer
        Get
            Authorised = mvarAUTHORISED
        End Get
        Set(ByVal vNewValue As Integer)
            mvarAUTHORISED = vNewValue
        End Set
    End Property
    ''' <summary>
    ''' The property is Integer but the field is Short, so setting a value outside the Short range,
    ''' such as 40000, fails with an overflow on assignment.
    ''' </summary>
    Private mvarAUTHORISED As Short
    Public Property PMID() As Long
        Get
            PMID = mvarPMID
        End Get
        Set(ByVal vNewValue As Long)
            mvarPMID = vNewValue
        End Set
    End Property
    Private mvarPMID As Long

    Public Property DPID() As String
        Get
            DPID = mvarDPID
        End Get
        Set(ByVal vNewValue As String)
            mvarDPID = vNewValue
        End Set
    End Property
    Private mvarDPID As String
    Public Property CLIENTID() As Long
        Get
            CLIENTID = mvarCLIENTID
        End Get
        Set(ByVal vNewValue As Long)
            mvarCLIENTID = vNewValue
        End Set
    End Property
    Private mvarCLIENTID As Long
    ''' <summary>
    ''' Copies row 0 of rsMain into the properties, so rsMain must hold at least one row; on an
    ''' empty table .Rows(0) throws and the error is rethrown. Nulls become 0 for numbers and an
    ''' empty string for DPID. The three dates stay DBNull, so FillRs can write them back unchanged.
    ''' </summary>
    Private Sub FillProperties()
        Dim rsTmp As DataTable
        Try
            rsTmp = rsMain
            With rsTmp


                ' Each column value arrives as Object and is converted to the property's type on
                ' assignment, so a value that cannot convert raises an error here.
                Me.Auto = IIf(IsDBNull(.Rows(0).Item("Auto")), 0, .Rows(0).Item("Auto"))
                Me.REGISTRATIONDATE = IIf(IsDBNull(.Rows(0).Item("REGISTRATIONDATE")), System.DBNull.Value, .Rows(0).Item("REGISTRATIONDATE"))
                Me.CustNo = IIf(IsDBNull(.Rows(0).Item("CustNo")), 0, .Rows(0).Item("CustNo"))
                Me.AMOUNT = IIf(IsDBNull(.Rows(0).Item("AMOUNT")), 0, .Rows(0).Item("AMOUNT"))
                Me.UTILISED = IIf(IsDBNull(.Rows(0).Item("UTILISED")), 0, .Rows(0).Item("UTILISED"))
                Me.ACNO = IIf(IsDBNull(.Rows(0).Item("ACNO")), 0, .Rows(0).Item("ACNO"))
                Me.RETURNOPT = IIf(IsDBNull(.Rows(0).Item("RETURNOPT")), 0, .Rows(0).Item("RETURNOPT"))
                Me.INVESTMENTOPT = IIf(IsDBNull(.Rows(0).Item("INVESTMENTOPT")), 0, .Rows(0).Item("INVESTMENTOPT"))

                Me.ASSIGNTO = IIf(IsDBNull(.Rows(0).Item("ASSIGNTO")), 0, .Rows(0).Item("ASSIGNTO"))
                Me.Operator_ren = IIf(IsDBNull(.Rows(0).Item("OPERATOR")), 0, .Rows(0).Item("OPERATOR"))
                Me.Supervisor = IIf(IsDBNull(.Rows(0).Item("SUPERVISOR")), 0, .Rows(0).Item("SUPERVISOR"))
                Me.EntryDate = IIf(IsDBNull(.Rows(0).Item("ENTRYDATE")), System.DBNull.Value, .Rows(0).Item("ENTRYDATE"))
                Me.Authorised = IIf(IsDBNull(.Rows(0).Item("AUTHORISED")), 0, .Rows(0).Item("AUTHORISED"))
                Me.LastUtilisedDate = IIf(IsDBNull(.Rows(0).Item("LASTUTILISEDDATE")), System.DBNull.Value, .Rows(0).Item("LASTUTILISEDDATE"))

                Me.PMID = IIf(IsDBNull(.Rows(0).Item("PMID")), 0, .Rows(0).Item("PMID"))
                Me.DPID = IIf(IsDBNull(.Rows(0).Item("DPID")), "", .Rows(0).Item("DPID"))
                Me.CLIENTID = IIf(IsDBNull(.Rows(0).Item("CLIENTID")), 0, .Rows(0).Item("CLIENTID"))

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties: writes the properties into row 0 of rsMain, storing a zero number
    ''' or an empty DPID as DBNull. For example, AMOUNT = 0 writes DBNull, and FillProperties reads
    ''' that back as 0, so a stored zero and a null look the same after a round trip.
    ''' </summary>
    Private Sub FillRs()
        Dim rsTmp As DataTable
        Try
            rsTmp = rsMain
            With rsTmp
                ' Auto 0, as on an object that was never loaded, puts DBNull in this column.
                .Rows(0).Item("Auto") = IIf(Me.Auto = 0, System.DBNull.Value, Me.Auto)
                ' Dates are written as held, including DBNull; Nothing is written as DBNull.
                .Rows(0).Item("REGISTRATIONDATE") = IIf(IsNothing(Me.REGISTRATIONDATE), System.DBNull.Value, Me.REGISTRATIONDATE)
                .Rows(0).Item("CustNo") = IIf(Me.CustNo = 0, System.DBNull.Value, Me.CustNo)
                .Rows(0).Item("AMOUNT") = IIf(Me.AMOUNT = 0, System.DBNull.Value, Me.AMOUNT)
                .Rows(0).Item("UTILISED") = IIf(Me.UTILISED = 0, System.DBNull.Value, Me.UTILISED)
                .Rows(0).Item("ACNO") = IIf(Me.ACNO = 0, System.DBNull.Value, Me.ACNO)
                .Rows(0).Item("RETURNOPT") = IIf(Me.RETURNOPT = 0, System.DBNull.Value, Me.RETURNOPT)
                .Rows(0).Item("INVESTMENTOPT") = IIf(Me.INVESTMENTOPT = 0, System.DBNull.Value, Me.INVESTMENTOPT)
                .Rows(0).Item("ASSIGNTO") = IIf(Me.ASSIGNTO = 0, System.DBNull.Value, Me.ASSIGNTO)
                .Rows(0).Item("OPERATOR") = IIf(Me.Operator_ren = 0, System.DBNull.Value, Me.Operator_ren)
                .Rows(0).Item("SUPERVISOR") = IIf(Me.Supervisor = 0, System.DBNull.Value, Me.Supervisor)
                .Rows(0).Item("ENTRYDATE") = IIf(IsNothing(Me.EntryDate), System.DBNull.Value, Me.EntryDate)
                .Rows(0).Item("AUTHORISED") = IIf(Me.Authorised = 0, System.DBNull.Value, Me.Authorised)
                ' LASTUTILISEDDATE is written only when it holds a real value. Nothing or DBNull
                ' leaves the column as it was, so this path never clears an existing date, and a
                ' new row keeps whatever the column starts with.
                If IsNothing(LastUtilisedDate) Then
                ElseIf Not IsDBNull(LastUtilisedDate) Then
                    .Rows(0).Item("LASTUTILISEDDATE") = Me.LastUtilisedDate
                End If
                .Rows(0).Item("PMID") = IIf(Me.PMID = 0, System.DBNull.Value, Me.PMID)
                ' In VB a Nothing string compares equal to "", so a DPID of Nothing also writes
                ' DBNull.
                .Rows(0).Item("DPID") = IIf(Me.DPID = "", System.DBNull.Value, Me.DPID)
                .Rows(0).Item("CLIENTID") = IIf(Me.CLIENTID = 0, System.DBNull.Value, Me.CLIENTID)

            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Asks dPMMaster.GetRecord for pAuto and stores the result in rsMain. Returns True only when
    ''' rows came back and row 0 has been copied into the properties. On no rows or a Nothing table
    ''' it returns False and the properties keep their earlier values, but rsMain has still been
    ''' replaced.
    ''' </summary>
    Public Function GetRecord(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As dPMMaster
        Try
            objData = New dPMMaster
            objData = New dPMMaster
            rsMain = objData.GetRecord(pAuto, Nothing)
            GetRecord = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Same pattern as GetRecord, but through dPMMaster.GetRecordByCustNo; pAuto is passed straight
    ''' through as the lookup value.
    ''' </summary>
    Public Function GetRecordByCustNo(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As dPMMaster
        Try
            objData = New dPMMaster
            objData = New dPMMaster
            rsMain = objData.GetRecordByCustNo(pAuto, Nothing)
            GetRecordByCustNo = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordByCustNo = True
                End If
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByCustNo", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern through dPMMaster.GetRecordByPMID. The argument is Integer, so lookup values
    ''' are limited to the Integer range even though the PMID property is Long.
    ''' </summary>
    Public Function GetRecordByPMID(ByVal pAuto As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        Dim objData As dPMMaster
        Try
            objData = New dPMMaster
            objData = New dPMMaster
            rsMain = objData.GetRecordByPMID(pAuto, Nothing)
            GetRecordByPMID = False
            If Not rsMain Is Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecordByPMID = True
                End If
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByPMID", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current properties. In any mode other than Insert, it rewrites row 0 of the rsMain
    ''' already loaded, so a load must have found a row first or FillRs fails. After
    ''' dPMMaster.InsertUpdateRecord, FillProperties reloads row 0, so zeros that were written as
    ''' DBNull come back as 0. Returns the data layer's result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim objData As New dPMMaster, rRetVal As Boolean
        Try
            objData = New dPMMaster
            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' GetRecord(0) replaces rsMain with the table the data layer returns for 0,
                ' dropping the blank table made above, and the new row is added to that table.
                ' FillRs writes row 0, so the insert fills the added row only when that table came
                ' back empty. If it had rows, GetRecord has also refilled the properties from them
                ' before FillRs runs.
                GetRecord(0)
                Dim dr As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(dr)
            End If

            FillRs()
            rRetVal = objData.InsertUpdateRecord(rsMain)
            ' Reading back after the save makes the properties match row 0 as the table stands
            ' after the data layer's call.
            FillProperties()

            objData = Nothing

            Return rRetVal
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes the call straight to the data layer and leaves rsMain and the properties untouched;
    ''' pSpr defaults to 0.
    ''' </summary>
    Public Function GetUnAuthorisedEntryList(ByVal pBranchCode As Integer, Optional ByVal pSpr As Integer = 0) As DataTable
        Dim objDa As dPMMaster
        Try
            objDa = New dPMMaster
            GetUnAuthorisedEntryList = objDa.GetUnAuthorisedEntryList(pBranchCode, pSpr)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetUnAuthorisedEntryList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Replaces rsMain with the returned list, so a later InsertUpdateRecord in update mode writes
    ''' into row 0 of this list rather than into a record found by a load.
    ''' </summary>
    Public Function GetList(Optional ByRef sQuery As Object = Nothing) As DataTable
        Try
            Dim objData As New dPMMaster
            rsMain = objData.GetList(sQuery)
            GetList = rsMain
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        End Try
    End Function
End Class
