' Holds one transaction record as public fields and moves it to and from the one-row DataTable
' rsMain, which dTrnNRD loads and saves. A lookup by DailyAuto or Auto fills rsMain and copies
' Rows(0) into the fields. InsertUpdateRecord copies the fields back into Rows(0), passes the
' table to dTrnNRD for saving and, on success, reads the row back into the fields. rsMain is the
' state every method shares, so an update not in Insert mode writes into the row loaded by the
' last lookup. IsValid checks only the fields, Dispose releases the table, and every caught error
' is rethrown through LANVOVEXError with the method and module name.
Imports System.Transactions
Imports System.Data.SqlClient

Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Enums.EnumProperty
Imports Solroza.Banking.CBS

Public Class bTrnNRD
      Inherits BusinessCommon
      Implements IDisposable
      Private disposed As Boolean = False
      ''' <summary>
      ''' Module name passed to LANVOVEXError so that wrapped errors point to this class.
      ''' </summary>
      Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bTrnNRD"
      Public Auto As Integer
      Public DailyAuto As Integer
      Public AcNo As Double
      ''' <summary>
      ''' Declared with no type, so it is an Object and can hold a date or DBNull.Value;
      ''' FillProperties stores DBNull.Value when the column is null.
      ''' </summary>
      Public TrnDate
      Public SchemeCode As String
      Public NRDACtype As String
      Public Category As String
      Public MaturityCode As String
      Public CountrySwiftCode As String
      Public AcCurrencySwiftCode As String
      Public RecordType As String
      Public Amount As Decimal
      Public CurrencyCode As String
      Public CurrencyRate As Decimal
      Public CurrencyAmount As Decimal
      Public Opr As Integer
      Public Spr As Integer
      Public Status As Byte
      Public Authorised As Byte
      Public ErrorStr As String

      ''' <summary>
      ''' Table from the last lookup; FillProperties and FillRs only ever touch Rows(0).
      ''' </summary>
      Dim rsMain As DataTable
      Dim dr As DataRow

      Public Sub New()
          MyBase.New()
      End Sub

      Private Sub FillProperties()
          Try
              ' Each null column becomes a default: 0 for numbers, "" for strings and DBNull.Value
              ' for TrnDate. Callers only run this after a non-empty load, since Rows(0) on an
              ' empty table throws.
              Auto = IIf(IsDBNull(rsMain.Rows(0).Item("Auto")), 0, rsMain.Rows(0).Item("Auto"))
              DailyAuto = IIf(IsDBNull(rsMain.Rows(0).Item("DailyAuto")), 0, rsMain.Rows(0).Item("DailyAuto"))
          AcNo = IIf(IsDBNull(rsMain.Rows(0).Item("Acno")), 0, rsMain.Rows(0).Item("Acno"))
          TrnDate = IIf(IsDBNull(rsMain.Rows(0).Item("TrnDate")), DBNull.Value, rsMain.Rows(0).Item("TrnDate"))
          SchemeCode = IIf(IsDBNull(rsMain.Rows(0).Item("SchemeCode")), "", rsMain.Rows(0).Item("SchemeCode"))
          NRDACtype = IIf(IsDBNull(rsMain.Rows(0).Item("NRDACtype")), "", rsMain.Rows(0).Item("NRDACtype"))
          Category = IIf(IsDBNull(rsMain.Rows(0).Item("Category")), "", rsMain.Rows(0).Item("Category"))
          MaturityCode = IIf(IsDBNull(rsMain.Rows(0).Item("MaturityCode")), "", rsMain.Rows(0).Item("MaturityCode"))
          CountrySwiftCode = IIf(IsDBNull(rsMain.Rows(0).Item("CountrySwiftCode")), "", rsMain.Rows(0).Item("CountrySwiftCode"))
          AcCurrencySwiftCode = IIf(IsDBNull(rsMain.Rows(0).Item("AcCurrencySwiftCode")), "", rsMain.Rows(0).Item("AcCurrencySwiftCode"))
          RecordType = IIf(IsDBNull(rsMain.Rows(0).Item("RecordType")), "", rsMain.Rows(0).Item("RecordType"))
          Amount = IIf(IsDBNull(rsMain.Rows(0).Item("Amount")), 0, rsMain.Rows(0).Item("Amount"))
          CurrencyCode = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyCode")), "", rsMain.Rows(0).Item("CurrencyCode"))
          CurrencyAmount = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyAmount")), 0, rsMain.Rows(0).Item("CurrencyAmount"))
          CurrencyRate = IIf(IsDBNull(rsMain.Rows(0).Item("CurrencyRate")), 0, rsMain.Rows(0).Item("CurrencyRate"))
          Opr = IIf(IsDBNull(rsMain.Rows(0).Item("Opr")), 0, rsMain.Rows(0).Item("Opr"))
          Spr = IIf(IsDBNull(rsMain.Rows(0).Item("Spr")), 0, rsMain.Rows(0).Item("Spr"))
          Status = IIf(IsDBNull(rsMain.Rows(0).Item("Status")), 0, rsMain.Rows(0).Item("Status"))
          Authorised = IIf(IsDBNull(rsMain.Rows(0).Item("Authorised")), 0, rsMain.Rows(0).Item("Authorised"))
          Catch ex As Exception
              Throw LANVOVEXError(ex, "FillProperties", g_modName)
          End Try
      End Sub

      Private Sub FillRs()
          Try
          With rsMain
              .Rows(0).Item("Auto") = Auto
              .Rows(0).Item("Acno") = AcNo
              .Rows(0).Item("DailyAuto") = DailyAuto
              ' TrnDate is stored only when IsDate accepts it; Nothing, DBNull or a string such as
              ' "abc" all become DBNull.Value.
              .Rows(0).Item("TrnDate") = IIf(IsNothing(TrnDate) OrElse IsDBNull(TrnDate) OrElse Not IsDate(TrnDate), DBNull.Value, TrnDate)
              .Rows(0).Item("SchemeCode") = SchemeCode
              .Rows(0).Item("NRDACtype") = NRDACtype
              .Rows(0).Item("Category") = Category
              .Rows(0).Item("MaturityCode") = MaturityCode
              .Rows(0).Item("CountrySwiftCode") = CountrySwiftCode
              .Rows(0).Item("AcCurrencySwiftCode") = AcCurrencySwiftCode
              .Rows(0).Item("RecordType") = RecordType
              .Rows(0).Item("Amount") = Amount
              .Rows(0).Item("CurrencyCode") = CurrencyCode
              .Rows(0).Item("CurrencyAmount") = CurrencyAmount
              .Rows(0).Item("CurrencyRate") = CurrencyRate
              .Rows(0).Item("Opr") = Opr
              .Rows(0).Item("Spr") = Spr
              .Rows(0).Item("Status") = Status
              .Rows(0).Item("Authorised") = Authorised
          End With
          Catch ex As Exception
              Throw LANVOVEXError(ex, "FillRs", g_modName)
          End Try
      End Sub

      ''' <summary>
      ''' Returns True and fills the fields when dTrnNRD returns a row for pDailyAuto on pTrnDate.
      ''' With no rows, the GoTo skips FillProperties and the function returns False; the fields
      ''' keep their values, but rsMain now holds the empty table. sQuery is passed ByRef on to the
      ''' data layer.
      ''' </summary>
      Public Function GetRecordByDailyAuto(ByVal pDailyAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
          Dim UData As dTrnNRD
          Try
              UData = New dTrnNRD
              rsMain = UData.GetRecordByDailyAuto(pDailyAuto, pTrnDate, sQuery)
              If rsMain.Rows.Count = 0 Then
                  GoTo ErrorHandler
              End If
              FillProperties()
              GetRecordByDailyAuto = True
          Catch ex As Exception
              Throw LANVOVEXError(ex, "GetRecordByDailyAuto", g_modName)
          Finally
              UData = Nothing
          End Try

ErrorHandler:

      End Function


  ''' <summary>
  ''' Same flow as GetRecordByDailyAuto, keyed on Auto instead of DailyAuto.
  ''' </summary>
  Public Function GetRecordByAuto(ByVal pAuto As Integer, ByVal pTrnDate As Object, Optional ByRef sQuery As Object = Nothing) As Boolean
    Dim UData As dTrnNRD
    Try
      UData = New dTrnNRD()
      rsMain = UData.GetRecordByAuto(pAuto, pTrnDate, sQuery)
      If rsMain.Rows.Count = 0 Then
        GoTo ErrorHandler
      End If
      FillProperties()
      GetRecordByAuto = True
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecordByAuto", g_modName)
    Finally
      UData = Nothing
    End Try

ErrorHandler:

  End Function

  Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
          Dim UData As dTrnNRD
          Try
              UData = New dTrnNRD()
              ' Or evaluates both sides and is True when no table is loaded yet or an insert is
              ' asked for. The lookup with DailyAuto 0 reloads rsMain, and a new row is appended
              ' to it. If that lookup finds a row, FillProperties first overwrites the caller's
              ' fields, and FillRs then writes Rows(0), which is the appended row only when the
              ' lookup returned none.
              If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then
                  GetRecordByDailyAuto(0, TrnDate)
                  dr = rsMain.NewRow
                  rsMain.Rows.Add(dr)
              End If
              FillRs()
              InsertUpdateRecord = UData.InsertUpdateRecord(rsMain)
              UData = Nothing
              ' After a successful save, the fields are refreshed from Rows(0), so they show
              ' whatever rsMain holds once the data layer returns.
              If InsertUpdateRecord Then
                  FillProperties()
              End If
          Catch ex As Exception
              Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
          Finally
              UData = Nothing
          End Try
      End Function

      ''' <summary>
      ''' Passes the untyped date range straight to dTrnNRD and returns its table unchanged.
      ''' </summary>
      Public Function GetList(ByVal pFromTrnDate, ByVal pToTrnDate) As DataTable
          Dim dTrn As dTrnNRD
          Try
              dTrn = New dTrnNRD()
              Return dTrn.GetList(pFromTrnDate, pToTrnDate)
          Catch ex As Exception
              Throw LANVOVEXError(ex, "GetList", g_modName)
          Finally
              dTrn = Nothing
          End Try
      End Function

      ''' <summary>
      ''' Collects a message for every failed check, each ending in "|", and returns True only when
      ''' none fail. For example, AcNo 0 with CurrencyRate 0 gives two messages joined as
      ''' "msg1|msg2|".
      ''' </summary>
      Public Function IsValid() As Boolean
          Try
        ErrorStr = ""
        If AcNo = 0 Then
          ' The first message; the later checks append to it.
          ErrorStr = GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0004") & "|"
        End If

        ' Needs at least 0.01: 0.005 fails and 0.01 passes.
        If Amount < 0.01 Then
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "Trn0005") & "|"
        End If

        If CurrencyCode = "" Then
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "trn0537") & "|"
        End If

        If CurrencyRate = 0 Then
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "trn0538") & "|"
        End If

        If CurrencyAmount = 0 Then
          ErrorStr = ErrorStr & GetBusinessMessage(BusinessCommon.BusinessResource.TransResource, "trn0539") & "|"
        End If

        IsValid = (ErrorStr = "")
          Catch ex As Exception
              Throw LANVOVEXError(ex, "IsValid", g_modName)
          End Try
      End Function

  Public Sub Dispose() Implements IDisposable.Dispose
      Dispose(True)
      ' Nothing is left to finalize once Dispose has run, so the finalizer call is suppressed.
      GC.SuppressFinalize(Me)
  End Sub

  Private Sub Dispose(ByVal disposing As Boolean)
    ' The disposed flag turns a second call into a no-op. The rows are cleared before the table is
    ' disposed, and both references are then dropped.
    If Not Me.disposed Then
      Me.disposed = True
      If rsMain IsNot Nothing Then
        If rsMain.Rows.Count <> 0 Then
          rsMain.Rows.Clear()
        End If

        rsMain.Dispose()
      End If

      rsMain = Nothing
      dr = Nothing
    End If
  End Sub

End Class
