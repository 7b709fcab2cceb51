' Stand-in for SQL Server (not the real server): the program's start.
Module Program
    Sub Main(ByVal args As String())
    End Sub
End Module
