' Business object for one tax pattern table, where each stored row is one slab of a pattern for a
' tax code, plus that pattern's add-on items. Properties mirror the row's columns. FillProperties
' and FillRs copy them between the properties and the first row of the loaded table, and the
' data-layer classes in CBSData do the reading and writing. To save a whole pattern, the caller
' sets TaxCode, PatternCode and the Corrected fields, and passes the slab rows through
' GetDetailList. It then calls InsertUpdateByPatternListString, which logs changes, replaces the
' stored slabs and applies the add-on list.
Option Strict Off
Option Explicit On
Imports Solroza.Banking.CBS.CBSData
Imports Solroza.Banking.CBS.Enums
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData.dSTaxPatterns
Public Class STaxPatterns
	Inherits BusinessCommon
	''' <summary>
	''' Passed to LANVOVEXError by every method so that a wrapped exception names this class
	''' together with the method tag given beside it.
	''' </summary>
	Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.STaxPatterns"
       '------------------------- Functional Dependents (members of table) -------------------------
       Private mvarAuto As Integer
       Private mvarTaxCode As Short
       Private mvarPatternCode As Short
       Private mvarPatternName As String
       Private mvarValidFrom As Object
       Private mvarValidTo As Object
       Private mvarSlab As Short
       Private mvarFromRS As Decimal
       Private mvarToRS As Decimal
       Private mvarFlat As Decimal
       Private mvarBase As Decimal
       Private mvarMinimum As Decimal
       Private mvarPartOf As Decimal
       Private mvarCharge As Decimal
       Private mvarPercentage As Decimal
       Private mvarRound As Decimal
       Private mvarMaximum As Decimal
       Private mvarExemption As Decimal

       Public Property [Auto]() As Integer
           Get
               [Auto] = mvarAuto
           End Get
           Set(ByVal Value As Integer)
               mvarAuto = Value
           End Set
       End Property

       Public Property TaxCode() As Short
           Get
               TaxCode = mvarTaxCode
           End Get
           Set(ByVal Value As Short)
               mvarTaxCode = Value
           End Set
       End Property

       Public Property PatternCode() As Short
           Get
               PatternCode = mvarPatternCode
           End Get
           Set(ByVal Value As Short)
               mvarPatternCode = Value
           End Set
       End Property

       Public Property PatternName() As String
           Get
               PatternName = mvarPatternName
           End Get
           Set(ByVal Value As String)
               mvarPatternName = Value
           End Set
       End Property

       Public Property ValidFrom() As Object
           Get
               ValidFrom = mvarValidFrom
           End Get
           Set(ByVal Value As Object)
               mvarValidFrom = Value
           End Set
       End Property

       Public Property ValidTo() As Object
           Get
               ValidTo = mvarValidTo
           End Get
           Set(ByVal Value As Object)
               mvarValidTo = Value
           End Set
       End Property

       Public Property Slab() As Short
           Get
               Slab = mvarSlab
           End Get
           Set(ByVal Value As Short)
               mvarSlab = Value
           End Set
       End Property

       Public Property FromRS() As Decimal
           Get
               FromRS = mvarFromRS
           End Get
           Set(ByVal Value As Decimal)
               mvarFromRS = Value
           End Set
       End Property

       Public Property ToRS() As Decimal
           Get
               ToRS = mvarToRS
           End Get
           Set(ByVal Value As Decimal)
               mvarToRS = Value
           End Set
       End Property

       Public Property Flat() As Decimal
           Get
               Flat = mvarFlat
           End Get
           Set(ByVal Value As Decimal)
               mvarFlat = Value
           End Set
       End Property

       Public Property Base() As Decimal
           Get
               Base = mvarBase
           End Get
           Set(ByVal Value As Decimal)
               mvarBase = Value
           End Set
       End Property

       Public Property Minimum() As Decimal
           Get
               Minimum = mvarMinimum
           End Get
           Set(ByVal Value As Decimal)
               mvarMinimum = Value
           End Set
       End Property

       Public Property PartOf() As Decimal
           Get
               PartOf = mvarPartOf
           End Get
           Set(ByVal Value As Decimal)
               mvarPartOf = Value
           End Set
       End Property

       Public Property Charge() As Decimal
           Get
               Charge = mvarCharge
           End Get
           Set(ByVal Value As Decimal)
               mvarCharge = Value
           End Set
       End Property

       Public Property Percentage() As Decimal
           Get
               Percentage = mvarPercentage
           End Get
           Set(ByVal Value As Decimal)
               mvarPercentage = Value
           End Set
       End Property

       Public Property Round() As Decimal
           Get
               Round = mvarRound
           End Get
           Set(ByVal Value As Decimal)
               mvarRound = Value
           End Set
       End Property

       Public Property Maximum() As Decimal
           Get
               Maximum = mvarMaximum
           End Get
           Set(ByVal Value As Decimal)
               mvarMaximum = Value
           End Set
       End Property

       Public Property Exemption() As Decimal
           Get
               Exemption = mvarExemption
           End Get
           Set(ByVal Value As Decimal)
               mvarExemption = Value
           End Set
       End Property

       ''' <summary>
       ''' Nothing in the methods shown reads this field.
       ''' </summary>
       Public strPatternListToUpdate As String
       ''' <summary>
       ''' Add-on entries joined by "|", each with fields joined by "^". Field 0 is the add-on item
       ''' code, 2 the rate, 3 the exemption and 4 the action code, and field 1 is not read here.
       ''' </summary>
       Public strAddOnTypeList As String
       ''' <summary>
       ''' CorrectedOpr and CorrectedNode go into every change-history entry that RecordChanges
       ''' adds, so the caller must set them before saving a pattern.
       ''' </summary>
       Public CorrectedOpr As Integer
       Public CorrectedNode As Integer
       Public CorrectedBranchCode As Integer

       ''' <summary>
       ''' Table last loaded by GetRecord. Its first row is the one FillProperties reads and FillRs
       ''' writes.
       ''' </summary>
       Private rsMain As DataTable
       ''' <summary>
       ''' Slab rows handed in through GetDetailList. They are the new contents of the pattern and
       ''' the comparison side in RecordChanges.
       ''' </summary>
       Private dtDetail As DataTable
       ''' <summary>
       ''' Scratch row shared by several methods, so each call overwrites what the previous one left
       ''' here.
       ''' </summary>
       Private dr As DataRow

       ''' <summary>
       ''' Copies the first row of rsMain into the properties. DBNull becomes 0 for numbers, "" for
       ''' the name and DBNull.Value for the dates. IIf evaluates both branches and returns Object,
       ''' which Option Strict Off converts to each property's type. rsMain must hold at least one
       ''' row, or Rows(0) throws.
       ''' </summary>
       Private Sub FillProperties()
           Try
               dr = rsMain.Rows(0)
               [Auto] = IIf(IsDBNull(dr("Auto")), 0, dr("Auto"))
               TaxCode = IIf(IsDBNull(dr("TaxCode")), 0, dr("TaxCode"))
               PatternCode = IIf(IsDBNull(dr("PatternCode")), 0, dr("PatternCode"))
               PatternName = IIf(IsDBNull(dr("PatternName")), "", dr("PatternName"))
               ValidFrom = IIf(IsDBNull(dr("ValidFrom")), DBNull.Value, dr("ValidFrom"))
               ValidTo = IIf(IsDBNull(dr("ValidTo")), DBNull.Value, dr("ValidTo"))
               Slab = IIf(IsDBNull(dr("Slab")), 0, dr("Slab"))
               FromRS = IIf(IsDBNull(dr("FromRS")), 0, dr("FromRS"))
               ToRS = IIf(IsDBNull(dr("ToRS")), 0, dr("ToRS"))
               Flat = IIf(IsDBNull(dr("Flat")), 0, dr("Flat"))
               Base = IIf(IsDBNull(dr("Base")), 0, dr("Base"))
               Minimum = IIf(IsDBNull(dr("Minimum")), 0, dr("Minimum"))
               PartOf = IIf(IsDBNull(dr("PartOf")), 0, dr("PartOf"))
               Charge = IIf(IsDBNull(dr("Charge")), 0, dr("Charge"))
               Percentage = IIf(IsDBNull(dr("Percentage")), 0, dr("Percentage"))
               Round = IIf(IsDBNull(dr("Round")), 0, dr("Round"))
               Maximum = IIf(IsDBNull(dr("Maximum")), 0, dr("Maximum"))
               Exemption = IIf(IsDBNull(dr("Exemption")), 0, dr("Exemption"))
           Catch ex As Exception
               Throw LANVOVEXError(ex, "FillProperties", gModuleName)
           End Try
       End Sub

       ''' <summary>
       ''' Reverse of FillProperties, always writing into row 0 of rsMain and leaving the Auto
       ''' column as it is. An empty PatternName, or a ValidFrom or ValidTo that IsDate rejects, is
       ''' stored as DBNull.
       ''' </summary>
       Private Sub FillRs()
           ' Fill the recordset with property values
           Try
               dr = rsMain.Rows(0)
               dr("TaxCode") = TaxCode
               dr("PatternCode") = PatternCode
               dr("PatternName") = IIf(PatternName = "", DBNull.Value, PatternName)
               dr("ValidFrom") = IIf(IsDate(ValidFrom), ValidFrom, DBNull.Value)
               dr("ValidTo") = IIf(IsDate(ValidTo), ValidTo, DBNull.Value)
               dr("Slab") = Slab
               dr("FromRS") = FromRS
               dr("ToRS") = ToRS
               dr("Flat") = Flat
               dr("Base") = Base
               dr("Minimum") = Minimum
               dr("PartOf") = PartOf
               dr("Charge") = Charge
               dr("Percentage") = Percentage
               dr("Round") = Round
               dr("Maximum") = Maximum
               dr("Exemption") = Exemption
           Catch ex As Exception
               Throw LANVOVEXError(ex, "FillRs", gModuleName)
           End Try
       End Sub

       ''' <summary>
       ''' Loads the row with this Auto into rsMain and fills the properties only when a row comes
       ''' back. It returns True whenever the data call does not throw, so an empty result leaves
       ''' the properties as they were and still reports True.
       ''' </summary>
       Public Function GetRecord(ByVal pAuto As Short) As Boolean
           Try
               Dim objData As New CBSData.dSTaxPatterns
               rsMain = objData.GetRecord(pAuto, Nothing)
               If rsMain.Rows.Count > 0 Then FillProperties()
               Return True
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetRecord", gModuleName)
           End Try
       End Function

       ''' <summary>
       ''' Requires dtDetail from GetDetailList and the TaxCode and PatternCode properties to be
       ''' set. The stored slabs of that pattern are logged through RecordChanges and deleted, then
       ''' every detail row is inserted as a new slab, and after that the add-on list is applied. It
       ''' returns True or throws the wrapped exception.
       ''' </summary>
       Public Function InsertUpdateByPatternListString(ByVal UpdateMode As DataUpdateEnum) As Boolean
           Try
               Dim rsListOfRec As New DataTable
               Dim objData As New CBSData.dSTaxPatterns
               Dim rsTaxAddOn As New DataTable
               rsListOfRec = GetListByTaxCode_PatternCode(TaxCode, PatternCode)
               ' If stored rows exist the mode becomes Edit, and if there are none it becomes
               ' Add. If the lookup returns Nothing, the caller's mode is kept.
               ' The stored slabs are deleted and the list inserted in one transaction, so a row
               ' that fails leaves the pattern's stored slabs as they were.
               Using txScope As New Transactions.TransactionScope()
                   If Not rsListOfRec Is Nothing Then
                       If rsListOfRec.Rows.Count > 0 Then
                           UpdateMode = DataUpdateEnum.Update
                           ' Each stored row is compared with the detail row that has the same
                           ' Auto before it is deleted. A stored Auto with no matching detail row
                           ' makes RecordChanges throw, and Complete is then never reached.
                           For Each rw As DataRow In rsListOfRec.Rows
                               RecordChanges(rw)
                               rw.Delete()
                           Next
                           ' Sends the deletions of all stored slabs to the data layer before any
                           ' new row is inserted.
                           If objData.InsertUpdateRecord(rsListOfRec) Then
                           End If
                       Else
                           UpdateMode = DataUpdateEnum.Insert
                       End If
                   End If

                   ' Detail order sets the slab numbers. Three detail rows become slabs 1, 2 and
                   ' 3, whatever Slab values they carried.
                   For i As Short = 0 To dtDetail.Rows.Count - 1
                       mvarAuto = dtDetail.Rows(i).Item("Auto")
                       mvarTaxCode = dtDetail.Rows(i).Item("TaxCode")
                       ' For a new pattern, PatternCode is cleared only before the first row.
                       ' Later rows keep whatever the previous save left in the property after
                       ' FillProperties re-read it.
                       If UpdateMode = DataUpdateEnum.Insert Then
                           If i = 0 Then
                               mvarPatternCode = 0
                           End If
                           mvarSlab = 0
                       End If
                       If UpdateMode = DataUpdateEnum.Update Then
                           ' Loads the stored row into the properties first, so the columns not
                           ' copied from the detail row start from it. Because GetRecord returns
                           ' True even when nothing is found, this only switches to Insert if the
                           ' lookup throws, and a throw leaves the method instead.
                           Dim bFound As Boolean = GetRecord(mvarAuto)
                           If Not bFound Then
                               UpdateMode = DataUpdateEnum.Insert
                               mvarSlab = 0
                           End If
                       End If
                       ' Base, Minimum, PartOf, Charge and Maximum are not taken from the detail
                       ' row. Each insert carries whatever those properties held after the last
                       ' GetRecord or save.
                       mvarPatternName = dtDetail.Rows(i).Item("PatternName")
                       mvarValidFrom = dtDetail.Rows(i).Item("ValidFrom")
                       mvarValidTo = dtDetail.Rows(i).Item("ValidTo")
                       mvarSlab = i + 1
                       mvarFromRS = dtDetail.Rows(i).Item("FromRS")
                       mvarToRS = dtDetail.Rows(i).Item("ToRS")
                       mvarFlat = dtDetail.Rows(i).Item("Flat")
                       mvarPercentage = dtDetail.Rows(i).Item("Percentage")
                       ' Round alone is null-checked. DBNull in any other copied column fails the
                       ' conversion and aborts the whole scope.
                       If dtDetail.Rows(i).IsNull("Round") Then
                           mvarRound = 0
                       Else
                           mvarRound = dtDetail.Rows(i).Item("Round")
                       End If

                       mvarExemption = dtDetail.Rows(i).Item("Exemption")
                       ' Every slab is written as a new row, whichever mode was chosen above. The
                       ' mode only decides how the properties are primed.
                       InsertUpdateRecord(DataUpdateEnum.Insert)
                   Next
                   ' Reached only after every slab is saved. An exception skips it, and disposing
                   ' the scope then rolls back the deletions and inserts together.
                   txScope.Complete()
               End Using

               ' This block runs after the scope has ended, so add-on writes are not part of that
               ' transaction. It uses mvarTaxCode and mvarPatternCode as the last slab save left
               ' them.
               If strAddOnTypeList <> "" Then
                   Dim objData1 As New CBSData.dSTaxAddOns
                   Dim AddOn, AddOnDetail
                   AddOnDetail = Split(strAddOnTypeList, "|")
                   ' The loop stops one short of the last element. With "5^x^2.5^100^2|" the split
                   ' gives two items, and only the first is processed, so the empty piece after
                   ' the trailing "|" is skipped.
                   For i As Short = 0 To UBound(AddOnDetail) - 1
                       AddOn = Split(AddOnDetail(i), "^")
                       ' Val turns non-numeric text into 0. Action 2 updates the existing add-on
                       ' row, action 9 deletes it, and if no row exists for the item either action
                       ' does nothing.
                       If Val(AddOn(4)) = 2 Or Val(AddOn(4)) = 9 Then
                           rsTaxAddOn = objData1.GetRecord(mvarTaxCode, mvarPatternCode, Val(AddOn(0)), Nothing)
                           If rsTaxAddOn.Rows.Count <> 0 Then
                               ' Only the first row returned for the item is changed or deleted.
                               If Val(AddOn(4)) = 9 Then
                                   rsTaxAddOn.Rows(0).Delete()
                               Else
                                   rsTaxAddOn.Rows(0)("Rate") = Val(AddOn(2))
                                   rsTaxAddOn.Rows(0)("Exemption") = Val(AddOn(3))
                               End If
                               objData1.InsertUpdateRecord(rsTaxAddOn)
                           End If
                       Else
                           ' Any other action code adds a new row. The lookup with item code 0
                           ' supplies a table of the right shape to append to, and the whole table
                           ' is then passed to the data layer.
                           rsTaxAddOn = objData1.GetRecord(mvarTaxCode, mvarPatternCode, 0, Nothing)
                           dr = rsTaxAddOn.NewRow
                           rsTaxAddOn.Rows.Add(dr)

                           dr("TaxCode") = mvarTaxCode
                           dr("PatternCode") = mvarPatternCode

                           dr("TaxAddONItemCode") = Val(AddOn(0))
                           dr("Rate") = Val(AddOn(2))
                           dr("Exemption") = Val(AddOn(3))
                           objData1.InsertUpdateRecord(rsTaxAddOn)
                       End If
                   Next
               End If
               Return True

           Catch ex As Exception
               Throw LANVOVEXError(ex, "InsertUpdateByPatternListString", gModuleName)
           End Try

       End Function

       ''' <summary>
       ''' Stores the caller's table by reference, so later edits the caller makes to it are seen by
       ''' the save. It must be called before InsertUpdateByPatternListString, which reads dtDetail
       ''' without a check.
       ''' </summary>
       Public Function GetDetailList(ByRef dt As DataTable)
           dtDetail = dt
       End Function

       ''' <summary>
       ''' Saves the current properties as one row. On Insert, or before anything is loaded,
       ''' GetRecord(0) reloads rsMain first, and if that finds a row, FillProperties overwrites the
       ''' properties set by the caller.
       ''' </summary>
       Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
           '''<<<<<VARIABLES
           Dim rtn As Boolean = False
           '''<<<<<VARIABLES
           Try
               Dim objData As New CBSData.dSTaxPatterns
               If rsMain Is Nothing Or UpdateMode = DataUpdateEnum.Insert Then GetRecord(0)
               ' FillRs always writes row 0. The row added here is row 0, and so gets the values,
               ' only when GetRecord(0) returned no rows.
               If UpdateMode = DataUpdateEnum.Insert Then
                   dr = rsMain.NewRow()
                   rsMain.Rows.Add(dr)
               Else
                   dr = rsMain.Rows(0)
               End If
               FillRs()
               rtn = objData.InsertUpdateRecord(rsMain)
               ' Re-reads row 0 after the data layer has handled the table, so the properties show
               ' that row as it now stands. Later slabs in InsertUpdateByPatternListString rely on
               ' this for PatternCode.
               FillProperties()
               objData = Nothing
               Return rtn
           Catch ex As Exception
               Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
           End Try
       End Function

       ''' <summary>
       ''' Returns all stored slab rows of one pattern. Failures are tagged with a general label
       ''' rather than this method's name.
       ''' </summary>
       Public Function GetListByTaxCode_PatternCode(ByVal pTaxCode As Short, ByVal pPatternCode As Short) As DataTable
           Try
               Dim dt As DataTable
               Dim objL As New CBSData.dSTaxPatterns
               dt = objL.GetListByTaxCode_PatternCode(pTaxCode, pPatternCode)
               Return dt
           Catch ex As Exception
               Throw LANVOVEXError(ex, "MISC. FUNCTION", gModuleName)
           End Try
       End Function
       ''' <summary>
       ''' Returns the data layer's empty list for patterns unchanged.
       ''' </summary>
       Public Function GetEmptyListByTaxCode_PatternCode() As DataTable
           Try
               Dim dt As DataTable
               Dim objL As New CBSData.dSTaxPatterns
               dt = objL.GetEmptyListByTaxCode_PatternCode()
               Return dt
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetEmptyListByTaxCode_PatternCode", gModuleName)
           End Try
       End Function
       ''' <summary>
       ''' Returns the data layer's list of distinct patterns for one tax code.
       ''' </summary>
       Public Function GetDistinctPatternList(ByVal pTaxCode As Short) As DataTable
           Try
               Dim objData As New CBSData.dSTaxPatterns
               Return objData.GetDistinctPatternList(pTaxCode)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetDistinctPatternList", gModuleName)
           End Try
       End Function
       ''' <summary>
       ''' Returns the data layer's full list unchanged.
       ''' </summary>
       Public Function GetList() As DataTable
           Try
               Dim objData As New CBSData.dSTaxPatterns
               Return objData.GetList()
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetList", gModuleName)
           End Try
       End Function
       ''' <summary>
       ''' Adds one change-history entry per differing column between a stored row and its detail
       ''' row. Each entry is keyed on the table name, the column name and the row's Auto. The Auto
       ''' column itself is not compared.
       ''' </summary>
       Private Sub RecordChanges(ByVal dr As DataRow)
           '''<<<<<VARIABLES
           Dim blnChanged As Boolean
           Dim rwOld As DataRow
           Dim dTransDate As Object
           Dim lCorrectionId As Integer
           '''<<<<<VARIABLES
           Try
               ' Fixed branch and device codes used for every entry, and the working date is
               ' fetched for that branch.
               Const BRANCHCODE As Short = 9999
               Const deviceCode As Short = 1
               Dim iTranSource As Short
               Dim Changes As bChangeHistory
               dTransDate = FetchWorkingDate(BRANCHCODE)
               ' A new batch number is drawn on every call, so each stored row of a pattern gets
               ' its own batch.
               lCorrectionId = GetCorrectionBatchID()
               ' Matches on Auto only. Select builds the filter from the value's text, and
               ' indexing the empty result when no row matches throws.
               rwOld = dtDetail.Select("Auto = " & dr("Auto"))(0)

               Changes = New bChangeHistory

               'TaxCode
               If dr("TaxCode") & "" <> rwOld("TaxCode") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "TaxCode", dr("TaxCode") & "", "Old TaxCode : " & dr("TaxCode") & "", rwOld("TaxCode") & "", "New TaxCode : " & rwOld("TaxCode") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'PatternCode
               If dr("PatternCode") & "" <> rwOld("PatternCode") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "PatternCode", dr("PatternCode") & "", "Old PatternCode : " & dr("PatternCode") & "", rwOld("PatternCode") & "", "New PatternCode : " & rwOld("PatternCode") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'PatternName
               If dr("PatternName") & "" <> rwOld("PatternName") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "PatternName", dr("PatternName") & "", "Old PatternName : " & dr("PatternName") & "", rwOld("PatternName") & "", "New PatternName : " & rwOld("PatternName") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'ValidFrom
               If dr("ValidFrom") & "" <> rwOld("ValidFrom") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "ValidFrom", dr("ValidFrom") & "", "Old ValidFrom : " & dr("ValidFrom") & "", rwOld("ValidFrom") & "", "New ValidFrom : " & rwOld("ValidFrom") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'ValidTo
               If dr("ValidTo") & "" <> rwOld("ValidTo") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "ValidTo", dr("ValidTo") & "", "Old ValidTo : " & dr("ValidTo") & "", rwOld("ValidTo") & "", "New ValidTo : " & rwOld("ValidTo") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Slab
               If dr("Slab") & "" <> rwOld("Slab") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Slab", dr("Slab") & "", "Old Slab : " & dr("Slab") & "", rwOld("Slab") & "", "New Slab : " & rwOld("Slab") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'FromRS
               If dr("FromRS") & "" <> rwOld("FromRS") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "FromRS", dr("FromRS") & "", "Old FromRS : " & dr("FromRS") & "", rwOld("FromRS") & "", "New FromRS : " & rwOld("FromRS") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'ToRS
               If dr("ToRS") & "" <> rwOld("ToRS") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "ToRS", dr("ToRS") & "", "Old ToRS : " & dr("ToRS") & "", rwOld("ToRS") & "", "New ToRS : " & rwOld("ToRS") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Flat
               If dr("Flat") & "" <> rwOld("Flat") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Flat", dr("Flat") & "", "Old Flat : " & dr("Flat") & "", rwOld("Flat") & "", "New Flat : " & rwOld("Flat") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Base
               If dr("Base") & "" <> rwOld("Base") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Base", dr("Base") & "", "Old Base : " & dr("Base") & "", rwOld("Base") & "", "New Base : " & rwOld("Base") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Minimum
               If dr("Minimum") & "" <> rwOld("Minimum") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Minimum", dr("Minimum") & "", "Old Minimum : " & dr("Minimum"), rwOld("Minimum") & "", "New Minimum : " & rwOld("Minimum") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'PartOf
               If dr("PartOf") & "" <> rwOld("PartOf") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "PartOf", dr("PartOf") & "", "Old PartOf : " & dr("PartOf"), rwOld("PartOf") & "", "New PartOf : " & rwOld("PartOf") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Charge
               If dr("Charge") & "" <> rwOld("Charge") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Charge", dr("Charge") & "", "Old Charge : " & dr("Charge"), rwOld("Charge") & "", "New Charge : " & rwOld("Charge") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Percentage
               If dr("Percentage") & "" <> rwOld("Percentage") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Percentage", dr("Percentage") & "", "Old Percentage : " & dr("Percentage") & "", rwOld("Percentage") & "", "New Percentage : " & rwOld("Percentage") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Round
               If dr("Round") & "" <> rwOld("Round") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Round", dr("Round") & "", "Old Round : " & dr("Round"), rwOld("Round") & "", "New Round : " & rwOld("Round") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Maximum
               If dr("Maximum") & "" <> rwOld("Maximum") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Maximum", dr("Maximum") & "", "Old Maximum : " & dr("Maximum") & "", rwOld("Maximum") & "", "New Maximum : " & rwOld("Maximum") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
               'Exemption
               If dr("Exemption") & "" <> rwOld("Exemption") & "" Then
                   blnChanged = True
                   Changes.AddChanges(BRANCHCODE, lCorrectionId, "STaxPatterns", "Exemption", dr("Exemption") & "", "Old Exemption : " & dr("Exemption") & "", rwOld("Exemption") & "", "New Exemption : " & rwOld("Exemption") & "", dr("Auto"), 0, dTransDate, CorrectedOpr, CorrectedOpr, CorrectionStateEnum.Edited, CorrectedNode, System.DBNull.Value, iTranSource, 0, Val(deviceCode), CorrectedNode)
               End If
           Catch ex As Exception
               Throw LANVOVEXError(ex, "RecordChanges", gModuleName)
           End Try
       End Sub

       ''' <summary>
       ''' Draws the next value of the change-history batch sequence from the running-numbers store.
       ''' Any failure is rethrown wrapped with this class's name.
       ''' </summary>
       Private Function GetCorrectionBatchID() As Integer
           Dim ObjBRunningNumbers As New bRunningNumbers
           Try
               Return ObjBRunningNumbers.NextNumber(RunningNumbersEnum.ChangeHistoryBatchID)
           Catch ex As Exception
               Throw LANVOVEXError(ex, "GetCorrectionBatchId", gModuleName)
           End Try
       End Function

   End Class
