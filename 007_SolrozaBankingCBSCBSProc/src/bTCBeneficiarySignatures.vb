' Keeps one beneficiary's signature, photo, two proof images and thumb text as fields. It moves
' them to and from the first row of a DataTable supplied by the CBSData class of the same name. A
' lookup by AutoNo or by beneficiary code replaces that table and, when it holds a row, copies the
' row into the fields. InsertUpdateRecord writes the fields back into the row and hands the whole
' table to the data layer. Zero numbers, Nothing arrays and empty text become DBNull on the way
' out, and come back as 0, Nothing and "" on the way in.
#Region "Imports..."

Imports System.Data
Imports Solroza.Banking.CBS.Enums.EnumClass

#End Region

Public Class bTCBeneficiarySignatures
    Inherits BusinessCommon

#Region "Constants..."
    ''' <summary>
    ''' Passed with each method name to LANVOVEXError, and whatever that returns is thrown, so a
    ''' failure reports this class and the method it came from.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bTCBeneficiarySignatures"
#End Region

#Region "Variables..."
    ''' <summary>
    ''' Holds the table from the last lookup. FillRS and FillProperties touch only Rows(0), so the
    ''' record being edited must sit at index 0, and Nothing here makes InsertUpdateRecord build a
    ''' fresh row.
    ''' </summary>
    Private rsMain As DataTable
    Private mvarAutoNo As Integer
    Private mvarBeneficiaryCode As Integer
    Private mvarSign() As Byte
    Private mvarPhoto() As Byte
    Private mvarProof1() As Byte
    Private mvarProof2() As Byte
    Private mvarThumbTextFIR As String
    Private mvarStatus As Short
    Private mvarAuthorised As Short
    Private mvarPrevAutoNo As Integer

#End Region

#Region "Properties..."

    Public Property AutoNo() As Integer
        Get
            AutoNo = mvarAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarAutoNo = Value
        End Set
    End Property

    Public Property BeneficiaryCode() As Integer
        Get
            BeneficiaryCode = mvarBeneficiaryCode
        End Get
        Set(ByVal Value As Integer)
            mvarBeneficiaryCode = Value
        End Set
    End Property

    Public Property Sign() As Byte()
        Get
            Sign = mvarSign
        End Get
        Set(ByVal Value() As Byte)
            mvarSign = Value
        End Set
    End Property

    Public Property Photo() As Byte()
        Get
            Photo = mvarPhoto
        End Get
        Set(ByVal Value() As Byte)
            mvarPhoto = Value
        End Set
    End Property

    Public Property Proof1() As Byte()
        Get
            Proof1 = mvarProof1
        End Get
        Set(ByVal Value() As Byte)
            mvarProof1 = Value
        End Set
    End Property

    Public Property Proof2() As Byte()
        Get
            Proof2 = mvarProof2
        End Get
        Set(ByVal Value() As Byte)
            mvarProof2 = Value
        End Set
    End Property

    Public Property ThumbTextFIR() As String
        Get
            ThumbTextFIR = mvarThumbTextFIR
        End Get
        Set(ByVal Value As String)
            mvarThumbTextFIR = Value
        End Set
    End Property

    Public Property status() As Short
        Get
            status = mvarStatus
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

    Public Property PrevAutoNo() As Integer
        Get
            PrevAutoNo = mvarPrevAutoNo
        End Get
        Set(ByVal Value As Integer)
            mvarPrevAutoNo = Value
        End Set
    End Property

#End Region

