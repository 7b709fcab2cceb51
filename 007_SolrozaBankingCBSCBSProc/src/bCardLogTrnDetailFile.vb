' Holds one card log transaction detail record as typed properties and moves it between those
' properties and a DataTable from the dCardLogTrnDetailFile data object. GetRecord fetches a table
' by AutoNo into rsMain and copies its first row into the backing fields. InsertUpdateRecord
' copies the fields back into that first row, passes the whole table to the data object, and
' reloads the fields when the save reports success. rsMain is the state both directions share, so
' an update needs an earlier successful GetRecord on the same instance. GetList returns rows for a
' HeaderAutoNo without touching rsMain or the properties.
Imports System.Data.OleDb
Imports Solroza.Banking.CBS.CBSData

Partial Public Class bCardLogTrnDetailFile
  Inherits BusinessCommon

  ''' <summary>
  ''' Every Catch block in the class passes this to LANVOVEXError together with the method name, so
  ''' a wrapped exception records where it was raised.
  ''' </summary>
  Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCardLogTrnDetailFile"

  ''' <summary>
  ''' Holds the table last returned by the data object. Its row 0 is the only row that
  ''' FillProperties reads and FillRs writes, and both ignore any further rows.
  ''' </summary>
  Private rsMain As DataTable
  ''' <summary>
  ''' Set to "Record not found" only by GetRecord, including the GetRecord(0) call made during an
  ''' insert, and nothing in this class clears it. Callers should judge success by the Boolean
  ''' results, not by this text alone.
  ''' </summary>
  Public ErrorStr As String
  Private __objDB As dCardLogTrnDetailFile
  ''' <summary>
  ''' Creates the data object on first use and reuses it afterwards, so every call on this instance
  ''' goes through the same data object.
  ''' </summary>
  Private ReadOnly Property objDB() As dCardLogTrnDetailFile
    Get
      If IsNothing(__objDB) Then __objDB = New dCardLogTrnDetailFile
      Return __objDB
    End Get
  End Property


  ''' <summary>
  ''' FillProperties reads this from the row, but FillRs never writes it. Assigning AutoNo therefore
  ''' does not change which database row is saved, and the key stays whatever row 0 of rsMain
  ''' already holds.
  ''' </summary>
  Private mvarAutoNo As Integer
  Public Property AutoNo() As Integer
    Get
      AutoNo = mvarAutoNo
    End Get
    Set(ByVal value As Integer)
      mvarAutoNo = value
    End Set
  End Property

  ''' <summary>
  ''' Like AutoNo, this is read without a null check, so a null HeaderAutoNo column makes
  ''' FillProperties throw.
  ''' </summary>
  Private mvarHeaderAutoNo As Integer
  Public Property HeaderAutoNo() As Integer
    Get
      HeaderAutoNo = mvarHeaderAutoNo
    End Get
    Set(ByVal value As Integer)
      mvarHeaderAutoNo = value
    End Set
  End Property

  ''' <summary>
  ''' Typed Object because it goes through GetDateFromDB on load and GetDateForDB on save, the same
  ''' conversions the date columns use, instead of through a null check.
  ''' </summary>
  Private mvarFile_ID As Object
  Public Property File_ID() As Object
    Get
      File_ID = mvarFile_ID
    End Get
    Set(ByVal value As Object)
      mvarFile_ID = value
    End Set
  End Property

  Private mvarRec_ID As Long
  Public Property Rec_ID() As Long
    Get
      Rec_ID = mvarRec_ID
    End Get
    Set(ByVal value As Long)
      mvarRec_ID = value
    End Set
  End Property

  Private mvarProc_Code As String
  Public Property Proc_Code() As String
    Get
      Proc_Code = mvarProc_Code
    End Get
    Set(ByVal value As String)
      mvarProc_Code = value
    End Set
  End Property

  Private mvarAct_Code As Integer
  Public Property Act_Code() As Integer
    Get
      Act_Code = mvarAct_Code
    End Get
    Set(ByVal value As Integer)
      mvarAct_Code = value
    End Set
  End Property

  ''' <summary>
  ''' Object, like the other date-like fields, so it can hold whatever GetDateFromDB returns for
  ''' either a value or a null.
  ''' </summary>
  Private mvarDate_Time_Local_Tran As Object
  Public Property Date_Time_Local_Tran() As Object
    Get
      Date_Time_Local_Tran = mvarDate_Time_Local_Tran
    End Get
    Set(ByVal value As Object)
      mvarDate_Time_Local_Tran = value
    End Set
  End Property

  Private mvarRetrieval_Ref_nbr As Long
  Public Property Retrieval_Ref_nbr() As Long
    Get
      Retrieval_Ref_nbr = mvarRetrieval_Ref_nbr
    End Get
    Set(ByVal value As Long)
      mvarRetrieval_Ref_nbr = value
    End Set
  End Property

  Private mvarSystem_Trace_Audit_nbr As Long
  Public Property System_Trace_Audit_nbr() As Long
    Get
      System_Trace_Audit_nbr = mvarSystem_Trace_Audit_nbr
    End Get
    Set(ByVal value As Long)
      mvarSystem_Trace_Audit_nbr = value
    End Set
  End Property

  Private mvarCard_Acpt_Term_ID As String
  Public Property Card_Acpt_Term_ID() As String
    Get
      Card_Acpt_Term_ID = mvarCard_Acpt_Term_ID
    End Get
    Set(ByVal value As String)
      mvarCard_Acpt_Term_ID = value
    End Set
  End Property

  Private mvarCard_Acpt_ID As String
  Public Property Card_Acpt_ID() As String
    Get
      Card_Acpt_ID = mvarCard_Acpt_ID
    End Get
    Set(ByVal value As String)
      mvarCard_Acpt_ID = value
    End Set
  End Property

  Private mvarCard_Acpt_Addr As String
  Public Property Card_Acpt_Addr() As String
    Get
      Card_Acpt_Addr = mvarCard_Acpt_Addr
    End Get
    Set(ByVal value As String)
      mvarCard_Acpt_Addr = value
    End Set
  End Property

  Private mvarCard_Acpt_City As String
  Public Property Card_Acpt_City() As String
    Get
      Card_Acpt_City = mvarCard_Acpt_City
    End Get
    Set(ByVal value As String)
      mvarCard_Acpt_City = value
    End Set
  End Property

  Private mvarCard_Acpt_Country As String
  Public Property Card_Acpt_Country() As String
    Get
      Card_Acpt_Country = mvarCard_Acpt_Country
    End Get
    Set(ByVal value As String)
      mvarCard_Acpt_Country = value
    End Set
  End Property

  Private mvarCountry_Acqr_Inst As Integer
  Public Property Country_Acqr_Inst() As Integer
    Get
      Country_Acqr_Inst = mvarCountry_Acqr_Inst
    End Get
    Set(ByVal value As Integer)
      mvarCountry_Acqr_Inst = value
    End Set
  End Property

  Private mvarInst_ID_Acqr As Long
  Public Property Inst_ID_Acqr() As Long
    Get
      Inst_ID_Acqr = mvarInst_ID_Acqr
    End Get
    Set(ByVal value As Long)
      mvarInst_ID_Acqr = value
    End Set
  End Property

  Private mvarNetwork_ID_Acqr As String
  Public Property Network_ID_Acqr() As String
    Get
      Network_ID_Acqr = mvarNetwork_ID_Acqr
    End Get
    Set(ByVal value As String)
      mvarNetwork_ID_Acqr = value
    End Set
  End Property

  Private mvarNetwork_Tterm_ID As String
  Public Property Network_Tterm_ID() As String
    Get
      Network_Tterm_ID = mvarNetwork_Tterm_ID
    End Get
    Set(ByVal value As String)
      mvarNetwork_Tterm_ID = value
    End Set
  End Property

  Private mvarPr_Proc_ID As String
  Public Property Pr_Proc_ID() As String
    Get
      Pr_Proc_ID = mvarPr_Proc_ID
    End Get
    Set(ByVal value As String)
      mvarPr_Proc_ID = value
    End Set
  End Property

  Private mvarProc_ID_Acqr As String
  Public Property Proc_ID_Acqr() As String
    Get
      Proc_ID_Acqr = mvarProc_ID_Acqr
    End Get
    Set(ByVal value As String)
      mvarProc_ID_Acqr = value
    End Set
  End Property

  Private mvarProcess_ID_Acqr As String
  Public Property Process_ID_Acqr() As String
    Get
      Process_ID_Acqr = mvarProcess_ID_Acqr
    End Get
    Set(ByVal value As String)
      mvarProcess_ID_Acqr = value
    End Set
  End Property

  Private mvarDate_Recon_Acqr As Object
  Public Property Date_Recon_Acqr() As Object
    Get
      Date_Recon_Acqr = mvarDate_Recon_Acqr
    End Get
    Set(ByVal value As Object)
      mvarDate_Recon_Acqr = value
    End Set
  End Property

  Private mvarPAN As Long
  Public Property PAN() As Long
    Get
      PAN = mvarPAN
    End Get
    Set(ByVal value As Long)
      mvarPAN = value
    End Set
  End Property

  Private mvarInst_ID_Issr As Long
  Public Property Inst_ID_Issr() As Long
    Get
      Inst_ID_Issr = mvarInst_ID_Issr
    End Get
    Set(ByVal value As Long)
      mvarInst_ID_Issr = value
    End Set
  End Property

  Private mvarPr_Rpt_Inst_ID_Issr As Long
  Public Property Pr_Rpt_Inst_ID_Issr() As Long
    Get
      Pr_Rpt_Inst_ID_Issr = mvarPr_Rpt_Inst_ID_Issr
    End Get
    Set(ByVal value As Long)
      mvarPr_Rpt_Inst_ID_Issr = value
    End Set
  End Property

  Private mvarDate_Recon_Issr As Object
  Public Property Date_Recon_Issr() As Object
    Get
      Date_Recon_Issr = mvarDate_Recon_Issr
    End Get
    Set(ByVal value As Object)
      mvarDate_Recon_Issr = value
    End Set
  End Property

  Private mvarAuth_By As String
  Public Property Auth_By() As String
    Get
      Auth_By = mvarAuth_By
    End Get
    Set(ByVal value As String)
      mvarAuth_By = value
    End Set
  End Property

  Private mvarApprovalCode As String
  Public Property ApprovalCode() As String
    Get
      ApprovalCode = mvarApprovalCode
    End Get
    Set(ByVal value As String)
      mvarApprovalCode = value
    End Set
  End Property

  Private mvarCountry_Auth_Agent_Inst As String
  Public Property Country_Auth_Agent_Inst() As String
    Get
      Country_Auth_Agent_Inst = mvarCountry_Auth_Agent_Inst
    End Get
    Set(ByVal value As String)
      mvarCountry_Auth_Agent_Inst = value
    End Set
  End Property

  Private mvarRev_By As String
  Public Property Rev_By() As String
    Get
      Rev_By = mvarRev_By
    End Get
    Set(ByVal value As String)
      mvarRev_By = value
    End Set
  End Property

  ''' <summary>
  ''' Integer, so FillProperties needs a stored value that converts to Integer, and a null is held
  ''' as 0.
  ''' </summary>
  Private mvarDate_Exp As Integer
  Public Property Date_Exp() As Integer
    Get
      Date_Exp = mvarDate_Exp
    End Get
    Set(ByVal value As Integer)
      mvarDate_Exp = value
    End Set
  End Property

  Private mvarDate_Time_Trans_Rqst As Object
  Public Property Date_Time_Trans_Rqst() As Object
    Get
      Date_Time_Trans_Rqst = mvarDate_Time_Trans_Rqst
    End Get
    Set(ByVal value As Object)
      mvarDate_Time_Trans_Rqst = value
    End Set
  End Property

  Private mvarCur_Tran As Integer
  Public Property Cur_Tran() As Integer
    Get
      Cur_Tran = mvarCur_Tran
    End Get
    Set(ByVal value As Integer)
      mvarCur_Tran = value
    End Set
  End Property

  ''' <summary>
  ''' Short, so a stored value above 32767 or below -32768 makes the late-bound conversion in
  ''' FillProperties overflow, and the Catch there wraps the error.
  ''' </summary>
  Private mvarCur_Tran_Exp As Short
  Public Property Cur_Tran_Exp() As Short
    Get
      Cur_Tran_Exp = mvarCur_Tran_Exp
    End Get
    Set(ByVal value As Short)
      mvarCur_Tran_Exp = value
    End Set
  End Property

  ''' <summary>
  ''' Amounts are held as Decimal exactly as stored. This class does no scaling with the exponent
  ''' fields.
  ''' </summary>
  Private mvarAmt_Tran As Decimal
  Public Property Amt_Tran() As Decimal
    Get
      Amt_Tran = mvarAmt_Tran
    End Get
    Set(ByVal value As Decimal)
      mvarAmt_Tran = value
    End Set
  End Property

  Private mvarAmt_Rev As Decimal
  Public Property Amt_Rev() As Decimal
    Get
      Amt_Rev = mvarAmt_Rev
    End Get
    Set(ByVal value As Decimal)
      mvarAmt_Rev = value
    End Set
  End Property

  Private mvarAmt_Tran_Fee As Decimal
  Public Property Amt_Tran_Fee() As Decimal
    Get
      Amt_Tran_Fee = mvarAmt_Tran_Fee
    End Get
    Set(ByVal value As Decimal)
      mvarAmt_Tran_Fee = value
    End Set
  End Property

  Private mvarCur_Card_Bill As Decimal
  Public Property Cur_Card_Bill() As Decimal
    Get
      Cur_Card_Bill = mvarCur_Card_Bill
    End Get
    Set(ByVal value As Decimal)
      mvarCur_Card_Bill = value
    End Set
  End Property

  Private mvarCur_Bill_Exp As Short
  Public Property Cur_Bill_Exp() As Short
    Get
      Cur_Bill_Exp = mvarCur_Bill_Exp
    End Get
    Set(ByVal value As Short)
      mvarCur_Bill_Exp = value
    End Set
  End Property

  Private mvarAmt_Card_Bill As Decimal
  Public Property Amt_Card_Bill() As Decimal
    Get
      Amt_Card_Bill = mvarAmt_Card_Bill
    End Get
    Set(ByVal value As Decimal)
      mvarAmt_Card_Bill = value
    End Set
  End Property

  Private mvarAmt_Rev_Bill As Decimal
  Public Property Amt_Rev_Bill() As Decimal
    Get
      Amt_Rev_Bill = mvarAmt_Rev_Bill
    End Get
    Set(ByVal value As Decimal)
      mvarAmt_Rev_Bill = value
    End Set
  End Property

  Private mvarAmt_Card_Bill_Fee As Decimal
  Public Property Amt_Card_Bill_Fee() As Decimal
    Get
      Amt_Card_Bill_Fee = mvarAmt_Card_Bill_Fee
    End Get
    Set(ByVal value As Decimal)
      mvarAmt_Card_Bill_Fee = value
    End Set
  End Property

  ''' <summary>
  ''' The three type/ID pairs are loaded and saved independently of each other. A null type becomes
  ''' an empty string, while a null ID becomes 0.
  ''' </summary>
  Private mvarAcct_Type_1 As String
  Public Property Acct_Type_1() As String
    Get
      Acct_Type_1 = mvarAcct_Type_1
    End Get
    Set(ByVal value As String)
      mvarAcct_Type_1 = value
    End Set
  End Property

  Private mvarAcct_ID_1 As Long
  Public Property Acct_ID_1() As Long
    Get
      Acct_ID_1 = mvarAcct_ID_1
    End Get
    Set(ByVal value As Long)
      mvarAcct_ID_1 = value
    End Set
  End Property

  Private mvarAcct_Type_2 As String
  Public Property Acct_Type_2() As String
    Get
      Acct_Type_2 = mvarAcct_Type_2
    End Get
    Set(ByVal value As String)
      mvarAcct_Type_2 = value
    End Set
  End Property

  Private mvarAcct_ID_2 As Long
  Public Property Acct_ID_2() As Long
    Get
      Acct_ID_2 = mvarAcct_ID_2
    End Get
    Set(ByVal value As Long)
      mvarAcct_ID_2 = value
    End Set
  End Property

  Private mvarAcct_Type_3 As String
  Public Property Acct_Type_3() As String
    Get
      Acct_Type_3 = mvarAcct_Type_3
    End Get
    Set(ByVal value As String)
      mvarAcct_Type_3 = value
    End Set
  End Property

  Private mvarAcct_ID_3 As Long
  Public Property Acct_ID_3() As Long
    Get
      Acct_ID_3 = mvarAcct_ID_3
    End Get
    Set(ByVal value As Long)
      mvarAcct_ID_3 = value
    End Set
  End Property

  ''' <summary>
  ''' Loads the current record from row 0 of rsMain. A missing or empty table leaves every property
  ''' at its previous value instead of failing.
  ''' </summary>
  Private Sub FillProperties()
    Try
      If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
      FillProperties(rsMain.Rows(0))
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillProperties", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Copies each column of dr into its backing field. Numeric columns are null-checked and fall
  ''' back to 0, text columns go through ToString, and date-like columns go through GetDateFromDB.
  ''' </summary>
  Private Sub FillProperties(ByVal dr As DataRow)
    Try
      If IsNothing(dr) Then Exit Sub
      ' AutoNo and HeaderAutoNo have no null check, so a DBNull here raises an
      ' InvalidCastException that the Catch wraps. These two columns must always hold a value.
      mvarAutoNo = dr("AutoNo")
      mvarHeaderAutoNo = dr("HeaderAutoNo")
      mvarFile_ID = GetDateFromDB(dr("File_ID"))
      ' This is the null pattern used for every numeric column below. For example, a row with
      ' Rec_ID NULL loads as 0, and FillRs later writes 0 back, so saving turns the null into a
      ' zero.
      If dr.IsNull("Rec_ID") Then
        mvarRec_ID = 0
      Else
        mvarRec_ID = dr("Rec_ID")
      End If
      ' DBNull.ToString() returns an empty string. A null Proc_Code therefore reads as "" and is
      ' saved back as "" rather than as null.
      mvarProc_Code = dr("Proc_Code").ToString()
      If dr.IsNull("Act_Code") Then
        mvarAct_Code = 0
      Else
        mvarAct_Code = dr("Act_Code")
      End If
      mvarDate_Time_Local_Tran = GetDateFromDB(dr("Date_Time_Local_Tran"))
      If dr.IsNull("Retrieval_Ref_nbr") Then
        mvarRetrieval_Ref_nbr = 0
      Else
        mvarRetrieval_Ref_nbr = dr("Retrieval_Ref_nbr")
      End If
      If dr.IsNull("System_Trace_Audit_nbr") Then
        mvarSystem_Trace_Audit_nbr = 0
      Else
        mvarSystem_Trace_Audit_nbr = dr("System_Trace_Audit_nbr")
      End If
      mvarCard_Acpt_Term_ID = dr("Card_Acpt_Term_ID").ToString()
      mvarCard_Acpt_ID = dr("Card_Acpt_ID").ToString()
      mvarCard_Acpt_Addr = dr("Card_Acpt_Addr").ToString()
      mvarCard_Acpt_City = dr("Card_Acpt_City").ToString()
      mvarCard_Acpt_Country = dr("Card_Acpt_Country").ToString()
      If dr.IsNull("Country_Acqr_Inst") Then
        mvarCountry_Acqr_Inst = 0
      Else
        mvarCountry_Acqr_Inst = dr("Country_Acqr_Inst")
      End If
      If dr.IsNull("Inst_ID_Acqr") Then
        mvarInst_ID_Acqr = 0
      Else
        mvarInst_ID_Acqr = dr("Inst_ID_Acqr")
      End If
      mvarNetwork_ID_Acqr = dr("Network_ID_Acqr").ToString()
      mvarNetwork_Tterm_ID = dr("Network_Tterm_ID").ToString()
      mvarPr_Proc_ID = dr("Pr_Proc_ID").ToString()
      mvarProc_ID_Acqr = dr("Proc_ID_Acqr").ToString()
      mvarProcess_ID_Acqr = dr("Process_ID_Acqr").ToString()
      mvarDate_Recon_Acqr = GetDateFromDB(dr("Date_Recon_Acqr"))
      If dr.IsNull("PAN") Then
        mvarPAN = 0
      Else
        ' The conversion from Object to Long is late bound, so a stored value outside the Long
        ' range throws OverflowException.
        mvarPAN = dr("PAN")
      End If
      If dr.IsNull("Inst_ID_Issr") Then
        mvarInst_ID_Issr = 0
      Else
        mvarInst_ID_Issr = dr("Inst_ID_Issr")
      End If
      If dr.IsNull("Pr_Rpt_Inst_ID_Issr") Then
        mvarPr_Rpt_Inst_ID_Issr = 0
      Else
        mvarPr_Rpt_Inst_ID_Issr = dr("Pr_Rpt_Inst_ID_Issr")
      End If
      mvarDate_Recon_Issr = GetDateFromDB(dr("Date_Recon_Issr"))
      mvarAuth_By = dr("Auth_By").ToString()
      mvarApprovalCode = dr("ApprovalCode").ToString()
      mvarCountry_Auth_Agent_Inst = dr("Country_Auth_Agent_Inst").ToString()
      mvarRev_By = dr("Rev_By").ToString()
      If dr.IsNull("Date_Exp") Then
        mvarDate_Exp = 0
      Else
        mvarDate_Exp = dr("Date_Exp")
      End If
      mvarDate_Time_Trans_Rqst = GetDateFromDB(dr("Date_Time_Trans_Rqst"))
      If dr.IsNull("Cur_Tran") Then
        mvarCur_Tran = 0
      Else
        mvarCur_Tran = dr("Cur_Tran")
      End If
      If dr.IsNull("Cur_Tran_Exp") Then
        mvarCur_Tran_Exp = 0
      Else
        mvarCur_Tran_Exp = dr("Cur_Tran_Exp")
      End If
      If dr.IsNull("Amt_Tran") Then
        mvarAmt_Tran = 0
      Else
        mvarAmt_Tran = dr("Amt_Tran")
      End If
      If dr.IsNull("Amt_Rev") Then
        mvarAmt_Rev = 0
      Else
        mvarAmt_Rev = dr("Amt_Rev")
      End If
      If dr.IsNull("Amt_Tran_Fee") Then
        mvarAmt_Tran_Fee = 0
      Else
        mvarAmt_Tran_Fee = dr("Amt_Tran_Fee")
      End If
      If dr.IsNull("Cur_Card_Bill") Then
        mvarCur_Card_Bill = 0
      Else
        mvarCur_Card_Bill = dr("Cur_Card_Bill")
      End If
      If dr.IsNull("Cur_Bill_Exp") Then
        mvarCur_Bill_Exp = 0
      Else
        mvarCur_Bill_Exp = dr("Cur_Bill_Exp")
      End If
      If dr.IsNull("Amt_Card_Bill") Then
        mvarAmt_Card_Bill = 0
      Else
        mvarAmt_Card_Bill = dr("Amt_Card_Bill")
      End If
      If dr.IsNull("Amt_Rev_Bill") Then
        mvarAmt_Rev_Bill = 0
      Else
        mvarAmt_Rev_Bill = dr("Amt_Rev_Bill")
      End If
      If dr.IsNull("Amt_Card_Bill_Fee") Then
        mvarAmt_Card_Bill_Fee = 0
      Else
        mvarAmt_Card_Bill_Fee = dr("Amt_Card_Bill_Fee")
      End If
      mvarAcct_Type_1 = dr("Acct_Type_1").ToString()
      If dr.IsNull("Acct_ID_1") Then
        mvarAcct_ID_1 = 0
      Else
        mvarAcct_ID_1 = dr("Acct_ID_1")
      End If
      mvarAcct_Type_2 = dr("Acct_Type_2").ToString()
      If dr.IsNull("Acct_ID_2") Then
        mvarAcct_ID_2 = 0
      Else
        mvarAcct_ID_2 = dr("Acct_ID_2")
      End If
      mvarAcct_Type_3 = dr("Acct_Type_3").ToString()
      If dr.IsNull("Acct_ID_3") Then
        mvarAcct_ID_3 = 0
      Else
        mvarAcct_ID_3 = dr("Acct_ID_3")
      End If
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillProperties", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Writes to row 0 only, so it does nothing until rsMain holds at least one row. On an empty
  ''' table, the save passes an unchanged table to the data object.
  ''' </summary>
  Private Sub FillRs()
    Try
      If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then Exit Sub
      FillRs(rsMain.Rows(0))
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillRs", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Mirrors FillProperties for every column except AutoNo. Numeric fields are written as numbers,
  ''' so a value that loaded from NULL as 0 is saved as 0. The date-like fields take whatever
  ''' GetDateForDB produces.
  ''' </summary>
  Private Sub FillRs(ByVal dr As DataRow)
    Try
      If IsNothing(dr) Then Exit Sub
      ' AutoNo is not assigned. On insert, the new row's AutoNo stays whatever the table gives a
      ' new row, and on update it stays the key that was loaded.
      dr("HeaderAutoNo") = mvarHeaderAutoNo
      dr("File_ID") = GetDateForDB(mvarFile_ID)
      dr("Rec_ID") = mvarRec_ID
      dr("Proc_Code") = mvarProc_Code
      dr("Act_Code") = mvarAct_Code
      dr("Date_Time_Local_Tran") = GetDateForDB(mvarDate_Time_Local_Tran)
      dr("Retrieval_Ref_nbr") = mvarRetrieval_Ref_nbr
      dr("System_Trace_Audit_nbr") = mvarSystem_Trace_Audit_nbr
      dr("Card_Acpt_Term_ID") = mvarCard_Acpt_Term_ID
      dr("Card_Acpt_ID") = mvarCard_Acpt_ID
      dr("Card_Acpt_Addr") = mvarCard_Acpt_Addr
      dr("Card_Acpt_City") = mvarCard_Acpt_City
      dr("Card_Acpt_Country") = mvarCard_Acpt_Country
      dr("Country_Acqr_Inst") = mvarCountry_Acqr_Inst
      dr("Inst_ID_Acqr") = mvarInst_ID_Acqr
      dr("Network_ID_Acqr") = mvarNetwork_ID_Acqr
      dr("Network_Tterm_ID") = mvarNetwork_Tterm_ID
      dr("Pr_Proc_ID") = mvarPr_Proc_ID
      dr("Proc_ID_Acqr") = mvarProc_ID_Acqr
      dr("Process_ID_Acqr") = mvarProcess_ID_Acqr
      dr("Date_Recon_Acqr") = GetDateForDB(mvarDate_Recon_Acqr)
      dr("PAN") = mvarPAN
      dr("Inst_ID_Issr") = mvarInst_ID_Issr
      dr("Pr_Rpt_Inst_ID_Issr") = mvarPr_Rpt_Inst_ID_Issr
      dr("Date_Recon_Issr") = GetDateForDB(mvarDate_Recon_Issr)
      dr("Auth_By") = mvarAuth_By
      dr("ApprovalCode") = mvarApprovalCode
      dr("Country_Auth_Agent_Inst") = mvarCountry_Auth_Agent_Inst
      dr("Rev_By") = mvarRev_By
      dr("Date_Exp") = mvarDate_Exp
      dr("Date_Time_Trans_Rqst") = GetDateForDB(mvarDate_Time_Trans_Rqst)
      dr("Cur_Tran") = mvarCur_Tran
      dr("Cur_Tran_Exp") = mvarCur_Tran_Exp
      dr("Amt_Tran") = mvarAmt_Tran
      dr("Amt_Rev") = mvarAmt_Rev
      dr("Amt_Tran_Fee") = mvarAmt_Tran_Fee
      dr("Cur_Card_Bill") = mvarCur_Card_Bill
      dr("Cur_Bill_Exp") = mvarCur_Bill_Exp
      dr("Amt_Card_Bill") = mvarAmt_Card_Bill
      dr("Amt_Rev_Bill") = mvarAmt_Rev_Bill
      dr("Amt_Card_Bill_Fee") = mvarAmt_Card_Bill_Fee
      dr("Acct_Type_1") = mvarAcct_Type_1
      dr("Acct_ID_1") = mvarAcct_ID_1
      dr("Acct_Type_2") = mvarAcct_Type_2
      dr("Acct_ID_2") = mvarAcct_ID_2
      dr("Acct_Type_3") = mvarAcct_Type_3
      dr("Acct_ID_3") = mvarAcct_ID_3
    Catch ex As Exception
      Throw LANVOVEXError(ex, "FillRs", gModuleName)
    End Try
  End Sub

  ''' <summary>
  ''' Replaces rsMain with the table for pAutoNo even when no row is found. A failed lookup
  ''' therefore discards the previously loaded table but leaves the properties as they were, so a
  ''' later update has no row to write.
  ''' </summary>
  Public Function GetRecord(ByVal pAutoNo As Integer) As Boolean
    Try
      rsMain = objDB.GetRecord(pAutoNo)
      If IsNothing(rsMain) OrElse rsMain.Rows.Count = 0 Then
        ErrorStr = "Record not found"
        Return False
      End If
      FillProperties()
      Return True
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName)
    End Try
  End Function

  ''' <summary>
  ''' Saves the properties through the data object and returns its result. For Insert, it first
  ''' reloads rsMain through GetRecord(0) and appends a fresh row. For any other mode, it reuses the
  ''' table from the last GetRecord.
  ''' </summary>
  Public Function InsertUpdateRecord(ByVal UpdateMode As Enums.EnumClass.DataUpdateEnum) As Boolean
    Try
      ' Covers the case of no earlier GetRecord. The new table has no rows, so in a non-Insert
      ' mode FillRs writes nothing and an empty table reaches the data object.
      If IsNothing(rsMain) Then rsMain = New DataTable
      If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
        ' Replaces rsMain with the table returned for AutoNo 0, which supplies the column layout
        ' the new row needs. This call sets ErrorStr to "Record not found" when that table is
        ' empty.
        GetRecord(0)
        ' FillRs writes into Rows(0), so the appended row is the one it fills only when the table
        ' from GetRecord(0) had no rows.
        rsMain.Rows.Add(rsMain.NewRow())
      End If
      FillRs()
      ' The whole of rsMain is handed over, not just row 0, and the data object's result becomes
      ' this method's return value.
      InsertUpdateRecord = objDB.InsertUpdateRecord(rsMain)
      ' After a successful save, reloads the fields from row 0 so they match the table as it
      ' stands afterwards. On False, the properties keep the values just written.
      If InsertUpdateRecord = True Then FillProperties()
    Catch ex As Exception
      Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
    End Try
  End Function

  ''' <summary>
  ''' Passes the data object's table straight through. rsMain, ErrorStr and the properties are
  ''' untouched, so calling this between GetRecord and InsertUpdateRecord does not disturb a pending
  ''' save.
  ''' </summary>
  Public Function GetList(ByVal pHeaderAutoNo As Integer) As DataTable
    Try
      GetList = objDB.GetList(pHeaderAutoNo)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetList", gModuleName)
    End Try
  End Function
End Class
