' Reads and saves authorisation settings held in AuthorisationMaster and the reject reasons mapped
' to each program. Reads build SQL text with the numeric arguments inlined, run it through the
' inherited OpenDataTable or ExecuteScalar, and return the result. Saves hand a caller-edited
' DataTable to UpdateDataTable. Errors, except in the mapping delete, are rethrown after wrapping
' by LANVOVEXError with the method and module names.
Option Strict Off
Option Explicit On
Public Class dAuthorizationMast : Inherits DataCommon

  Private Const TableName As String = "AuthorisationMaster"
  Const gModuleName As String = "Solroza.Banking.CBS.CBSData.dAuthorizationMast"

  ''' <summary>
  ''' Saves whatever row changes the caller has made to dt, and passes the Boolean from
  ''' UpdateDataTable straight back.
  ''' </summary>
  Public Function UpdateRecord(ByVal dt As DataTable) As Boolean
    Try
      UpdateRecord = Me.UpdateDataTable(dt)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "UpdateRecord", gModuleName, True)
    End Try
  End Function

  Public Function AuthorizationListRecord(ByVal Category As Long) As DataTable
    Dim sSQL As String = ""
    Try
      ' Category is wrapped as GetIsNullForSQL()(Category,0). This is the same null-to-0 form that
      ' GetReasonListRequiredStatus writes out explicitly, so a Category of 0 also matches rows
      ' whose Category is null.
      sSQL = "Select * From AuthorisationMaster where  " & GetIsNullForSQL() & "(Category,0) = " & Category & ""
      AuthorizationListRecord = Me.OpenDataTable(sSQL, TableName)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "AuthorizationListRecord", gModuleName, True)
    End Try
  End Function

  Public Function GetRecord(Optional ByVal OnlyRejectReason As Boolean = False) As DataTable
    Dim sSQl As String = ""
    Try
      ' With OnlyRejectReason set, only rows whose ReasonReq flag is 1 come back. A null flag
      ' counts as 0 and is left out.
      If Not (OnlyRejectReason) Then
        sSQl = "Select * From AuthorisationMaster "
      Else
        sSQl = "Select * From AuthorisationMaster where " & GetIsNullForSQL() & "(ReasonReq,0) = 1 "
      End If
      GetRecord = Me.OpenDataTable(sSQl, TableName)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
    End Try
  End Function

  Public Function GetRejectionReasonRecord(ByVal Progid As Long) As DataTable
    Dim sSQl As String = ""
    Try
      ' The Progid test sits in the ON clause of the left join, so every reject reason is
      ' returned. Ind is the program id where the reason is mapped to Progid and 0 otherwise: for
      ' Progid 7, a mapped code gives Ind 7 and an unmapped one gives Ind 0. Moving the test into
      ' a WHERE clause would drop the unmapped reasons.
      sSQl = " SElect a.*," & GetIsNullForSQL() & "(b.Progid,0) as Ind From RejectReasonMaster a left Outer Join RejectReasonMapping  b on(a.Code =b.Code)" & _
                " and b.Progid = " & Progid & "  "
      GetRejectionReasonRecord = Me.OpenDataTable(sSQl, "RejectReasonMaster")
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRejectionReasonRecord", gModuleName, True)
    End Try
  End Function

  Public Function GetRejectionReasonMapping(ByVal ProgId As Long) As DataTable
    Dim sSQl As String = ""
    Try
      sSQl = "Select * From RejectReasonMapping where ProgId = " & ProgId & " "
      GetRejectionReasonMapping = Me.OpenDataTable(sSQl, TableName)
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetRecord", gModuleName, True)
    End Try
  End Function

  ''' <summary>
  ''' Removes all reason mappings of the program. Errors are not wrapped by LANVOVEXError here.
  ''' </summary>
  Public Sub DeletePreviousRejectionRecord(ByVal ProgId As Long)
    Me.ExecuteQuery("Delete from RejectReasonMapping where Progid = " & ProgId & " ")
  End Sub

  Public Function GetReasonListRequiredStatus(ByVal pProgId As Long) As Short
    Dim rstmp As Object
    Try
      Dim sSQL As String
      If Me.DBType = Solroza.Banking.CBS.Enums.EnumClass.DataBaseTypeEnum.ORACLE Then
        sSQL = "select  nvl(ReasonReq,0) from authorisationmaster where Progid=" & pProgId
      Else
        sSQL = "select  isnull(ReasonReq,0) from authorisationmaster where Progid=" & pProgId
      End If
      rstmp = Me.ExecuteScalar(sSQL)
      ' No matching row and a null value both fall back to 0. Option Strict Off lets the Object
      ' result convert to Short on return.
      If IsNothing(rstmp) OrElse IsDBNull(rstmp) Then
        rstmp = 0
      End If
      Return rstmp
    Catch ex As Exception
      Throw LANVOVEXError(ex, "GetReasonListRequiredStatus", gModuleName, True)
    Finally
      ' Return has already taken the value before this clears rstmp, so the result is unaffected.
      rstmp = Nothing
    End Try

  End Function

End Class
