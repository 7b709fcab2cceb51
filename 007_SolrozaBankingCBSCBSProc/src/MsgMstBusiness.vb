' Wraps one MsgMstData instance for callers. It keeps message number, date, title, subject, user
' and run date in properties, and hands the two message lookups straight to the data object.
' Lookup failures come back wrapped by LANVOVEXError with this class's module name. The data
' object's ErrorHandler and MessageHandler events are re-raised as this class's own events, so
' callers subscribe here.
Imports Solroza.Banking.CBS.CBSData
Public Class MsgMstBusiness
    Inherits BusinessCommon
    Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.MsgMstBusiness"

#Region "Member,Properties and Objects Declarations"
    Private m_MsgNo As Integer
    Private m_MsgDate As Object
    Private m_MsgTitle As String
    Private m_MsgSubject As String
    Private WithEvents objMsgMst As New MsgMstData
    Private m_UserId As String
    Private m_RunDate As Object
    Public Property MsgNo() As Integer
        Get
            MsgNo = m_MsgNo
        End Get
        Set(ByVal Value As Integer)
            m_MsgNo = Value
        End Set
    End Property
    Public Property MsgDate() As Object
        Get
            MsgDate = m_MsgDate
        End Get
        Set(ByVal Value As Object)
            ' Both branches store Value unchanged, so any object, string, value or Nothing is kept
            ' as given; RunDate follows the same rule.
            If IsReference(Value) And Not TypeOf Value Is String Then
                If IsReference(Value) Then
                    m_MsgDate = Value
                End If
            Else
                m_MsgDate = Value
            End If
        End Set
    End Property
    Public Property MsgTitle() As String
        Get
            MsgTitle = m_MsgTitle
        End Get
        Set(ByVal Value As String)
            m_MsgTitle = Value
        End Set
    End Property
    Public Property MsgSubject() As String
        Get
            MsgSubject = m_MsgSubject
        End Get
        Set(ByVal Value As String)
            m_MsgSubject = Value
        End Set
    End Property
    Public Property UserId() As String
        Get
            UserId = m_UserId
        End Get
        Set(ByVal Value As String)
            m_UserId = Value
        End Set
    End Property

    Public Property RunDate() As Object
        Get
            RunDate = m_RunDate
        End Get
        Set(ByVal Value As Object)
            If IsReference(Value) And Not TypeOf Value Is String Then
                If IsReference(Value) Then
                    m_RunDate = Value
                End If
            Else
                m_RunDate = Value
            End If
        End Set
    End Property

#End Region

    Public Sub New()
        MyBase.New()
        ' The field already holds an instance, but because it is WithEvents the Handles clauses
        ' below move to this new one.
        objMsgMst = New MsgMstData
    End Sub

    ''' <summary>
    ''' The ByRef arguments pass straight through, so a subscriber that changes trnstatus or the
    ''' others changes them for MsgMstData too.
    ''' </summary>
    Private Sub objMsgMst_ErrorHandler(ByRef TmpErr As ErrObject, ByRef FuncName As String, ByRef LineNo As Integer, ByRef trnstatus As Boolean) Handles objMsgMst.errorHandler
        RaiseEvent ErrorHandler(TmpErr, FuncName, LineNo, trnstatus)

    End Sub

    Private Sub objMsgMst_MessageHandler(ByRef MsgStr As String, ByRef btnType As Short, ByRef capStr As Object) Handles objMsgMst.MessageHandler
        RaiseEvent MessageHandler(MsgStr, btnType, capStr)
    End Sub

    ''' <summary>
    ''' Returns True only when the data call reports success, and otherwise the default False; the
    ''' message text arrives through the ByRef argument.
    ''' </summary>
    Public Function GetLastMessage(ByRef strLastMessage As String) As Boolean
        Try
            If objMsgMst.GetLastMessage(strLastMessage) Then
                GetLastMessage = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetLastMessage", gModuleName)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern for one message number, with the title and text returned through the ByRef
    ''' strings.
    ''' </summary>
    Public Function GetAllMessages(ByVal intMessNo As Short, ByRef strMessTitle As String, ByRef strAllMessages As String) As Boolean
        Try
            If objMsgMst.GetAllMessages(intMessNo, strMessTitle, strAllMessages) Then
                GetAllMessages = True
            End If
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetAllMessages", gModuleName)
        End Try
    End Function


    Public Event MessageHandler(ByRef MsgStr As String, ByRef btnType As Short, ByRef capStr As Object)
    Public Event ErrorHandler(ByRef TmpErr As ErrObject, ByRef FuncName As String, ByRef LineNo As Integer, ByRef trnstatus As Boolean)
End Class
