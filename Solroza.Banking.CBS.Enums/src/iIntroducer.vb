''' <summary>
''' Plain record linking a branch and account to the introducing branch and account, with
''' timestamps.
''' </summary>
Public Class iIntroducer
    Public BranchCode As Int32
    Public Acno As Int64
    Public Name As String
    Public IntroducedByBranchCode As Int32
    Public IntroducedByAcno As Int64
    Public CreatedOn As DateTime
    Public ModifiedOn As DateTime
    Public Flag As Int16

End Class
