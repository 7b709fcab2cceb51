' Gives list and single-record access to the statistics code tables, with the table in each call
' chosen by a StatCode value. Each method creates a CBSData.dStatistics, passes its arguments
' through and rethrows any failure through LANVOVEXError under a method label. GetRecord and
' GetRecordLang load rsMain and copy it into the properties with FillProperties(StatCode).
' InsertUpdateRecord writes the properties back with FillRs, saves rsMain and re-reads the
' properties, so an edit works on whatever rsMain the last load left.
Imports Solroza.Banking.CBS.Enums

Partial Public Class bStatistics
    Inherits BusinessCommon
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bStatistics"
    ''' <summary>
    ''' Passes the sort option, table and criteria straight through; clearing rs in Finally does not
    ''' affect the table already returned.
    ''' </summary>
    Public Function GetList(ByVal Order As EnumClass.myListOptions, ByVal StatCode As iEnumClass.spStatictics, Optional ByVal criteria As String = "") As DataTable
        Dim dstatNew As CBSData.dStatistics
        Dim rs As New DataTable
        Try
            dstatNew = New CBSData.dStatistics
            rs = dstatNew.GetList(Order, StatCode, criteria)
            Return rs
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetList", gModuleName)
        Finally
            rs = Nothing
            dstatNew = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Returns False when the data layer gives Nothing or no rows, leaving the properties as they
    ''' were; langId is passed to the data layer by name.
    ''' </summary>
    Public Function GetRecord(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short, Optional ByVal dt As DataTable = Nothing, Optional ByVal langId As String = "") As Boolean
        Dim newdStat As CBSData.dStatistics
        Try

            newdStat = New CBSData.dStatistics
            newdStat = New CBSData.dStatistics
            rsMain = newdStat.GetRecord(StatCode, Code, langId:=langId)
            GetRecord = False
            If Not IsNothing(rsMain) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties(StatCode)
                    GetRecord = True
                End If
            End If
            newdStat = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function
    ''' <summary>
    ''' On Insert, rsMain is created if missing and then reloaded by GetRecord with code -99 before
    ''' FillRs fills it; other modes use rsMain as the last load left it. The data layer also
    ''' receives the current Code, and FillProperties runs after the save whatever the result.
    ''' </summary>
    Public Function InsertUpdateRecord(ByVal StatCode As iEnumClass.spStatictics, ByRef UpdateMode As EnumClass.DataUpdateEnum, ByVal PEnUs As Integer) As Boolean
        Dim NewdStat As New CBSData.dStatistics
        Dim result As Boolean
        Try

            NewdStat = New CBSData.dStatistics
            If UpdateMode = EnumClass.DataUpdateEnum.Insert AndAlso rsMain Is Nothing Then
                rsMain = New DataTable
            End If
            If UpdateMode = EnumClass.DataUpdateEnum.Insert Then
                GetRecord(StatCode, -99)
            End If
            FillRs(StatCode, UpdateMode, PEnUs)
            result = NewdStat.InsertUpdateRecord(StatCode, rsMain, PEnUs, Code)
            FillProperties(StatCode)
            NewdStat = Nothing
            InsertUpdateRecord = result
        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the given religion code unchanged.
    ''' </summary>
    Public Function GetCasteReligionList(ByVal pReligionCode As Short) As DataTable
        Dim newDstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            newDstat = New CBSData.dStatistics
            rsxyz = newDstat.GetCasteReligionList(pReligionCode)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetCasteReligionList", gModuleName)
        Finally
            newDstat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes False as the second argument to the data layer; errors are labelled "AutoNo", not the
    ''' method name.
    ''' </summary>
    Public Function GetAutoNo(ByVal StatCode As iEnumClass.spStatictics) As Integer

        Dim dstat As CBSData.dStatistics
        Dim lerrno As Integer
        Try
            dstat = New CBSData.dStatistics
            lerrno = dstat.GetAutoNo(StatCode, False)
            Return lerrno
        Catch ex As Exception
            Throw LANVOVEXError(ex, "AutoNo", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same flow as GetRecord but through GetRecordLang, with plang taken ByRef; errors are
    ''' labelled "GetRecord", so logs do not tell the two apart.
    ''' </summary>
    Public Function GetRecordLang(ByVal StatCode As iEnumClass.spStatictics, ByVal Code As Short, ByRef plang As String) As Boolean
        Dim newdStat As CBSData.dStatistics
        Try
            newdStat = New CBSData.dStatistics
            newdStat = New CBSData.dStatistics
            rsMain = newdStat.GetRecordLang(StatCode, Code, plang)
            GetRecordLang = False
            If Not IsNothing(rsMain) Then
                If rsMain.Rows.Count > 0 Then
                    FillProperties(StatCode)
                    GetRecordLang = True
                End If
            End If
            newdStat = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' Thin wrapper. Any data-layer error is rethrown through LANVOVEXError with this method's name.
    ''' </summary>
    Public Function GetSubSectorList(ByVal SectorCode As Short, ByVal OrderBy As Short) As DataTable
        Dim dstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            dstat = New CBSData.dStatistics
            rsxyz = dstat.GetSubSectorList(SectorCode, OrderBy)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubSectorList", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Same pass-through shape as GetSubSectorList, filtered by purpose code.
    ''' </summary>
    Public Function GetSubPurposeList(ByVal PurposeCode As Short, ByVal OrderBy As Short) As DataTable
        Dim dstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            dstat = New CBSData.dStatistics
            rsxyz = dstat.GetSubPurposeList(PurposeCode, OrderBy)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubPurposeList", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Pass-through keyed by an Integer client ID instead of a Short code.
    ''' </summary>
    Public Function GetSubClientList(ByVal ClientID As Integer, ByVal OrderBy As Short) As DataTable
        Dim dstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            dstat = New CBSData.dStatistics
            rsxyz = dstat.GetSubClientList(ClientID, OrderBy)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSubClientList", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function
    ''' <summary>
    ''' Pass-through keyed by the MRTP value with the given ordering.
    ''' </summary>
    Public Function GetSectorByMrtp(ByVal MRTP As Integer, ByVal OrderBy As Short) As DataTable
        Dim dstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            dstat = New CBSData.dStatistics
            rsxyz = dstat.GetSectorByMrtp(MRTP, OrderBy)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetSectorByMrtp", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' pFormType defaults to an empty string and is passed through unchanged with the member type.
    ''' </summary>
    Public Function GetInComeTax(ByVal memberType As Short, Optional ByVal pFormType As String = "") As DataTable
        Dim dstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            dstat = New CBSData.dStatistics
            rsxyz = dstat.GetInComeTax(memberType, pFormType)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetInComeTax", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the data layer's table for the code without checking it.
    ''' </summary>
    Public Function GetReferedByList(ByVal code As Short) As DataTable
        Dim dstat As CBSData.dStatistics
        Dim rsxyz As DataTable
        Try
            dstat = New CBSData.dStatistics
            rsxyz = dstat.GetReferedByList(code)
            Return rsxyz
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetReferedByList", gModuleName)
        Finally
            dstat = Nothing
        End Try
    End Function


End Class
