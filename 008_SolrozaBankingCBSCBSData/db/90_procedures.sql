-- Stored procedures that the data layer (008 d*.vb, DataCommon*.vb) calls and that no code creates.
-- Parameters, result columns and RETURN values as the callers pass and read them; tables as the
-- callers' other SQL names them. Plain T-SQL; batches are split on lines holding just GO.

-- Scroll and batch numbers for the posting procedures (vstlProc_DailyTransInsert,
-- lanvovexProc_DailyTransInsertNew): Exec @n = dbo.GetNextRunningNumber <code>. The codes are the
-- positions of the RunningNumbers names in dRunningNumbers: 4 transfer, 5/6 Cr/Dr clearing,
-- 7/8 Cr/Dr cash, 10 TD batch. Adds one to Value and returns it; a missing row starts at 1.
CREATE PROCEDURE GetNextRunningNumber @Code int
AS
BEGIN
  DECLARE @Name varchar(50), @Value numeric(18,0)
  SELECT @Name = CASE @Code WHEN 1 THEN 'LOGINHISTORY' WHEN 2 THEN 'VOUCHERNUMBER' WHEN 3 THEN 'CUSTOMERNUMBER'
    WHEN 4 THEN 'TRANSFERBATCH' WHEN 5 THEN 'CRCLGSCROLL' WHEN 6 THEN 'DRCLGSCROLL' WHEN 7 THEN 'CRCASHSCROLL'
    WHEN 8 THEN 'DRCASHSCROLL' WHEN 9 THEN 'CORRECTIONBATCH' WHEN 10 THEN 'TDBATCHNUMBER' END
  IF @Name IS NULL
    RETURN 0
  UPDATE RunningNumbers SET Value = ISNULL(Value, 0) + 1 WHERE UPPER(RTRIM(LTRIM(Name))) = @Name
  IF @@ROWCOUNT = 0
    INSERT INTO RunningNumbers (Name, Value) VALUES (@Name, 1)
  SELECT @Value = Value FROM RunningNumbers WHERE UPPER(RTRIM(LTRIM(Name))) = @Name
  RETURN @Value
END
GO

-- dClearingTransactions.GetNextClgAutoBySP reads the next clearing Auto of a branch and date from
-- the RETURN value (@ReturnValue).
CREATE PROCEDURE VSTL_GetNextClearingAuto @BranchCode int, @TrnDate datetime
AS
BEGIN
  DECLARE @Auto int
  SELECT @Auto = ISNULL(MAX(Auto), 0) + 1 FROM ClearingTransactions WHERE BranchCode = @BranchCode AND TrnDate = @TrnDate
  RETURN @Auto
END
GO

-- dFriTrans.DayEndDateCheckProcess: no parameters, nothing read back; an error stops the caller.
-- The day-end date is the bank's working date; no branch may be past it.
CREATE PROCEDURE spDayEndDateCheck
AS
BEGIN
  DECLARE @WorkingDate datetime
  SELECT TOP 1 @WorkingDate = WorkingDate FROM BankParameters
  IF @WorkingDate IS NULL
  BEGIN
    RAISERROR('Bank working date is not set', 16, 1)
    RETURN 1
  END
  IF EXISTS (SELECT 1 FROM BranchMaster WHERE WorkingDate > @WorkingDate)
  BEGIN
    RAISERROR('A branch working date is past the bank working date', 16, 1)
    RETURN 1
  END
  RETURN 0
END
GO

-- dTerminals.CountTotalTerminals reads the count from the output parameter after the return value.
CREATE PROCEDURE CountTotalTerminals @TotalTerminals smallint OUTPUT
AS
BEGIN
  SELECT @TotalTerminals = COUNT(Code) FROM Terminals
  RETURN 0
END
GO

-- dCities.GetList: option byCode (19) gives codes by code, any other codes and names by name.
CREATE PROCEDURE City_GetList @Option tinyint
AS
BEGIN
  IF @Option = 19
    SELECT Code FROM Cities ORDER BY Code
  ELSE
    SELECT Code, LTRIM(RTRIM(Name)) AS Name FROM Cities ORDER BY Name
END
GO

-- dStates.GetList: option Code (8) gives codes by code, any other codes and names by name.
CREATE PROCEDURE State_GetList @Option tinyint
AS
BEGIN
  IF @Option = 8
    SELECT Code FROM States ORDER BY Code
  ELSE
    SELECT Code, LTRIM(RTRIM(Name)) AS Name FROM States ORDER BY Name
END
GO

