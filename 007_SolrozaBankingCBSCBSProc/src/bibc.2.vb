' Copies the first row of the rsMain data table into this class's properties, one column at a
' time, and substitutes a default wherever a column holds a database null. Numeric fields fall
' back to 0 and text fields to an empty string. Date fields keep DBNull.Value, so an absent date
' can still be told apart from a real one. Only row 0 is read, so rsMain must already hold at
' least one row before FillProperties runs. Any exception, such as a missing column or an empty
' table, goes to basGen.LANVOVEXError with the method name and g_modName, and what that call
' returns is thrown.
Imports iCBSBusiness.Functions.basGeneral
Imports iCBSBusiness.CommonFunctions
Imports iCBSData.DataCommon
Imports System.Security.Cryptography
Imports iCBSEnums.EnumCommon
Imports iCBSEnums.CommonEnums
Imports Solroza.Banking.CBS.CBSProc.CBSError
Partial Public Class bibc
    Inherits BusinessCommon


#Region "Procedure to be called during the creation of instance"


  
    ''' <summary>
    ''' Maps each column of rsMain row 0 onto the property of the same or similar name. Every column
    ''' read here must exist in the table, except LcNo, which is checked first. An absent column or
    ''' a table with no rows makes the indexer throw, and the Catch below turns that into the
    ''' module's error. The method has no return value; its result is the set of properties it
    ''' assigns, so it must run after rsMain is loaded and before those properties are read.
    ''' </summary>
    Private Sub FillProperties()
        Try
            With rsMain
                ' IIf is an ordinary function, so both of its value arguments are evaluated before
                ' the test is applied, and the row value is read even when it is null. That read
                ' is harmless because reading a DBNull cell does not throw. The Object result is
                ' then converted to the property's type on assignment, so for example a null
                ' branchcode gives BranchCode = 0.
                BranchCode = IIf(IsDBNull(.Rows(0)("branchcode")), 0, .Rows(0)("branchcode"))
                ibctype = IIf(IsDBNull(.Rows(0)("ibctype")), 0, .Rows(0)("ibctype"))
                ibcyear = IIf(IsDBNull(.Rows(0)("ibcyear")), 0, .Rows(0)("ibcyear"))
                ibcnumber = IIf(IsDBNull(.Rows(0)("ibcnumber")), 0, .Rows(0)("ibcnumber"))
                ' Dates fall back to DBNull.Value instead of a sentinel date, so code that reads
                ' ibcdate, BillDate, DueDate and the other dates must test for DBNull before
                ' treating them as dates.
                ibcdate = IIf(IsDBNull(.Rows(0)("ibcdate")), DBNull.Value, .Rows(0)("ibcdate"))
                Acno = IIf(IsDBNull(.Rows(0)("acno")), 0, .Rows(0)("acno"))
                ' Text columns fall back to an empty string, so a null party name and a blank one
                ' look the same after loading.
                PartyName = IIf(IsDBNull(.Rows(0)("partyname")), "", .Rows(0)("partyname"))
                billnumber = IIf(IsDBNull(.Rows(0)("billnumber")), "", .Rows(0)("billnumber"))
                BillDate = IIf(IsDBNull(.Rows(0)("billdate")), DBNull.Value, .Rows(0)("billdate"))
                lrnumber = IIf(IsDBNull(.Rows(0)("lrnumber")), "", .Rows(0)("lrnumber"))
                lrdate = IIf(IsDBNull(.Rows(0)("lrdate")), DBNull.Value, .Rows(0)("lrdate"))
                goodsdetail = IIf(IsDBNull(.Rows(0)("goodsdetail")), "", .Rows(0)("goodsdetail"))
                goodsvalue = IIf(IsDBNull(.Rows(0)("goodsvalue")), 0, .Rows(0)("goodsvalue"))
                ' The hundy text falls back to an empty string while its date on the next line
                ' stays DBNull.Value, so the two can be null independently.
                hundy = IIf(IsDBNull(.Rows(0)("hundy")), "", .Rows(0)("hundy"))
                hundydate = IIf(IsDBNull(.Rows(0)("hundydate")), DBNull.Value, .Rows(0)("hundydate"))
                acceptorcode = IIf(IsDBNull(.Rows(0)("acceptorcode")), "", .Rows(0)("acceptorcode"))
                acceptorname = IIf(IsDBNull(.Rows(0)("acceptorname")), "", .Rows(0)("acceptorname"))
                acceptoraddress1 = IIf(IsDBNull(.Rows(0)("acceptoraddress1")), "", .Rows(0)("acceptoraddress1"))
                acceptoraddress2 = IIf(IsDBNull(.Rows(0)("acceptoraddress2")), "", .Rows(0)("acceptoraddress2"))
                acceptoraddress3 = IIf(IsDBNull(.Rows(0)("acceptoraddress3")), "", .Rows(0)("acceptoraddress3"))
                transportname = IIf(IsDBNull(.Rows(0)("transportname")), "", .Rows(0)("transportname"))
                DueDate = IIf(IsDBNull(.Rows(0)("duedate")), DBNull.Value, .Rows(0)("duedate"))
                CreditDate = IIf(IsDBNull(.Rows(0)("creditdate")), DBNull.Value, .Rows(0)("creditdate"))
                ' The drawee bank and branch codes are numeric and default to 0, while the drawee
                ' bank and branch names are text and default to an empty string.
                draweebankcode = IIf(IsDBNull(.Rows(0)("draweebankcode")), 0, .Rows(0)("draweebankcode"))
                draweebranchname = IIf(IsDBNull(.Rows(0)("draweebranchname")), "", .Rows(0)("draweebranchname"))
                draweebranchcode = IIf(IsDBNull(.Rows(0)("draweebranchcode")), 0, .Rows(0)("draweebranchcode"))
                DraweebankName = IIf(IsDBNull(.Rows(0)("draweebankname")), "", .Rows(0)("draweebankname"))
                frombank = IIf(IsDBNull(.Rows(0)("frombank")), 0, .Rows(0)("frombank"))
                sbassbank = IIf(IsDBNull(.Rows(0)("sbassbank")), "", .Rows(0)("sbassbank"))
                sbassbranch = IIf(IsDBNull(.Rows(0)("sbassbranch")), "", .Rows(0)("sbassbranch"))
                fromname = IIf(IsDBNull(.Rows(0)("fromname")), "", .Rows(0)("fromname"))
                fromaddress1 = IIf(IsDBNull(.Rows(0)("fromaddress1")), "", .Rows(0)("fromaddress1"))
                fromaddress2 = IIf(IsDBNull(.Rows(0)("fromaddress2")), "", .Rows(0)("fromaddress2"))
                fromaddress3 = IIf(IsDBNull(.Rows(0)("fromaddress3")), "", .Rows(0)("fromaddress3"))
                fromcity = IIf(IsDBNull(.Rows(0)("fromcity")), 0, .Rows(0)("fromcity"))
                frompincode = IIf(IsDBNull(.Rows(0)("frompincode")), 0, .Rows(0)("frompincode"))
                ' A null cheque or DD number becomes 0, so 0 means "not recorded" here, not a real
                ' instrument number.
                chqddnumber = IIf(IsDBNull(.Rows(0)("chqddnumber")), 0, .Rows(0)("chqddnumber"))
                chqddindicator = IIf(IsDBNull(.Rows(0)("chqddindicator")), 0, .Rows(0)("chqddindicator"))
                chqddamount = IIf(IsDBNull(.Rows(0)("chqddamount")), 0, .Rows(0)("chqddamount"))
                cformcharges = IIf(IsDBNull(.Rows(0)("cformcharges")), 0, .Rows(0)("cformcharges"))
                CustodyCharges = IIf(IsDBNull(.Rows(0)("custodycharges")), 0, .Rows(0)("custodycharges"))
                OtherCharges = IIf(IsDBNull(.Rows(0)("othercharges")), 0, .Rows(0)("othercharges"))
                pay = IIf(IsDBNull(.Rows(0)("pay")), "", .Rows(0)("pay"))
                Supervisor = IIf(IsDBNull(.Rows(0)("supervisor")), 0, .Rows(0)("supervisor"))
                ' The column named operator is loaded into Operator_Renamed because Operator is a
                ' reserved keyword in Visual Basic and cannot be used as a plain identifier.
                Operator_Renamed = IIf(IsDBNull(.Rows(0)("operator")), 0, .Rows(0)("operator"))
                partyremark = IIf(IsDBNull(.Rows(0)("partyremark")), "", .Rows(0)("partyremark"))
                RecDate = IIf(IsDBNull(.Rows(0)("recdate")), DBNull.Value, .Rows(0)("recdate"))
                realisedate = IIf(IsDBNull(.Rows(0)("realisedate")), DBNull.Value, .Rows(0)("realisedate"))
                recbank = IIf(IsDBNull(.Rows(0)("recbank")), 0, .Rows(0)("recbank"))
                recbranch = IIf(IsDBNull(.Rows(0)("recbranch")), 0, .Rows(0)("recbranch"))
                Favouring = IIf(IsDBNull(.Rows(0)("favouring")), "", .Rows(0)("favouring"))
                recchqdate = IIf(IsDBNull(.Rows(0)("recchqdate")), DBNull.Value, .Rows(0)("recchqdate"))
                recchqddnumber = IIf(IsDBNull(.Rows(0)("recchqddnumber")), 0, .Rows(0)("recchqddnumber"))
                recchqdddate = IIf(IsDBNull(.Rows(0)("recchqdddate")), DBNull.Value, .Rows(0)("recchqdddate"))
                reccommissionpattern = IIf(IsDBNull(.Rows(0)("reccommissionpattern")), 0, .Rows(0)("reccommissionpattern"))
                ' The commission and postage each come as a pattern, a sub-pattern and an amount.
                ' All three fall back to 0 separately, so a row can have an amount with no
                ' pattern.
                CommSubPattern = IIf(IsDBNull(.Rows(0)("CommSubPattern")), 0, .Rows(0)("CommSubPattern"))
                reccommission = IIf(IsDBNull(.Rows(0)("reccommission")), 0, .Rows(0)("reccommission"))
                recpostagepattern = IIf(IsDBNull(.Rows(0)("recpostagepattern")), 0, .Rows(0)("recpostagepattern"))
                PostageSubPattern = IIf(IsDBNull(.Rows(0)("PostageSubPattern")), 0, .Rows(0)("PostageSubPattern"))
                recpostage = IIf(IsDBNull(.Rows(0)("recpostage")), 0, .Rows(0)("recpostage"))
                Exchange = IIf(IsDBNull(.Rows(0)("exchange")), 0, .Rows(0)("exchange"))
                recadjustment = IIf(IsDBNull(.Rows(0)("recadjustment")), 0, .Rows(0)("recadjustment"))
                recamount = IIf(IsDBNull(.Rows(0)("recamount")), 0, .Rows(0)("recamount"))
                nodenumber = IIf(IsDBNull(.Rows(0)("nodenumber")), 0, .Rows(0)("nodenumber"))
                overduerate = IIf(IsDBNull(.Rows(0)("overduerate")), 0, .Rows(0)("overduerate"))
                ' Each lookup string must match the table's column name as spelled here, letter
                ' for letter. A column renamed in the table but not here makes the indexer throw
                ' and the whole load fail.
                overdueintererst = IIf(IsDBNull(.Rows(0)("overdueintererst")), 0, .Rows(0)("overdueintererst"))
                rebateamount = IIf(IsDBNull(.Rows(0)("rebateamount")), 0, .Rows(0)("rebateamount"))
                ' Unlike Supervisor, recsupervisor falls back to an empty string rather than 0, so
                ' it is not handled as the same kind of value as the other supervisor fields.
                recsupervisor = IIf(IsDBNull(.Rows(0)("recsupervisor")), "", .Rows(0)("recsupervisor"))
                recoperator = IIf(IsDBNull(.Rows(0)("recoperator")), 0, .Rows(0)("recoperator"))
                recremark = IIf(IsDBNull(.Rows(0)("recremark")), "", .Rows(0)("recremark"))
                remmittancedate = IIf(IsDBNull(.Rows(0)("remmittancedate")), DBNull.Value, .Rows(0)("remmittancedate"))
                ReturnReason = IIf(IsDBNull(.Rows(0)("returnreason")), 0, .Rows(0)("returnreason"))
                despetchdate = IIf(IsDBNull(.Rows(0)("despetchdate")), DBNull.Value, .Rows(0)("despetchdate"))
                VoucherNumber = IIf(IsDBNull(.Rows(0)("vouchernumber")), 0, .Rows(0)("vouchernumber"))
                ClearingType = IIf(IsDBNull(.Rows(0)("clearingtype")), 0, .Rows(0)("clearingtype"))
                yourreference = IIf(IsDBNull(.Rows(0)("yourreference")), "", .Rows(0)("yourreference"))
                billamount = IIf(IsDBNull(.Rows(0)("billamount")), 0, .Rows(0)("billamount"))
                condition1 = IIf(IsDBNull(.Rows(0)("condition1")), "", .Rows(0)("condition1"))
                condition2 = IIf(IsDBNull(.Rows(0)("condition2")), "", .Rows(0)("condition2"))
                condition3 = IIf(IsDBNull(.Rows(0)("condition3")), "", .Rows(0)("condition3"))
                condition4 = IIf(IsDBNull(.Rows(0)("condition4")), "", .Rows(0)("condition4"))
                condition5 = IIf(IsDBNull(.Rows(0)("condition5")), "", .Rows(0)("condition5"))
                transportpartyname = IIf(IsDBNull(.Rows(0)("transportpartyname")), "", .Rows(0)("transportpartyname"))
                negotiablecharges = IIf(IsDBNull(.Rows(0)("negotiablecharges")), 0, .Rows(0)("negotiablecharges"))
                draweename = IIf(IsDBNull(.Rows(0)("draweename")), "", .Rows(0)("draweename"))
                draweeaddress1 = IIf(IsDBNull(.Rows(0)("draweeaddress1")), "", .Rows(0)("draweeaddress1"))
                draweeaddress2 = IIf(IsDBNull(.Rows(0)("draweeaddress2")), "", .Rows(0)("draweeaddress2"))
                draweeaddress3 = IIf(IsDBNull(.Rows(0)("draweeaddress3")), "", .Rows(0)("draweeaddress3"))
                ' duedatecalfrom is loaded as a number that defaults to 0. The dates it may relate
                ' to are loaded separately and are not recalculated here.
                duedatecalfrom = IIf(IsDBNull(.Rows(0)("duedatecalfrom")), 0, .Rows(0)("duedatecalfrom"))
                recchequeby = IIf(IsDBNull(.Rows(0)("recchequeby")), 0, .Rows(0)("recchequeby"))
                trntypechqddrec = IIf(IsDBNull(.Rows(0)("trntypechqddrec")), 0, .Rows(0)("trntypechqddrec"))
                overduedate = IIf(IsDBNull(.Rows(0)("overduedate")), DBNull.Value, .Rows(0)("overduedate"))
                acceptancedate = IIf(IsDBNull(.Rows(0)("acceptancedate")), DBNull.Value, .Rows(0)("acceptancedate"))
                returnoperator = IIf(IsDBNull(.Rows(0)("returnoperator")), 0, .Rows(0)("returnoperator"))
                returnsupervisor = IIf(IsDBNull(.Rows(0)("returnsupervisor")), 0, .Rows(0)("returnsupervisor"))
                returnnode = IIf(IsDBNull(.Rows(0)("returnnode")), 0, .Rows(0)("returnnode"))
                drcharge = IIf(IsDBNull(.Rows(0)("drcharge")), 0, .Rows(0)("drcharge"))
                PeriodDays = IIf(IsDBNull(.Rows(0)("perioddays")), 0, .Rows(0)("perioddays"))
                ' The remittance group mixes numeric fields (remtglno, remtchqddindicator,
                ' remtoperator, remtnode, remtamount) that default to 0 with bank, branch and
                ' remark text that default to an empty string, and remtchqdddate, which keeps
                ' DBNull.Value.
                remtglno = IIf(IsDBNull(.Rows(0)("remtglno")), 0, .Rows(0)("remtglno"))
                remmittancebank = IIf(IsDBNull(.Rows(0)("remmittancebank")), "", .Rows(0)("remmittancebank"))
                remmittancebranch = IIf(IsDBNull(.Rows(0)("remmittancebranch")), "", .Rows(0)("remmittancebranch"))
                remtchqddindicator = IIf(IsDBNull(.Rows(0)("remtchqddindicator")), 0, .Rows(0)("remtchqddindicator"))
                remtchqdddate = IIf(IsDBNull(.Rows(0)("remtchqdddate")), DBNull.Value, .Rows(0)("remtchqdddate"))
                remtsupervisor = IIf(IsDBNull(.Rows(0)("remtsupervisor")), 0, .Rows(0)("remtsupervisor"))
                remtoperator = IIf(IsDBNull(.Rows(0)("remtoperator")), 0, .Rows(0)("remtoperator"))
                remtremark = IIf(IsDBNull(.Rows(0)("remtremark")), "", .Rows(0)("remtremark"))
                remtnode = IIf(IsDBNull(.Rows(0)("remtnode")), 0, .Rows(0)("remtnode"))
                schedulealpha = IIf(IsDBNull(.Rows(0)("schedulealpha")), "", .Rows(0)("schedulealpha"))
                schedulenumber = IIf(IsDBNull(.Rows(0)("schedulenumber")), "", .Rows(0)("schedulenumber"))
                remtamount = IIf(IsDBNull(.Rows(0)("remtamount")), 0, .Rows(0)("remtamount"))
                ' Status defaults to 0 when null, so a row with no stored status loads the same as
                ' one whose status is 0.
                Status = IIf(IsDBNull(.Rows(0)("status")), 0, .Rows(0)("status"))
                cancelledoperator = IIf(IsDBNull(.Rows(0)("cancelledoperator")), 0, .Rows(0)("cancelledoperator"))
                cancelledsupervisor = IIf(IsDBNull(.Rows(0)("cancelledsupervisor")), 0, .Rows(0)("cancelledsupervisor"))
                chequereceivedauthorised = IIf(IsDBNull(.Rows(0)("chequereceivedauthorised")), 0, .Rows(0)("chequereceivedauthorised"))
                RealiseOperator = IIf(IsDBNull(.Rows(0)("RealiseOperator")), 0, .Rows(0)("RealiseOperator"))
                RealiseNode = IIf(IsDBNull(.Rows(0)("RealiseNode")), 0, .Rows(0)("RealiseNode"))

                ' The workflow flags all default to 0 when null. After loading, a missing flag
                ' cannot be told apart from one explicitly stored as 0.
                isChqReceived = IIf(IsDBNull(.Rows(0)("isChqReceived")), 0, .Rows(0)("isChqReceived"))
                IsChqReceivedAuthorised = IIf(IsDBNull(.Rows(0)("isChqReceivedAuthorised")), 0, .Rows(0)("isChqReceivedAuthorised"))
                isChqRealised = IIf(IsDBNull(.Rows(0)("isChqRealised")), 0, .Rows(0)("isChqRealised"))
                isChqRealisedAuthorised = IIf(IsDBNull(.Rows(0)("isChqRealisedAuthorised")), 0, .Rows(0)("isChqRealisedAuthorised"))
                isChqRemitted = IIf(IsDBNull(.Rows(0)("isChqRemitted")), 0, .Rows(0)("isChqRemitted"))
                isBookingAuthorised = IIf(IsDBNull(.Rows(0)("isBookingAuthorised")), 0, .Rows(0)("isBookingAuthorised"))

                ' The lookup strings here are lower case while the property names are mixed case.
                ' DataTable column lookup by name ignores case unless two columns differ only by
                ' case, so both spellings find the same column.
                isChqCanceled = IIf(IsDBNull(.Rows(0)("ischqcanceled")), 0, .Rows(0)("ischqcanceled"))
                isChqCanceledAuthorised = IIf(IsDBNull(.Rows(0)("ischqcanceledAuthorised")), 0, .Rows(0)("ischqcanceledAuthorised"))
                realisationauthorised = IIf(IsDBNull(.Rows(0)("realisationauthorised")), 0, .Rows(0)("realisationauthorised"))

                ' The base type and the OBC type, number and year are loaded as numbers with 0 as
                ' the default. A row with no OBC link therefore loads all of them as 0.
                BaseType = IIf(IsDBNull(.Rows(0)("basetype")), 0, .Rows(0)("basetype"))
                OBCType = IIf(IsDBNull(.Rows(0)("OBCtype")), 0, .Rows(0)("OBCtype"))
                OBCNumber = IIf(IsDBNull(.Rows(0)("obcnumber")), 0, .Rows(0)("obcnumber"))
                OBCYear = IIf(IsDBNull(.Rows(0)("obcyear")), 0, .Rows(0)("obcyear"))
                ' PartyReturnDate follows the same rule as the other dates and stays DBNull.Value
                ' when absent.
                PartyReturnDate = IIf(IsDBNull(.Rows(0)("PartyReturnDate")), DBNull.Value, .Rows(0)("PartyReturnDate"))
                condition6 = IIf(IsDBNull(.Rows(0)("condition6")), "", .Rows(0)("condition6"))
                condition7 = IIf(IsDBNull(.Rows(0)("condition7")), "", .Rows(0)("condition7"))
                condition8 = IIf(IsDBNull(.Rows(0)("condition8")), "", .Rows(0)("condition8"))
                condition9 = IIf(IsDBNull(.Rows(0)("condition9")), "", .Rows(0)("condition9"))
                condition10 = IIf(IsDBNull(.Rows(0)("condition10")), "", .Rows(0)("condition10"))
                ' The property name differs from its source column: FormCRequired is filled from
                ' the column FormC.
                FormCRequired = IIf(IsDBNull(.Rows(0)("FormC")), 0, .Rows(0)("FormC"))
                ReturnChgReq = IIf(IsDBNull(.Rows(0)("ReturnChgReq")), 0, .Rows(0)("ReturnChgReq"))
                ' PatternNo and subpatternno are loaded as text with an empty-string default,
                ' while the earlier commission and postage pattern fields are numeric with a 0
                ' default.
                PatternNo = IIf(IsDBNull(.Rows(0)("PatternNo")), "", .Rows(0)("PatternNo"))
                subpatternno = IIf(IsDBNull(.Rows(0)("subpatternno")), "", .Rows(0)("subpatternno"))
                ' ChgFromAcNo and ChargesAmt are numeric and default to 0 when the row has no
                ' value.
                ChgFromAcNo = IIf(IsDBNull(.Rows(0)("ChgFromAcNo")), 0, .Rows(0)("ChgFromAcNo"))
                ChargesAmt = IIf(IsDBNull(.Rows(0)("ChargesAmt")), 0, .Rows(0)("ChargesAmt"))
                'Added on 02-Sep-2010
                If .Columns.Contains("LcNo") = True Then
                    ' LcNo is the only column guarded by Columns.Contains, so the load also works
                    ' on tables without it. When the column is absent, this assignment is skipped
                    ' and LcNo keeps whatever value it held before the call.
                    LcNo = IIf(IsDBNull(.Rows(0)("LcNo")), 0, .Rows(0)("LcNo"))
                End If
                'Added on 06-Oct-2010
                DiscountAmt = IIf(IsDBNull(.Rows(0)("DiscountAmt")), 0, .Rows(0)("DiscountAmt"))
                ' The two tax info fields are loaded as text with an empty-string default. The
                ' DiscountAmt column read just before them has no Contains check, so a table
                ' without that column fails the load.
                CommSerTaxInfo = IIf(IsDBNull(.Rows(0)("CommSerTaxInfo")), "", .Rows(0)("CommSerTaxInfo"))
                PostSerTaxInfo = IIf(IsDBNull(.Rows(0)("PostSerTaxInfo")), "", .Rows(0)("PostSerTaxInfo"))
            End With
        Catch ex As Exception
            ' Every failure in the block, whether a missing row, a missing column or a failed
            ' conversion on assignment, leaves the properties partly filled up to the failing
            ' line. The method name and g_modName are passed to basGen.LANVOVEXError, and what
            ' that call returns is thrown.
            Throw basGen.LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub
#End Region

End Class
