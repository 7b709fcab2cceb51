' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility), which can't be
' had here. It holds only the members the project calls, each doing its real work.
Namespace Microsoft.VisualBasic.Compatibility.VB6

    Public Module Support

        ''' <summary>Returns a copy of the array, so the caller's array is not shared.</summary>
        Public Function CopyArray(ByVal pSource As Array) As Array
            If pSource Is Nothing Then Return Nothing
            Return CType(pSource.Clone(), Array)
        End Function

        ''' <summary>The running program's file name without its extension.</summary>
        Public Function GetEXEName() As String
            Dim oAsm As Global.System.Reflection.Assembly = Global.System.Reflection.Assembly.GetEntryAssembly()
            If oAsm Is Nothing Then oAsm = Global.System.Reflection.Assembly.GetCallingAssembly()
            Return Global.System.IO.Path.GetFileNameWithoutExtension(oAsm.Location)
        End Function

        ''' <summary>
        ''' Formats the value with a VB6 format pattern; a null (Nothing or DBNull) gives "". For a date,
        ''' VB6 reads Y, D and S in either case ("YYYY", "DD/MMM/YYYY") and MM after the hour as minutes.
        ''' </summary>
        Public Function Format(ByVal pExpression As Object, Optional ByVal pStyle As String = "") As String
            If pExpression Is Nothing OrElse TypeOf pExpression Is Global.System.DBNull Then Return ""
            If TypeOf pExpression Is Date Then pStyle = Global.System.Text.RegularExpressions.Regex.Replace(pStyle.Replace("Y", "y").Replace("D", "d").Replace("S", "s"), "(?<=[Hh]:?)MM", "mm")
            Return Global.Microsoft.VisualBasic.Strings.Format(pExpression, pStyle)
        End Function

    End Module

End Namespace