-- dRegions.GetList: option mIntegerList (32) gives codes by code, any other codes and names by name.
CREATE PROCEDURE Region_GetList @Option smallint
AS
BEGIN
  IF @Option = 32
    SELECT Code FROM Regions ORDER BY Code
  ELSE
    SELECT Code, LTRIM(RTRIM(Name)) AS Name FROM Regions ORDER BY Name
END
GO

-- dAccounts.GetList / dNewAccounts.GetList: options mlstWithRights (11) and ListCodeAndAcNoOnly
-- (25) give BranchCode and Acno, any other also Name. BrCode 0 means all branches, AcBaseType 0
-- every base type above 1.
CREATE PROCEDURE Account_GetList @Option tinyint, @BrCode int, @AcBaseType int
AS
BEGIN
  IF @Option = 11 OR @Option = 25
    SELECT BranchCode, Acno FROM Accounts
    WHERE (@BrCode = 0 OR BranchCode = @BrCode)
      AND ((@AcBaseType = 0 AND BaseType > 1) OR BaseType = @AcBaseType)
    ORDER BY Acno
  ELSE
    SELECT BranchCode, Acno, Name FROM Accounts
    WHERE (@BrCode = 0 OR BranchCode = @BrCode)
      AND ((@AcBaseType = 0 AND BaseType > 1) OR BaseType = @AcBaseType)
    ORDER BY Acno
END
GO

-- dCustomer.GetList: option List_By_CustomerCode (20) gives codes, any other codes and names,
-- names starting with NamePattern (any case) when one is given. BrCode 0 means all branches.
CREATE PROCEDURE Customer_GetList @Option tinyint, @BrCode int, @NamePattern varchar(10)
AS
BEGIN
  IF @Option = 20
    SELECT Code FROM Customer WHERE (@BrCode = 0 OR BranchCode = @BrCode) ORDER BY Code
  ELSE
    SELECT Code, RTRIM(Name) AS Name FROM Customer
    WHERE (@BrCode = 0 OR BranchCode = @BrCode)
      AND (ISNULL(@NamePattern, '') = '' OR UPPER(Name) LIKE UPPER(@NamePattern) + '%')
    ORDER BY Name
END
GO

-- dFriTrans.GetFxSalesRate: the cost rate of selling PAmount of a currency at a branch. The
-- purchases with a balance are used in the order dFriTrans.GetRealisedGainLoss matches sales:
-- the branch's own purchases (dated up to the sale when AdjBoxBalOnDaily is set) by Auto, then
-- box-balance purchases of any branch by Auto. PRate comes back as their weighted rate (kept as
-- passed when there is none); the result lists the purchases used and the amount taken from each.
CREATE PROCEDURE SP_FxPolicy @PAmount float, @PBranchCode smallint, @PCurrencyCode varchar(20),
  @PTrnDate datetime, @PRate float OUTPUT
AS
BEGIN
  DECLARE @Adj smallint, @Used float, @Cost float
  SELECT TOP 1 @Adj = ISNULL(AdjBoxBalOnDaily, 0) FROM FxPolicyParameter
  SELECT @Adj = ISNULL(@Adj, 0)
  SELECT t.Auto, t.TrnDate, t.BranchCode, t.CurrencyCode, t.Rate, t.BalAmount, t.IsBoxBalance,
    CASE WHEN t.CumAmount <= @PAmount THEN t.BalAmount ELSE @PAmount - (t.CumAmount - t.BalAmount) END AS UsedAmount
  INTO #FxPolicyUsed
  FROM (SELECT q.Auto, q.TrnDate, q.BranchCode, q.CurrencyCode, q.Rate, q.BalAmount, q.IsBoxBalance,
          (SELECT SUM(r.BalAmount) FROM CurrencyPurchase r
           WHERE r.CurrencyCode = @PCurrencyCode AND r.BalAmount > 0
             AND ((r.IsBoxBalance = 0 AND r.BranchCode = @PBranchCode AND (@Adj = 0 OR r.TrnDate <= @PTrnDate)) OR r.IsBoxBalance = 1)
             AND (r.IsBoxBalance < q.IsBoxBalance OR (r.IsBoxBalance = q.IsBoxBalance AND r.Auto <= q.Auto))) AS CumAmount
        FROM CurrencyPurchase q
        WHERE q.CurrencyCode = @PCurrencyCode AND q.BalAmount > 0
          AND ((q.IsBoxBalance = 0 AND q.BranchCode = @PBranchCode AND (@Adj = 0 OR q.TrnDate <= @PTrnDate)) OR q.IsBoxBalance = 1)) t
  WHERE t.CumAmount - t.BalAmount < @PAmount
  SELECT @Used = SUM(UsedAmount), @Cost = SUM(UsedAmount * Rate) FROM #FxPolicyUsed
  IF ISNULL(@Used, 0) > 0
    SELECT @PRate = ROUND(@Cost / @Used, 4)
  SELECT Auto, TrnDate, BranchCode, CurrencyCode, Rate, BalAmount, UsedAmount FROM #FxPolicyUsed ORDER BY IsBoxBalance, Auto
  DROP TABLE #FxPolicyUsed
  RETURN 0
