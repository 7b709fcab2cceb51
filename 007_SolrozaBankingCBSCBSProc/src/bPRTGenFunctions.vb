''' <summary>
''' Reads print-layout files and templates for passbook printing. One method scans a file for the
''' first line containing a keyword and reports how many lines come before it. The other parses a
''' template string of "$name,NN" markers into a table of names and two-digit lengths. The methods
''' share no state, and each rethrows any failure wrapped by LANVOVEXError with the module name.
''' </summary>
Public Class bPRTGenFunctions : Inherits BusinessCommon

    Const g_modName As String = "Solroza.Banking.CBS.CBSProc.bPRTGenFunctions"


    Public Function GetStartTransLineNo(ByRef strWord As String, ByRef myPRTFileName As String) As Short
        Dim strDummy As Object
        Dim myVar As Object
        Dim i As Short
        Try
            myVar = FreeFile()
            i = 0
            FileOpen(CInt(myVar), myPRTFileName, OpenMode.Input, OpenAccess.Default, OpenShare.Shared)
            Do While Not EOF(CInt(myVar))
                strDummy = LineInput(CInt(myVar))
                If Trim(CStr(strDummy)) = "" Then
                    i = i + 1
                Else
                    ' Blank lines and lines without the trimmed, upper-cased word both add to the
                    ' count. For example, a blank line, then a header, then a line containing the
                    ' word gives 2. If no line matches, the result is the total number of lines.
                    If InStr(CStr(strDummy), Trim(UCase(strWord))) = 0 Then
                        i = i + 1
                    Else
                        Exit Do
                    End If
                End If
            Loop
            FileClose(CInt(myVar))
            GetStartTransLineNo = i
        Catch excep As Exception
            Throw LANVOVEXError(excep, "FillProperties", g_modName)
        End Try
    End Function

    Function FillPassBookPrtVarNames(ByVal strFull As String, ByRef myArray(,) As String) As Short
        Dim i As Short, intL As Short
        Dim intK As Integer, inPos As Integer, k As Short, inPos1 As Integer

        Dim prtVarName As String
        Dim prtVarLen As Object
        Dim strLeft As String
        Dim strRight As String
        Dim prtVarType As Object

        ' Rows are filled from 1 upward, so row 0 stays empty. Columns 0 to 2 hold the name, the
        ' length and an empty string.
        ReDim myArray(99, 99)

        Try

            i = 1
            intL = 0

            If Trim(strFull) <> "" Then
                Do
                    inPos1 = InStr(i, strFull, "$")
                    If inPos1 = 0 Then Exit Do
                    inPos = InStr(inPos1, strFull, ",")
                    If inPos = 0 Then Exit Do

                    ' For "AB $NAME,20 X": inPos1=4, inPos=9, intK=4, the name is "NAME", the
                    ' length is Val("20")=20, and the remaining text is " X".
                    intK = inPos - 1 - inPos1
                    prtVarName = Mid(strFull, inPos1 + 1, intK)
                    prtVarLen = Val(Mid(strFull, inPos + 1, 2))
                    strLeft = Left(strFull, inPos1 - 1)
                    strRight = Mid(strFull, inPos + 3)
                    prtVarType = False
                    k = k + 1
                    myArray(k, 0) = prtVarName
                    myArray(k, 1) = prtVarLen
                    myArray(k, 2) = ""
                    ' Parsing restarts at position 1 of the remaining text. The loop exits once no
                    ' "$" or no later comma is found.
                    strFull = strRight
                    i = 1
                Loop Until inPos1 = 0
            End If

            ' The result is the number of markers parsed, or 0 for blank input.
            FillPassBookPrtVarNames = k
        Catch excep As Exception
            Throw LANVOVEXError(excep, "FillPassBookPrtVarNames", g_modName)
        End Try
    End Function

End Class
