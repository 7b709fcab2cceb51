' Creates, on the connected database, five report stored procedures for customers with visas or
' passports expiring on a date, new customers opened on a date, NPA-flagged customers with their
' accounts, and accounts below their minimum balance. Each public method checks Me.DBType, builds
' either an Oracle PL/SQL or a SQL Server T-SQL procedure body as text, and runs it through
' ExecuteQuery from DataCommon. On SQL Server the existing procedure is dropped first because the
' T-SQL text uses plain CREATE, while the Oracle text uses CREATE OR REPLACE. Every generated
' procedure builds its SELECT as a string, adds an optional branch-range filter, appends an ORDER
' BY and runs it dynamically. Each method reports success as True and any exception as False,
' without passing on the exception.
Imports System.Text
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports System.Data.OracleClient

Partial Public Class dExceptionalProcedure
    Inherits DataCommon

    ''' <summary>
    ''' Builds VSTL_REPEXCPVISAEXPIRYDT, which lists customers whose visa expiry date equals the
    ''' working date. Returns True once the create statement has run, or False if building or
    ''' running it throws.
    ''' </summary>
    Public Function CreateVisaExpiryStoredProc() As Boolean
        Dim str As New StringBuilder
        Try
            ' Oracle uses CREATE OR REPLACE, so no existence check or drop is needed on this path,
            ' unlike the SQL Server path below.
            If Me.DBType = DataBaseTypeEnum.Oracle Then

                str = New StringBuilder
                str.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPVISAEXPIRYDT")
                str.AppendLine("(")
                str.AppendLine("        p_WorkingDate IN DATE,")
                str.AppendLine("        p_BranchCode    IN NUMBER,")
                str.AppendLine("        p_TOBranchCode    IN NUMBER,")
                ' The Oracle version returns its rows through this ref cursor, which is opened on
                ' the dynamic query. Callers must bind it as an in/out cursor parameter after the
                ' three input parameters.
                str.AppendLine("        io_CV1 IN OUT SYS_REFCURSOR")
                str.AppendLine(" )")
                str.AppendLine(" AS ")
                str.AppendLine(" v_strSql varchar(4000);")
                str.AppendLine(" v_err_code   NUMBER;")
                str.AppendLine(" v_err_msg    VARCHAR2 (200);")
                str.AppendLine(" BEGIN ")
                str.AppendLine("    BEGIN")
                ' This is an implicit inner join, so a customer whose VisaCountry has no Country
                ' row with LangId en-GB is left out of the report.
                str.AppendLine("        v_strSql := 'select c.code,c.Name, co.Descr as VisaCountry, c.VisaExpiryDate,c.VisaIsuueDate,")
                str.AppendLine("                c.VisaNo,c.VisaType,c.branchcode  from Customer c, Country co ")
                ' Inside a PL/SQL string literal, two single quotes stand for one, so the dynamic
                ' query compares LangId with the literal en-GB.
                str.AppendLine("                where Co.LangId = ''en-GB'' And c.VisaCountry = co.code and")
                ' The working date is turned into text as a two-digit day, an abbreviated month
                ' name and a four-digit year, then quoted. The dynamic query compares
                ' visaexpiryDate with that text, which Oracle converts back to a date under the
                ' session's date settings.
                str.AppendLine("                c.visaexpiryDate  =''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' ';")
                str.AppendLine("")
                ' 9999 as the upper branch code means all branches. With from 3 and to 9999, no
                ' branch filter is added at all, so branches 1 and 2 also appear. With from 3 and
                ' to 7, the query gets " and c.branchcode between 3 and  7 ".
                str.AppendLine("        if p_TOBranchCode <> 9999 then")
                str.AppendLine("            v_strSql := v_strSql || ' and c.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';")
                str.AppendLine("        end if;")
                str.AppendLine("        v_strSql := v_strSql || ' ORDER BY c.branchcode';")
                str.AppendLine("              OPEN io_CV1 FOR v_strsql;")
                str.AppendLine("   EXCEPTION")
                ' Any error, including one raised while opening the cursor, is re-raised as
                ' application error -20000 with only the first 200 characters of the original
                ' message.
                str.AppendLine("      WHEN OTHERS")
                str.AppendLine("      THEN")
                str.AppendLine("         v_err_code := SQLCODE;")
                str.AppendLine("         v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                str.AppendLine("         RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                str.AppendLine("   END;")
                str.AppendLine("END;")

                ' AppendLine ends each fragment with a line break, and Replace strips those breaks
                ' so the procedure is sent as one line. This also joins the multi-line quoted
                ' SELECT into one line of dynamic SQL, so each fragment relies on its own leading
                ' or trailing spaces to keep tokens apart.
                ExecuteQuery(str.ToString().Replace(vbCrLf, ""), True, 180)
                str = Nothing

            Else

                ' SQL Server has no create-or-replace in this text, so an existing procedure is
                ' dropped first. If the create below then fails, the procedure no longer exists
                ' and the method returns False.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPVISAEXPIRYDT") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPVISAEXPIRYDT")
                End If

                ' The T-SQL version takes only the three inputs and returns its rows as the result
                ' set of sp_executesql rather than through a cursor. The date is formatted with
                ' convert style 101, giving month/day/four-digit year. Branch codes go through
                ' str(x,4), which right-justifies them to four characters, so 12 becomes "  12".
                ' The procedure returns 1 on success. In the CATCH block it re-raises the original
                ' message, severity and state with RAISERROR and then returns 0. NOCOUNT is
                ' switched back off on both paths.
                Dim strProcedure As String = " Create PROCEDURE [dbo].[VSTL_REPEXCPVISAEXPIRYDT] " & vbCrLf & _
                " ( " & vbCrLf & _
                " 		@WorkingDate DATETIME, " & vbCrLf & _
                "         @BranchCode	Smallint, " & vbCrLf & _
                "         @TOBranchCode	smallint " & vbCrLf & _
                " 	) " & vbCrLf & _
                " AS  " & vbCrLf & _
                " Declare @strSql nvarchar(4000) " & vbCrLf & _
                " SET NOCOUNT ON; " & vbCrLf & _
                " BEGIN TRY " & vbCrLf & _
                " 	BEGIN " & vbCrLf & _
                " 			SET @strSql= 'select c.code,c.Name, co.Descr as VisaCountry, c.VisaExpiryDate,c.VisaIsuueDate, " & vbCrLf & _
                " 					  c.VisaNo,c.VisaType ,c.branchcode  from Customer c, Country co  " & vbCrLf & _
                " 					  where Co.LangId = ''en-GB'' And c.VisaCountry = co.code and " & vbCrLf & _
                " 					  c.visaexpiryDate  =''' + convert(varchar(10),@WORKINGDATE,101) + ''' ' " & vbCrLf & _
                "   if @TOBranchCode <> 9999   " & vbCrLf & _
                "     Begin " & vbCrLf & _
                "         set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                "     end " & vbCrLf & _
                "         set @strSql = @strSql + ' ORDER BY c.branchcode' " & vbCrLf & _
                " 						Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                " 		END " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	Return 1 " & vbCrLf & _
                " END TRY " & vbCrLf & _
                " BEGIN CATCH " & vbCrLf & _
                " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                " 	DECLARE @ErrorState INT; " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	SELECT  " & vbCrLf & _
                "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                " 	Return 0 " & vbCrLf & _
                " END CATCH " & vbCrLf

                ' The vbCrLf markers on each concatenated line are removed here, so the procedure
                ' text, including the quoted SELECT inside it, is sent as a single line.
                ExecuteQuery(strProcedure.Replace(vbCrLf, ""), True, 180)
            End If
            ' Reached only when ExecuteQuery did not throw. The return value is the only signal
            ' callers get, because the catch below discards the exception.
            Return True

        Catch ex As Exception
            ' Any failure, including a failed drop or create on SQL Server, ends here, and the
            ' exception details are lost.
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds VSTL_REPEXCPPASSPORTEXPIRYDT, which lists customers whose passport expiry date equals
    ''' the working date. It has the same parameter order, branch rule, error handling and
    ''' True/False result as the visa procedure.
    ''' </summary>
    Public Function CreatePassPortExpiryStoredProc() As Boolean
        Try
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                Dim str As New StringBuilder

                ' Oracle path: CREATE OR REPLACE overwrites any earlier version, so nothing is
                ' dropped first.
                str.AppendLine("Create Or Replace PROCEDURE VSTL_REPEXCPPASSPORTEXPIRYDT")
                str.AppendLine("( ")
                str.AppendLine("        p_WorkingDate IN DATE, ")
                str.AppendLine("        p_BranchCode IN NUMBER,   ")
                str.AppendLine("        p_TOBranchCode IN NUMBER,")
                str.AppendLine("        io_CV1 IN OUT SYS_REFCURSOR")
                str.AppendLine(" ) ")
                str.AppendLine(" AS  ")
                str.AppendLine(" v_strSql varchar(4000);")
                str.AppendLine(" v_err_code   NUMBER;")
                str.AppendLine(" v_err_msg    VARCHAR2 (200);")
                str.AppendLine(" BEGIN ")
                str.AppendLine("    BEGIN ")
                ' Reads Customer alone with no joins, so every customer whose PassportExpiryDate
                ' matches is listed, whatever its other data.
                str.AppendLine("        v_strSql :=  'select c.code, c.Name, c.PassportNumber,c.PassportExpiryDate,c.PassportIssueDate ,c.PassportIssuePlace ,c.branchcode  ")
                ' The same day, abbreviated month and four-digit year text as the visa procedure,
                ' compared against PassportExpiryDate.
                str.AppendLine("                       from Customer c where c.PassportExpiryDate  =''' || to_char(p_WorkingDate,'dd-MON-yyyy') || ''' ';")
                ' With a to-branch of 9999, the from-branch is ignored and every branch is
                ' reported.
                str.AppendLine("          if p_TOBranchCode <> 9999 then")
                str.AppendLine("                v_strSql := v_strSql || ' and c.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ' ;")
                str.AppendLine("          end if;")
                str.AppendLine("            v_strSql := v_strSql || ' ORDER BY c.branchcode';")
                ' The rows reach the caller through io_CV1, which must be bound as the fourth
                ' parameter.
                str.AppendLine("        OPEN io_CV1 FOR v_strsql;")
                str.AppendLine("           EXCEPTION")
                ' Errors are reduced to the first 200 characters of SQLERRM and re-raised as
                ' application error -20000.
                str.AppendLine("              WHEN OTHERS THEN")
                str.AppendLine("                 v_err_code := SQLCODE;")
                str.AppendLine("                 v_err_msg := SUBSTR (SQLERRM, 1, 200);")
                str.AppendLine("                 RAISE_APPLICATION_ERROR (-20000, v_err_msg);")
                str.AppendLine("       END;")
                str.AppendLine("END;")
                ' The strings added by AppendLine are joined into one line here, and str is
                ' released afterwards.
                Me.ExecuteQuery(str.ToString.Replace(vbCrLf, ""), True, 180)
                str = Nothing
            Else
                ' The drop comes before the create because the T-SQL text uses plain CREATE
                ' PROCEDURE.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPPASSPORTEXPIRYDT") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPPASSPORTEXPIRYDT")
                End If

                ' T-SQL counterpart: the date uses convert style 101 and branches use str(x,4), as
                ' in the visa procedure. Rows come back as the sp_executesql result set. The
                ' return value is 1 on success, or 0 after re-raising the error with its original
                ' severity and state.
                Dim strProcedure As String = " Create PROCEDURE [dbo].[VSTL_REPEXCPPASSPORTEXPIRYDT] " & vbCrLf & _
                " ( " & vbCrLf & _
                " 		@WorkingDate DATETIME, " & vbCrLf & _
                "         @BranchCode	Smallint,   " & vbCrLf & _
                "         @TOBranchCode	SMALLINT     " & vbCrLf & _
                " 	) " & vbCrLf & _
                " AS  " & vbCrLf & _
                " Declare @strSql nvarchar(4000) " & vbCrLf & _
                " SET NOCOUNT ON; " & vbCrLf & _
                " BEGIN TRY " & vbCrLf & _
                " 	BEGIN " & vbCrLf & _
                " 			SET @strSql=  'select c.code, c.Name, c.PassportNumber,c.PassportExpiryDate,c.PassportIssueDate ,c.PassportIssuePlace ,c.branchcode  " & vbCrLf & _
                " 					   from Customer c where c.PassportExpiryDate  =''' + convert(varchar(10),@WORKINGDATE,101) + ''' ' " & vbCrLf & _
                "   if @TOBranchCode <> 9999   " & vbCrLf & _
                "     Begin " & vbCrLf & _
                "         set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                "     end " & vbCrLf & _
                "         set @strSql = @strSql + ' ORDER BY c.branchcode' " & vbCrLf & _
                " 						Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                " 		END " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	Return 1 " & vbCrLf & _
                " END TRY " & vbCrLf & _
                " BEGIN CATCH " & vbCrLf & _
                " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                " 	DECLARE @ErrorState INT; " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	SELECT  " & vbCrLf & _
                "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                " 	Return 0 " & vbCrLf & _
                " END CATCH " & vbCrLf

                ' Line breaks are stripped so the whole procedure, including its quoted SELECT,
                ' runs as one statement text.
                ExecuteQuery(strProcedure.Replace(vbCrLf, ""), True, 180)
            End If

            ' True means only that the create statement ran without an exception. It does not mean
            ' the procedure was tested.
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds VSTL_REPEXCPNEWCUSTOMEROPENED, which lists customers opened on the working date with
    ''' their additional information and the operator and supervisor codes. Unlike the expiry
    ''' procedures, branch code comes before working date in the parameter list, so callers must
    ''' bind parameters in that order on both databases.
    ''' </summary>
    Public Function CreateNewCustOpenStoredProc() As Boolean
        Dim str As StringBuilder = New StringBuilder()
        Try

            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' Append adds no line breaks, so the Oracle text is a single line already and the
                ' Replace before execution leaves it unchanged. Each fragment carries its own
                ' spaces to keep words apart.
                str.Append(" CREATE OR REPLACE PROCEDURE VSTL_REPEXCPNEWCUSTOMEROPENED ")
                str.Append("( ")
                str.Append("    p_branchcode    IN  NUMBER, ")
                str.Append("    p_WorkingDate   IN  DATE, ")
                str.Append("    p_TOBranchCode  IN  NUMBER, ")
                str.Append("    io_CV1 IN OUT SYS_REFCURSOR    ")
                str.Append(") ")
                str.Append("AS ")
                str.Append("   v_strsql     VARCHAR (8000); ")
                str.Append("   v_err_code   NUMBER; ")
                str.Append("   v_err_msg    VARCHAR2 (200); ")
                str.Append("BEGIN ")
                str.Append("   BEGIN ")
                ' Two columns, BaseType and Expr1, both return c.BaseType, and custbasetype is a
                ' text label derived from it.
                str.Append("      v_strsql :='SELECT  c.Code CustomerCode, c.Name, c.ShortName, c.BirthDate, c.Sex,  ")
                ' Base types 1 to 5 map to labels padded with a space on each side, for example 3
                ' gives " Business House ". Any other value, or NULL, falls through the CASE and
                ' gives NULL.
                str.Append("                CASE WHEN c.Basetype = 1 THEN '' Individual '' WHEN c.Basetype = 2 THEN '' NRI '' WHEN c.Basetype = 3 THEN '' Business House '' WHEN c.Basetype = 4 ")
                str.Append("                THEN '' Trust '' WHEN c.BaseType = 5 THEN '' High Net Worth Individual '' END custbasetype, c1.Description custtype, c.BaseType,  ")
                str.Append("                c.BaseType Expr1, c.ResAddress1, c.ResAddress2, c.ResCity, c.ResPhone1, c.ResPhone2, adi.FatherName, adi.PlaceOfBrith, adi.EmployerName,  ")
                str.Append("                adi.EmployerPosition, adi.EmployerAdd1, adi.EmployerAdd2, adi.EmployerAdd3, adi.EmployerContactNo, adi.RelatedtoBankStaff, adi.StaffName,  ")
                str.Append("                adi.PanNoChangeTinNo, adi.PrniciplePlaceOfOper, adi.DocReceOfArticleifIncor, adi.NatureOfBusiness, adi.OwnerOfBusiness, adi.OwnerShipType,  ")
                str.Append("                adi.BoardResoluAuthoOpenOfAc, adi.LetterofRefeNoofMini, adi.AuthoAgencyType, adi.AuthoAgencyDate, adi.AuthoAgencyNo, U.AlphaCode Opr,  ")
                str.Append("                U1.AlphaCode Sup,c.branchcode ")
                ' CustAdditionalInfo and both Users joins are outer, so missing rows there only
                ' blank those columns. CustomerTypeControl is an inner join, so a customer whose
                ' CustomerType has no control row is dropped.
                str.Append("                FROM         Customer c LEFT OUTER JOIN ")
                str.Append("                CustAdditionalInfo adi ON c.Code = adi.Code INNER JOIN ")
                str.Append("                CustomerTypeControl c1 ON c.CustomerType = c1.CustomerType LEFT OUTER JOIN ")
                str.Append("                Users U1 ON c.Supervisor = U1.code LEFT OUTER JOIN ")
                ' Status 9 excludes a customer, and a NULL status counts as 0 and is kept. The
                ' open date is compared with the working date formatted as day, abbreviated month
                ' and four-digit year.
                str.Append("                Users U ON c.Operator = U.Code where NVL(c.Status, 0) <> 9 and C.opendate=''' || to_char(p_WorkingDate,'dd-MON-yyyy')  || ''' '; ")
                str.Append("        IF p_TOBranchCode <> 9999 THEN  ")
                ' This filter is added only when the to-branch is not 9999. With 9999, every
                ' branch is listed whatever the from-branch is.
                str.Append("            v_strsql := v_strsql || ' and c.branchcode between ' || p_branchcode || ' and  ' || p_TOBranchCode || ' '; ")
                str.Append("        END IF; ")
                str.Append("                     ")
                ' The order is by branch and then by customer code within a branch.
                str.Append("        v_strsql := v_strsql || ' ORDER BY c.branchcode,c.code'; ")
                str.Append("        OPEN io_CV1 FOR v_strsql; ")
                str.Append("   EXCEPTION ")
                str.Append("      WHEN OTHERS ")
                str.Append("      THEN ")
                str.Append("         v_err_code := SQLCODE; ")
                str.Append("         v_err_msg := SUBSTR (SQLERRM, 1, 200); ")
                str.Append("         RAISE_APPLICATION_ERROR (-20000, v_err_msg); ")
                str.Append("   END; ")
                str.Append("END; ")
            Else
                ' An existing SQL Server procedure is dropped so that the plain CREATE below does
                ' not fail.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPNEWCUSTOMEROPENED") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPNEWCUSTOMEROPENED")
                End If

                ' T-SQL version with the same columns, joins and status rule, using ISNULL, date
                ' style 101 and str(x,4) branch text. Rows come back as the sp_executesql result
                ' set. It returns 1 on success, or 0 after RAISERROR passes the original error on.
                str.Append(" Create PROCEDURE [dbo].[VSTL_REPEXCPNEWCUSTOMEROPENED] " & vbCrLf & _
                " ( " & vbCrLf & _
                " 	@BranchCode SMALLINT, " & vbCrLf & _
                " 	@WorkingDate DATETIME, " & vbCrLf & _
                "     @TOBranchCode	SMALLINT " & vbCrLf & _
                " 	) " & vbCrLf & _
                " AS  " & vbCrLf & _
                " Declare @strSql nvarchar(4000) " & vbCrLf & _
                " SET NOCOUNT ON; " & vbCrLf & _
                " BEGIN TRY " & vbCrLf & _
                " 	BEGIN " & vbCrLf & _
                " 				set @strSql='SELECT  c.Code AS CustomerCode, c.Name, c.ShortName, c.BirthDate, c.Sex,  " & vbCrLf & _
                " 							CASE WHEN c.Basetype = 1 THEN '' Individual '' WHEN c.Basetype = 2 THEN '' NRI '' WHEN c.Basetype = 3 THEN '' Business House '' WHEN c.Basetype = 4 " & vbCrLf & _
                " 							THEN '' Trust '' WHEN c.BaseType = 5 THEN '' High Net Worth Individual '' END AS custbasetype, c1.Description AS custtype, c.BaseType,  " & vbCrLf & _
                " 							c.BaseType AS Expr1, c.ResAddress1, c.ResAddress2, c.ResCity, c.ResPhone1, c.ResPhone2, adi.FatherName, adi.PlaceOfBrith, adi.EmployerName,  " & vbCrLf & _
                " 							adi.EmployerPosition, adi.EmployerAdd1, adi.EmployerAdd2, adi.EmployerAdd3, adi.EmployerContactNo, adi.RelatedtoBankStaff, adi.StaffName,  " & vbCrLf & _
                " 							adi.PanNoChangeTinNo, adi.PrniciplePlaceOfOper, adi.DocReceOfArticleifIncor, adi.NatureOfBusiness, adi.OwnerOfBusiness, adi.OwnerShipType,  " & vbCrLf & _
                " 							adi.BoardResoluAuthoOpenOfAc, adi.LetterofRefeNoofMini, adi.AuthoAgencyType, adi.AuthoAgencyDate, adi.AuthoAgencyNo, U.AlphaCode AS Opr,  " & vbCrLf & _
                " 							U1.AlphaCode AS Sup,c.branchcode " & vbCrLf & _
                " 							FROM         Customer AS c LEFT OUTER JOIN " & vbCrLf & _
                " 							CustAdditionalInfo AS adi ON c.Code = adi.Code INNER JOIN " & vbCrLf & _
                " 							CustomerTypeControl AS c1 ON c.CustomerType = c1.CustomerType LEFT OUTER JOIN " & vbCrLf & _
                " 							Users AS U1 ON c.Supervisor = U1.code LEFT OUTER JOIN " & vbCrLf & _
                " 							Users AS U ON c.Operator = U.Code where ISNULL(c.Status, 0) <> 9 and C.opendate=''' + convert(varchar(10),@WORKINGDATE,101) + ''' ' " & vbCrLf & _
                " 					if @TOBranchCode <> 9999  " & vbCrLf & _
                " 						Begin " & vbCrLf & _
                " 							set @strSql = @strSql + ' and c.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                " 						end " & vbCrLf & _
                " 					set @strSql = @strSql + ' ORDER BY c.branchcode,c.code' " & vbCrLf & _
                " 					Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                " 		END " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	Return 1 " & vbCrLf & _
                " END TRY " & vbCrLf & _
                " BEGIN CATCH " & vbCrLf & _
                " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                " 	DECLARE @ErrorState INT; " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	SELECT  " & vbCrLf & _
                "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                " 	Return 0 " & vbCrLf & _
                " END CATCH " & vbCrLf)
            End If

            ' One ExecuteQuery call serves both branches, because both append into the same
            ' StringBuilder. The Replace strips the vbCrLf markers of the T-SQL text and finds
            ' none in the Oracle text.
            Me.ExecuteQuery(str.ToString.Replace(vbCrLf, ""), True, 180)
            ' True is returned only after the create statement ran. The catch turns any exception
            ' into False.
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Builds VSTL_REPEXCPCUSTLNKACHVNPA, which lists NPA-flagged customers whose NPA date equals
    ''' the working date, one row per linked account. Parameters are branch code, working date and
    ''' to-branch, plus the cursor on Oracle.
    ''' </summary>
    Public Function CreateCustLnkACHGNPAStoredProc() As Boolean
        Try
            Dim strSql As String
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' All joins here are implicit inner joins. A customer appears only if it has
                ' accounts whose type matches on both code and currency, an accountMaster row, and
                ' both CorrectionOpr and CorrectionSpr codes present in Users. Accounts with
                ' status 9 are excluded, and NULL counts as 0. There are no line breaks in this
                ' text, so fragments rely on their own spaces.
                strSql = "CREATE OR REPLACE PROCEDURE VSTL_REPEXCPCUSTLNKACHVNPA " & _
                        " (P_BranchCode IN Number , " & _
                        " P_WorkingDate IN Date , " & _
                        "P_TOBranchCode IN Number, io_CV1 IN OUT SYS_REFCURSOR  ) " & _
                        "AS " & _
                        " v_strSql    VARCHAR (8000); " & _
                        " v_err_code   NUMBER; " & _
                        " v_err_msg    VARCHAR2 (200); " & _
                        " BEGIN " & _
                        " BEGIN" & _
                        " v_strSql  :=  'select a.branchcode,a.code as Custno,a.Name,b.acno,a.npadate,op.alphacode " & _
                        "  as OPR,sp.alphacode as SPR,  c.CLearBalance,at.AlphaCode,at.currencyCode  " & _
                        " from customer a,accounts b,users op,users sp,accountMaster c,AccountType at  " & _
                        "  Where a.Code = b.CustomerNumber and at.code = b.Actype and   " & _
                        " at.CurrencyCode = b.CurrencyCode And a.CorrectionOpr = op.Code And   " & _
                        " a.CorrectionSpr = sp.Code and b.acno=c.acno  and a.isnpa=1 and  " & _
                        " nvl(b.status,0)<>9 and a.npadate=''' || TO_CHAR(P_WORKINGDATE, 'dd-MON-yyyy') || ''' '; " & _
                        "  If P_TOBranchCode <> 9999 Then " & _
                        " v_strSql  :=  v_strSql || ' and a.branchcode between ' || P_BranchCode || ' and  ' || P_TOBranchCode || ' '; " & _
                        " END IF; " & _
                        " v_strSql  :=  v_strSql || ' ORDER BY a.branchcode,at.AlphaCode,a.code,b.acno'; " & _
                        "  OPEN io_CV1 FOR v_strSql; " & _
                        " Exception " & _
                        " WHEN OTHERS " & _
                        " THEN " & _
                        " v_err_code := SQLCODE; " & _
                        " v_err_msg := SUBSTR (SQLERRM, 1, 200); " & _
                        " RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & _
                        " END; " & _
                        " END; "

            ElseIf Me.DBType = DataBaseTypeEnum.SQLServer Then

                ' This drop runs only when DBType is SQL Server, because this method uses ElseIf
                ' rather than Else.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPCUSTLNKACHVNPA") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPCUSTLNKACHVNPA")
                End If

                ' T-SQL version with the same joins and filters, date style 101 and str(x,4)
                ' branch text. Rows are ordered by branch, account-type alpha code, customer and
                ' account. It returns 1 on success, or 0 after re-raising the error.
                strSql = " Create PROCEDURE [dbo].[VSTL_REPEXCPCUSTLNKACHVNPA] " & vbCrLf & _
                " ( " & vbCrLf & _
                " 	@BranchCode SMALLINT, " & vbCrLf & _
                " 	@WorkingDate DATETIME , " & vbCrLf & _
                "     @TOBranchCode	SMALLINT    " & vbCrLf & _
                " 	) " & vbCrLf & _
                " AS  " & vbCrLf & _
                " Declare @strSql nvarchar(4000) " & vbCrLf & _
                " SET NOCOUNT ON; " & vbCrLf & _
                " BEGIN TRY " & vbCrLf & _
                " 	BEGIN " & vbCrLf & _
                " 			SET @strSql='select a.branchcode,a.code as Custno,a.Name,b.acno,a.npadate,op.alphacode  " & vbCrLf & _
                " 					as OPR,sp.alphacode as SPR,  c.CLearBalance,at.AlphaCode,at.currencyCode  " & vbCrLf & _
                " 					from customer a,accounts b,users op,users sp,accountMaster c,AccountType at  " & vbCrLf & _
                " 					Where a.Code = b.CustomerNumber and at.code = b.Actype and  " & vbCrLf & _
                " 					at.CurrencyCode = b.CurrencyCode And a.CorrectionOpr = op.Code And  " & vbCrLf & _
                " 					a.CorrectionSpr = sp.Code and b.acno=c.acno  and a.isnpa=1 and " & vbCrLf & _
                " 					IsNull(b.status,0)<>9 and a.npadate=''' + convert(varchar(10),@WORKINGDATE,101) + ''' ' " & vbCrLf & _
                " 						if @TOBranchCode <> 9999  " & vbCrLf & _
                " 						Begin " & vbCrLf & _
                " 							set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' ' " & vbCrLf & _
                " 						end " & vbCrLf & _
                " 					set @strSql = @strSql + ' ORDER BY a.branchcode,at.AlphaCode,a.code,b.acno' " & vbCrLf & _
                " 					Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                " 		END " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	Return 1 " & vbCrLf & _
                " END TRY " & vbCrLf & _
                " BEGIN CATCH " & vbCrLf & _
                " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                " 	DECLARE @ErrorState INT; " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	SELECT  " & vbCrLf & _
                "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                " 	Return 0 " & vbCrLf & _
                " END CATCH " & vbCrLf

            End If

            ' For a DBType that is neither Oracle nor SQL Server, strSql is still Nothing here, so
            ' the Replace call throws and the method returns False without running anything.
            ExecuteQuery(strSql.Replace(vbCrLf, ""), True, 180)

            ' Reaching this line means the create statement for the matching database ran without
            ' an exception.
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Builds VSTL_REPEXCPMINBALNOTMANTWDT, which lists accounts with daily transactions whose
    ''' balance is below their minimum balance limit. It takes no date. Instead, a condition text
    ''' p_CondParam is inserted into the SQL, followed by the branch range and the cursor on Oracle.
    ''' </summary>
    Public Function CreateMinBalNotMntStoredProc() As Boolean
        Try
            Dim strTempProc As String
            If Me.DBType = DataBaseTypeEnum.Oracle Then
                ' DISTINCT collapses the one row per daily transaction into one row per account.
                ' The WHERE tests on t, a, m and ab reject the NULL rows from the outer joins, so
                ' only fully matched accounts remain. Kept rows need base type 2 or 3, a
                ' transaction status of 0, authorised set to 1, a transaction type below 26, an
                ' account status other than 9, a nonzero charge-received account, and
                ' chargeminbalance B or O. The comparison adds draftclg, but the Balance column
                ' does not. With clear 500, pending 100, draft 50, interest 0 and limit 700, the
                ' 650 total is below 700, so the account is listed showing Balance 600.
                ' p_CondParam is placed after the closing parenthesis as raw SQL text, so it must
                ' be empty or a fragment that starts with a connective such as and. Here the
                ' EXCEPTION handler belongs to the outer block, after the inner block's END.
                strTempProc = " Create Or Replace PROCEDURE VSTL_REPEXCPMINBALNOTMANTWDT  (  " & _
                            "		p_CondParam IN VARCHAR, " & _
                            "       p_BranchCode  IN NUMBER, " & _
                            "         p_TOBranchCode IN  NUMBER, " & _
                            "      io_CV1 IN OUT SYS_REFCURSOR  )  " & _
                            "AS  " & _
                            " v_strSql varchar(2000); " & _
                            " v_err_msg    VARCHAR2 (200); " & _
                            " v_err_code   NUMBER; " & _
                            " BEGIN " & _
                            " 	BEGIN " & _
                            " 		v_strSql := 'Select  distinct a.branchcode,a.Customernumber,a.acno,a.name as PartyName, " & _
                            " 		m.withballimit as MinBal,(NVL(m.clearbalance,0)+ NVL(m.pendingclg,0) + " & _
                            " 		NVL(m.accumulatedint,0)) as Balance,  t.AlphaCode,t.CurrencyCode " & _
                            " 		from dailytransactions d left outer join accountmaster m  on " & _
                            " 		d.acno = m.acno left outer join accounts a on m.acno = a.acno  " & _
                            " 		left outer join accounttype t on a.actype = t.code and a.currencycode=t.currencycode " & _
                            " 		left outer join accounttypebranchparameters ab on a.actype = ab.code and a.branchcode = ab.branchcode and a.currencycode = ab.currencycode  " & _
                            " 		where t.basetype > 1  and t.basetype < 4 and NVL(d.status,0) = 0 and " & _
                            " 		d.authorised = 1 and d.type < 26 and NVL(a.status,0) <> 9  and " & _
                            " 		NVL(t.chargereceivedaccount, 0) <> 0 and (NVL(m.clearbalance, 0)  " & _
                            " 		+ NVL(m.pendingclg, 0) + NVL(m.draftclg, 0) + NVL(m.accumulatedint,0))  " & _
                            " 		< NVL(m.withballimit, 0)  and (ab.chargeminbalance = ''B'' or ab.chargeminbalance = ''O'') ' || p_CondParam || ' '; " & _
                            " 		IF p_TOBranchCode <> 9999 THEN " & _
                            "           v_strSql := v_strSql || ' and a.branchcode between ' || p_BranchCode || ' and  ' || p_TOBranchCode || ' ';       " & _
                            " END IF;       " & _
                            " v_strSql := v_strSql || ' ORDER BY a.branchcode, a.acno';      " & _
                            " open io_CV1 For v_strSql;   " & _
                            " 		END; " & _
                            " EXCEPTION   " & _
                            " WHEN OTHERS " & _
                            " 	THEN " & _
                            " 	v_err_code := SQLCODE;   " & _
                            " v_err_msg := SUBSTR (SQLERRM, 1, 200);   " & _
                            " RAISE_APPLICATION_ERROR (-20000, v_err_msg); " & _
                            " END; "
            Else
                ' On SQL Server the existing procedure is removed first, because the text below
                ' uses CREATE.
                If Me.CheckStoredProcedureExists("VSTL_REPEXCPMINBALNOTMANTWDT") Then
                    Me.DropStoredProcedure("VSTL_REPEXCPMINBALNOTMANTWDT")
                End If



                ' T-SQL version with the same filters, using ISNULL in place of NVL. @CondParam is
                ' limited to 500 characters and is concatenated into @strSql as SQL text before
                ' the optional branch range, which is skipped when the to-branch is 9999. Rows are
                ' ordered by branch and account and returned through sp_executesql. The procedure
                ' returns 1 on success, or 0 after re-raising the error.
                strTempProc = " Create PROCEDURE [dbo].[VSTL_REPEXCPMINBALNOTMANTWDT] " & vbCrLf & _
                " ( " & vbCrLf & _
                " 		@CondParam Varchar(500), " & vbCrLf & _
                "         @BranchCode	smallint,   " & vbCrLf & _
                "         @TOBranchCode	smallint	     " & vbCrLf & _
                " ) " & vbCrLf & _
                " AS  " & vbCrLf & _
                " Declare @strSql nvarchar(4000) " & vbCrLf & _
                " SET NOCOUNT ON; " & vbCrLf & _
                " BEGIN TRY " & vbCrLf & _
                " 	BEGIN " & vbCrLf & _
                " 				set @strSql='Select  distinct a.branchcode,a.Customernumber,a.acno,a.name as PartyName,  " & vbCrLf & _
                " 							m.withballimit as MinBal,(isnull(m.clearbalance,0)+ IsNull(m.pendingclg,0) + " & vbCrLf & _
                " 							IsNull(m.accumulatedint,0)) as Balance,  t.AlphaCode,t.CurrencyCode  " & vbCrLf & _
                " 							from dailytransactions d left outer join accountmaster m  on  " & vbCrLf & _
                " 							d.acno = m.acno left outer join accounts a on m.acno = a.acno  " & vbCrLf & _
                " 							left outer join accounttype t on a.actype = t.code and  a.currencycode=t.currencycode " & vbCrLf & _
                " 							left outer join accounttypebranchparameters ab on a.actype = ab.code  " & vbCrLf & _
                " 							and a.branchcode = ab.branchcode and a.currencycode = ab.currencycode  " & vbCrLf & _
                " 							where t.basetype > 1  and t.basetype < 4 and IsNull(d.status,0) = 0 and  " & vbCrLf & _
                " 							d.authorised = 1 and d.type < 26 and isNull(a.status,0) <> 9  and " & vbCrLf & _
                " 							isnull(t.chargereceivedaccount, 0) <> 0 and (isnull(m.clearbalance, 0)  " & vbCrLf & _
                " 							+ isnull(m.pendingclg, 0) + isnull(m.draftclg, 0) + isnull(m.accumulatedint, 0)) " & vbCrLf & _
                " 							< isnull(m.withballimit, 0)  and (ab.chargeminbalance = ''B'' or ab.chargeminbalance = ''O'') ' + @CondParam + ' ' " & vbCrLf & _
                "    if @TOBranchCode <> 9999   " & vbCrLf & _
                "     Begin " & vbCrLf & _
                "         set @strSql = @strSql + ' and a.branchcode between ' + str(@BranchCode,4) + ' and  ' + str(@TOBranchCode,4) + ' '" & vbCrLf & _
                "     end " & vbCrLf & _
                " 					set @strSql = @strSql + ' ORDER BY a.branchcode, a.acno' " & vbCrLf & _
                " 					Execute SP_ExecuteSQL @strSql " & vbCrLf & _
                " 	END " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	Return 1 " & vbCrLf & _
                " END TRY " & vbCrLf & _
                " BEGIN CATCH " & vbCrLf & _
                " 	DECLARE @ErrorMessage NVARCHAR(4000); " & vbCrLf & _
                " 	DECLARE @ErrorSeverity INT; " & vbCrLf & _
                " 	DECLARE @ErrorState INT; " & vbCrLf & _
                " 	SET NOCOUNT OFF; " & vbCrLf & _
                " 	SELECT  " & vbCrLf & _
                "     @ErrorMessage = ERROR_MESSAGE(), " & vbCrLf & _
                "     @ErrorSeverity = ERROR_SEVERITY(), " & vbCrLf & _
                "     @ErrorState = ERROR_STATE(); " & vbCrLf & _
                " 	RAISERROR(@ErrorMessage,@ErrorSeverity,@ErrorState) " & vbCrLf & _
                " 	Return 0 " & vbCrLf & _
                " END CATCH " & vbCrLf

            End If

            ' Strips the vbCrLf markers, which occur only in the T-SQL text, and runs the create
            ' statement. Any exception is turned into False below.
            ExecuteQuery(strTempProc.Replace(vbCrLf, ""), True, 180)
            Return True

        Catch Ex As Exception
            Return False
        End Try

    End Function

End Class
