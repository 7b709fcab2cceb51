' Evaluates one binary step of a text formula. Each operand is a literal number, a negative number
' written with an M prefix, or an F-prefixed key looked up in a DataTable. The caller passes the
' operator's 1-based position and character. GetFormulaAmt2 cuts out the operand on each side,
' puts the result in TBAMT and rewrites the formula string in place, so repeated calls can reduce
' it step by step. Errors are reported as a False return instead of being raised.
Option Strict Off
Option Explicit On

Imports System.Data.OracleClient
Imports Microsoft.VisualBasic.Compatibility
Imports Solroza.Banking.CBS.Enums
Imports iCBS6.Utils
Imports System.Web
Imports System.Transactions
Imports Solroza.SystemUtils

Partial Public Class dGLStatisticRep : Inherits DataCommon


#Region "Event(s)"
#End Region

    ''' <summary>
    ''' The formula is passed ByRef so the caller sees the reduced string. If OperatorCh matches no
    ''' case, TBAMT keeps the value the caller passed in.
    ''' </summary>
    Private Function GetFormulaAmt2(ByRef rsAmt As DataTable, ByRef TBAMT As Double, ByRef StrCalc1 As String, ByVal OP As Long, ByVal OperatorCh As String, ByVal SearchFld As String, ByVal GetValueFld As String) As Boolean

        Dim RightAmt As Double, LeftCalc As String
        Dim RightCalc As String, LeftValue As Double
        Dim TmpTB As DataRow, TmpTB2 As DataRow
        Dim tmprs As System.Data.DataTable
        Dim tmprs2 As System.Data.DataTable

        Try
            'Checking which formula on left side of the operator
            If InStrRev(StrCalc1, "*", CInt(OP - 1)) > 0 Then
                LeftCalc = Mid(StrCalc1, InStrRev(StrCalc1, "*", OP - 1) + 1, OP - 1 - InStrRev(StrCalc1, "*", CInt(OP - 1)))
            ElseIf InStrRev(StrCalc1, "/", CInt(OP - 1)) > 0 Then
                LeftCalc = Mid(StrCalc1, InStrRev(StrCalc1, "/", OP - 1) + 1, OP - 1 - InStrRev(StrCalc1, "/", CInt(OP - 1)))
            ElseIf InStrRev(StrCalc1, "+", CInt(OP - 1)) > 0 Then
                LeftCalc = Mid(StrCalc1, InStrRev(StrCalc1, "+", OP - 1) + 1, OP - 1 - InStrRev(StrCalc1, "+", CInt(OP - 1)))
            ElseIf InStrRev(StrCalc1, "-", CInt(OP - 1)) > 0 Then
                LeftCalc = Mid(StrCalc1, InStrRev(StrCalc1, "-", OP - 1) + 1, OP - 1 - InStrRev(StrCalc1, "-", CInt(OP - 1)))

            Else
                LeftCalc = Mid(StrCalc1, 1, OP - 1)
            End If
            'find right calc
            If InStr(CInt(OP + 1), StrCalc1, "/") > 0 Then
                RightCalc = Mid(StrCalc1, OP + 1, InStr(CInt(OP + 1), StrCalc1, "/") - OP - 1)
            ElseIf InStr(CInt(OP + 1), StrCalc1, "+") > 0 Then
                RightCalc = Mid(StrCalc1, OP + 1, InStr(CInt(OP + 1), StrCalc1, "+") - OP - 1)
            ElseIf InStr(CInt(OP + 1), StrCalc1, "-") > 0 Then
                RightCalc = Mid(StrCalc1, OP + 1, InStr(CInt(OP + 1), StrCalc1, "-") - OP - 1)
            Else
                RightCalc = Mid(StrCalc1, OP + 1)
            End If
            'DO CALCULATION ON LEFT SIDE
            If UCase(Left(Trim(LeftCalc), 1)) = "F" Then
                tmprs = rsAmt
                If tmprs.Rows.Count > 0 Then
                    For Each TmpTB In rsAmt.Rows
                        ' Any row whose SearchFld equals the text after "F" supplies the value,
                        ' and a later match overrides an earlier one. With no match the operand
                        ' stays 0.
                        If TmpTB("" & SearchFld & "") = Mid(Trim(LeftCalc), 2) Then
                            LeftValue = Val(TmpTB(GetValueFld) & "")

                        End If
                    Next
                End If
                tmprs = Nothing
            ElseIf Left(Trim(LeftCalc), 1) = "M" Then
                ' An "M" prefix marks a negative number, so a minus sign can't be mistaken for an
                ' operator.
                LeftValue = Val(Mid(Trim(LeftCalc), 2)) * -1
            Else
                LeftValue = Val(Trim(LeftCalc))
            End If
            'DO CALCULATION ON RIGHT SIDE
            'If Right Calculation is a field value then take value of that field
            If UCase(Left(Trim(RightCalc), 1)) = "F" Then
                tmprs2 = rsAmt
                If tmprs2.Rows.Count > 0 Then
                    For Each TmpTB2 In rsAmt.Rows
                        If TmpTB2("" & SearchFld & "") = Mid(Trim(RightCalc), 2) Then
                            RightAmt = Val(TmpTB2(GetValueFld) & "")

                        End If
                    Next
                End If
                tmprs2 = Nothing
            ElseIf Left(Trim(RightCalc), 1) = "M" Then
                RightAmt = Val(Mid(Trim(RightCalc), 2)) * -1
            Else
                RightAmt = Val(Trim(RightCalc))
            End If

            Select Case OperatorCh
                Case "*"
                    TBAMT = LeftValue * RightAmt
                Case "+"
                    TBAMT = LeftValue + RightAmt
                Case "/"
                    ' Division by zero yields 0 rather than infinity.
                    If RightAmt <> 0 Then
                        TBAMT = LeftValue / RightAmt
                    Else
                        TBAMT = 0

                    End If
                Case "-"
                    TBAMT = LeftValue - RightAmt
            End Select
            ' The whole operand-operator-operand text is replaced with the result, and a negative
            ' result is written with an "M" prefix. For example, "F10+5*2" with OP 6 gives
            ' LeftCalc "5" and RightCalc "2", so TBAMT becomes 10 and the string becomes "F10+10".
            StrCalc1 = Replace(StrCalc1, LeftCalc & OperatorCh & RightCalc, CStr(IIf(TBAMT < 0, "M", "") + Trim(Math.Abs(TBAMT))), 1, -1)
            Return True
        Catch ex As Exception
            ' StrCalc1 is only reassigned on success, so the caller's string is left unchanged
            ' here.
            Return False

        End Try
    End Function

End Class
