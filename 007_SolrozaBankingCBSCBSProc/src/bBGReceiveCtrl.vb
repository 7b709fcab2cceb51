''' <summary>
''' Holds one control record of four GL account numbers, loaded from and saved through
''' CBSData.dBGReceiveCtrl. GetRecord fetches the table and copies its first row into the
''' properties. InsertUpdateRecord does the reverse: it writes the properties into that row, passes
''' the table to the data layer, and reloads the properties on success. The two methods share
''' rsMain, so a save after GetRecord reuses the loaded table. A zero property and a DBNull column
''' stand for each other in both directions.
''' </summary>
Public Class bBGReceiveCtrl
    Inherits BusinessCommon
    Private Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bBGReceiveCtrl"

    Private m_ReceiveGLAcNo As Double
    Private m_ChargesPLAcno As Double
    Private m_GLAcno As Double
    Private m_ContraGLAcno As Double
    ''' <summary>
    ''' Table whose first row is the record; set by GetRecord, or by InsertUpdateRecord when still
    ''' empty.
    ''' </summary>
    Private rsMain As DataTable


    Public Property ReceiveGLAcNo() As Double
        Get
            Return m_ReceiveGLAcNo
        End Get
        Set(ByVal Value As Double)
            m_ReceiveGLAcNo = Value
        End Set
    End Property


    Public Property ChargesPLAcno() As Double
        Get
            Return m_ChargesPLAcno
        End Get
        Set(ByVal Value As Double)
            m_ChargesPLAcno = Value
        End Set
    End Property

    Public Property GLAcno() As Double
        Get
            Return m_GLAcno
        End Get
        Set(ByVal Value As Double)
            m_GLAcno = Value
        End Set
    End Property

    Public Property ContraGLAcno() As Double
        Get
            Return m_ContraGLAcno
        End Get
        Set(ByVal Value As Double)
            m_ContraGLAcno = Value
        End Set
    End Property

    Private Sub fillproperties()
        ' Indexing Rows(0) on an empty table throws rather than returning Nothing, and this sits
        ' outside the Try, so callers check Rows.Count first.
        Dim rowCBSBGReceiveCtrl As DataRow = rsMain.Rows(0)
        If IsNothing(rowCBSBGReceiveCtrl) Then
            Exit Sub
        End If
        Try
            With rsMain
                ' A DBNull column becomes 0, e.g. a null ContraGLAcno leaves ContraGLAcno = 0.
                ReceiveGLAcNo = IIf(IsDBNull(.Rows(0)("ReceiveGLAcNo")), 0, .Rows(0)("ReceiveGLAcNo"))
                ChargesPLAcno = IIf(IsDBNull(.Rows(0)("ChargesPLAcno")), 0, .Rows(0)("ChargesPLAcno"))
                GLAcno = IIf(IsDBNull(.Rows(0)("GLAcno")), 0, .Rows(0)("GLAcno"))
                ContraGLAcno = IIf(IsDBNull(.Rows(0)("ContraGLAcno")), 0, .Rows(0)("ContraGLAcno"))
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillProperties", g_modName)
        End Try
    End Sub

    Private Sub FILLRS()
        Dim rowCBSBGReceiveCtrl As DataRow = rsMain.Rows(0)
        If IsNothing(rowCBSBGReceiveCtrl) Then
            Exit Sub
        End If
        Try
            With rsMain
                ' Mirrors fillproperties: a property of 0 is stored as DBNull, so an unset account
                ' round-trips as null.
                .Rows(0)("ReceiveGLAcNo") = IIf(ReceiveGLAcNo = 0, DBNull.Value, ReceiveGLAcNo)
                .Rows(0)("ChargesPLAcno") = IIf(ChargesPLAcno = 0, DBNull.Value, ChargesPLAcno)
                .Rows(0)("GLAcno") = IIf(GLAcno = 0, DBNull.Value, GLAcno)
                .Rows(0)("ContraGLAcno") = IIf(ContraGLAcno = 0, DBNull.Value, ContraGLAcno)
            End With
        Catch ex As Exception
            Throw LANVOVEXError(ex, "FillRS", g_modName)
        End Try
    End Sub

    Public Function GetRecord() As Boolean
        Dim m_objBGReceiveCtrl As New CBSData.dBGReceiveCtrl
        Dim retdtb As DataTable
        Try
            rsMain = m_objBGReceiveCtrl.GetRecord("", Nothing)
            ' With no table or no rows the result stays at its default False and the properties
            ' keep their previous values.
            If Not rsMain Is Nothing AndAlso rsMain.Rows.Count > 0 Then
                fillproperties()
                GetRecord = True
            End If
            m_objBGReceiveCtrl = Nothing
            retdtb = Nothing
        Catch ex As Exception
            Throw LANVOVEXError(ex, "GetRecord", g_modName)
        End Try
    End Function

    Public Function InsertUpdateRecord(ByRef UpdateMode As Enums.EnumClass.DataUpdateEnum, Optional ByVal blnByPassIsValid As Boolean = False) As Boolean
        Try
            Dim m_objBGReceiveCtrl As New CBSData.dBGReceiveCtrl
            If rsMain Is Nothing OrElse rsMain.Rows.Count = 0 Then
                rsMain = New DataTable

                rsMain = m_objBGReceiveCtrl.GetRecord("", Nothing)
            End If
            ' Insert replaces any fetched rows with one blank row so FILLRS has a row 0 to fill;
            ' other modes overwrite the first fetched row.
            If UpdateMode = Enums.EnumClass.DataUpdateEnum.Insert Then
                rsMain.Rows.Clear()
                rsMain.Rows.Add(rsMain.NewRow())
            End If

            FILLRS()
            Dim updated As Boolean
            ' The data layer's result becomes this method's return value.
            updated = m_objBGReceiveCtrl.InsertUpdateRecord(rsMain)

            ' Properties are reread only after a successful save, picking up whatever the data
            ' layer left in the row.
            If updated Then
                fillproperties()
            End If

            Dim rsdtb As DataTable = Nothing

            m_objBGReceiveCtrl = Nothing

            Return updated

        Catch ex As Exception
            Throw LANVOVEXError(ex, "InsertUpdateRecord", g_modName)
        End Try
    End Function
End Class
