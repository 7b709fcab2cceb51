' Creates the scratch table named by strMainTable that receives trial-balance report rows,
' dropping any existing table of that name first. CreateTable builds a two-sided layout in which
' each row carries a second set of columns (Acno1 through MainTotal1) beside the first.
' CreateTableNew builds a single-sided layout with one set of columns. Both branch on DBType: SQL
' Server checks sysobjects, then runs CREATE and an ALTER that adds defaults and a clustered
' primary key, while Oracle calls DropTableExist, then runs CREATE with inline defaults and an
' ALTER for the key. strMainTable and DBType must be set before either method runs; if DBType
' matches neither branch, nothing is executed.
Imports Solroza.Banking.CBS.Enums
Imports System.Transactions
Imports System.Data.OracleClient

Partial Public Class dTrialBalance
    Inherits DataCommon

    ''' <summary>
    ''' Two-sided layout. The primary key covers every column except Flag and LineType, so two rows
    ''' can repeat the same account and amounts only when their SRNO differs.
    ''' </summary>
    Private Sub CreateTable()
        Dim strExec As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                ' The drop runs only when a user table of that name exists, so a first run on an
                ' empty database does not fail.
                strExec = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & strMainTable & "]') and OBJECTPROPERTY(id, N'IsUserTable') = 1) drop table [dbo].[" & strMainTable & "]"
                ExecuteQuery(strExec, False, 180)
                ' Flag and LineType are left nullable. LineType takes its default inline here,
                ' while the other columns get theirs from the ALTER below.
                strExec = "CREATE TABLE [dbo].[" & strMainTable & "] ([Acno] [int] NOT NULL , " & _
                        "[Particulars] [varchar] (90) NOT NULL , " & _
                        "[Amount] [money] NOT NULL ,[SubTotal] [money] NOT NULL , " & _
                        "[MainTotal] [money] NOT NULL , " & _
                        "[Acno1] [int] NOT NULL ,[Particulars1] [varchar] (90) NOT NULL , " & _
                        "[Amount1] [money] NOT NULL , [SubTotal1] [money] NOT NULL ,[MainTotal1] [Money] NOT NULL,[SRNO] [int] NOT NULL, [Flag] [varchar] (15), [LineType] [tinyint] Default 0 ) ON [PRIMARY]"
                ExecuteQuery(strExec, False, 180)

                ' Each constraint name embeds strMainTable because SQL Server requires constraint
                ' names to be unique within a schema, so tables with different names do not
                ' collide. The defaults apply to later inserts that omit a column.
                strExec = "ALTER TABLE [dbo].[" & strMainTable & "] WITH NOCHECK ADD " & _
                "CONSTRAINT [DF__" & strMainTable & "__Acno__468B900C] DEFAULT (0) FOR [Acno], " & _
                "CONSTRAINT [DF__" & strMainTable & "__Partic__477FB445] DEFAULT (' ') FOR [Particulars]," & _
                "CONSTRAINT [DF__" & strMainTable & "__Amount__4873D87E] DEFAULT (0) FOR [Amount], " & _
                "CONSTRAINT [DF__" & strMainTable & "__1Tot__4967FCB7] DEFAULT (0) FOR [SubTotal]," & _
                "CONSTRAINT [DF__" & strMainTable & "__MainTo__4A5C20F0] DEFAULT (0) FOR [MainTotal], CONSTRAINT [DF_" & strMainTable & "_Acno1] DEFAULT (0) FOR [Acno1]," & _
                "CONSTRAINT [DF_" & strMainTable & "_Particulars1] DEFAULT (' ') FOR [Particulars1], " & _
                "CONSTRAINT [DF_" & strMainTable & "_Amount1] DEFAULT (0) FOR [Amount1]," & _
                "CONSTRAINT [DF_" & strMainTable & "_SubTotal1] DEFAULT (0) FOR [SubTotal1], " & _
                "CONSTRAINT [DF_" & strMainTable & "_MainTotal1] DEFAULT (0) FOR [MainTotal1]," & _
                "CONSTRAINT [PK__" & strMainTable & "__45976BD3] PRIMARY KEY  CLUSTERED(" & _
                "[Acno],[Particulars], [Amount], [SubTotal], [MainTotal], [Acno1], [Particulars1], [Amount1], [SubTotal1], [MainTotal1],[SRNO]) " & _
                " ON [PRIMARY]"

                ExecuteQuery(strExec, False, 180)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                ' The helper removes the old table, since this Oracle DDL string has no IF EXISTS
                ' guard like the SQL Server branch.
                DropTableExist(strMainTable, False)

                ' numeric(19,4) stands in for the SQL Server money type, and defaults are declared
                ' inline, so Oracle needs no separate default step.
                strExec = " CREATE TABLE " & strMainTable & " (Acno numeric(15) default 0 NOT NULL , " & _
                    "Particulars varchar2(90) default ' ' NOT NULL , " & _
                    "Amount numeric(19,4) Default 0 NOT NULL ,SubTotal numeric(19,4) Default 0 NOT NULL , " & _
                    "MainTotal numeric(19,4) Default 0 NOT NULL , " & _
                    "Acno1 numeric(15) Default 0 NOT NULL ,Particulars1 varchar2 (90) Default ' ' NOT NULL , " & _
                    "Amount1 numeric(19,4) Default 0 NOT NULL , SubTotal1 numeric(19,4) Default 0 NOT NULL ,MainTotal1 numeric(19,4) " & _
                    "Default 0 NOT NULL,SrNo numeric(10) NOT NULL, Flag varchar2 (15), LineType numeric(3)  Default 0 ) "
                ExecuteQuery(strExec, False, 180)

                ' The key name is built from strMainTable so it stays unique per table within the
                ' Oracle schema.
                strExec = "ALTER TABLE " & strMainTable & " ADD  CONSTRAINT PK__" & strMainTable & " PRIMARY KEY  " & _
                "( Acno, Particulars, Amount, SubTotal, MainTotal, Acno1, Particulars1, Amount1, SubTotal1, MainTotal1,SrNo)  "
                ExecuteQuery(strExec, False, 180)
            End If
        Catch ex As Exception
            ' Any failure from the drop, create or alter steps is rethrown wrapped with the method
            ' name and gModuleName.
            Throw LANVOVEXError(ex, "CreateTable", gModuleName, True)
        End Try
    End Sub

    ''' <summary>
    ''' Single-sided layout. Each row holds one account line, and the primary key spans the five
    ''' value columns plus SRNO.
    ''' </summary>
    Private Sub CreateTableNew()
        Dim strExec As String
        Try
            If DBType = EnumClass.DataBaseTypeEnum.SQLSERVER Then
                strExec = "if exists (select * from dbo.sysobjects where id = object_id(N'[dbo].[" & strMainTable & "]') and OBJECTPROPERTY(id, N'IsUserTable') = 1) drop table [dbo].[" & strMainTable & "]"
                ExecuteQuery(strExec, False, 180)
                strExec = "CREATE TABLE [dbo].[" & strMainTable & "] ([Acno] [int] NOT NULL , " & _
                        "[Particulars] [varchar] (90) Not Null , " & _
                        "[Amount] [money] NOT NULL ,[SubTotal] [money] NOT NULL , " & _
                        "[MainTotal] [money] NOT NULL ,[Flag] [varchar] (15) ,[SRNO] [int] NOT NULL,[LineType] tinyint ) ON [PRIMARY]"
                ExecuteQuery(strExec, False, 180)

                ' The key columns match the ones CreateTable uses for its first set, without the
                ' paired columns.
                strExec = "ALTER TABLE [dbo].[" & strMainTable & "] WITH NOCHECK ADD " & _
                "CONSTRAINT [DF__" & strMainTable & "__Acno] DEFAULT (0) FOR [Acno], " & _
                "CONSTRAINT [DF__" & strMainTable & "__Partic__477FB445] DEFAULT (' ') FOR [Particulars]," & _
                "CONSTRAINT [DF__" & strMainTable & "__Amount] DEFAULT (0) FOR [Amount], " & _
                "CONSTRAINT [DF__" & strMainTable & "__1Tot__4967FCB7] DEFAULT (0) FOR [SubTotal]," & _
                "CONSTRAINT [DF__" & strMainTable & "__MainTo] DEFAULT (0) FOR [MainTotal]," & _
                "CONSTRAINT [DF__" & strMainTable & "__LineTy] DEFAULT (0) FOR [LineType]," & _
                "CONSTRAINT [PK__" & strMainTable & "__45976BD3] PRIMARY KEY  CLUSTERED(" & _
                "[Acno],[Particulars], [Amount], [SubTotal], [MainTotal],[SRNO]) " & _
                " ON [PRIMARY]"

                ExecuteQuery(strExec, False, 180)
            ElseIf DBType = EnumClass.DataBaseTypeEnum.Oracle Then

                DropTableExist(strMainTable, False)

                ' Particulars and SrNo carry no NOT NULL here, but Oracle makes them non-null
                ' anyway once the primary key below includes them.
                strExec = " CREATE TABLE " & strMainTable & " (Acno numeric(15)  Default 0 NOT NULL , " & _
                    "Particulars varchar2(90) Default ' ', " & _
                    "Amount numeric(19,4) Default 0 NOT NULL ,SubTotal numeric(19,4) Default 0 NOT NULL , " & _
                    "MainTotal numeric(19,4) Default 0 NOT NULL ,Flag varchar2(15),SrNo numeric(10),LineType numeric(3) Default 0 NOT NULL) "
                ExecuteQuery(strExec, False, 180)

                strExec = "ALTER TABLE " & strMainTable & " ADD  CONSTRAINT PK__" & strMainTable & " PRIMARY KEY  " & _
                "( Acno, Particulars, Amount, SubTotal, MainTotal,SrNo)  "
                ExecuteQuery(strExec, False, 180)
            End If
        Catch ex As Exception
            ' This failure is rethrown under its own method name, so errors can be told apart from
            ' those of CreateTable.
            Throw LANVOVEXError(ex, "CreateTableNew", gModuleName, True)
        End Try
    End Sub
End Class
