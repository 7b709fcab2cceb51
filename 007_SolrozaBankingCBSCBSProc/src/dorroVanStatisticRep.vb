' Passes the statistical-report operations through to the data layer: report master records, field
' mappings, manual entries, check lists, temporary tables and the annexure and section fills.
' varWorkingDate must be set before FillAnnx1 and GetCheckList are called, because each of them
' copies it onto a freshly built data object. strErr is refreshed only by GetSTMapGrid. The
' Boolean wrappers return True only when the data-layer call returns True, and otherwise keep the
' default False.
Option Strict Off
Option Explicit On

Imports Solroza.Banking.CBS.Enums
Imports Solroza.Banking.CBS.CBSData
Imports Microsoft.VisualBasic

''' <summary>
''' Business-layer wrapper over dGLStatisticRep. Each method builds a new data object, passes its
''' arguments on unchanged and rewraps any exception through LANVOVEXError with this module name. Only
''' the two properties below persist between calls.
''' </summary>
Public Class dorroVanStatisticRep
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.dorroVanStatisticRep"

    ''' <summary>
    ''' Written only by GetSTMapGrid or by the property setter; other methods leave it as it was.
    ''' </summary>
    Private strError As String
    ''' <summary>
    ''' Forwarded only by FillAnnx1 and GetCheckList. Other calls run without a working date on
    ''' their data object.
    ''' </summary>
    Private varWDate As Object

    Public Property strErr() As String
        Get
            strErr = strError
        End Get
        Set(ByVal Value As String)
            strError = Value
        End Set
    End Property

    Public Property varWorkingDate() As Object
        Get
            varWorkingDate = varWDate
        End Get
        Set(ByVal Value As Object)
            varWDate = Value
        End Set
    End Property

    Public Function GetSTMapGrid(ByVal intRepNo As Short) As DataTable
        Dim objGLRep As New dGLStatisticRep

        Try
            objGLRep = New dGLStatisticRep
            GetSTMapGrid = objGLRep.GetSTMapGrid(intRepNo)
            ' Copied after the call returns, so if the data layer throws, strErr keeps its
            ' previous value.
            strError = objGLRep.strErr
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSTMapGrid", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' The query text is passed on unaltered; this layer does not build or check it.
    ''' </summary>
    Public Function ChkDuplicate(ByVal StrChkQry As String) As Boolean
        Dim objGLRep As New dGLStatisticRep

        Try
            objGLRep = New dGLStatisticRep
            ChkDuplicate = objGLRep.ChkDuplicate(StrChkQry)
            objGLRep = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "ChkDuplicate", g_modName)
        End Try
    End Function

    Public Function UpdateData(ByVal DataMode As String, ByVal strNo As Object, ByVal strTitle As Object, ByVal strDescr As Object, ByVal strHeader As Object, ByVal strFooter As Object, ByVal bitAllBranch As Object, ByVal mUserId As String, ByVal strMergeRep As String) As Boolean
        Dim mobjRepMaster As New dGLStatisticRep

        Try
            mobjRepMaster = New dGLStatisticRep

            ' The Then branch is empty, so a False from the data layer falls through and the
            ' function returns its default False.
            If Not mobjRepMaster.UpdateData(DataMode, strNo, strTitle, strDescr, strHeader, strFooter, bitAllBranch, mUserId, strMergeRep) Then
            Else
                UpdateData = True
                Exit Function
            End If
            mobjRepMaster = Nothing
        Catch ex As Exception
            ' Exceptions from this method are reported under the label objUpDateData.
            Throw LANVOVEXError(ex, "objUpDateData", g_modName)
        End Try
    End Function

    Public Function DeleteRecord(ByVal strNo As Object) As Boolean
        Dim mobjRepMaster As New dGLStatisticRep

        Try
            mobjRepMaster = New dGLStatisticRep
            ' Same pattern as UpdateData: only a True from the data layer sets True; anything else
            ' yields False.
            If Not mobjRepMaster.DeleteRecord(strNo) Then
            Else
                DeleteRecord = True
                Exit Function
            End If
            mobjRepMaster = Nothing

        Catch ex As Exception
            Throw LANVOVEXError(ex, "DeleteRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' All 27 arguments go through positionally in the same order, so adding or reordering a
    ''' parameter must be mirrored in the data-layer call.
    ''' </summary>
    Public Function MapUpdateData(ByVal DataMode As String, ByVal repNo As Object, ByVal ALMNo As Object, ByVal strDescr As Object, ByVal Flag As Object, ByVal strFlagValue As Object, ByVal IsPrint As Object, ByVal strUserID As Object, ByVal NetFigVal As String, ByVal NewPageBefore As Byte, ByVal StrSpcFld As String, ByVal AutoBranchwise As Byte, ByVal RefNo As Object, ByVal strBranchCode As String, ByVal RiskPer As Object, ByVal ConvFct As Object, ByVal StdRatio As Object, ByVal WoDecimal As Object, ByVal WoRnd As Object, ByVal RndEffect As Object, ByVal RefRepNo As Object, ByVal RndForNo1 As Object, ByVal RndForNo2 As Object, ByVal Crind As Object, ByVal Drind As Object, ByVal LRSide As Object, ByVal WorkingDate As Object) As Boolean
        Dim mobjRepMaster As New dGLStatisticRep

        Try
            mobjRepMaster = New dGLStatisticRep
            If Not mobjRepMaster.MapUpdateData(DataMode, repNo, ALMNo, strDescr, Flag, strFlagValue, IsPrint, strUserID, NetFigVal, NewPageBefore, StrSpcFld, AutoBranchwise, RefNo, strBranchCode, RiskPer, ConvFct, StdRatio, WoDecimal, WoRnd, RndEffect, RefRepNo, RndForNo1, RndForNo2, Crind, Drind, LRSide, WorkingDate) Then
            Else
                MapUpdateData = True
                Exit Function
            End If
            mobjRepMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MapUpdateData", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' strALMNo defaults to Nothing, so the mapping delete can be called with only a report number.
    ''' cnObj is ByRef, so whatever the call assigns to it is visible to the caller.
    ''' </summary>
    Public Function MapDeleteRecord(ByVal strRepNo As Object, Optional ByVal strALMNo As Object = Nothing, Optional ByRef cnObj As Object = Nothing) As Boolean
        Dim mobjRepMaster As New dGLStatisticRep

        Try
            mobjRepMaster = New dGLStatisticRep
            If mobjRepMaster.MapDeleteRecord(strRepNo, strALMNo, cnObj) Then
                MapDeleteRecord = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MapDeleteRecord", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when the data layer reports success for the manual entries.
    ''' </summary>
    Public Function UpdateManualData(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal msFlexEntry As Object, ByVal mBranchSelection As String, ByVal AmtColNo As Byte) As Boolean
        Dim mobjRepMaster As New dGLStatisticRep

        Try
            mobjRepMaster = New dGLStatisticRep
            If Not mobjRepMaster.UpdateManualData(mReportNo, mrepDate1, msFlexEntry, mBranchSelection, AmtColNo) Then
            Else
                UpdateManualData = True
                Exit Function
            End If
            mobjRepMaster = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateManualData", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' Errors are reported under the label objShowChkLst, which ShowChkLstSubRep also uses.
    ''' </summary>
    Public Function ShowChkLst(ByVal intRepNo As Short) As DataTable
        Dim objGLRep As New dGLStatisticRep
        Try
            objGLRep = New dGLStatisticRep
            ShowChkLst = objGLRep.ShowChkLst(intRepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "objShowChkLst", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Takes the same report number as ShowChkLst but calls the separate sub-report query.
    ''' </summary>
    Public Function ShowChkLstSubRep(ByVal intRepNo As Short) As DataTable
        Dim objGLRep As New dGLStatisticRep
        Try
            objGLRep = New dGLStatisticRep
            ShowChkLstSubRep = objGLRep.ShowChkLstSubRep(intRepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "objShowChkLst", g_modName)
        End Try
    End Function

    Public Function FillAC() As DataTable
        Dim objGLRep As New dGLStatisticRep
        Try
            objGLRep = New dGLStatisticRep
            FillAC = objGLRep.FillAC()
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillAC", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Errors here and in ShowGLPLReportPickList share the label objShowFldpkLst.
    ''' </summary>
    Public Function ShowFieldPickList(ByVal repNo As String) As DataTable
        Dim objGLRep As New dGLStatisticRep
        Try
            objGLRep = New dGLStatisticRep
            ShowFieldPickList = objGLRep.ShowFieldPickList(repNo)
            objGLRep = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "objShowFldpkLst", g_modName)
        End Try
    End Function

    Public Function ShowGLPLReportPickList() As DataTable
        Dim objGLRep As New dGLStatisticRep
        Try
            objGLRep = New dGLStatisticRep
            ShowGLPLReportPickList = objGLRep.ShowGLPLReportPickList()
            objGLRep = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "objShowFldpkLst", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' BranchInd and strMergeRep are passed on by reference, so values the data layer writes into
    ''' them can reach the caller. The Boolean result comes straight from the data layer.
    ''' </summary>
    Public Function GetSTRepDetail(ByVal mRepNo As Object, ByRef BranchInd As Boolean, ByRef strMergeRep As String) As Boolean
        Dim objGLRep As New dGLStatisticRep

        Try
            objGLRep = New dGLStatisticRep
            GetSTRepDetail = objGLRep.GetSTRepDetail(mRepNo, BranchInd, strMergeRep)
            objGLRep = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSTRepDetail", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Takes a Short report number, while GetStMap1 takes the number as a String; errors are
    ''' labelled MyGlStat.
    ''' </summary>
    Public Function GetStMap(ByVal intRepNo As Short) As DataTable
        Dim objNSTMap As New dGLStatisticRep
        Try
            objNSTMap = New dGLStatisticRep
            GetStMap = objNSTMap.GetStMap(intRepNo)
            objNSTMap = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "MyGlStat", g_modName)
        End Try
    End Function

    Public Function GetStMap1(ByVal strRepNo As String) As DataTable
        Dim objNGLMap As New dGLStatisticRep

        Try
            objNGLMap = New dGLStatisticRep
            GetStMap1 = objNGLMap.GetStMap1(strRepNo)
            objNGLMap = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetStMap1", g_modName)
        End Try
    End Function

    Public Function GetGLFillData(ByVal intRepNo As Short) As DataTable
        Dim objNGLMap As New dGLStatisticRep
        Try
            objNGLMap = New dGLStatisticRep
            GetGLFillData = objNGLMap.GetGLFillData(intRepNo)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetGLFillData", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' The string argument is handed to the data layer as it is, and the resulting table is
    ''' returned.
    ''' </summary>
    Public Function getRecSet(ByVal strString As String) As DataTable
        Dim objRec As New dGLStatisticRep
        Try
            objRec = New dGLStatisticRep
            getRecSet = objRec.getRecSet(strString)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getRecSet", g_modName)
        End Try
    End Function

    Public Function DeleteTmpTable(ByVal mTableNm As String) As Boolean
        Dim objRec As New dGLStatisticRep

        ' The data object is built before the Try block, so a failure while constructing it is not
        ' rewrapped here.
        objRec = New dGLStatisticRep

        Try
            ' Mirrors the data-layer result explicitly; errors are reported under the label
            ' getRecSet.
            If objRec.DeleteTmpTable(mTableNm) Then
                DeleteTmpTable = True
            Else
                DeleteTmpTable = False
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "getRecSet", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' strDtArr2 and mDecimalAllow are ByRef and go to the data layer in the same positions, so
    ''' their values can come back to the caller.
    ''' </summary>
    Public Function UpdateRepInfo(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal mRndOff As String, ByRef strDtArr2 As String, ByRef mDecimalAllow As Object) As Boolean
        Dim objRec As New dGLStatisticRep
        Try
            objRec = New dGLStatisticRep
            UpdateRepInfo = objRec.UpdateRepInfo(mReportNo, mrepDate1, mRndOff, strDtArr2, mDecimalAllow)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "UpdateRepInfo", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' mBranchString, strNDTL, blnNDTLRequired and strGLPLDataE are ByRef outputs passed through;
    ''' the result is the data layer's validation outcome.
    ''' </summary>
    Public Function ValidateFields(ByVal vDt1 As Object, ByVal mBranchSelection As String, ByRef mBranchString As String, ByRef strNDTL As String, ByRef blnNDTLRequired As Boolean, ByVal mRepNo As String, ByRef strGLPLDataE As Object) As Boolean
        Dim objRec As New dGLStatisticRep
        Try
            objRec = New dGLStatisticRep
            ValidateFields = objRec.ValidateFields(vDt1, mBranchSelection, mBranchString, strNDTL, blnNDTLRequired, mRepNo, strGLPLDataE)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "objValidFld", g_modName)
        End Try

    End Function

    Public Function FillAnnx1(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal mrepDate2 As Object, ByVal msFlexEntry As Object, ByVal mBranchSelection As String, ByVal mTmpTable As String, ByVal lngRndBy As Integer, ByVal mWoDecimal As Object) As Boolean
        Dim objNSTMap As New dGLStatisticRep
        Try
            objNSTMap = New dGLStatisticRep
            ' Must be assigned before FillAnnx1 runs, because each call works on a new data object
            ' with no working date of its own.
            objNSTMap.varWorkingDate = varWDate
            FillAnnx1 = objNSTMap.FillAnnx1(mReportNo, mrepDate1, mrepDate2, msFlexEntry, mBranchSelection, mTmpTable, lngRndBy, mWoDecimal)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillAnnx1", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' The result table name, report number, date and branch selection are passed on unchanged.
    ''' </summary>
    Public Function GetCheckList(ByVal mTableName As String, ByVal mReportNo As String, ByVal mRepDate As Object, ByVal mBranchSelection As String) As Boolean
        Dim objGLRep As New dGLStatisticRep

        Try
            objGLRep = New dGLStatisticRep
            ' Copied for the same reason as in FillAnnx1, since the new data object starts without
            ' a working date.
            objGLRep.varWorkingDate = varWDate
            GetCheckList = objGLRep.GetCheckList(mTableName, mReportNo, mRepDate, mBranchSelection)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCheckList", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' RepDt is typed Date, so the caller must supply a value that is already a valid date.
    ''' </summary>
    Public Function GetSec18Details(ByVal RepDt As Date, ByVal intRepNo As Short) As DataTable
        Dim objObjRep As New dGLStatisticRep

        Try
            objObjRep = New dGLStatisticRep
            GetSec18Details = objObjRep.GetSec18Details(RepDt, intRepNo)
            objObjRep = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSec18Details", g_modName)
        End Try

    End Function

    ''' <summary>
    ''' strNDTL and blnNDTLRequired are passed by reference, as in ValidateFields, so the caller can
    ''' read what the data layer sets.
    ''' </summary>
    Public Function CheckNDTLData(ByVal mRepNo As String, ByVal mStartDt As Object, ByVal mEndDt As Object, ByRef strNDTL As String, ByRef blnNDTLRequired As Boolean) As Boolean
        Dim objGLRep As New dGLStatisticRep

        Try
            objGLRep = New dGLStatisticRep
            CheckNDTLData = objGLRep.CheckNDTLData(mRepNo, mStartDt, mEndDt, strNDTL, blnNDTLRequired)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "CheckNDTLData", g_modName)
        End Try
    End Function

    ''' <summary>
    ''' Unlike FillAnnx1, this method does not forward varWorkingDate and takes no mWoDecimal
    ''' argument.
    ''' </summary>
    Public Function FillSect1824(ByVal mReportNo As String, ByVal mrepDate1 As Object, ByVal mrepDate2 As Object, ByVal msFlexEntry As Object, ByVal mBranchSelection As String, ByVal mTmpTable As String, ByVal lngRndBy As Integer) As Boolean
        Dim objNSTMap As New dGLStatisticRep
        Try
            objNSTMap = New dGLStatisticRep
            FillSect1824 = objNSTMap.FillSect1824(mReportNo, mrepDate1, mrepDate2, msFlexEntry, mBranchSelection, mTmpTable, lngRndBy)
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillSect1824", g_modName)
        End Try

    End Function

End Class
