' Holds one loan rebate parameter record in memory: each property mirrors a column of row 0 of
' rsMain, a DataTable that dLoanRebatParameter supplies and persists. GetRecord loads the table
' and copies row 0 into the properties. InsertUpdateRecord goes the other way: it writes the
' properties into row 0, hands the table to the data layer, then reads row 0 back. On an update it
' first runs RecordChanges, which compares the row's stored values with the properties and logs
' each difference through bChangeHistory under one batch number. rsMain is the state shared by all
' of these, so an update needs a prior GetRecord to have filled it.
#Region "Imports"
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
#End Region
''' <summary>
''' Declares no members; all behaviour lives in bLoanRebatParameter below.
''' </summary>
Public Class bLoanRebatParam
End Class
Public Class bLoanRebatParameter
    Inherits BusinessCommon
#Region "Internal Variables for Properties"
    ''' <summary>
    ''' Passed to LANVOVEXError in every Catch, together with the method name, so a rethrown error
    ''' names this class.
    ''' </summary>
    Private Const gModuleName = "Solroza.Banking.CBS.CBSProc.bLoanRebatParameter"

    ''' <summary>
    ''' Record key; RecordChanges passes this backing field, not a property, as the record reference
    ''' of every change-history entry.
    ''' </summary>
    Private mvarcode As Integer
    Private mvarInstPaidDay As Integer
    Private mvarMinInst As Integer
    Private mvarCalculateOn As Integer
    Private mvarRebatePer As Double
    Private mvarCalculateOnCloseAc As Integer
    ''' <summary>
    ''' Account numbers are held as Double; FillRs stores a zero value as DBNull, and FillProperties
    ''' reads DBNull back as zero.
    ''' </summary>
    Private mvarPayorderAc As Double
    Private mvarRebatePLAcNo As Double
    Private mvarRebateRecGLAcno As Double

    ''' <summary>
    ''' Set by the caller before saving; RecordChanges stamps it on each change-history entry as the
    ''' operator.
    ''' </summary>
    Public Operator_Renamed As Integer
#End Region

#Region "Properties"
    Public Property InstPaidDay() As Integer
        Get
            InstPaidDay = mvarInstPaidDay
        End Get
        Set(ByVal Value As Integer)
            mvarInstPaidDay = Value
        End Set
    End Property

    Public Property MinInst() As Integer
        Get
            MinInst = mvarMinInst
        End Get
        Set(ByVal Value As Integer)
            mvarMinInst = Value
        End Set
    End Property

    Public Property CalculateOn() As Integer
        Get
            CalculateOn = mvarCalculateOn
        End Get
        Set(ByVal Value As Integer)
            mvarCalculateOn = Value
        End Set
    End Property

    Public Property RebatePer() As Double
        Get
            RebatePer = mvarRebatePer
        End Get
        Set(ByVal Value As Double)
            mvarRebatePer = Value
        End Set
    End Property

    Public Property CalculateOnCloseAc() As Integer
        Get
            CalculateOnCloseAc = mvarCalculateOnCloseAc
        End Get
        Set(ByVal Value As Integer)
            mvarCalculateOnCloseAc = Value
        End Set
    End Property

    Public Property PayorderAc() As Double
        Get
            PayorderAc = mvarPayorderAc
        End Get
        Set(ByVal Value As Double)
            mvarPayorderAc = Value
        End Set
    End Property
    Public Property code() As Integer
        Get
            code = mvarcode
        End Get
        Set(ByVal Value As Integer)
            mvarcode = Value
        End Set
    End Property
    Public Property RebatePLAcNo() As Double
        Get
            RebatePLAcNo = mvarRebatePLAcNo
        End Get
        Set(ByVal Value As Double)
            mvarRebatePLAcNo = Value
        End Set
    End Property
    Public Property RebateRecGLAcno() As Double
        Get
            RebateRecGLAcno = mvarRebateRecGLAcno
        End Get
        Set(ByVal Value As Double)
            mvarRebateRecGLAcno = Value
        End Set
    End Property
    ''' <summary>
    ''' Only row 0 is ever read or written. It stays Nothing until GetRecord or an insert assigns
    ''' it.
    ''' </summary>
    Private rsMain As DataTable
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Copies row 0 into the properties, turning DBNull into 0; for example, a null RebatePer
    ''' becomes 0.0. An empty table makes Rows(0) throw, and the error is rethrown through
    ''' LANVOVEXError.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                code = IIf(IsDBNull(.Rows(0)("code")), 0, .Rows(0)("code"))
                InstPaidDay = IIf(IsDBNull(.Rows(0)("InstPaidDay")), 0, .Rows(0)("InstPaidDay"))
                MinInst = IIf(IsDBNull(.Rows(0)("MinInst")), 0, .Rows(0)("MinInst"))
                CalculateOn = IIf(IsDBNull(.Rows(0)("CalculateOn")), 0, .Rows(0)("CalculateOn"))
                RebatePer = IIf(IsDBNull(.Rows(0)("RebatePer")), 0, .Rows(0)("RebatePer"))
                CalculateOnCloseAc = IIf(IsDBNull(.Rows(0)("CalculateOnCloseAc")), 0, .Rows(0)("CalculateOnCloseAc"))
                PayorderAc = IIf(IsDBNull(.Rows(0)("PayorderAc")), 0, .Rows(0)("PayorderAc"))
                RebatePLAcNo = IIf(IsDBNull(.Rows(0)("RebatePLAcNo")), 0, .Rows(0)("RebatePLAcNo"))
                RebateRecGLAcno = IIf(IsDBNull(.Rows(0)("RebateRecGLAcno")), 0, .Rows(0)("RebateRecGLAcno"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Reverse of FillProperties, writing the properties into row 0. The first six IIf calls give
    ''' back the value unchanged, so zero is stored as 0.
    ''' </summary>
    Private Sub FillRs()
        Try
            With rsMain
                .Rows(0)("code") = IIf(code = 0, 0, _
                   code)
                .Rows(0)("InstPaidDay") = IIf(InstPaidDay = 0, 0, _
                   InstPaidDay)
                .Rows(0)("MinInst") = IIf(MinInst = 0, 0, _
                   MinInst)
                .Rows(0)("CalculateOn") = IIf(CalculateOn = 0, 0, _
                   CalculateOn)
                .Rows(0)("RebatePer") = IIf(RebatePer = 0.0, 0, _
                   RebatePer)
                .Rows(0)("CalculateOnCloseAc") = IIf(CalculateOnCloseAc = 0, 0, _
                   CalculateOnCloseAc)
                ' The three account columns store DBNull for zero; for example, PayorderAc 0.0
                ' becomes DBNull and 12345 stays 12345. After a save, zero and null therefore read
                ' back alike.
                .Rows(0)("PayorderAc") = IIf(PayorderAc = 0.0, DBNull.Value, _
                   PayorderAc)
                .Rows(0)("RebatePLAcNo") = IIf(RebatePLAcNo = 0.0, DBNull.Value, _
                   RebatePLAcNo)
                .Rows(0)("RebateRecGLAcno") = IIf(RebateRecGLAcno = 0.0, DBNull.Value, _
                    RebateRecGLAcno)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRs", gModuleName)
        End Try
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Always asks the data layer for acType 0 and does not touch rsMain or the properties.
    ''' </summary>
    Public Function GetList() As DataTable
        Dim rsTemp As New DataTable
        Dim clsFP As dLoanRebatParameter
        Try
            clsFP = New dLoanRebatParameter
            rsTemp = clsFP.GetList(0)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            ' The return value is already taken before Finally runs, so clearing the local does
            ' not affect what the caller receives.
            rsTemp = Nothing
            clsFP = Nothing
        End Try
    End Function

    ''' <summary>
    ''' UpdateMode is compared only against DataUpdateEnum.Insert; any other value follows the
    ''' update path, which expects rsMain to be loaded already.
    ''' </summary>
    Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
        Dim dResult As Boolean
        Dim clsFP As New dLoanRebatParameter
        Try
            clsFP = New dLoanRebatParameter
            If UpdateMode = DataUpdateEnum.Insert Then
                If rsMain Is Nothing Then
                    rsMain = New DataTable
                End If
            End If
            If UpdateMode = DataUpdateEnum.Insert Then
                ' Reloads rsMain from the data layer, which gives the table its columns, before a
                ' new blank row is appended.
                GetRecord()
                Dim rNew As DataRow = rsMain.NewRow
                rsMain.Rows.Add(rNew)
            Else
                ' Must run before FillRs, because it reads the stored old values from row 0, which
                ' FillRs then overwrites with the property values.
                RecordChanges()
            End If
            FillRs()
            ' The data layer receives the whole table and the mode; its Boolean result is what
            ' this function returns.
            dResult = clsFP.InsertUpdateRecord(rsMain, UpdateMode)
            ' Re-reads row 0 after the save, so the properties match what the row now holds; for
            ' example, a DBNull account column comes back as 0.
            FillProperties()
            clsFP = Nothing
            InsertUpdateRecord = dResult
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Used only on the update path. It fetches the working date, takes one change code from the
    ''' running-number sequence, and adds one history entry per field whose stored value differs
    ''' from its property. The code field itself is not compared.
    ''' </summary>
    Private Sub RecordChanges()
        Dim isChanged As Boolean
        Dim nChangeCode As Integer
        Dim dWorkingDate As Object
        Dim cHist As bChangeHistory
        ' Values currently stored in the record
        Dim oldInstPaidDay As Integer
        Dim oldMinInst As Integer
        Dim oldCalculateOn As Integer
        Dim oldRebatePer As Double
        Dim oldCalculateOnCloseAc As Integer
        Dim oldPayorderAc As Double
        Dim oldRebatePLAcNo As Double
        Dim oldRebateRecGLAcno As Double

        Try
            ' Get working date (if changes are to be recorded)
            dWorkingDate = FetchWorkingDate(9999)
            ' Get new Change Code
            Dim bRun As New bRunningNumbers
            ' One number is drawn per call and shared by every entry this call adds, so all
            ' changes from one save carry the same batch ID.
            nChangeCode = bRun.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)

            ' Set current values
            With rsMain
                ' Nulls are read as 0, in the same way as FillProperties, so a null column whose
                ' property is 0 is not logged as a change.
                oldInstPaidDay = IIf(IsDBNull(.Rows(0)("InstPaidDay")), 0, .Rows(0)("InstPaidDay"))
                oldMinInst = IIf(IsDBNull(.Rows(0)("MinInst")), 0, .Rows(0)("MinInst"))
                oldCalculateOn = IIf(IsDBNull(.Rows(0)("CalculateOn")), 0, .Rows(0)("CalculateOn"))
                oldRebatePer = IIf(IsDBNull(.Rows(0)("RebatePer")), 0, .Rows(0)("RebatePer"))
                oldCalculateOnCloseAc = IIf(IsDBNull(.Rows(0)("CalculateOnCloseAc")), 0, .Rows(0)("CalculateOnCloseAc"))
                oldPayorderAc = IIf(IsDBNull(.Rows(0)("PayorderAc")), 0, .Rows(0)("PayorderAc"))
                oldRebatePLAcNo = IIf(IsDBNull(.Rows(0)("RebatePLAcNo")), 0, .Rows(0)("RebatePLAcNo"))
                oldRebateRecGLAcno = IIf(IsDBNull(.Rows(0)("RebateRecGLAcno")), 0, .Rows(0)("RebateRecGLAcno"))

            End With

            ' Record changes to all fields
            cHist = New bChangeHistory
            If oldInstPaidDay <> InstPaidDay Then
                isChanged = True
                ' The entry carries the table name, the field name, the old and new raw values,
                ' readable "Old"/"New" texts, the working date, the operator and the record code.
                ' For example, InstPaidDay going from 5 to 10 logs "Old InstPaidDay: 5" and "New
                ' InstPaidDay: 10".
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "InstPaidDay", oldInstPaidDay, "Old InstPaidDay: " & oldInstPaidDay, InstPaidDay, "New InstPaidDay: " & InstPaidDay, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

            If oldMinInst <> MinInst Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "MinInst", oldMinInst, "Old MinInst: " & oldMinInst, MinInst, "New MinInst: " & MinInst, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

            If oldCalculateOn <> CalculateOn Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "CalculateOn", oldCalculateOn, "Old CalculateOn: " & oldCalculateOn, CalculateOn, "New CalculateOn: " & CalculateOn, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

            ' Doubles are compared exactly, so any nonzero difference in RebatePer produces an
            ' entry.
            If oldRebatePer <> RebatePer Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "RebatePer", oldRebatePer, "Old RebatePer: " & oldRebatePer, RebatePer, "New RebatePer: " & RebatePer, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

            If oldCalculateOnCloseAc <> CalculateOnCloseAc Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "CalculateOnCloseAc", oldCalculateOnCloseAc, "Old CalculateOnCloseAc: " & oldCalculateOnCloseAc, CalculateOnCloseAc, "New CalculateOnCloseAc: " & CalculateOnCloseAc, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

            If oldPayorderAc <> PayorderAc Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "PayorderAc", oldPayorderAc, "Old PayorderAc: " & oldPayorderAc, PayorderAc, "New PayorderAc: " & PayorderAc, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

            If oldRebatePLAcNo <> RebatePLAcNo Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "RebatePLAcNo", oldRebatePLAcNo, "Old RebatePLAcNo: " & oldRebatePLAcNo, RebatePLAcNo, "New RebatePLAcNo: " & RebatePLAcNo, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If
            If oldRebateRecGLAcno <> RebateRecGLAcno Then
                isChanged = True
                cHist.AddChanges(9999, nChangeCode, "LoanRebatePara", "RebateRecGLAcno", oldRebateRecGLAcno, "Old RebateRecGLAcno: " & oldRebateRecGLAcno, RebateRecGLAcno, "New RebateRecGLAcno: " & RebateRecGLAcno, 0, 0, dWorkingDate, Operator_Renamed, 0, 0, 0, DBNull.Value, mvarcode, 0, 0, Nothing)
            End If

        Catch ex As Exception
            Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces rsMain with the table for acType (0 by default). It returns True and refreshes the
    ''' properties only when at least one row came back; otherwise it returns False and leaves the
    ''' properties as they were.
    ''' </summary>
    Public Function GetRecord(Optional ByVal acType As Integer = 0) As Boolean
        Dim clsFP As dLoanRebatParameter
        Try
            clsFP = New dLoanRebatParameter
            rsMain = clsFP.GetList(acType)
            GetRecord = False
            ' AndAlso stops Rows.Count from being read when the data layer returns Nothing.
            If Not (rsMain Is Nothing) AndAlso rsMain.Rows.Count > 0 Then
                FillProperties()
                GetRecord = True
            End If
            clsFP = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' Passes the remittance type straight to the data layer and returns its table; rsMain is left
    ''' alone.
    ''' </summary>
    Public Function GetPayorderAC(ByVal RemitType As Enums.EnumClass.RemittanceParam) As DataTable
        Dim rsTemp As New DataTable
        Dim clsFp As dLoanRebatParameter
        Try
            clsFp = New dLoanRebatParameter
            rsTemp = clsFp.GetPayorderAC(RemitType)
            Return rsTemp
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetPayorderAC", gModuleName)
        Finally
            rsTemp = Nothing
            clsFp = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns the account name that the data layer gives for pAccountNumber, without changing any
    ''' state of this object.
    ''' </summary>
    Public Function GetOnlyAccName(ByVal pAccountNumber As Double) As String
        Dim cAccName As New dLoanRebatParameter
        Try
            GetOnlyAccName = cAccName.GetOnlyAccName(pAccountNumber)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetOnlyName", gModuleName)
        Finally
            cAccName = Nothing
        End Try
    End Function
#End Region
End Class
