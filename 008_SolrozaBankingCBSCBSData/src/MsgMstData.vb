Imports System.Data.Common

''' <summary>
''' Data access for MsgMst, the messages shown to users (MsgNo, MsgDate, MsgTitle, MsgSubject),
''' used by MsgMstBusiness. A message may stand in several rows of the same MsgNo.
''' </summary>
Public Class MsgMstData
    Inherits DataCommon

    Private Const TableName As String = "MsgMst"
    Private Const gModuleName As String = "Solroza.Banking.CBS.CBSData.MsgMstData"

    ''' <summary>Relayed by MsgMstBusiness to its callers.</summary>
    Public Event MessageHandler(ByRef MsgStr As String, ByRef btnType As Short, ByRef capStr As Object)
    Public Event errorHandler(ByRef TmpErr As ErrObject, ByRef FuncName As String, ByRef LineNo As Integer, ByRef trnstatus As Boolean)

    ''' <summary>
    ''' The subject of the newest message (highest MsgNo) in strLastMessage; False, with
    ''' strLastMessage left as it was, when there is none.
    ''' </summary>
    Public Function GetLastMessage(ByRef strLastMessage As String) As Boolean
        Try
            Dim rs As DataTable = OpenDataTable("SELECT MsgSubject FROM MsgMst WHERE MsgNo = (SELECT MAX(MsgNo) FROM MsgMst)", TableName)
            If rs.Rows.Count = 0 Then Return False
            strLastMessage = rs.Rows(0)("MsgSubject") & ""
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastMessage", gModuleName)
        End Try
    End Function

    ''' <summary>
    ''' The title of message intMessNo and its subject lines, one per row, joined by line breaks;
    ''' False when the message does not stand.
    ''' </summary>
    Public Function GetAllMessages(ByVal intMessNo As Short, ByRef strMessTitle As String, ByRef strAllMessages As String) As Boolean
        Dim cmd As DbCommand = Nothing
        Try
            cmd = GetDataCommand("SELECT MsgTitle, MsgSubject FROM MsgMst WHERE MsgNo=@MsgNo ORDER BY MsgDate")
            cmd.Parameters.Add(GetDBParameter(cmd, "@MsgNo", System.Data.DbType.Int16, intMessNo))
            Dim rs As DataTable = OpenCommandTable(cmd, TableName)
            If rs.Rows.Count = 0 Then Return False
            strMessTitle = rs.Rows(0)("MsgTitle") & ""
            Dim lines As New List(Of String)
            For Each dr As DataRow In rs.Rows
                lines.Add(dr("MsgSubject") & "")
            Next
            strAllMessages = String.Join(vbCrLf, lines)
            Return True
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllMessages", gModuleName)
        Finally
            If cmd IsNot Nothing Then cmd.Dispose()
            cnClose()
        End Try
    End Function

End Class
