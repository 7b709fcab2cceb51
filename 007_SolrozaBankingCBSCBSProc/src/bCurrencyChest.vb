' Loads, saves and numbers currency chest records through the dCurrencyChest data layer, keeping
' the first row of the working table rsMain mirrored in the public properties. GetRecord replaces
' rsMain and copies row 0 into the properties. InsertUpdateRecord copies the properties back into
' row 0 and hands the table to the data layer, so an update expects a successful GetRecord first.
' On insert it first prepares a fresh row and takes a new ChestAuto from AutoNo. Detail rows for a
' chest are saved separately by InsertUpdateRecordTrans, which clears the chest's existing rows
' before writing the new ones.
#Region "Imports"

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region

Public Class bCurrencyChest : Inherits BusinessCommon

#Region "Private Variables and Data"

    ''' <summary>
    ''' Module label passed to LANVOVEXError, together with the method name, whenever a call in this
    ''' class fails.
    ''' </summary>
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCurrencyChestMast"

#Region "Property Variables"

    Private mvarChestAuto As Integer
    ''' <summary>
    ''' Typed Object so it can hold DBNull.Value when the stored date is null; FillRs writes it back
    ''' unchanged.
    ''' </summary>
    Private mvarTrnDate As Object
    Private mvarBranchCode As Integer
    Private mvarTrnAmount As Decimal
    Private mvarOpr As Integer
    Private mvarSpr As Integer
    Private mvarAuthorised As Short
    ''' <summary>
    ''' Exposed as Auto_Renamed and written to the Auto column only by FillRsOther, together with
    ''' BimbNo, Denomination, Notes and Amount; FillProperties never reads these five back.
    ''' </summary>
    Private mvarAuto As Integer
    Private mvarBimbNo As Integer
    Private mvarDenomination As String
    Private mvarNotes As Decimal
    Private mvarAmount As Decimal
    Private mvarAuthonode As Short
    Private mvarStatus As Short
    Private mvarIndicator As Short
    Private mvarAcNo As Double
    Private mvarC1 As Integer
    Private mvarC2 As Integer
    Private mvarC5 As Integer
    Private mvarC10 As Integer
    Private mvarCOther As Integer
    Private mvarCOtherAmt As Decimal
    Private mvarOwnOthr As Short
    Private mvarParticulars As String

#End Region

#Region "Other Variables"

    ''' <summary>
    ''' Working table from the last GetRecord or prepared by an insert; FillProperties and FillRs
    ''' read and write only its first row, so that row must exist before either of them runs.
    ''' </summary>
    Private rsMain As DataTable

#End Region

#End Region