END
GO

-- Average balance report (clsReport5.GetAverageBalRep) and the cash-credit register
-- (clsReport4.GetCreditCashReg, one account a call): fills the table named @TmpTableName with
-- the accounts of numbers @FromAcno..@ToAcno in currency @BaseCurrency at branch @Branchcode (base
-- type @Basetype, 0 any), one row each. The callers band and read avgbalance, the average of the
-- account's closing balances over the days @FromDate..@ToDate; grpid starts at 0 and grpdescr
-- empty for the bands the report sets. A day's closing balance is that of the account's last
-- Balances row up to the day, before its first row the first row's opening balance, and with no
-- rows at all the clear balance; openingbalance is the closing balance of the day before @FromDate.
CREATE PROCEDURE vstlspCalc_Avg_Bal @FromAcno numeric(18,0), @ToAcno numeric(18,0), @FromDate datetime,
  @ToDate datetime, @BaseCurrency varchar(10), @TmpTableName varchar(100), @Branchcode int, @Basetype int
AS
BEGIN
  DECLARE @Day datetime, @Days int, @Sql varchar(1000)
  CREATE TABLE #AvgBalDays (BalDate datetime)
  SELECT @Day = DATEADD(d, -1, @FromDate)
  WHILE @Day <= @ToDate
  BEGIN
    INSERT INTO #AvgBalDays (BalDate) VALUES (@Day)
    SELECT @Day = DATEADD(d, 1, @Day)
  END
  SELECT @Days = DATEDIFF(d, @FromDate, @ToDate) + 1
  SELECT a.Acno, d.BalDate,
    ISNULL((SELECT TOP 1 b.ClosingBalance FROM Balances b WHERE b.Acno = a.Acno AND b.TrnDate <= d.BalDate ORDER BY b.TrnDate DESC),
      ISNULL((SELECT TOP 1 b.OpeningBalance FROM Balances b WHERE b.Acno = a.Acno AND b.TrnDate > d.BalDate ORDER BY b.TrnDate),
        ISNULL(m.ClearBalance, 0))) AS DayBalance
  INTO #AvgBalDayBal
  FROM Accounts a INNER JOIN AccountMaster m ON m.Acno = a.Acno, #AvgBalDays d
  WHERE a.Acno BETWEEN @FromAcno AND @ToAcno AND a.CurrencyCode = @BaseCurrency AND a.BranchCode = @Branchcode
    AND (@Basetype = 0 OR a.BaseType = @Basetype)
  CREATE TABLE #AvgBal (alphacode varchar(10), branchcode int, acno numeric(18,0), customernumber int,
    name varchar(100), currencycode varchar(10), openingbalance money, clearbalance money, avgbalance money,
    grpid int, grpdescr varchar(100))
  INSERT INTO #AvgBal (alphacode, branchcode, acno, customernumber, name, currencycode, openingbalance,
    clearbalance, avgbalance, grpid, grpdescr)
  SELECT br.AlphaCode, a.BranchCode, a.Acno, a.CustomerNumber, a.Name, a.CurrencyCode,
    (SELECT o.DayBalance FROM #AvgBalDayBal o WHERE o.Acno = a.Acno AND o.BalDate < @FromDate),
    ISNULL(m.ClearBalance, 0),
    ROUND((SELECT SUM(s.DayBalance) FROM #AvgBalDayBal s WHERE s.Acno = a.Acno AND s.BalDate >= @FromDate) / @Days, 2),
    0, ''
  FROM Accounts a INNER JOIN AccountMaster m ON m.Acno = a.Acno
    LEFT OUTER JOIN BranchMaster br ON br.Code = a.BranchCode
  WHERE a.Acno BETWEEN @FromAcno AND @ToAcno AND a.CurrencyCode = @BaseCurrency AND a.BranchCode = @Branchcode
    AND (@Basetype = 0 OR a.BaseType = @Basetype)
  SELECT @Sql = 'SELECT * INTO ' + @TmpTableName + ' FROM #AvgBal'
  EXEC(@Sql)
  DROP TABLE #AvgBalDayBal
  DROP TABLE #AvgBalDays
  DROP TABLE #AvgBal
  RETURN 0
END
GO
