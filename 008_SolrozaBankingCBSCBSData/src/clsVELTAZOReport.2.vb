' Makes sure one named report table exists in the connected Oracle or SQL Server database and,
' only when it has to create it, seeds it with fixed caption rows. CreateTable first asks the
' database catalog whether the table is already there and returns at once if it is. Otherwise a
' Select Case on the upper-cased name picks one layout. Each branch runs its CREATE statements
' straight away through ExecuteQuery and then builds the seed INSERTs as one long string in
' msTSql. The last step sends that string in one call on SQL Server, or cuts it into single
' INSERTs on Oracle. DBType decides every dialect choice, so the same name gives differently typed
' columns on the two databases.
Option Explicit On

Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.Functions.CommonFunctions
Imports System.Data
Imports System.Data.OracleClient
Imports System.DBNull
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine


Partial Public Class clsVELTAZOReport
    Inherits clsCommon


    ''' <summary>
    ''' Creates the named report table when it is missing and, for every name except
    ''' VELTAZO25_ReportDet, fills it with its fixed rows. strTableName is ByRef and is
    ''' upper-cased below, so the caller's variable comes back in upper case, but only when the
    ''' table was missing. A name that matches no Case creates nothing and raises nothing here.
    ''' </summary>
    Public Sub CreateTable(ByRef strTableName As String)

        ' msTSql carries three things in turn: the catalog query, then each CREATE or ALTER text,
        ' then the growing INSERT list. Whatever it holds after End Select is all the final step
        ' sees and sends.
        Dim msTSql As String
        ' Receives the catalog result from OpenDataTable. Only its row count is read, and that
        ' count alone decides between returning early and creating the table.
        Dim tblTable As New DataTable
        ' Only a DBType equal to DataBaseTypeEnum.Oracle takes the Cat query. Every other DBType
        ' value is treated as SQL Server and queries SysObjects. As an example of the quoting, a
        ' name A'B becomes the literal 'A''B' on both sides.
        If DBType = DataBaseTypeEnum.Oracle Then
            ' CAT lists the objects of the current Oracle schema. Table_Type='TABLE' keeps
            ' views and synonyms from counting as the table. Both sides are upper-cased and
            ' the name is trimmed to match how unquoted Oracle names are stored. Quotes are
            ' doubled so that a ' in the name stays inside the literal.
            msTSql = "Select * from Cat where Upper(Table_Name)='" & Replace(strTableName.Trim.ToUpper, "'", "''") & "' and Table_Type='TABLE'"
        Else
            ' XType='U' limits the match to user tables. The name is neither trimmed nor
            ' upper-cased on this side, so whether case matters follows the database
            ' collation.
            msTSql = "SELECT * FROM SysObjects WHERE XType='U' AND NAME='" & Replace(strTableName, "'", "''") & "'"
        End If

        ' Any row means the table already exists, and the method returns before any CREATE or
        ' INSERT. The fixed rows are therefore written only when a table is first made.
        ' Editing a caption, code or group below does not change a table that is already
        ' there.
        tblTable = OpenDataTable(msTSql, "", True)
        ' Oracle stores an unquoted name in upper case, so the CREATE TABLE LBR3Report below is
        ' stored as LBR3REPORT, and Upper(Table_Name)='LBR3REPORT' finds it on the next call. The
        ' Oracle CREATEs name no schema, so the table lands in the same current schema that Cat
        ' lists, and the check and the create look in the same place.
        If tblTable.Rows.Count > 0 Then
            Exit Sub
        End If


        ' Only reached for a missing table. Select Case compares against UCase of each
        ' literal, so any letter case matches. The name is not trimmed, so a name such as "
        ' LBR3Report" is reported missing by the Oracle check yet matches no Case, and nothing
        ' is created. Callers must pass the name without surrounding spaces.
        strTableName = UCase(strTableName)
        ' Cleared so that a name matching no Case leaves nothing for the final ExecuteQuery.
        ' Each branch runs its DDL straight away and leaves only INSERT text in msTSql for the
        ' end.
        msTSql = ""
        ' Only the VELTAZO25_ReportDet branch uses this. Its DDL goes through this variable
        ' so that msTSql stays empty and the final step does not send the last statement a
        ' second time. On SQL Server a repeated CREATE TABLE would fail.
        Dim mstrSQl As String
        ' Example: a caller passing "lbr3report" now holds "LBR3REPORT", which equals
        ' UCase("LBR3Report"), so the LBR3Report branch runs. VB runs only the first Case that
        ' matches, so a second Case with the same name would never be reached.
        Select Case strTableName
            ' PRStatistics is the only table here with a primary key, so every Code in the
            ' rows below must be distinct.
            Case UCase("PRStatistics")
                ' The Oracle text uses plain names with no dbo owner or brackets. Oracle accepts
                ' varchar as VARCHAR2 and smallint as an integer NUMBER, so on Oracle BaseType is
                ' not held to the 0 to 255 of SQL Server's tinyint.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Oracle receives the CREATE and the primary key as two separate calls,
                    ' and the key is added only after the table exists.
                    msTSql = "CREATE TABLE PRSTATISTICS ( " & _
                            "Code smallint NOT NULL ," & _
                            "Descr varchar (50) NULL ," & _
                            "ParentTable varchar (50) NULL ," & _
                            "FieldName varchar (50) NULL ," & _
                            "BaseType smallint NULL ) "
                    ' The ALTER text replaces the CREATE text in msTSql only after the CREATE has
                    ' been sent, so each of the two statements runs exactly once.
                    ExecuteQuery(msTSql, True, 180)
                    ' The constraint is named PK_PRSTATISTICS on both databases and covers Code
                    ' alone. Two rows may therefore share Descr, ParentTable or FieldName, but
                    ' never Code.
                    msTSql = " ALTER TABLE PRSTATISTICS " & _
                              " ADD  CONSTRAINT PK_PRSTATISTICS PRIMARY KEY  (Code) "
                    ' After this call msTSql still holds the ALTER text. The first INSERT below
                    ' assigns over it rather than appending, which keeps the ALTER out of the
                    ' final step.
                    ExecuteQuery(msTSql, True, 180)

                Else
                    ' SQL Server takes the CREATE and the ALTER as one batch. BaseType is
                    ' tinyint here (0 to 255) but smallint on Oracle, so values must stay
                    ' within 0 to 255 to fit both.
                    msTSql = "CREATE TABLE [dbo].[PRSTATISTICS] ( " & _
                            "[Code] [smallint] NOT NULL ," & _
                            "[Descr] [varchar] (50) NULL ," & _
                            "[ParentTable] [varchar] (50) NULL ," & _
                            "[FieldName] [varchar] (50) NULL ," & _
                            "[BaseType] [tinyint] NULL " & _
                            ") ON [PRIMARY] " & _
                             "ALTER TABLE [dbo].[PRSTATISTICS] WITH NOCHECK ADD " & _
                             "CONSTRAINT [PK_PRSTATISTICS] PRIMARY KEY  CLUSTERED " & _
                             "([Code])  ON [PRIMARY] "
                    ' The ALTER can follow the CREATE inside the same text because the whole
                    ' string runs in order as one batch. The key is added right after the table is
                    ' made, while it is still empty, so no stored Code can clash with it.
                    ExecuteQuery(msTSql, True, 180)

                End If
                'Inserting Default Data

                msTSql = "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(1,'Purpose','PURPOSE','PURPOSE',NULL) "

                ' Each INSERT is appended with a trailing space and no separator, and the
                ' whole list is sent together at the end of the method. BaseType is NULL on
                ' every row.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(2,'Sub Purpose','SUBPURPOSE','SUBPURPOSE',NULL) "

                ' ParentTable and FieldName are separate values and need not match. This row has
                ' ParentTable PRIORITYSECTOR but FieldName SECTOR. Codes 12 and 16 differ in the
                ' same way: NPA against NPACODE, and SCHEME against PRIORITYSECTOR.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(3,'PrioritySector','PRIORITYSECTOR','SECTOR',NULL) "

                ' Descr, ParentTable and FieldName are varchar(50) on both databases. The longest
                ' value in these rows, CLASSIFICATION, has 14 characters, well inside that limit.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(4,'Sub Sector','SUBSECTOR','SUBSECTOR',NULL) "


                ' Codes jump from 4 to 6 and later from 8 to 10. Any added row needs a Code
                ' not already used, because the primary key rejects a repeat.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(6,'Occupation','OCCUPATION','OCCUPATION',NULL) "

                ' Code is smallint on both databases, so any Code added here must lie between
                ' -32768 and 32767.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(7,'Segment','SEGMENT','SEGMENT',NULL) "

                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(8,'Classification','CLASSIFICATION','CLASSIFICATION',NULL) "

                ' Values are written straight into the SQL text with no escaping. A caption or
                ' name that holds a single quote must be written with it doubled, as in 'A''B', or
                ' the statement text breaks.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(10,'Constitution','CONSTITUTION','CONSITUTION',NULL) "

                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(11,'Location','LOCATION','LOCATION',NULL) "

                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(12,'NPA','NPA','NPACODE',NULL) "

                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(13,'SSI','SSI','SSI',NULL) "

                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(14,'Industry','INDUSTRY','INDUSTRY',NULL) "

                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(15,'Health','HEALTH','HEALTH',NULL) "

                ' FieldName PRIORITYSECTOR on this row is the ParentTable named by code 3. The
                ' same word therefore appears in different columns of different rows, so a lookup
                ' by one column does not find the other.
                msTSql = msTSql & "INSERT INTO PRSTATISTICS (Code,Descr,ParentTable,FieldName,BaseType) " & _
                         "Values(16,'Scheme','SCHEME','PRIORITYSECTOR',NULL) "

            ' There is no key and no identity. Auto is written explicitly, 1 to 29 in caption
            ' order, and nothing prevents a duplicate.
            Case UCase("LBR3Report")
                ' AsOnDate is date on Oracle and datetime on SQL Server, and both keep a time of
                ' day. AcNumber is numeric with no precision on both sides: SQL Server reads that
                ' as numeric(18,0), so it holds whole numbers only, while Oracle keeps any scale.
                ' Text written to AcType or Static must stay within 4000 bytes to fit Oracle's
                ' varchar2(4000), even though SQL Server's text has no such limit.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' AcType and Static are long text on both databases: varchar2(4000) on
                    ' Oracle and text on SQL Server. Amount is numeric with no scale on Oracle
                    ' but money on SQL Server, which keeps four decimal places, so stored
                    ' fractions can differ between the two.
                    msTSql = "CREATE TABLE LBR3Report ( " & _
                                "Auto numeric(18, 0) NULL , " & _
                                "Groups varchar (5) NULL , " & _
                                "Selection smallInt NULL , " & _
                                "SrNo varchar (5)  NULL , " & _
                                "Perticular varchar (100)  NULL ," & _
                                "Code varchar (10) NULL , " & _
                                "AcType varchar2(4000)  NULL ," & _
                                "StaticCode varchar (10)  NULL , " & _
                                "Static varchar2(4000)  NULL , " & _
                                "AcNumber numeric NULL , " & _
                                "Amount numeric NULL, " & _
                                "AsOnDate date NULL ," & _
                                "AmountIn smallint NULL , " & _
                                "UserID varchar (15) NULL " & _
                            ")"
                Else
                    ' Selection and AmountIn are tinyint here (0 to 255) but smallint on
                    ' Oracle. Values must stay within 0 to 255 to fit both.
                    msTSql = "CREATE TABLE [dbo].[LBR3Report] ( " & _
                                "[Auto] [numeric](18, 0) NULL , " & _
                                "[Groups] [varchar] (5) NULL , " & _
                                "[Selection] [tinyInt] NULL , " & _
                                "[SrNo] [varchar] (5)  NULL , " & _
                                "[Perticular] [varchar] (100)  NULL , " & _
                                "[Code] [varchar] (10) NULL , " & _
                                "[AcType] [text]  NULL , " & _
                                "[StaticCode] [varchar] (10)  NULL , " & _
                                "[Static] [text]  NULL , " & _
                                "[AcNumber] [numeric] NULL , " & _
                                "[Amount] [money] NULL, " & _
                                "[AsOnDate] [datetime] NULL , " & _
                                "[AmountIn] [tinyint] NULL , " & _
                                "[UserID] [varchar] (15) NULL " & _
                            ") ON [PRIMARY]"
                End If
                ' The table must exist before the INSERTs at the end of the method run, so the
                ' CREATE is executed here rather than left in msTSql.
                ExecuteQuery(msTSql, True, 180)

                ' This is a plain assignment, not an append. It drops the CREATE text already
                ' executed, so only INSERTs reach the final step. Columns not listed (AcType,
                ' StaticCode, Static, AcNumber, Amount, AsOnDate, AmountIn, UserID) start as
                ' NULL.
                msTSql = "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(1,'A',1,'1.','Crop Loans','N') "

                ' From this row on, Code is the letter just before Groups: Groups 'B' carries Code
                ' 'A', and so on up to Groups 'L' with Code 'K'. Row 1 is the exception, with
                ' Groups 'A' and Code 'N'.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(2,'B',1,'2.','Minor Irrigation','A') "

                ' Selection is 1 on every row from Auto 1 to 12. The first 0 appears at Auto 13.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(3,'C',1,'3.','Land Development','B') "

                ' SrNo is varchar(5) on both databases. The values written here run from '1.' to
                ' '16.', at most three characters, so a five-character value such as '999.9' is
                ' the widest that would still fit.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(4,'D',1,'4.','Farm Mechanisation','C') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(5,'E',1,'5.','Plantation/Horticulture','D') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(6,'F',1,'6.','Animal Husbandry/Dairy Development','E') "

                ' The & inside this literal is stored as an ordinary character. At 39 characters
                ' this caption is the longest among rows 1 to 12.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(7,'G',1,'7.','Animal Husbandry-Poultry & Others Birds','F') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(8,'H',1,'8.','Animal Husbandry-Others','G') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(9,'I',1,'9.','Fisheries','H') "


                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(10,'J',1,'10.','Forestry & Wasteland Development','I') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(11,'K',1,'11.','Storage and Market Yards','J') "

                ' Groups 'A' to 'L' each hold exactly one row, numbered '1.' to '12.' in SrNo and
                ' Auto 1 to 12.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(12,'L',1,'12.','Other Agricultural & Allied Activities','K') "

                ' Group M starts with a row that has Selection 0 and SrNo '13.', followed by
                ' its sub-rows. The sub-rows have no SrNo and carry their number inside the
                ' caption, for example '13.1'.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(13,'M',0,'13.','NFS and SSI of which','L') "

                ' Sub-row Codes extend the heading's Code by one digit: the heading at Auto 13 has
                ' 'L', and its six sub-rows have 'L1' to 'L6'. Code is varchar(10), so these
                ' two-character codes fit easily.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(14,'M',1,NULL,'13.1  Handloom & Powerloom','L1') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(15,'M',1,NULL,'13.2  Tiny Sector','L2') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(16,'M',1,NULL,'13.3  Village Industries','L3') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(17,'M',1,NULL,'13.4  Rural Artisans','L4') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(18,'M',1,NULL,'13.5  SSI(Other than above)','L5') "

                ' Auto 19 ends group M. Group N starts at Auto 20 and takes the next Code letter,
                ' 'M'.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(19,'M',1,NULL,'13.6  Miscellaneous','L6') "

                ' Group N has the same shape: a row with Selection 0 and SrNo '14.', then
                ' sub-rows numbered '14.1' to '14.7' inside Perticular.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(20,'N',0,'14.','Other Priority sectors of Which','M') "

                ' As in group M, the heading at Auto 20 has Code 'M' and its sub-rows take 'M1' to
                ' 'M7'. Each sub-row caption starts with its number, such as '14.1', followed by
                ' two spaces before the text.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(21,'N',1,NULL,'14.1  Transport Operators','M1') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(22,'N',1,NULL,'14.2  Retail Trade / Small Business','M2') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(23,'N',1,NULL,'14.3  Professional & Self Employed','M3') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(24,'N',1,NULL,'14.4  Educational Loans','M4') "

                ' Captions must fit Perticular's 100 characters on both databases. This one
                ' has 58.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(25,'N',1,NULL,'14.5  Housing Loans upto Rs.2 lakh(Other than Staff Loans)','M5') "

                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(26,'N',1,NULL,'14.6  Consumption Loans','M6') "

                ' Auto 27 is the last sub-row of group N. Every sub-row in groups M and N has
                ' Selection 1 and SrNo NULL.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(27,'N',1,NULL,'14.7  Miscellaneous(Please specify)','M7') "

                ' Code is NULL on the last two rows.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(28,'O',1,'15.','Non Priority Sector',NULL) "

                ' Auto 29 is the highest Auto written here. Nothing in the table assigns Auto, so
                ' a row added at the end has to be given 30 by hand to keep Auto in step with
                ' caption order.
                msTSql = msTSql & "INSERT INTO LBR3Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(29,'P',1,'16.','Total Advances',NULL) "
            ' Same columns as LBR3Report. These rows fill no Code.
            Case UCase("LBR3PartA")
                ' Each branch holds its own full CREATE text, so a column change made to
                ' LBR3Report is not carried over to this table, or the reverse.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE LBR3PartA ( " & _
                                "Auto numeric(18, 0) NULL , " & _
                                "Groups varchar (5) NULL , " & _
                                "Selection smallInt NULL , " & _
                                "SrNo varchar (5)  NULL , " & _
                                "Perticular varchar (100)  NULL ," & _
                                "Code varchar (10) NULL , " & _
                                "AcType varchar2(4000)  NULL ," & _
                                "StaticCode varchar (10)  NULL , " & _
                                "Static varchar2(4000)  NULL , " & _
                                "AcNumber numeric NULL , " & _
                                "Amount numeric NULL, " & _
                                "AsOnDate date NULL ," & _
                                "AmountIn smallint NULL , " & _
                                "UserID varchar (15) NULL " & _
                            ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[LBR3PartA] ( " & _
                                "[Auto] [numeric](18, 0) NULL , " & _
                                "[Groups] [varchar] (5) NULL , " & _
                                "[Selection] [tinyInt] NULL , " & _
                                "[SrNo] [varchar] (5)  NULL , " & _
                                "[Perticular] [varchar] (100)  NULL , " & _
                                "[Code] [varchar] (10) NULL , " & _
                                "[AcType] [text]  NULL , " & _
                                "[StaticCode] [varchar] (10)  NULL , " & _
                                "[Static] [text]  NULL , " & _
                                "[AcNumber] [numeric] NULL , " & _
                                "[Amount] [money] NULL, " & _
                                "[AsOnDate] [datetime] NULL , " & _
                                "[AmountIn] [tinyint] NULL , " & _
                                "[UserID] [varchar] (15) NULL " & _
                            ") ON [PRIMARY]"
                End If
                ' Once this CREATE has run, later calls find the table and return at the catalog
                ' check. The INSERTs collected below are therefore attempted only during this same
                ' call.
                ExecuteQuery(msTSql, True, 180)

                ' Assignment, not append, so the CREATE already run is not sent again.
                msTSql = "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',1,'1.','Total Deposits') "

                ' Auto runs in caption order here, but SrNo uses dotted levels rather than a flat
                ' count, so '3.1' and '3.1.1' both fall between '3.' and '3.2'.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,'2.','Total Advances') "

                ' Row 3 has Selection 0, and rows 4 to 9 share its Groups 'C'.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'C',0,'3.','Total Priority Sector Advances') "

                ' The '@' at the end of this caption is stored as a plain character.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'C',1,'3.1','Total Advances for Agriculture @') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'C',1,'3.1.1','Direct Advances for Agriculture') "

                ' '3.1.2' also uses all five characters of SrNo.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(6,'C',1,'3.1.2','Indirect Advances for Agriculture') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(7,'C',1,'3.2','Total Advances to Small Scale Industries (SSI)') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(8,'C',1,'3.3','Total Advances to Non-farm Sector (NFS) other than SSI') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(9,'C',1,'3.4','Total Advances to Other Priority Sectors') "

                ' Groups 'D' has the same shape as 'C': a heading at Auto 10 with Selection 0 and
                ' SrNo '4.', then Auto 11 to 16 with Selection 1 and SrNo '4.1' to '4.6'.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(10,'D',0,'4.','Total Advances to Weaker Sections') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(11,'D',1,'4.1','Total Advances to SC/ST') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(12,'D',1,'4.2','Total Advances Under IRDP') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(13,'D',1,'4.3','Total Advances Under DRI Scsheme') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(14,'D',1,'4.4','Total Advances to Small Farmers/Marginal Farmers') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(15,'D',1,'4.5','Total Advances to Artisans and Village & Cottage Industries') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(16,'D',1,'4.6','Total Advances to Other Weaker Sections') "


                ' From Auto 17 to 20, each Groups letter from 'E' to 'H' has a single row with
                ' Selection 1.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(17,'E',1,'5.','Total Advances to Women Beneficiaries') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(18,'F',1,'6.','Total Advances to Minority Communities') "

                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(19,'G',1,'7.','Total Advances Under Prime Minister Rojgar Yojana (PMRY)') "


                ' Auto 20 is the last row, with Groups 'H' and SrNo '8.'.
                msTSql = msTSql & "INSERT INTO LBR3PartA (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(20,'H',1,'8.','Total Advances Under Other Government Programmes') "


            ' Unlike the other report tables, StaticCode is the long column here and Static
            ' the short varchar(10), on both databases. There is one AcNumber1 column beside
            ' four Amount columns. AcNumber1 is Number on Oracle and money on SQL Server.
            Case UCase("VELTAZO4_Report")
                ' On Oracle, Number and numeric both give an unconstrained NUMBER, so AcNumber1
                ' and the four Amount columns keep any scale there. On SQL Server all five are
                ' money, which holds each to four decimal places.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE  VELTAZO4_Report  ( " & _
                            " Auto numeric (18, 0) NULL ," & _
                            " Groups varchar  (5) NULL , " & _
                            " Selection smallint  NULL , " & _
                            " SrNo varchar  (5)  NULL , " & _
                            " Perticular varchar  (100)  NULL , " & _
                            " Code varchar  (10) NULL , " & _
                            " AcType varchar2(4000)  NULL , " & _
                            " StaticCode varchar2(4000) NULL , " & _
                            " Static Varchar (10)  NULL , " & _
                            " AcNumber1  Number NULL , " & _
                            " Amount1 numeric NULL, " & _
                            " Amount2  numeric NULL, " & _
                            "Amount3 numeric NULL, " & _
                            " Amount4 numeric NULL, " & _
                            " AsOnDate date  NULL , " & _
                            " AmountIn smallint NULL , " & _
                            " UserID   varchar (15) NULL " & _
                            " )"
                Else
                    ' On SQL Server, AcType and StaticCode are text and Static is varchar(10). A
                    ' StaticCode value over 4000 bytes would fit here but not in Oracle's
                    ' varchar2(4000).
                    msTSql = "CREATE TABLE [dbo].[VELTAZO4_Report] ( " & _
                            "[Auto] [numeric](18, 0) NULL , " & _
                            "[Groups] [varchar] (5) NULL , " & _
                            "[Selection] [tinyInt] NULL , " & _
                            "[SrNo] [varchar] (5)  NULL , " & _
                            "[Perticular] [varchar] (100)  NULL , " & _
                            "[Code] [varchar] (10) NULL , " & _
                            "[AcType] [text]  NULL , " & _
                            "[StaticCode] [Text] NULL , " & _
                            "[Static] [Varchar] (10)  NULL , " & _
                            "[AcNumber1] [money] NULL , " & _
                            "[Amount1] [money] NULL, " & _
                            "[Amount2] [money] NULL, " & _
                            "[Amount3] [money] NULL, " & _
                            "[Amount4] [money] NULL, " & _
                            "[AsOnDate] [datetime] NULL , " & _
                            "[AmountIn] [tinyint] NULL , " & _
                            "[UserID] [varchar] (15) NULL )" & _
                            " ON [PRIMARY]"
                End If
                ' The 34 INSERTs built below are the longest list in this method. On Oracle they
                ' become 34 separate calls in the final step.
                ExecuteQuery(msTSql, True, 180)

                ' Auto runs 1 to 34 in the listed order. SrNo mixes forms such as '1', 'a)',
                ' 'i)' and '4)' and is plain text, so it does not sort into this order.
                msTSql = "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',0,'.','PART A ') "

                ' Row 1 has the single period '.' as its SrNo, and its Perticular keeps a trailing
                ' space, 'PART A ', stored as written.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'A',1,'1','Agri. Cash Credit(SAO)') "

                ' Rows 3 to 5, lettered 'a)' to 'c)', share Groups 'A' with row 2 and all have
                ' Selection 1.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'A',1,'a)','Crop Loan NODP(Oil Seeds)') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'A',1,'b)','Crop Loan DTP for tribal population') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'A',1,'c)','Crop Loan : Other Crops(SAO)') "

                ' Every row in this table whose SrNo is NULL, from Auto 6 through Auto 34, also
                ' has Selection 0. The reverse does not hold: rows 1, 11, 15, 25 and 29 have
                ' Selection 0 with a SrNo set.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(6,'A',0,NULL,'TOTAL OF ACC') "

                ' Groups 'B' has this single row only.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(7,'B',0,NULL,'Out of Total ACC: Crop Loan under Krishna Krishi Card') "

                ' At 67 characters this caption is the longest in the table and stays within
                ' Perticular's 100.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(8,'C',1,'2','GENERAL CASH CREDIT (OSAO) GCC/CC Limits repayable within 12 months') "

                ' SrNo '' and NULL behave differently on the two databases. Oracle stores an empty
                ' string as NULL, so on Oracle this row's SrNo IS NULL, while SQL Server keeps ''
                ' and an IS NULL test skips the row. Rows 20 and 23 use '' in the same way.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(9,'C',1,'','GCC repayable above 12 months') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(10,'C',0,NULL,'TOTAL OF GCC (in red ink)') "

                ' Row 11 opens Groups 'D' with Selection 0 and SrNo '3'. Rows 12 and 13 use 'i)'
                ' and 'ii)', and row 14 is the group's total line.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(11,'D',0,'3','GOLD LOAN') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(12,'D',1,'i)','Agriculture Purpose') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(13,'D',1,'ii)','For personal need') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(14,'D',0,NULL,'TOTAL OF GOLD LOAN') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(15,'E',0,'4)','DEMAND LOAN (in red ink)') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(16,'E',1,'i)','Loan against warehouse receipts') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(17,'E',1,'ii)','Demand Loan : against deposits, Staff Loans etc.') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(18,'E',0,NULL,'TOTAL OF DEMAND LOAN (In red ink)') "

                ' Row 19, 'PART B MI', has Selection 1, unlike row 1, 'PART A ', which has 0.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(19,'F',1,'5)','PART B MI') "

                ' The leading spaces are part of the stored caption and count toward the 100
                ' characters.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(20,'F',1,'',  '       Farm Sector') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(21,'F',0,NULL,'       Total ATL') "

                ' The run of spaces inside 'AATL   Milch Animal' is kept. 'AATL' plus those three
                ' spaces takes seven characters, matching the seven leading spaces of rows 23 and
                ' 24, so their text lines up under it.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(22,'G',1,'6)','AATL   Milch Animal') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(23,'G',1,'',  '       Sheep/Goat') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(24,'G',0,NULL,'       Total ATL') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(25,'H',0,'7)','GTL') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(26,'H',1,'a)','Public Housing Loan') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(27,'H',1,'b)','Others') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(28,'H',0,NULL,'TOTAL OF GTL (In red ink)') "

                ' Groups 'I' runs from Auto 29 to 34. Along with Groups 'A', it is the largest
                ' group here, with six rows each.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(29,'I',0,'8)','Protested Bills A/cs.') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(30,'I',1,'i)','ACC Amount transferred') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(31,'I',1,'ii)','GCC') "

                ' 'iii)' has four characters and is the longest SrNo in this table, leaving one to
                ' spare in varchar(5).
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(32,'I',1,'iii)','Term Loan GTL/ATL/AATL') "

                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(33,'I',1,'iv)','DL/GL') "

                ' Auto 34 closes Groups 'I', whose rows 30 to 33 are numbered 'i)' to 'iv)'.
                msTSql = msTSql & "INSERT INTO VELTAZO4_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(34,'I',0,NULL,'TOTAL OF PB REGISTER') "
            ' Same columns as LBR3Report, with two rows.
            Case UCase("VELTAZO5_Report")
                ' AcNumber and Amount are single columns here, unlike the numbered pairs in
                ' VELTAZO6 to 8.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO5_Report ( " & _
                                 "Auto numeric(18, 0) NULL , " & _
                                 "Groups varchar (5) NULL , " & _
                                 "Selection smallInt NULL , " & _
                                 "SrNo varchar (5)  NULL , " & _
                                 "Perticular varchar (100)  NULL ," & _
                                 "Code varchar (10) NULL , " & _
                                 "AcType varchar2(4000)  NULL ," & _
                                 "StaticCode varchar (10)  NULL , " & _
                                 "Static varchar2(4000)  NULL , " & _
                                 "AcNumber numeric NULL , " & _
                                 "Amount numeric NULL, " & _
                                 "AsOnDate date NULL ," & _
                                 "AmountIn smallint NULL , " & _
                                 "UserID varchar (15) NULL " & _
                             ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO5_Report] ( " & _
                                 "[Auto] [numeric](18, 0) NULL , " & _
                                 "[Groups] [varchar] (5) NULL , " & _
                                 "[Selection] [tinyInt] NULL , " & _
                                 "[SrNo] [varchar] (5)  NULL , " & _
                                 "[Perticular] [varchar] (100)  NULL , " & _
                                 "[Code] [varchar] (10) NULL , " & _
                                 "[AcType] [text]  NULL , " & _
                                 "[StaticCode] [varchar] (10)  NULL , " & _
                                 "[Static] [text]  NULL , " & _
                                 "[AcNumber] [numeric] NULL , " & _
                                 "[Amount] [money] NULL, " & _
                                 "[AsOnDate] [datetime] NULL , " & _
                                 "[AmountIn] [tinyint] NULL , " & _
                                 "[UserID] [varchar] (15) NULL " & _
                             ") ON [PRIMARY]"
                End If
                ' Only two rows follow, so on Oracle the final step makes two INSERT calls.
                ExecuteQuery(msTSql, True, 180)

                ' Assignment, not append. This caption is 88 characters, close to Perticular's
                ' 100.
                msTSql = "INSERT INTO VELTAZO5_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',1,'1.','Loans Issued To SC/ST Farmers During The Year From 1st April Upto The Previous Quarters.') "

                ' Both rows have Selection 1, and Groups 'A' and 'B' each hold one row.
                msTSql = msTSql & "INSERT INTO VELTAZO5_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,'2.','Loan Issued During The Quarter Under Report') "
            ' Two AcNumber/Amount pairs. On SQL Server both AcNumber columns are money, on
            ' Oracle numeric.
            Case UCase("VELTAZO6_Report")
                ' Compared with VELTAZO5, the single AcNumber/Amount pair becomes
                ' AcNumber1/Amount1 and AcNumber2/Amount2. The other columns keep the same types
                ' and order.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO6_Report ( " & _
                                     "Auto numeric(18, 0) NULL , " & _
                                     "Groups varchar (5) NULL , " & _
                                     "Selection smallInt NULL , " & _
                                     "SrNo varchar (5)  NULL , " & _
                                     "Perticular varchar (100)  NULL ," & _
                                     "Code varchar (10) NULL , " & _
                                     "AcType varchar2(4000)  NULL ," & _
                                     "StaticCode varchar (10)  NULL , " & _
                                     "Static varchar2(4000)  NULL , " & _
                                     "AcNumber1 numeric NULL , " & _
                                     "Amount1 numeric NULL," & _
                                     "AcNumber2 numeric NULL , " & _
                                     "Amount2 numeric NULL, " & _
                                     "AsOnDate date NULL ," & _
                                     "AmountIn smallint NULL , " & _
                                     "UserID varchar (15) NULL " & _
                                 ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO6_Report] ( " & _
                                     "[Auto] [numeric](18, 0) NULL , " & _
                                     "[Groups] [varchar] (5) NULL , " & _
                                     "[Selection] [tinyInt] NULL , " & _
                                     "[SrNo] [varchar] (5)  NULL , " & _
                                     "[Perticular] [varchar] (100)  NULL , " & _
                                     "[Code] [varchar] (10) NULL , " & _
                                     "[AcType] [text]  NULL , " & _
                                     "[StaticCode] [varchar] (10)  NULL , " & _
                                     "[Static] [text]  NULL , " & _
                                     "[AcNumber1] [money] NULL , " & _
                                     "[Amount1] [money] NULL, " & _
                                     "[AcNumber2] [money] NULL , " & _
                                     "[Amount2] [money] NULL, " & _
                                     "[AsOnDate] [datetime] NULL , " & _
                                     "[AmountIn] [tinyint] NULL , " & _
                                     "[UserID] [varchar] (15) NULL " & _
                                 ") ON [PRIMARY]"
                End If
                ' Eight rows follow, Auto 1 to 8, each with a SrNo from '1' to '6' or NULL.
                ExecuteQuery(msTSql, True, 180)

                ' Row 1 has Selection 0, and rows 2 and 3 follow it in Groups 'A' with their
                ' letter in the caption instead of in SrNo.
                msTSql = "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',0,'1','Individuals(excluding IRDP & other Govt. Scheme)') "

                ' SrNo is NULL on rows 2 and 3, and their letter sits at the start of Perticular
                ' instead, as in 'a) Agricultural'.
                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'A',1,NULL,'a) Agricultural') "

                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'A',1,NULL,'b) Non-Agricultural') "

                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'B',1,'2','DWCRA') "

                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'C',1,'3','Women SHGs') "

                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(6,'D',1,'4','IRDP-other Govt. sponsored programmes') "

                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(7,'E',1,'5','Any other (if any excluding above.') "

                ' Row 8, 'TOTAL', has Selection 0, as row 1 does. Rows 2 to 7 have 1.
                msTSql = msTSql & "INSERT INTO VELTAZO6_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(8,'F',0,'6','TOTAL') "

            ' Three AcNumber/Amount pairs, money on SQL Server and numeric on Oracle.
            Case UCase("VELTAZO7_Report")
                ' The column order follows VELTAZO6, with a third pair, AcNumber3 and Amount3,
                ' placed before AsOnDate.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO7_Report ( " & _
                                     "Auto numeric(18, 0) NULL , " & _
                                     "Groups varchar (5) NULL , " & _
                                     "Selection smallInt NULL , " & _
                                     "SrNo varchar (5)  NULL , " & _
                                     "Perticular varchar (100)  NULL ," & _
                                     "Code varchar (10) NULL , " & _
                                     "AcType varchar2(4000)  NULL ," & _
                                     "StaticCode varchar (10)  NULL , " & _
                                     "Static varchar2(4000)  NULL , " & _
                                     "AcNumber1 numeric NULL , " & _
                                     "Amount1 numeric NULL," & _
                                     "AcNumber2 numeric NULL , " & _
                                     "Amount2 numeric NULL," & _
                                     "AcNumber3 numeric NULL , " & _
                                     "Amount3 numeric NULL, " & _
                                     "AsOnDate date NULL ," & _
                                     "AmountIn smallint NULL , " & _
                                     "UserID varchar (15) NULL " & _
                                 ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO7_Report] ( " & _
                                     "[Auto] [numeric](18, 0) NULL , " & _
                                     "[Groups] [varchar] (5) NULL , " & _
                                     "[Selection] [tinyInt] NULL , " & _
                                     "[SrNo] [varchar] (5)  NULL , " & _
                                     "[Perticular] [varchar] (100)  NULL , " & _
                                     "[Code] [varchar] (10) NULL , " & _
                                     "[AcType] [text]  NULL , " & _
                                     "[StaticCode] [varchar] (10)  NULL , " & _
                                     "[Static] [text]  NULL , " & _
                                     "[AcNumber1] [money] NULL , " & _
                                     "[Amount1] [money] NULL, " & _
                                     "[AcNumber2] [money] NULL , " & _
                                     "[Amount2] [money] NULL, " & _
                                     "[AcNumber3] [money] NULL , " & _
                                     "[Amount3] [money] NULL, " & _
                                     "[AsOnDate] [datetime] NULL , " & _
                                     "[AmountIn] [tinyint] NULL , " & _
                                     "[UserID] [varchar] (15) NULL " & _
                                 ") ON [PRIMARY]"
                End If
                ' Ten INSERTs follow, Auto 1 to 10.
                ExecuteQuery(msTSql, True, 180)

                ' SrNo is '0' here. Rows 8 to 10 all use SrNo '1' in different groups, as row
                ' 2 does, so SrNo is not unique. Auto is the only distinct value in this seed
                ' data.
                msTSql = "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                    "Values(1,'A',0,'0','A)  Minority Community') "

                ' The leading spaces in these captions are stored as part of the text.
                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'A',1,'1','     1. Christians') "

                ' On rows 2 to 6, SrNo repeats the number printed in the caption, '1' to '5'.
                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'A',1,'2','     2. Muslims') "

                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'A',1,'3','     3. Neo-Buddists') "

                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'A',1,'4','     4. Sikhs') "

                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(6,'A',1,'5','     5. Zorostrians') "

                ' Row 7 carries SrNo '6' and Selection 0 and closes Groups 'A'.
                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(7,'A',0,'6','TOTAL (1 To 5)') "

                ' Rows 8 to 10 each open a new Groups letter, 'B' to 'D', and the same letter is
                ' printed at the start of Perticular.
                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(8,'B',1,'1','B)  Others ') "

                ' This caption has 67 characters, within Perticular's 100.
                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(9,'C',0,'1','C)  Total Priority Sector Advances in the identified Districts(A+B)') "

                ' Selection 0 falls on rows 1, 7, 9 and 10, and rows 2 to 6 and 8 have 1.
                msTSql = msTSql & "INSERT INTO VELTAZO7_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(10,'D',0,'1','D)  Share Of A out of C in percentage') "
            ' Four AcNumber/Amount pairs. Here AcNumber is numeric on both databases, unlike
            ' VELTAZO6 and 7.
            Case UCase("VELTAZO8_Report")
                ' On SQL Server, numeric with no precision means numeric(18,0), so AcNumber1 to
                ' AcNumber4 hold whole numbers there, while Oracle's numeric keeps any scale.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO8_Report ( " & _
                                     "Auto numeric(18, 0) NULL , " & _
                                     "Groups varchar (5) NULL , " & _
                                     "Selection smallInt NULL , " & _
                                     "SrNo varchar (5)  NULL , " & _
                                     "Perticular varchar (100)  NULL ," & _
                                     "Code varchar (10) NULL , " & _
                                     "AcType varchar2(4000)  NULL ," & _
                                     "StaticCode varchar (10)  NULL , " & _
                                     "Static varchar2(4000)  NULL , " & _
                                     "AcNumber1 numeric NULL , " & _
                                     "Amount1 numeric NULL," & _
                                     "AcNumber2 numeric NULL , " & _
                                     "Amount2 numeric NULL," & _
                                     "AcNumber3 numeric NULL , " & _
                                     "Amount3 numeric NULL," & _
                                     "AcNumber4 numeric NULL , " & _
                                     "Amount4 numeric NULL, " & _
                                     "AsOnDate date NULL ," & _
                                     "AmountIn smallint NULL , " & _
                                     "UserID varchar (15) NULL " & _
                                 ")"
                Else
                    ' The Amount columns are money on SQL Server and plain numeric on Oracle, as
                    ' in the other report tables.
                    msTSql = "CREATE TABLE [dbo].[VELTAZO8_Report] ( " & _
                                     "[Auto] [numeric](18, 0) NULL , " & _
                                     "[Groups] [varchar] (5) NULL , " & _
                                     "[Selection] [tinyInt] NULL , " & _
                                     "[SrNo] [varchar] (5)  NULL , " & _
                                     "[Perticular] [varchar] (100)  NULL , " & _
                                     "[Code] [varchar] (10) NULL , " & _
                                     "[AcType] [text]  NULL , " & _
                                     "[StaticCode] [varchar] (10)  NULL , " & _
                                     "[Static] [text]  NULL , " & _
                                     "[AcNumber1] [numeric] NULL , " & _
                                     "[Amount1] [money] NULL, " & _
                                     "[AcNumber2] [numeric] NULL , " & _
                                     "[Amount2] [money] NULL, " & _
                                     "[AcNumber3] [numeric] NULL , " & _
                                     "[Amount3] [money] NULL, " & _
                                     "[AcNumber4] [numeric] NULL , " & _
                                     "[Amount4] [money] NULL, " & _
                                     "[AsOnDate] [datetime] NULL , " & _
                                     "[AmountIn] [tinyint] NULL , " & _
                                     "[UserID] [varchar] (15) NULL " & _
                                 ") ON [PRIMARY]"
                End If

                ' Five rows follow, each in its own Groups letter 'A' to 'E'.
                ExecuteQuery(msTSql, True, 180)

                ' At 74 characters this is the longest caption in the table, within
                ' Perticular's 100.
                msTSql = "INSERT INTO VELTAZO8_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',1,'1.','(a) PERFORMING ASSETS (Standard A/cs Only) (ACC/GCC/GTL/AATL/CC/DL/TL/Etc)') "

                ' Rows 2 and 3 have SrNo NULL and sit under item '1.'. Row 3's caption reads as
                ' the total of (a) and (b), and it is the only row here with Selection 0.
                msTSql = msTSql & "INSERT INTO VELTAZO8_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,NULL,'(b) NON PERFORMING ASSETS (ACC/GCC/CC/DL/ATL/GTL/AATL/And Loss Accounts') "

                ' The four leading spaces belong to the stored caption.
                msTSql = msTSql & "INSERT INTO VELTAZO8_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'C',0,NULL,'    TOTAL OF (a) + (b)') "

                msTSql = msTSql & "INSERT INTO VELTAZO8_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'D',1,'2.','INTEREST NOT COLLECTED ACCOUNTS (ACC/GCC/CC/DL/GL/ATL/GTL/AATL)') "

                msTSql = msTSql & "INSERT INTO VELTAZO8_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(5,'E',1,'3.','ADVANCES UNDER COLLECTION ACCOUNTS.') "

            ' One AcNumber/Amount pair, laid out as in LBR3Report.
            Case UCase("VELTAZO14_Report")
                ' AcNumber here is numeric on both databases, unlike VELTAZO23 to 25, where SQL
                ' Server makes it text.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO14_Report ( " & _
                                 "Auto numeric(18, 0) NULL , " & _
                                 "Groups varchar (5) NULL , " & _
                                 "Selection smallInt NULL , " & _
                                 "SrNo varchar (5)  NULL , " & _
                                 "Perticular varchar (100)  NULL ," & _
                                 "Code varchar (10) NULL , " & _
                                 "AcType varchar2(4000)  NULL ," & _
                                 "StaticCode varchar (10)  NULL , " & _
                                 "Static varchar2(4000)  NULL , " & _
                                 "AcNumber numeric NULL , " & _
                                 "Amount numeric NULL, " & _
                                 "AsOnDate date NULL ," & _
                                 "AmountIn smallint NULL , " & _
                                 "UserID varchar (15) NULL " & _
                             ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO14_Report] ( " & _
                                 "[Auto] [numeric](18, 0) NULL , " & _
                                 "[Groups] [varchar] (5) NULL , " & _
                                 "[Selection] [tinyInt] NULL , " & _
                                 "[SrNo] [varchar] (5)  NULL , " & _
                                 "[Perticular] [varchar] (100)  NULL , " & _
                                 "[Code] [varchar] (10) NULL , " & _
                                 "[AcType] [text]  NULL , " & _
                                 "[StaticCode] [varchar] (10)  NULL , " & _
                                 "[Static] [text]  NULL , " & _
                                 "[AcNumber] [numeric] NULL , " & _
                                 "[Amount] [money] NULL, " & _
                                 "[AsOnDate] [datetime] NULL , " & _
                                 "[AmountIn] [tinyint] NULL , " & _
                                 "[UserID] [varchar] (15) NULL " & _
                             ") ON [PRIMARY]"
                End If

                ' Five rows follow, one for each Groups letter from 'A' to 'E', matched to Auto 1
                ' to 5.
                ExecuteQuery(msTSql, True, 180)

                msTSql = "INSERT INTO VELTAZO14_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',1,'1.','Outstanding At The Beginning Of The Year.') "

                msTSql = msTSql & "INSERT INTO VELTAZO14_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,'2.','Outstanding At The Beginning Of The Quarter.') "

                ' Row 3 has Selection 0 while the rows around it have 1.
                msTSql = msTSql & "INSERT INTO VELTAZO14_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'C',0,'3.','Amount Transferred During The Quarter.') "

                msTSql = msTSql & "INSERT INTO VELTAZO14_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(4,'D',1,'4.','Recovery During The Quarter.') "

                msTSql = msTSql & "INSERT INTO VELTAZO14_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'E',1,'5.','Outstanding At The End Of The Quarter.') "
            ' AcNumber is text here (varchar2(4000) on Oracle, text on SQL Server), alongside
            ' four NoOfEntry and four Amount columns. There are no AcType, StaticCode or
            ' Static columns.
            Case UCase("VELTAZO18_Report")
                ' NoOfEntry1 to NoOfEntry4 are NUMERIC with no precision: whole numbers only on
                ' SQL Server, where that means numeric(18,0), and any scale on Oracle.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO18_Report ( " & _
                            "Auto numeric (18, 0) NULL , " & _
                            " Groups  varchar(5) NULL , " & _
                            " Selection smallint  NULL , " & _
                            " SrNo varchar(5)  NULL , " & _
                            " Perticular varchar(100)  NULL , " & _
                            " Code varchar(10) NULL , " & _
                            "AcNumber varchar2(4000)  NULL , " & _
                            " NoOfEntry1 NUMERIC  NULL, " & _
                            " NoOfEntry2 NUMERIC  NULL, " & _
                            " NoOfEntry3 NUMERIC  NULL, " & _
                            " NoOfEntry4 NUMERIC  NULL, " & _
                            " Amount1 numeric NULL, " & _
                            " Amount2 numeric NULL, " & _
                            "Amount3 numeric NULL, " & _
                            " Amount4 numeric NULL, " & _
                            " AsOnDate date NULL , " & _
                            "AmountIn smallint NULL , " & _
                            " UserID varchar(15) NULL" & _
                            ")"
                Else
                    ' Amount1 to Amount4 are money here. AcNumber as text has no 4000-byte limit
                    ' on SQL Server, unlike Oracle's varchar2(4000), so values must stay within
                    ' 4000 bytes to fit both.
                    msTSql = "CREATE TABLE [dbo].[VELTAZO18_Report] ( " & _
                                 "[Auto] [numeric](18, 0) NULL , " & _
                                 "[Groups] [varchar] (5) NULL , " & _
                                 "[Selection] [tinyInt] NULL , " & _
                                 "[SrNo] [varchar] (5)  NULL , " & _
                                 "[Perticular] [varchar] (100)  NULL , " & _
                                 "[Code] [varchar] (10) NULL , " & _
                                 "[AcNumber] [text]  NULL , " & _
                                 "[NoOfEntry1] [NUMERIC] NULL, " & _
                                 "[NoOfEntry2] [NUMERIC] NULL, " & _
                                 "[NoOfEntry3] [NUMERIC] NULL, " & _
                                 "[NoOfEntry4] [NUMERIC] NULL, " & _
                                 "[Amount1] [money] NULL, " & _
                                 "[Amount2] [money] NULL, " & _
                                 "[Amount3] [money] NULL, " & _
                                 "[Amount4] [money] NULL, " & _
                                 "[AsOnDate] [datetime] NULL , " & _
                                 "[AmountIn] [tinyint] NULL , " & _
                                 "[UserID] [varchar] (15) NULL " & _
                             ") ON [PRIMARY]"
                End If

                ' Six rows follow, Auto 1 to 6, all with Selection 1.
                ExecuteQuery(msTSql, True, 180)

                ' These rows name Code in the INSERT. VELTAZO19 below leaves it out.
                msTSql = "INSERT INTO VELTAZO18_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(1,'A',1,'1.','Excess Cash','') "

                ' Code is given as '' on every row. Oracle stores that empty string as NULL, while
                ' SQL Server keeps an empty string, so tests such as Code IS NULL or Code = ''
                ' select different rows on the two databases.
                msTSql = msTSql & "INSERT INTO VELTAZO18_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(2,'B',1,'2.','SGSY Subsidy','') "

                msTSql = msTSql & "INSERT INTO VELTAZO18_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(3,'C',1,'3.','SC/ST Margin Money','') "

                msTSql = msTSql & "INSERT INTO VELTAZO18_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                       "Values(4,'D',1,'4.','CADA Agencies','') "

                msTSql = msTSql & "INSERT INTO VELTAZO18_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(5,'E',1,'5.','Special Component','') "

                msTSql = msTSql & "INSERT INTO VELTAZO18_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(6,'F',1,'6.','Others','') "

            ' Same columns as VELTAZO18.
            Case UCase("VELTAZO19_Report")
                ' The CREATE texts are VELTAZO18's with only the table name changed, and each
                ' branch keeps its own copy.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO19_Report ( " & _
                            "Auto numeric (18, 0) NULL , " & _
                            " Groups  varchar(5) NULL , " & _
                            " Selection smallint  NULL , " & _
                            " SrNo varchar(5)  NULL , " & _
                            " Perticular varchar(100)  NULL , " & _
                            " Code varchar(10) NULL , " & _
                            "AcNumber varchar2(4000)  NULL , " & _
                            " NoOfEntry1 NUMERIC  NULL, " & _
                            " NoOfEntry2 NUMERIC  NULL, " & _
                            " NoOfEntry3 NUMERIC  NULL, " & _
                            " NoOfEntry4 NUMERIC  NULL, " & _
                            " Amount1 numeric NULL, " & _
                            " Amount2 numeric NULL, " & _
                            "Amount3 numeric NULL, " & _
                            " Amount4 numeric NULL, " & _
                            " AsOnDate date NULL , " & _
                            "AmountIn smallint NULL , " & _
                            " UserID varchar(15) NULL" & _
                            ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO19_Report] ( " & _
                                 "[Auto] [numeric](18, 0) NULL , " & _
                                 "[Groups] [varchar] (5) NULL , " & _
                                 "[Selection] [tinyInt] NULL , " & _
                                 "[SrNo] [varchar] (5)  NULL , " & _
                                 "[Perticular] [varchar] (100)  NULL , " & _
                                 "[Code] [varchar] (10) NULL , " & _
                                 "[AcNumber] [text]  NULL , " & _
                                 "[NoOfEntry1] [NUMERIC] NULL, " & _
                                 "[NoOfEntry2] [NUMERIC] NULL, " & _
                                 "[NoOfEntry3] [NUMERIC] NULL, " & _
                                 "[NoOfEntry4] [NUMERIC] NULL, " & _
                                 "[Amount1] [money] NULL, " & _
                                 "[Amount2] [money] NULL, " & _
                                 "[Amount3] [money] NULL, " & _
                                 "[Amount4] [money] NULL, " & _
                                 "[AsOnDate] [datetime] NULL , " & _
                                 "[AmountIn] [tinyint] NULL , " & _
                                 "[UserID] [varchar] (15) NULL " & _
                             ") ON [PRIMARY]"
                End If

                ' Four rows follow, Auto 1 to 4.
                ExecuteQuery(msTSql, True, 180)

                ' Code is left out of this column list, so it starts NULL on both databases,
                ' unlike VELTAZO18, where '' gives NULL only on Oracle.
                msTSql = "INSERT INTO VELTAZO19_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(1,'A',1,'1.','Staff Advances') "

                msTSql = msTSql & "INSERT INTO VELTAZO19_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,'2.','Cheques discounted') "

                msTSql = msTSql & "INSERT INTO VELTAZO19_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'C',1,'3.','Recovery drive expenses') "

                msTSql = msTSql & "INSERT INTO VELTAZO19_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(4,'D',1,'4.','Other expenses') "
            ' AcNumber is numeric on Oracle but text on SQL Server, so whatever writes to it
            ' must suit both types. There are no AcType or Static columns.
            Case UCase("VELTAZO23_Report")
                ' AcNumber sits directly after Code, and Amount is a single column: numeric on
                ' Oracle and money on SQL Server.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO23_Report ( " & _
                                 "Auto numeric(18, 0) NULL , " & _
                                 "Groups varchar (5) NULL , " & _
                                 "Selection smallInt NULL , " & _
                                 "SrNo varchar (5)  NULL , " & _
                                 "Perticular varchar (100)  NULL ," & _
                                 "Code varchar (10) NULL , " & _
                                 " AcNumber numeric NULL , " & _
                                 "Amount numeric NULL, " & _
                                 "AsOnDate date NULL ," & _
                                 "AmountIn smallint NULL , " & _
                                 "UserID varchar (15) NULL " & _
                             ")"
                Else
                    ' Because AcNumber is text on SQL Server, numbers written there are stored as
                    ' characters and compare as text, so '10' sorts before '9'. Oracle's numeric
                    ' compares them as numbers.
                    msTSql = "CREATE TABLE [dbo].[VELTAZO23_Report] ( " & _
                                 "[Auto] [numeric](18, 0) NULL , " & _
                                 "[Groups] [varchar] (5) NULL , " & _
                                 "[Selection] [tinyInt] NULL , " & _
                                 "[SrNo] [varchar] (5)  NULL , " & _
                                 "[Perticular] [varchar] (100)  NULL , " & _
                                 "[Code] [varchar] (10) NULL , " & _
                                 "[AcNumber] [text]  NULL , " & _
                                 "[Amount] [money] NULL, " & _
                                 "[AsOnDate] [datetime] NULL , " & _
                                 "[AmountIn] [tinyint] NULL , " & _
                                 "[UserID] [varchar] (15) NULL " & _
                             ") ON [PRIMARY]"
                End If

                ' Eight rows follow, all with Selection 1.
                ExecuteQuery(msTSql, True, 180)

                ' No row uses Groups 'D'. From the fourth row on, the Groups letter is one
                ' step ahead of the serial number.
                msTSql = "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                    "Values(1,'A',1,'1.','Salary & Allowances') "

                ' The comma and the & in 'Rent, Taxes & Electricity' stay inside the literal and
                ' do not split the VALUES list.
                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,'2.','Rent, Taxes & Electricity') "

                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'C',1,'3.','Law Charges') "

                ' For example, Auto 4 with SrNo '4.' carries Groups 'E', and Auto 8 carries Groups
                ' 'I'.
                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'E',1,'4.','Telephones') "

                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'F',1,'5.','P&T Charges') "

                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(6,'G',1,'6.','Repairs') "

                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(7,'H',1,'7.','Other Expenditure') "

                ' The last row has Groups 'I' and SrNo '8.'.
                msTSql = msTSql & "INSERT INTO VELTAZO23_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(8,'I',1,'8.','Printing & Stationery') "

            ' Same columns as VELTAZO23, including the numeric/text split on AcNumber.
            Case UCase("VELTAZO24_Report")
                ' Apart from the table name, the CREATE texts match VELTAZO23's, so AcNumber is
                ' numeric on Oracle and text on SQL Server here too.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO24_Report ( " & _
                              "Auto numeric(18, 0) NULL , " & _
                              "Groups varchar (5) NULL , " & _
                              "Selection smallInt NULL , " & _
                              "SrNo varchar (5)  NULL , " & _
                              "Perticular varchar (100)  NULL ," & _
                              "Code varchar (10) NULL , " & _
                              " AcNumber numeric NULL , " & _
                              "Amount numeric NULL, " & _
                              "AsOnDate date NULL ," & _
                              "AmountIn smallint NULL , " & _
                              "UserID varchar (15) NULL " & _
                             ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO24_Report] ( " & _
                              "[Auto] [numeric](18, 0) NULL , " & _
                              "[Groups] [varchar] (5) NULL , " & _
                              "[Selection] [tinyInt] NULL , " & _
                              "[SrNo] [varchar] (5)  NULL , " & _
                              "[Perticular] [varchar] (100)  NULL , " & _
                              "[Code] [varchar] (10) NULL , " & _
                              "[AcNumber] [text]  NULL , " & _
                              "[Amount] [money] NULL, " & _
                              "[AsOnDate] [datetime] NULL , " & _
                              "[AmountIn] [tinyint] NULL , " & _
                              "[UserID] [varchar] (15) NULL " & _
                             ") ON [PRIMARY]"
                End If
                ' 28 rows follow, each with a Code and Selection 1.
                ExecuteQuery(msTSql, True, 180)

                ' Code holds up to 10 characters, and several rows share the same value, so
                ' Code does not identify a row.
                msTSql = "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                    "Values(1,'A',1,'1.','Current A/c.','W/M') "

                ' The Codes used here are 'W/M', 'M', 'Q', 'H' and 'Y'. At three characters 'W/M'
                ' is the longest, well inside Code's varchar(10).
                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(2,'B',1,'2.','Saving Bank A/c','M') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(3,'C',1,'3.','Recuring Deposit A/c.','Q') "

                ' Rows 4 to 7 share Code 'H', and row 28 uses it again.
                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(4,'D',1,'4.','Term Deposit A/c.','H') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(5,'E',1,'5.','Special Term Deposit A/c.','H') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(6,'F',1,'6.','Cash Certificate A/c','H') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(7,'G',1,'7.','Nanda Deepa Dep. A/c.','H') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(8,'H',1,'8.','Krishna B. Bharati A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(9,'I',1,'9.','Bankers Cheques A/c.','M') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                       "Values(10,'J',1,'10.','Sundry Deposit A/c.','M') "

                ' Row 11 is the only row with Code 'Y'.
                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(11,'K',1,'11.','Inoperative SB A/c.','Y') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(12,'L',1,'12.','Deposit at call A/c.','Q') "


                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(13,'M',1,'13.','Int. Not Collected A/c.','M') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(14,'N',1,'14.','Krishna Nitya Nidhi A/c.','M') "

                ' Rows 15 to 24 all carry Code 'Q', ten rows in a row.
                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(15,'O',1,'15.','Agl. Cash Credit A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(16,'P',1,'16.','Agl. Term Loan A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(17,'Q',1,'17.','Allied Agl. Term Loan A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(18,'R',1,'18.','General Cash Credit A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(19,'S',1,'19.','General Terms Loan A/c.','Q') "


                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(20,'T',1,'20.','Demand Loan Account','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(21,'U',1,'21.','Liabilities A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(22,'V',1,'22.','Bank Guarantee A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(23,'W',1,'23.','Stamp A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(24,'X',1,'24.','Protested Bills A/c.','Q') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                       "Values(25,'Y',1,'25.','Suspense A/c.','M') "

                ' There are 28 rows but only 26 letters, so rows 26 to 28 all carry Groups
                ' 'Z'. Anything that groups on Groups puts them together.
                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(26,'Z',1,'26.','Bank reconcilliation A/c.','M') "

                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(27,'Z',1,'27.','Gold Loan A/c.','Q') "

                ' Auto 28 is the last row, with Groups 'Z', SrNo '28.' and Code 'H'.
                msTSql = msTSql & "INSERT INTO VELTAZO24_Report (Auto,Groups,Selection,Srno,Perticular,Code) " & _
                        "Values(28,'Z',1,'28.','Adv. under collection A/c.','H') "

            ' Same columns as VELTAZO23, including the numeric/text split on AcNumber.
            Case UCase("VELTAZO25_Report")
                ' Auto here is a plain nullable numeric that the INSERTs write, unlike the
                ' database-filled Auto of VELTAZO25_ReportDet below.
                If DBType = DataBaseTypeEnum.Oracle Then
                    msTSql = "CREATE TABLE VELTAZO25_Report ( " & _
                                "Auto numeric(18, 0) NULL , " & _
                                "Groups varchar (5) NULL , " & _
                                "Selection smallInt NULL , " & _
                                "SrNo varchar (5)  NULL , " & _
                                "Perticular varchar (100)  NULL ," & _
                                "Code varchar (10) NULL , " & _
                                " AcNumber numeric NULL , " & _
                                "Amount numeric NULL, " & _
                                "AsOnDate date NULL ," & _
                                "AmountIn smallint NULL , " & _
                                "UserID varchar (15) NULL " & _
                               ")"
                Else
                    msTSql = "CREATE TABLE [dbo].[VELTAZO25_Report] ( " & _
                                "[Auto] [numeric](18, 0) NULL , " & _
                                "[Groups] [varchar] (5) NULL , " & _
                                "[Selection] [tinyInt] NULL , " & _
                                "[SrNo] [varchar] (5)  NULL , " & _
                                "[Perticular] [varchar] (100)  NULL , " & _
                                "[Code] [varchar] (10) NULL , " & _
                                "[AcNumber] [text]  NULL , " & _
                                "[Amount] [money] NULL, " & _
                                "[AsOnDate] [datetime] NULL , " & _
                                "[AmountIn] [tinyint] NULL , " & _
                                "[UserID] [varchar] (15) NULL " & _
                               ") ON [PRIMARY]"
                End If
                ' Fifteen rows follow, Auto 1 to 15.
                ExecuteQuery(msTSql, True, 180)

                ' The space in "Values (1" is accepted like the other rows. The Oracle split at
                ' the end cuts only at "INSERT INTO ", so that space has no effect on it.
                msTSql = "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                    "Values (1,'A',1,'1.','Trunk Call') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(2,'B',1,'2.','Telephone') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(3,'C',1,'3.','Entertainment') "

                ' As in VELTAZO23, no row uses Groups 'D'.
                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(4,'E',1,'4.','Repairs') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(5,'F',1,'5.','Printing') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(6,'G',1,'6.','Stationery Articles') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(7,'H',1,'7.','Electrical Charges') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(8,'I',1,'8.','Postage & Telegram') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                       "Values(9,'J',1,'9.','Newspaper & Periodical') "

                ' From Auto 10 on, SrNo takes three characters, as in '10.'.
                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(10,'K',1,'10.','Travelling Expenses') "


                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(11,'L',1,'11.','Travelling Allowance') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(12,'M',1,'12.','Conveyance') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(13,'N',1,'13.','Remittance') "

                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(14,'O',1,'14.','Sanitation') "

                ' Row 15 is the last, with Groups 'P' and SrNo '15.'.
                msTSql = msTSql & "INSERT INTO VELTAZO25_Report (Auto,Groups,Selection,Srno,Perticular) " & _
                        "Values(15,'P',1,'15.','Organization') "

            ' This is the detail table. Auto is generated by the database and no fixed rows
            ' are added.
            Case UCase("VELTAZO25_ReportDet")
                ' MainAuto has the same numeric(18,0) type as Auto in VELTAZO25_Report. Amount is
                ' numeric on Oracle and money on SQL Server, and OnDate is date and datetime, as
                ' in the report tables.
                If DBType = DataBaseTypeEnum.Oracle Then
                    ' Auto is NOT NULL here, unlike the report tables, because the database
                    ' always supplies it.
                    mstrSQl = "CREATE TABLE VELTAZO25_ReportDet  " & _
                                "(Auto numeric (18, 0) Not NULL , " & _
                                " MainAuto numeric(18, 0) NULL , " & _
                                " AcNumber numeric (18,0)  NULL , " & _
                                " Amount numeric NULL, " & _
                                " OnDate date  NULL ," & _
                                " UserID varchar(15) NULL " & _
                                " )"
                    ' Once this table exists, later calls stop at the catalog check. The sequence
                    ' and trigger below are therefore only ever created within this same call.
                    ExecuteQuery(mstrSQl, True, 180)
                    ' The sequence must exist before the trigger that reads it is created.
                    ' START WITH 0 and MINVALUE 0 make the first Oracle Auto 0, while SQL
                    ' Server's IDENTITY(1,1) makes it 1, so code must not expect the same
                    ' first value on both databases. NOCACHE draws each value without caching,
                    ' and NOCYCLE ends with an error at MAXVALUE instead of wrapping back to
                    ' 0.
                    mstrSQl = "CREATE SEQUENCE SEQ_VELTAZO25_ReportDet START WITH 0 MAXVALUE 999999999999999999999999999  " & _
                               "MINVALUE 0  NOCYCLE  NOCACHE  NOORDER" & vbTab
                    ' The sequence uses a plain CREATE SEQUENCE, so the call fails if a sequence
                    ' of this name already exists. The trigger below uses CREATE OR REPLACE and
                    ' does not fail that way.
                    ExecuteQuery(mstrSQl, True, 180)


                    ' Fills :new.Auto on every inserted row and overwrites any Auto the INSERT
                    ' supplies. The table has to exist first, because the trigger is defined
                    ' on it. CREATE OR REPLACE lets this statement run again without an error
                    ' about the trigger already existing.
                    mstrSQl = "CREATE OR REPLACE TRIGGER trg_VELTAZO25_ReportDet " & _
                                    "BEFORE INSERT ON VELTAZO25_ReportDet " & _
                                    "FOR EACH ROW  " & _
                                    "BEGIN  Select SEQ_VELTAZO25_ReportDet.NEXTVAL INTO  :new.Auto  FROM " & _
                                    "  dual;  END;"
                    ' This PL/SQL block needs the semicolons after dual and after END. The plain
                    ' SQL statements elsewhere in this method are sent without a closing
                    ' semicolon.
                    ExecuteQuery(mstrSQl, True, 180)

                Else
                    ' IDENTITY fills Auto. An INSERT that names Auto is refused unless
                    ' IDENTITY_INSERT is on, so inserts should leave Auto out to behave the
                    ' same on both databases.
                    mstrSQl = "CREATE TABLE [dbo].[VELTAZO25_ReportDet] ( " & _
                                "[Auto] [numeric](18, 0)  IDENTITY (1, 1) Not NULL , " & _
                                "[MainAuto] [numeric](18, 0) NULL , " & _
                                "[AcNumber] [numeric] (18,0)  NULL , " & _
                                "[Amount] [money] NULL, " & _
                                "[OnDate] [datetime] NULL , " & _
                                "[UserID] [varchar] (15) NULL " & _
                                ") ON [PRIMARY]"
                    ' IDENTITY(1,1) starts at 1 and adds 1 for each inserted row, so the first
                    ' three rows get Auto 1, 2 and 3. Values taken by failed or rolled-back
                    ' inserts are not reused, so gaps can appear.
                    ExecuteQuery(mstrSQl, True, 180)

                End If
        End Select
        ' Runs all the INSERTs collected by the matched branch: in one call on SQL Server,
        ' and one statement per call on Oracle. It is skipped
        ' when nothing was collected, which happens for an unknown name and for
        ' VELTAZO25_ReportDet.
        If msTSql <> "" Then
            ' Oracle takes one SQL statement per command, so the INSERT list has to be cut up
            ' there. SQL Server accepts the whole run of INSERTs as one batch.
            If DBType = DataBaseTypeEnum.Oracle Then
                ' Split is case-sensitive here and cuts at every "INSERT INTO " including its
                ' trailing space. Example: "INSERT INTO T (..) Values(1) INSERT INTO T (..)
                ' Values(2) " splits into "", "T (..) Values(1) " and "T (..) Values(2) ". Every
                ' INSERT above must keep that exact upper-case text, and no caption may contain
                ' it, or a statement would be cut in the wrong place.
                For Each strStmt As String In Split(msTSql, "INSERT INTO ")
                    ' Every branch's list begins with the delimiter, so the first piece is always
                    ' empty. Trim drops it, along with any piece made only of spaces.
                    If strStmt.Trim <> "" Then
                        ' The delimiter is put back in front of each piece, and the trailing space
                        ' each piece keeps does no harm. Each piece runs in its own call, so the
                        ' rows before a failing one have already been sent.
                        ExecuteQuery("INSERT INTO " & strStmt, True, 180)
                    End If
                Next
            Else
                ' For VELTAZO4_Report, that means 34 INSERTs sent in this one text.
                ExecuteQuery(msTSql, True, 180)
            End If
        End If

    End Sub
End Class