#Region "Public Properties"

    Public Property ChestAuto() As Integer
        Get
            ChestAuto = mvarChestAuto
        End Get
        Set(ByVal value As Integer)
            mvarChestAuto = value
        End Set
    End Property


    Public Property AcNo() As Double
        Get
            AcNo = mvarAcNo
        End Get
        Set(ByVal value As Double)
            mvarAcNo = value
        End Set
    End Property
    Public Property TrnDate() As Object
        Get
            TrnDate = mvarTrnDate
        End Get
        Set(ByVal value As Object)
            mvarTrnDate = value
        End Set
    End Property
    Public Property BranchCode() As Integer
        Get
            BranchCode = mvarBranchCode
        End Get
        Set(ByVal value As Integer)
            mvarBranchCode = value
        End Set
    End Property
    Public Property TrnAmount() As Decimal
        Get
            TrnAmount = mvarTrnAmount
        End Get
        Set(ByVal value As Decimal)
            mvarTrnAmount = value
        End Set
    End Property
    Public Property Opr() As Integer
        Get
            Opr = mvarOpr
        End Get
        Set(ByVal value As Integer)
            mvarOpr = value
        End Set
    End Property
    Public Property Spr() As Integer
        Get
            Spr = mvarSpr
        End Get
        Set(ByVal value As Integer)
            mvarSpr = value
        End Set
    End Property
    Public Property Authorised() As Short
        Get
            Authorised = mvarAuthorised
        End Get
        Set(ByVal value As Short)
            mvarAuthorised = value
        End Set
    End Property
    Public Property Auto_Renamed() As Integer
        Get
            Auto_Renamed = mvarAuto
        End Get
        Set(ByVal value As Integer)
            mvarAuto = value
        End Set
    End Property
    Public Property BimbNo() As Integer
        Get
            BimbNo = mvarBimbNo
        End Get
        Set(ByVal value As Integer)
            mvarBimbNo = value
        End Set
    End Property
    Public Property Denomination() As String
        Get
            Denomination = mvarDenomination
        End Get
        Set(ByVal value As String)
            mvarDenomination = value
        End Set
    End Property
    Public Property Notes() As Decimal
        Get
            Notes = mvarNotes
        End Get
        Set(ByVal value As Decimal)
            mvarNotes = value
        End Set
    End Property
    Public Property Amount() As Decimal
        Get
            Amount = mvarAmount
        End Get
        Set(ByVal value As Decimal)
            mvarAmount = value
        End Set
    End Property
    Public Property AuthoNode() As Short
        Get
            AuthoNode = mvarAuthonode
        End Get
        Set(ByVal value As Short)
            mvarAuthonode = value
        End Set
    End Property
    Public Property Status() As Short
        Get
            Status = mvarStatus
        End Get
        Set(ByVal value As Short)
            mvarStatus = value
        End Set
    End Property
    Public Property Indicator() As Short
        Get
            Indicator = mvarIndicator
        End Get
        Set(ByVal value As Short)
            mvarIndicator = value
        End Set
    End Property
    Public Property C1() As Integer
        Get
            C1 = mvarC1
        End Get
        Set(ByVal value As Integer)
            mvarC1 = value
        End Set
    End Property
    Public Property C2() As Integer
        Get
            C2 = mvarC2
        End Get
        Set(ByVal value As Integer)
            mvarC2 = value
        End Set
    End Property
    Public Property C5() As Integer
        Get
            C5 = mvarC5
        End Get
        Set(ByVal value As Integer)
            mvarC5 = value
        End Set
    End Property
    Public Property C10() As Integer
        Get
            C10 = mvarC10
        End Get
        Set(ByVal value As Integer)
            mvarC10 = value
        End Set
    End Property
    Public Property COther() As Integer
        Get
            COther = mvarCOther
        End Get
        Set(ByVal value As Integer)
            mvarCOther = value
        End Set
    End Property
    Public Property COtherAmt() As Decimal
        Get
            COtherAmt = mvarCOtherAmt
        End Get
        Set(ByVal value As Decimal)
            mvarCOtherAmt = value
        End Set
    End Property
    Public Property OwnOthr() As Short
        Get
            OwnOthr = mvarOwnOthr
        End Get
        Set(ByVal value As Short)
            mvarOwnOthr = value
        End Set
    End Property
    Public Property Particulars() As String
        Get
            Particulars = mvarParticulars
        End Get
        Set(ByVal value As String)
            mvarParticulars = value
        End Set
    End Property

#End Region

