' Stand-in for the outside region-calendar library RegionCalendar, not the real one. It has no
' region calendar tables: a "region date" here is the same day as the English date, written
' yyyy/MM/dd, so conversions go both ways unchanged and month/day arithmetic is the Gregorian one.
Imports System.Globalization

Namespace RegionCalendar

    Public Module RegionCalendar
        Private Const DateFormat As String = "yyyy/MM/dd"

        ''' <summary>The region date of an English date, as text.</summary>
        Public Function GetRegionDate(ByVal pEnglishDate As Date) As String
            Return pEnglishDate.ToString(DateFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The English date of a region date given as text.</summary>
        Public Function GetEnglishDate(ByVal pRegionDate As String) As Date
            Return Date.ParseExact(pRegionDate, DateFormat, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The region date pMonths months after pRegionDate.</summary>
        Public Function AddRegionMonths(ByVal pRegionDate As String, ByVal pMonths As Integer) As String
            Return GetRegionDate(GetEnglishDate(pRegionDate).AddMonths(pMonths))
        End Function

        ''' <summary>The region date pDays days after pRegionDate.</summary>
        Public Function AddRegionDays(ByVal pRegionDate As String, ByVal pDays As Integer) As String
            Return GetRegionDate(GetEnglishDate(pRegionDate).AddDays(pDays))
        End Function
    End Module

End Namespace
