' Forwards asset-liability maturity report requests and report-definition edits to the data layer,
' adding only a few input checks. Report methods return a Crystal ReportDocument built by dALM,
' and some of them replace it with Nothing when the ByRef blndata flag comes back False.
' Definition methods read the ALMRepMasterNo, ALMRepName and ALMRepTitle properties as input, and
' GetALMRepMasterRec fills them from the stored record, so callers set or load those properties
' before saving or deleting. Boolean methods that leave through Exit Function return the type's
' default of False, which is how the validation and data-layer failures below are reported.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData.dALM
Imports System.Data.SqlClient
''' <summary>
''' Business wrapper over dALM for asset-liability maturity reports and their definitions. Each
''' method creates its own dALM, so no data-layer state carries from one call to the next. Messages
''' from the data layer surface through strErr, and exceptions are rethrown through LANVOVEXError with
''' the method name and gModuleName.
''' </summary>
Public Class bALM
    Inherits Solroza.Banking.CBS.CBSProc.BusinessCommon

    ''' <summary>
    ''' Passed to LANVOVEXError so that wrapped exceptions name this class.
    ''' </summary>
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bALM" 'Module Name

    ''' <summary>
    ''' Backing store for strErr. Methods here assign it only when something fails and never clear
    ''' it, so a message from an earlier failed call stays readable until the caller resets strErr.
    ''' </summary>
    Private strError As String
    ''' <summary>
    ''' Key of a report definition, read by GetDataUpdateALMRepMast, GetDeleteALMRepMaster and
    ''' GetALMRepMasterRec; the delete method rejects zero.
    ''' </summary>
    Private lngALMRepMasterNo As Integer
    ''' <summary>
    ''' Name and title are copied into dALM on save and refreshed from it by GetALMRepMasterRec; an
    ''' empty or blank name stops a save.
    ''' </summary>
    Private strALMRepName As String
    Private strALMRepTitle As String

    Public Property strErr() As String
        Get
            strErr = strError
        End Get
        Set(ByVal value As String)
            strError = value
        End Set
    End Property

    Public Property ALMRepMasterNo() As Integer
        Get
            ALMRepMasterNo = lngALMRepMasterNo
        End Get
        Set(ByVal value As Integer)
            lngALMRepMasterNo = value
        End Set
    End Property

    Public Property ALMRepName() As String
        Get
            ALMRepName = strALMRepName
        End Get
        Set(ByVal value As String)
            strALMRepName = value
        End Set
    End Property

    Public Property ALMRepTitle() As String
        Get
            ALMRepTitle = strALMRepTitle
        End Get
        Set(ByVal value As String)
            strALMRepTitle = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the data layer's table as it is. dALM is called with no arguments, so the result
    ''' does not depend on mbranchcode.
    ''' </summary>
    Public Function GetALMAcTypeWise(Optional ByVal mbranchcode As Object = Nothing) As DataTable
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dALM
            GetALMAcTypeWise = objData.GetALMAcTypeWise()
            If objData.strErr <> "" Then
                strError = objData.strErr
            End If
            objData = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMAcTypeWise", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Passes every argument in the same order to dALM.GetALMFDPreiodAmt and returns its report
    ''' unchanged. Unlike GetALMFDRatePreiod, it does not turn a False blndata into Nothing, so
    ''' callers check blndata themselves. Account types arrive as one list string here rather than
    ''' as a start and end pair.
    ''' </summary>
    Public Function GetALMFDPreiodAmt(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal strAcTypeList As String, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal varRowHead As Object, ByRef varColHead As Object, ByVal intDepAmt As Short, ByVal intIntDue As Short, ByVal intIntPaid As Short, ByVal intPartWithdrawal As Short, ByVal intCummulative As Short, ByVal intMatAmt As Short, ByVal intODue As Short, ByVal WorkingDate As Date, ByVal pblBankName As String, ByVal pblBranchName As String, ByVal gBranchCity As String, ByVal pblCityName As String, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim dt As New DataTable
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dALM
            GetALMFDPreiodAmt = objData.GetALMFDPreiodAmt(blndata, lngStBranch, lngEnBranch, strAcTypeList, dblStAcNo, dblEnAcNo, varRowHead, varColHead, intDepAmt, _
            intIntDue, intIntPaid, intPartWithdrawal, intCummulative, intMatAmt, intODue, WorkingDate, pblBankName, pblBranchName, gBranchCity, pblCityName, userid, _
            terminalid)
            If objData.strErr <> "" Then
                strError = objData.strErr
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMFDPreiodAmt", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Same pass-through as GetALMFDPreiodAmt, but with an account-type range and an optional
    ''' trnDate passed as Object. Emptiness is reported only through blndata, because the data
    ''' layer's strErr is not read here.
    ''' </summary>
    Public Function GetALMFDRatePreiod(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal intStAcType As Short, _
    ByVal intEnAcType As Short, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal varRowHead As Object, ByRef varColHead As Object, _
    ByVal intDepAmt As Short, ByVal intIntDue As Short, ByVal intIntPaid As Short, ByVal intPartWithdrawal As Short, ByVal intCummulative As Short, _
    ByVal intMatAmt As Short, ByVal intODue As Short, ByVal WorkingDate As Date, ByVal pblbankname As String, ByVal pblbranchname As String, _
    ByVal gbranchcity As String, ByVal pblcityname As String, ByVal userid As String, _
    ByVal terminalid As Integer, Optional ByVal trnDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' The object is created before the Try, so an exception from the dALM constructor reaches
        ' the caller without being wrapped by LANVOVEXError.
        Dim objData As New Solroza.Banking.CBS.CBSData.dALM
        Dim dt As New DataTable
        Try
            GetALMFDRatePreiod = objData.GetALMFDRatePeriod(blndata, lngStBranch, lngEnBranch, intStAcType, intEnAcType, dblStAcNo, dblEnAcNo, varRowHead, _
            varColHead, intDepAmt, intIntDue, intIntPaid, intPartWithdrawal, intCummulative, intMatAmt, intODue, WorkingDate, _
            pblbankname, pblbranchname, gbranchcity, pblcityname, userid, terminalid, trnDate)
            ' Example: if the data layer sets blndata to False, the caller gets Nothing rather
            ' than whatever document was returned.
            If blndata = False Then
                GetALMFDRatePreiod = Nothing
                Exit Function
            End If
            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMFDRatePreiod", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Rate-and-amount variant that adds intIndividual, the three column arrays and an overdue
    ''' title. The report is returned whether or not blndata is True, and strErr is left untouched,
    ''' so callers read blndata to detect an empty result.
    ''' </summary>
    Public Function GetALMFDRateAmount(ByRef blndata As Boolean, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, ByVal intStAcType As Short, _
    ByVal intEnAcType As Short, ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal varRowHead As Object, ByRef varColHead As Object, _
    ByVal intDepAmt As Short, ByVal intIntDue As Short, ByVal intIntPaid As Short, ByVal intPartWithdrawal As Short, ByVal intCummulative As Short, _
    ByVal intMatAmt As Short, ByVal intODue As Short, ByVal intIndividual As Short, ByVal WorkingDate As Date, ByVal ColHead() As String, _
    ByVal ColConditionOvd() As String, ByVal ColCondition() As String, ByVal pblBankName As String, ByVal pblBranchName As String, _
    ByVal pblCityName As String, ByVal pblUserName As String, ByVal pblTerminalID As Integer, ByVal OverDueTitle As String, _
    Optional ByVal trnDate As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        ' The object is created outside the Try, as in GetALMFDRatePreiod, so constructor failures
        ' are not wrapped.
        Dim objData As New Solroza.Banking.CBS.CBSData.dALM
        Dim dt As New DataTable
        Try
            GetALMFDRateAmount = objData.GetALMFDRateAmount(blndata, lngStBranch, lngEnBranch, intStAcType, intEnAcType, dblStAcNo, dblEnAcNo, _
            varRowHead, varColHead, intDepAmt, _
            intIntDue, intIntPaid, intPartWithdrawal, intCummulative, intMatAmt, intODue, intIndividual, WorkingDate, ColHead, _
            ColConditionOvd, ColCondition, pblBankName, pblBranchName, pblCityName, pblUserName, pblTerminalID, OverDueTitle, trnDate)


            Exit Function
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMFDRateAmount", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Sends ranges for branch, account type, account number, deposit date, amount and customer
    ''' number to the data layer. The optional string account-type bounds and detSumm go as empty
    ''' strings and 0 when the caller omits them.
    ''' </summary>
    Public Function GetDepositQuery(ByRef blndata As Boolean, _
    ByVal lngStBranch As Integer, _
    ByVal lngEnBranch As Integer, _
    ByVal intStAcType As Short, _
    ByVal intEnAcType As Short, _
    ByVal dblStAcNo As Double, _
    ByVal dblEnAcNo As Double, _
    ByVal varStDepDate As Date, _
    ByVal varEnDepDate As Date, _
    ByVal curStDepAmt As Decimal, _
    ByVal curEnDepAmt As Decimal, _
    ByVal lngStCustNo As Integer, _
    ByVal lngEnCustNo As Integer, _
    ByVal intDepClub As Short, _
    ByVal WorkingDate As Date, ByVal BankName As String, ByVal BranchName As String, ByVal cityname As String, ByVal userid As String, _
    ByVal terminalid As Integer, Optional ByVal sStAcType As String = "", Optional ByVal sEnAcType As String = "", _
    Optional ByVal detSumm As Short = 0) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Dim objdata As Solroza.Banking.CBS.CBSData.dALM
        Dim dt As New DataTable

        Try
            objdata = New Solroza.Banking.CBS.CBSData.dALM
            GetDepositQuery = objdata.GetDepositQuery(blndata, lngStBranch, lngEnBranch, intStAcType, intEnAcType, dblStAcNo, dblEnAcNo, varStDepDate, _
            varEnDepDate, curStDepAmt, _
            curEnDepAmt, lngStCustNo, lngEnCustNo, intDepClub, WorkingDate, BankName, BranchName, cityname, userid, terminalid, sStAcType, sEnAcType, _
            detSumm)
            ' A False blndata discards the document, so the caller receives Nothing.
            If blndata = False Then
                GetDepositQuery = Nothing
                Exit Function
            End If

            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDepositQuery", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Loan maturity report pass-through. varIntRate and varAmount are optional ByRef Objects: a
    ''' caller's variables go to the data layer by reference, and Nothing is sent when they are
    ''' omitted. A fixed False is appended as the last data-layer argument.
    ''' </summary>
    Public Function GetALMLoanReport(ByRef blndata As Boolean, ByVal overduetitle As String, ByVal intReportType As Short, ByVal RepDate As Object, ByVal lngStBranch As Integer, ByVal lngEnBranch As Integer, _
    ByVal intStAcType As Short, ByVal intEnAcType As Short, _
    ByVal dblStAcNo As Double, ByVal dblEnAcNo As Double, ByVal intNormal As Short, ByVal intOverDue As Short, ByVal intNPA As Short, ByVal intMatDate As Short, ByVal WorkingDate As Date, ByVal intTerminalId As Short, ByVal pblBankName As String, ByVal pblBranchName As String, _
    ByVal gBranchCity As String, ByVal pblUserID As String, _
    Optional ByRef varIntRate As Object = Nothing, _
    Optional ByRef varAmount As Object = Nothing, Optional ByVal varPeriod As Object = Nothing) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objData As Solroza.Banking.CBS.CBSData.dALM
        Dim dt As New DataTable

        Try
            objData = New Solroza.Banking.CBS.CBSData.dALM

            GetALMLoanReport = objData.GetALMLoanReport(blndata, overduetitle, intReportType, RepDate, lngStBranch, lngEnBranch, intStAcType, intEnAcType, dblStAcNo, dblEnAcNo, intNormal, intOverDue, intNPA, _
            intMatDate, WorkingDate, intTerminalId, pblBankName, pblBranchName, gBranchCity, pblUserID, varIntRate, varAmount, varPeriod, False)
            ' Trim makes a message of only spaces count as no error. The report is still returned
            ' when a message was copied.
            If Trim(objData.strErr) <> "" Then
                strError = objData.strErr
            End If
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMLoanReport", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Holds the data layer's report in a local variable and returns it only when blndata is True;
    ''' a False flag yields Nothing.
    ''' </summary>
    Public Function GetBillsALM(ByRef blndata As Boolean, _
     ByVal intOptOverDue As Short, ByVal intOptInd As Short, _
     ByVal varRowHead As Object, _
     ByRef varColHead As Object, _
     ByVal intTerminalId As Short, ByVal WorkingDate As Date, ByVal userid As String) As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Dim objdata As Solroza.Banking.CBS.CBSData.dALM

        Dim dt As CrystalDecisions.CrystalReports.Engine.ReportDocument

        Try
            objdata = New Solroza.Banking.CBS.CBSData.dALM
            dt = objdata.GetBillsALM(blndata, intOptOverDue, intOptInd, _
                                    varRowHead, varColHead, intTerminalId, WorkingDate, userid)
            If blndata = False Then
                GetBillsALM = Nothing
                Exit Function
            End If
            GetBillsALM = dt
            Exit Function

        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetBillsALM", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's list of report definitions and does not touch strErr.
    ''' </summary>
    Public Function GetALMRepMasterList() As DataTable

        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            GetALMRepMasterList = objdata.GetALMRepMasterList()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMRepMasterList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Saves the current key, name and title through a new dALM, with the DataUpdateEnum value
    ''' chosen by the caller passed on unchanged. Only the fields are read, so the properties must
    ''' be set first.
    ''' </summary>
    Public Function GetDataUpdateALMRepMast(ByVal intDataUpdate As Enums.EnumClass.DataUpdateEnum) As Boolean

        Try
            ' Trim turns Nothing and whitespace into an empty string. For a name of "   " the
            ' method sets strErr and returns False without reaching the data layer.
            If Trim(strALMRepName) = "" Then
                strError = " Report Name Must Not Be Empty ... "
                Exit Function
            End If
            Dim objData As New Solroza.Banking.CBS.CBSData.dALM
            objData.ALMRepMasterNo = lngALMRepMasterNo
            objData.ALMRepName = strALMRepName
            objData.ALMRepTitle = strALMRepTitle
            ' The data layer's Boolean is returned directly; its strErr is not copied into this
            ' class.
            GetDataUpdateALMRepMast = objData.GetDataUpdateALMRepMast(intDataUpdate)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDataUpdateALMRepMast", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Deletes the definition keyed by ALMRepMasterNo. It returns True only when the data-layer
    ''' call returns True, and a False result is reported as "No Record Found".
    ''' </summary>
    Public Function GetDeleteALMRepMaster() As Boolean

        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dALM
            objData.ALMRepMasterNo = lngALMRepMasterNo
            ' Val of an Integer is its own numeric value, so this check fires only for 0. For
            ' example, a new bALM whose key was never set stops here and returns False, while
            ' negative keys pass on to the data layer.
            If Val(lngALMRepMasterNo) = 0 Then
                strError = " ALM Report No Must Not Be Empty ... "
                Exit Function
            End If
            If objData.GetDeleteALMRepMaster = False Then
                strError = " No Record Found ... "
                Exit Function
            End If
            GetDeleteALMRepMaster = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetDeleteALMRepMaster", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the mapping rows for report intRepNo exactly as the data layer supplies them.
    ''' </summary>
    Public Function GetALMMapingList(ByVal intRepNo As Short) As DataTable

        Dim dt As New DataTable

        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            GetALMMapingList = objdata.GetALMMapingList(intRepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMapingList", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Sends one mapping row, identified by ALMRepNo, ALMNo and OldALMNo, together with its
    ''' description, field type, formula, base type, account number, flags and bucket values;
    ''' intInsert is passed through for the data layer to interpret. Parameters after intFldType are
    ''' ByRef, so a caller's variables go to the data layer by reference, and omitted ones are sent
    ''' as 0 or an empty string.
    ''' </summary>
    Public Function GetALMMapingInsertUpdate(ByVal intInsert As Short, _
                                             Optional ByVal ALMRepNo As Integer = 0, _
                                             Optional ByVal ALMNo As Integer = 0, _
                                             Optional ByVal OldALMNo As Integer = 0, _
                                             Optional ByVal strDesc As String = "", _
                                             Optional ByVal intFldType As Short = 0, _
                                             Optional ByRef strFormula As String = "", _
                                             Optional ByRef intBaseType As Short = 0, _
                                             Optional ByRef strAcNo As String = "", _
                                             Optional ByRef intDepositAmount As Short = 0, _
                                             Optional ByRef intInterestDue As Short = 0, _
                                             Optional ByRef intInterestPaid As Short = 0, _
                                             Optional ByRef intPartWithdrawal As Short = 0, _
                                             Optional ByRef intTDS As Short = 0, _
                                             Optional ByRef intMaturityAmount As Short = 0, _
                                             Optional ByRef dbl1_15 As Double = 0, _
                                             Optional ByRef dbl16_30 As Double = 0, _
                                             Optional ByRef dbl31_60 As Double = 0, _
                                             Optional ByRef dbl61_90 As Double = 0, _
                                             Optional ByRef dbl91_180 As Double = 0, _
                                             Optional ByRef dbl181_365 As Double = 0, _
                                             Optional ByRef dbl1_2 As Double = 0, _
                                             Optional ByRef dbl2_3 As Double = 0, _
                                             Optional ByRef dbl3_4 As Double = 0, _
                                             Optional ByRef dbl4_5 As Double = 0, _
                                             Optional ByRef dbl5Above As Double = 0, _
                                             Optional ByRef dblPer As Double = 0) As Boolean
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            If objdata.GetALMMapingInsertUpdate(intInsert, ALMRepNo, ALMNo, OldALMNo, strDesc, intFldType, _
                                               strFormula, intBaseType, strAcNo, intDepositAmount, intInterestDue, intInterestPaid, _
                                               intPartWithdrawal, intTDS, intMaturityAmount, dbl1_15, dbl16_30, dbl31_60, dbl61_90, dbl91_180, dbl181_365, _
                                               dbl1_2, dbl2_3, dbl3_4, dbl4_5, dbl5Above, dblPer) = False Then
                ' On failure the data layer's message replaces strErr and the method returns
                ' False.
                strError = objdata.strErr
                Exit Function
            End If
            GetALMMapingInsertUpdate = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMapingInsertUpdate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Table form of the mapping save: the whole DataTable goes to the data layer ByRef in one
    ''' call. On failure the data layer's message is copied into strErr and the method returns
    ''' False.
    ''' </summary>
    Public Function GetALMMapingInsertUpdate1(ByVal intinsert As Short, ByRef dt As DataTable) As Boolean
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            If objdata.GetALMMapingInsertUpdate1(intinsert, dt) = False Then
                strError = objdata.strErr
                Exit Function
            End If
            GetALMMapingInsertUpdate1 = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMapingInsertUpdate", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Removes the mapping identified by ALMRepNo and OldALMNo. Returns True only when the
    ''' data-layer call succeeds, and otherwise copies its message.
    ''' </summary>
    Public Function GetALMMapingDelete(ByVal ALMRepNo As Integer, ByVal OldALMNo As Integer) As Boolean
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            If objdata.GetALMMapingDelete(ALMRepNo, OldALMNo) = False Then
                strError = objdata.strErr
                Exit Function
            End If
            GetALMMapingDelete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMMapingDelete", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the stored notes for report intRepNo as the data layer gives them.
    ''' </summary>
    Public Function GetALMNoteList(ByVal intRepNo As Short) As DataTable
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            GetALMNoteList = objdata.GetALMNoteList(intRepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMNoteList", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Writes one report line for ALMNo within ALMRepNo. The bucket amounts are Objects that
    ''' default to Nothing, so callers can leave any of them out.
    ''' </summary>
    Public Function GetALMReportInsert(ByVal ALMNo As Integer, ByVal ALMRepNo As Integer, ByVal strDesc As String, _
                Optional ByVal cur1_15 As Object = Nothing, Optional ByVal cur16_30 As Object = Nothing, Optional ByVal cur31_60 As Object = Nothing, _
                Optional ByVal cur61_90 As Object = Nothing, Optional ByVal cur91_180 As Object = Nothing, Optional ByVal cur181_365 As Object = Nothing, _
                Optional ByVal cur1_2 As Object = Nothing, Optional ByVal cur2_3 As Object = Nothing, Optional ByVal cur3_4 As Object = Nothing, _
                Optional ByVal cur4_5 As Object = Nothing, Optional ByVal cur5Above As Object = Nothing) As Boolean
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            Dim blnexists As Boolean
            blnexists = objdata.GetALMReportInsert(ALMNo, ALMRepNo, strDesc, cur1_15, cur16_30, cur31_60, cur61_90, cur91_180, cur181_365, _
                                                   cur1_2, cur2_3, cur3_4, cur4_5, cur5Above)
            ' The data layer's result is returned as it is, and its message is copied only when
            ' that result is False.
            If blnexists = False Then
                strError = objdata.strErr
            End If
            GetALMReportInsert = blnexists
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMReportInsert", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Stores up to six notes for ALMRepNo; any note the caller leaves out goes to the data layer
    ''' as Nothing.
    ''' </summary>
    Public Function GetALMNoteInsert(ByVal ALMRepNo As Integer, _
                         Optional ByVal strNote1 As Object = Nothing, Optional ByVal strNote2 As Object = Nothing, Optional ByVal strNote3 As Object = Nothing, _
                         Optional ByVal strNote4 As Object = Nothing, Optional ByVal strNote5 As Object = Nothing, Optional ByVal strNote6 As Object = Nothing) As Boolean
        Dim dt As New DataTable
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            If objdata.GetALMNoteInsert(ALMRepNo, strNote1, strNote2, strNote3, strNote4, strNote5, strNote6) = False Then
                strError = objdata.strErr
                Exit Function
            End If
            GetALMNoteInsert = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMNoteInsert", gModuleName)
        End Try
    End Function

    Public Function GetALMReportDelete(ByVal ALMRepNo As Integer) As Boolean
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            ' A failed delete returns False without copying the data layer's message, so strErr
            ' keeps whatever it held before.
            If objdata.GetALMReportDelete(ALMRepNo) = False Then Exit Function
            GetALMReportDelete = True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMReportDelete", gModuleName)
        End Try

    End Function

    ''' <summary>
    ''' Builds the final report for ALMRepNo at RepDate with six note lines and header text. The
    ''' document is returned as the data layer gives it, and blndata is left for the caller to
    ''' check.
    ''' </summary>
    Public Function GetALMReport(ByRef blndata As Boolean, ByVal RepDate As Object, ByVal ALMRepNo As Integer, ByVal intResMatDate As Short, _
    ByVal note1 As String, ByVal note2 As String, ByVal note3 As String, ByVal note4 As String, ByVal note5 As String, ByVal note6 As String, _
    ByVal pblBankName As String, ByVal pblBranchName As String, ByVal pblCityName As String, ByVal workingdate As Date, ByVal userid As String, ByVal terminalid As Integer) As CrystalDecisions.CrystalReports.Engine.ReportDocument
        Try
            Dim objdata As New Solroza.Banking.CBS.CBSData.dALM
            GetALMReport = objdata.GetALMReport(blndata, RepDate, ALMRepNo, intResMatDate, note1, note2, note3, note4, note5, note6, pblBankName, pblBranchName, pblCityName, workingdate, userid, terminalid)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMReport", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Looks up the definition keyed by ALMRepMasterNo. On success it overwrites the key, name and
    ''' title fields with the stored values, so a later GetDataUpdateALMRepMast saves what was
    ''' loaded unless the caller changes it. On failure the fields stay as they were, and False is
    ''' returned with the data layer's message.
    ''' </summary>
    Public Function GetALMRepMasterRec() As Boolean
        Try
            Dim objData As New Solroza.Banking.CBS.CBSData.dALM
            objData.ALMRepMasterNo = lngALMRepMasterNo
            If objData.GetALMRepMasterRec = False Then
                strError = objData.strErr
                Exit Function
            Else
                lngALMRepMasterNo = objData.ALMRepMasterNo
                strALMRepName = objData.ALMRepName
                strALMRepTitle = objData.ALMRepTitle
            End If
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetALMRepMasterRec", gModuleName)
        End Try
    End Function

End Class