#Region "Private Methods"

    '///-------------------------------------------------------------------------------------------------
    '/// <summary>   Fill the old style propery variables with the new DataRow values. </summary>
    '///-------------------------------------------------------------------------------------------------

    Private Sub FillProperties()
        ' Copies row 0 of rsMain into the properties; there is no row check, so an empty or
        ' missing table raises an error that is rethrown through LANVOVEXError.
        Try

            'Obtain the first row from rsMain
            With rsMain
                ' A null column becomes 0, or "" for Particulars and DBNull for TrnDate, which is
                ' the same value FillRs turns back into null; for example a null C5 loads as 0 and
                ' is saved again as null.
                ChestAuto = IIf(IsDBNull(.Rows(0)("ChestAuto")) = True, 0, .Rows(0)("ChestAuto"))
                TrnDate = IIf(IsDBNull(.Rows(0)("TrnDate")) = True, DBNull.Value, .Rows(0)("TrnDate"))
                BranchCode = IIf(IsDBNull(.Rows(0)("BranchCode")) = True, 0, .Rows(0)("BranchCode"))
                AcNo = IIf(IsDBNull(.Rows(0)("AcNo")) = True, 0, .Rows(0)("AcNo"))
                TrnAmount = IIf(IsDBNull(.Rows(0)("TrnAmount")) = True, 0, .Rows(0)("TrnAmount"))
                Opr = IIf(IsDBNull(.Rows(0)("Opr")) = True, 0, .Rows(0)("Opr"))
                Spr = IIf(IsDBNull(.Rows(0)("Spr")) = True, 0, .Rows(0)("Spr"))
                Authorised = IIf(IsDBNull(.Rows(0)("Authorised")) = True, 0, .Rows(0)("Authorised"))
                AuthoNode = IIf(IsDBNull(.Rows(0)("AuthoNode")) = True, 0, .Rows(0)("AuthoNode"))
                Status = IIf(IsDBNull(.Rows(0)("Status")) = True, 0, .Rows(0)("Status"))
                Indicator = IIf(IsDBNull(.Rows(0)("Indicator")) = True, 0, .Rows(0)("Indicator"))
                C1 = IIf(IsDBNull(.Rows(0)("C1")) = True, 0, .Rows(0)("C1"))
                C2 = IIf(IsDBNull(.Rows(0)("C2")) = True, 0, .Rows(0)("C2"))
                C5 = IIf(IsDBNull(.Rows(0)("C5")) = True, 0, .Rows(0)("C5"))
                C10 = IIf(IsDBNull(.Rows(0)("C10")) = True, 0, .Rows(0)("C10"))
                COther = IIf(IsDBNull(.Rows(0)("COther")) = True, 0, .Rows(0)("COther"))
                COtherAmt = IIf(IsDBNull(.Rows(0)("COtherAmt")) = True, 0, .Rows(0)("COtherAmt"))
                OwnOthr = IIf(IsDBNull(.Rows(0)("OwnOthr")) = True, 0, .Rows(0)("OwnOthr"))
                Particulars = IIf(IsDBNull(.Rows(0)("Particulars")) = True, "", .Rows(0)("Particulars"))
            End With

        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    '///-------------------------------------------------------------------------------------------------
    '/// <summary>   Fill the DataRow with the property variable's values. </summary>
    '///-------------------------------------------------------------------------------------------------

    Private Sub FillRs()

        ' Writes the properties into row 0 of rsMain, mapping each zero or empty value to DBNull,
        ' so a count of 0 or a blank Particulars is stored as null rather than as 0 or an empty
        ' string.
        Try
            With rsMain
                'Obtain the first row from rsMain
                .Rows(0)("ChestAuto") = IIf(ChestAuto = 0, DBNull.Value, ChestAuto)
                ' TrnDate is copied as it is, so a DBNull loaded by FillProperties is saved
                ' unchanged.
                .Rows(0)("TrnDate") = TrnDate
                .Rows(0)("BranchCode") = IIf(BranchCode = 0, DBNull.Value, BranchCode)
                ' AcNo is written from the field without the zero-to-null mapping, so an account
                ' number of 0 is stored as 0.
                .Rows(0)("AcNo") = mvarAcNo
                .Rows(0)("TrnAmount") = IIf(TrnAmount = 0, DBNull.Value, TrnAmount)
                .Rows(0)("Opr") = IIf(Opr = 0, DBNull.Value, Opr)
                .Rows(0)("Spr") = IIf(Spr = 0, DBNull.Value, Spr)
                .Rows(0)("Authorised") = IIf(Authorised = 0, DBNull.Value, Authorised)
                .Rows(0)("AuthoNode") = IIf(AuthoNode = 0, DBNull.Value, AuthoNode)
                .Rows(0)("Status") = IIf(Status = 0, DBNull.Value, Status)
                .Rows(0)("Indicator") = IIf(Indicator = 0, DBNull.Value, Indicator)
                .Rows(0)("C1") = IIf(C1 = 0, DBNull.Value, C1)
                .Rows(0)("C2") = IIf(C2 = 0, DBNull.Value, C2)
                .Rows(0)("C5") = IIf(C5 = 0, DBNull.Value, C5)
                .Rows(0)("C10") = IIf(C10 = 0, DBNull.Value, C10)
                .Rows(0)("COther") = IIf(COther = 0, DBNull.Value, COther)
                .Rows(0)("COtherAmt") = IIf(COtherAmt = 0, DBNull.Value, COtherAmt)
                .Rows(0)("OwnOthr") = IIf(OwnOthr = 0, DBNull.Value, OwnOthr)
                .Rows(0)("Particulars") = IIf(Particulars = "", DBNull.Value, Particulars)
            End With


        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the denomination-level values into row 0 of the supplied table with the same
    ''' zero-to-null rule. The table needs at least one row and the Auto, ChestAuto, BimbNo,
    ''' Denomination, Notes and Amount columns, and errors here are not wrapped by LANVOVEXError.
    ''' </summary>
    Private Sub FillRsOther(ByVal dtCurrency As DataTable)
        With dtCurrency
            .Rows(0)("Auto") = IIf(Auto_Renamed = 0, DBNull.Value, Auto_Renamed)
            .Rows(0)("ChestAuto") = IIf(ChestAuto = 0, DBNull.Value, ChestAuto)
            .Rows(0)("BimbNo") = IIf(BimbNo = 0, DBNull.Value, BimbNo)
            .Rows(0)("Denomination") = IIf(Denomination = "", DBNull.Value, Denomination)
            .Rows(0)("Notes") = IIf(Notes = 0, DBNull.Value, Notes)
            .Rows(0)("Amount") = IIf(Amount = 0, DBNull.Value, Amount)
        End With
    End Sub

#End Region

#Region "Public Methods"
    '///-------------------------------------------------------------------------------------------------
    '/// <summary>   Gets a single record. </summary>
    '///
    '/// <returns>   True if it finds the requested record, False if not. </returns>
    '///-------------------------------------------------------------------------------------------------

    Public Function GetRecord(ByVal [Auto] As Integer, Optional ByVal dt As DataTable = Nothing) As Boolean
        ' Replaces rsMain with the data layer's result for the given key and fills the properties
        ' only when that result has rows. When nothing matches, the properties keep their earlier
        ' values and False is returned.
        Try
            Dim DAL As New dCurrencyChest
            DAL = New dCurrencyChest
            rsMain = DAL.GetRecord([Auto], Nothing)

            '///See if the record exists
            GetRecord = False
            If rsMain IsNot Nothing Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties()
                    GetRecord = True
                End If
            End If
            DAL = Nothing


        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    '///-------------------------------------------------------------------------------------------------
    '/// <summary>   Save the single record.  </summary>
    '///
    '/// <returns>   True.  </returns>
    '///-------------------------------------------------------------------------------------------------

    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        ' Saves the current properties as one row. In update mode rsMain must already hold the
        ' record loaded by GetRecord, since only its row 0 is changed. After the save,
        ' FillProperties reloads the properties from that row, so values mapped to null come back
        ' as 0 or an empty string.
        Try

            '///Call the DAL function to save the record
            Dim DAL As New dCurrencyChest
            Dim DALTrans As New dCurrencyChestTrans

            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            ' For an insert, GetRecord(0) reloads rsMain from the data layer, and the new row is
            ' built on that table; if the result is Nothing, the earlier table's structure is
            ' reused through Clone, which copies columns but no rows.
            If UpdateMode = DataUpdateEnum.Insert Then
                Dim dtPrev As DataTable = rsMain
                GetRecord(0)
                If rsMain Is Nothing Then
                    rsMain = dtPrev.Clone()
                End If
                ' FillRs writes row 0, so this appended row receives the values only when the
                ' table held no rows before it was added.
                Dim rw As DataRow = rsMain.NewRow()
                rsMain.Rows.Add(rw)
                ' The new chest number is taken from the data layer before FillRs copies it into
                ' the row.
                ChestAuto = AutoNo()
            End If
            FillRs()

            ' The result is the data layer's result for saving the whole table.
            InsertUpdateRecord = DAL.InsertUpdateRecord(rsMain)
            FillProperties()
            DAL = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

    ''' <summary>
    ''' Asks the data layer for the next chest number; InsertUpdateRecord calls it once for each
    ''' insert.
    ''' </summary>
    Public Function AutoNo() As Integer
        Dim DAL As New dCurrencyChest
        Try
            AutoNo = DAL.GetAutoNo

        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)

        Finally
            DAL = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Replaces all detail rows of one chest. The chest's existing rows are deleted first and the
    ''' supplied table is saved after that, so rows not in dtChestTrans are gone afterwards and a
    ''' repeated call does not duplicate them. The result is the data layer's save result.
    ''' </summary>
    Public Function InsertUpdateRecordTrans(ByVal mChestAuto As Integer, ByRef dtChestTrans As DataTable, ByRef UpdateMode As DataUpdateEnum, ByVal mIndicator As Short) As Boolean
        Try

            '///Call the DAL function to save the record
            Dim DAL As New dCurrencyChestTrans
            DAL.DeleteExistingRecordsForChest(mChestAuto)
            InsertUpdateRecordTrans = DAL.InsertUpdateRecord(dtChestTrans)
            ' Returns the DAL result assigned above.

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)

        End Try
    End Function

#End Region

End Class
