''' <summary>
''' SQL helper that clsSqlParser.getObject creates for MySQL (RDBMSTypeEnum.MySql). No caller uses
''' a member of it yet.
''' </summary>
Public Class clsMySql
End Class
