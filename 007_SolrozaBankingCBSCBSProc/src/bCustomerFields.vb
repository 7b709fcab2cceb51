' Holds one CustomerFields record as Code, FieldName and Type properties, backed by the table in
' rsMain that dCustomerFields supplies. GetRecord loads that table and copies row 0 into the
' properties through FillProperties. InsertUpdateRecord goes the other way: FillRs writes the
' properties into row 0, the table goes to dCustomerFields.InsertUpdateRecord, and then the
' properties are refreshed from the row. GetList is a pass-through. Every method catches
' exceptions and throws the result of LANVOVEXError, which is given the method name and
' gModuleName.
Imports Solroza.Banking.CBS.Enums.EnumClass
Imports Solroza.Banking.CBS.CBSData
Imports System.Data.SqlClient
Imports System.Data

Public Class bCustomerFields
   Const gModuleName As String = "Solroza.Banking.CBS.CBSProc.bCustomerFields"

   Private mvarCode As Integer
   Private mvarFieldName As String
   Private mvarType As String

   ''' <summary>
   ''' This is the table last returned by dCustomerFields.GetRecord. FillProperties and FillRs touch
   ''' only Rows(0), so the table must hold at least one row before either of them runs.
   ''' </summary>
   Private rsMain As System.Data.DataTable

   Public Property Code() As Integer
      Get
         Code = mvarCode
      End Get
      Set(ByVal Value As Integer)
         mvarCode = Value
      End Set
   End Property

   Public Property FieldName() As String
      Get
         FieldName = mvarFieldName
      End Get
      Set(ByVal Value As String)
         mvarFieldName = Value
      End Set
   End Property

   Public Property Type() As Integer
      Get
         Type = mvarType
      End Get
      Set(ByVal Value As Integer)
         mvarType = Value
      End Set
   End Property

   Private Sub FillProperties()
      Try
         With rsMain
            ' Null numeric columns load as 0 and a null FieldName as empty, so a missing Type reads
            ' back as 0, the same value FillRs saves as null.
            Code = IIf(IsDBNull(.Rows(0)("Code")), 0, .Rows(0)("Code"))
            FieldName = IIf(IsDBNull(.Rows(0)("FieldName")), "", .Rows(0)("FieldName"))
            Type = IIf(IsDBNull(.Rows(0)("Type")), 0, .Rows(0)("Type"))
         End With
      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillProperties", gModuleName)
      End Try

   End Sub

   Private Sub FillRs()
      Try
         With rsMain
            ' FillRs never writes Code, so row 0 keeps whatever Code value it already had. Only
            ' FieldName and Type are copied from the properties.
            .Rows(0)("FieldName") = IIf(FieldName = "", DBNull.Value, FieldName)
            .Rows(0)("Type") = IIf(Type = 0, DBNull.Value, Type)
         End With
      Catch ex As Exception
         Throw LANVOVEXError(ex, "FillRs", gModuleName)
      End Try

   End Sub

   Public Function GetList() As System.Data.DataTable
      Dim tDataRs As New System.Data.DataTable
      Dim clsCustomerFields As dCustomerFields

      Try
         clsCustomerFields = New dCustomerFields
         tDataRs = clsCustomerFields.GetList

         GetList = tDataRs
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetList", gModuleName)
      Finally
         tDataRs = Nothing
         clsCustomerFields = Nothing
      End Try

   End Function

   ''' <summary>
   ''' Returns True only when the data class gives back a table that is not Nothing and has at least
   ''' one row. Otherwise the properties keep their earlier values. Code is a Short, so a value
   ''' above 32767 taken from the Integer Code property fails when it is converted for this call.
   ''' </summary>
   Public Function GetRecord(ByVal Code As Short, Optional ByVal dt As System.Data.DataTable = Nothing) As Boolean

      Dim clsCustomerFields As dCustomerFields

      Try
         clsCustomerFields = New dCustomerFields

         clsCustomerFields = New dCustomerFields
         rsMain = clsCustomerFields.GetRecord(Code)


         GetRecord = False
         If Not (rsMain Is Nothing) Then
            If rsMain.Rows.Count > 0 Then
               FillProperties()
               GetRecord = True
            End If
         End If

         clsCustomerFields = Nothing
      Catch ex As Exception
         Throw LANVOVEXError(ex, "GetRecord", gModuleName)
      End Try

   End Function

   Public Function InsertUpdateRecord(ByRef UpdateMode As DataUpdateEnum) As Boolean
      Dim clsCustomerFields As New dCustomerFields

      Try
         clsCustomerFields = New dCustomerFields

         If UpdateMode = DataUpdateEnum.Insert Then
            If rsMain Is Nothing Then
               rsMain = New DataTable
            End If
         End If

         ' The insert path reloads rsMain with GetRecord(0) and then appends a blank row. FillRs
         ' writes Rows(0), so the appended row is the one filled only when the lookup for code 0
         ' returns a table that has columns but no rows.
         If UpdateMode = DataUpdateEnum.Insert Then
            ' Add new record
            GetRecord(0)

            Dim rsTmp As DataRow

            rsTmp = rsMain.NewRow
            rsMain.Rows.Add(rsTmp)
         End If

         ' To Fill Recordset
         FillRs()
         ' To Update Record
         InsertUpdateRecord = clsCustomerFields.InsertUpdateRecord(rsMain)
         ' To Fill Properties
         FillProperties()

         clsCustomerFields = Nothing
      Catch ex As Exception
         Throw LANVOVEXError(ex, "InsertUpdateRecord", gModuleName)
      End Try

   End Function


End Class