#Region "Fill Functions..."

    ''' <summary>
    ''' Copies the fields into Rows(0). For example, BeneficiaryCode 0 is stored as DBNull and a
    ''' Sign of Nothing as DBNull, while status, Authorised and PrevAutoNo are written unchanged, so
    ''' 0 stays 0. It fails if rsMain is Nothing or empty, so a lookup or InsertUpdateRecord must
    ''' prepare the row first.
    ''' </summary>
    Private Sub FillRS()
        Try
            With rsMain.Rows(0)
                .Item("AutoNo") = IIf(mvarAutoNo = 0, DBNull.Value, mvarAutoNo)
                .Item("BeneficiaryCode") = IIf(mvarBeneficiaryCode = 0, DBNull.Value, mvarBeneficiaryCode)
                .Item("Sign") = IIf(IsNothing(mvarSign), DBNull.Value, mvarSign)
                .Item("Photo") = IIf(IsNothing(mvarPhoto), DBNull.Value, mvarPhoto)
                .Item("Proof1") = IIf(IsNothing(mvarProof1), DBNull.Value, mvarProof1)
                .Item("Proof2") = IIf(IsNothing(mvarProof2), DBNull.Value, mvarProof2)
                .Item("ThumbTextFIR") = IIf(mvarThumbTextFIR = "", DBNull.Value, mvarThumbTextFIR)
                .Item("status") = mvarStatus
                .Item("Authorised") = mvarAuthorised
                .Item("PrevAutoNo") = mvarPrevAutoNo
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillRS: each DBNull column becomes 0, Nothing or "". After a round trip, a stored
    ''' DBNull and a stored 0 therefore look the same in the fields.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain.Rows(0)
                mvarAutoNo = IIf(IsDBNull(.Item("AutoNo")), 0, .Item("AutoNo"))
                mvarBeneficiaryCode = IIf(IsDBNull(.Item("BeneficiaryCode")), 0, .Item("BeneficiaryCode"))
                mvarSign = IIf(IsDBNull(.Item("Sign")), Nothing, .Item("Sign"))
                mvarPhoto = IIf(IsDBNull(.Item("Photo")), Nothing, .Item("Photo"))
                mvarProof1 = IIf(IsDBNull(.Item("Proof1")), Nothing, .Item("Proof1"))
                mvarProof2 = IIf(IsDBNull(.Item("Proof2")), Nothing, .Item("Proof2"))
                mvarThumbTextFIR = IIf(IsDBNull(.Item("ThumbTextFIR")), "", .Item("ThumbTextFIR"))
                mvarStatus = IIf(IsDBNull(.Item("status")), 0, .Item("status"))
                mvarAuthorised = IIf(IsDBNull(.Item("Authorised")), 0, .Item("Authorised"))
                mvarPrevAutoNo = IIf(IsDBNull(.Item("PrevAutoNo")), 0, .Item("PrevAutoNo"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

#End Region

#Region "Get Functions..."

    ''' <summary>
    ''' Returns True and loads the fields only when the data layer returns a row. On no match it
    ''' returns the default False and leaves the fields as they were, but rsMain is still replaced
    ''' by the empty table.
    ''' </summary>
    Public Function GetRecordByAutoNo(ByVal pAutoNo As Integer) As Boolean
        Dim l_dTCDepSign As Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures
        Try
            l_dTCDepSign = New Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures
            rsMain = l_dTCDepSign.GetRecordByAutoNo(pAutoNo)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByAutoNo = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByAutoNo", gModuleName)
        Finally
            l_dTCDepSign = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Same flow as GetRecordByAutoNo but keyed on the beneficiary code; if several rows came back,
    ''' only the first would reach the fields.
    ''' </summary>
    Public Function GetRecordByBenefNo(ByVal pBenefCode As Integer) As Boolean
        Dim l_dTCDepSign As Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures
        Try
            l_dTCDepSign = New Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures
            rsMain = l_dTCDepSign.GetRecordByBenefNo(pBenefCode)
            If rsMain.Rows.Count <> 0 Then
                FillProperties()
                GetRecordByBenefNo = True
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecordByBenefNo", gModuleName)
        Finally
            l_dTCDepSign = Nothing
        End Try

    End Function
#End Region

#Region "Save / Add / Update / Delete Functions..."

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim l_dTCDepSign As Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures
        Dim l_row As DataRow
        Try
            l_dTCDepSign = New Solroza.Banking.CBS.CBSData.dTCBeneficiarySignatures
            ' Either a missing table or Insert mode forces a new row, even if a record was loaded
            ' earlier on this instance.
            If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                ' Fetches the table layout using -1, which is relied on to match no record. A
                ' matching row would let FillProperties overwrite the caller's values, and that
                ' row, not the new one, would sit at index 0 for FillRS.
                GetRecordByAutoNo(-1)
                l_row = rsMain.NewRow
                rsMain.Rows.Add(l_row)
            End If

            ' In Update mode this rewrites the row loaded by this instance's last lookup, so the
            ' lookup has to come first.
            FillRS()
            InsertUpdateRecord = l_dTCDepSign.InsertUpdateRecord(rsMain)

            'Incase a new record has been added reload the same
            mvarAutoNo = rsMain.Rows(0).Item("AutoNo")

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        Finally
            l_dTCDepSign = Nothing
        End Try
    End Function

#End Region


End Class
