Imports System.Runtime.CompilerServices

Public Class DateHelper
    ''' <summary>
    ''' Accurately accounts for leap years, daylight savings, etc
    ''' </summary>
    Public Shared Sub Age(dob As Date, asAt As Date, ByRef years As Integer, ByRef months As Integer, ByRef days As Integer)
        ' Borrows a month when the day difference is negative, using the length of the month
        ' before asAt. E.g. day 20 to day 10 in a leap-year March gives -10 + 29 = 19 days.
        days = asAt.Day - dob.Day
        If days < 0 Then
            asAt = asAt.AddMonths(-1)

            days += DateTime.DaysInMonth(asAt.Year, asAt.Month)
        End If

        ' Borrows a year the same way, e.g. month 2 minus month 5 gives -3 + 12 = 9 months.
        months = asAt.Month - dob.Month
        If months < 0 Then
            asAt = asAt.AddYears(-1)
            months += 12
        End If

        years = asAt.Year - dob.Year
    End Sub

    ''' <summary>
    ''' Returns the UNIX Epoch
    ''' </summary>
    Public Shared Function UNIXTimeEpoch() As DateTime
        ' Kind is Utc, so ToLocalTime and the subtraction treat the epoch as UTC.
        Return New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
    End Function

    ''' <summary>
    ''' Returns in the local system time for "value", which is deemed to be in UNIX time
    ''' </summary>
    Public Shared Function UNIXTimeToDateTime(value As Long) As Date
        Dim retVal As Date = UNIXTimeEpoch()
        ' E.g. 86400 gives one day after the epoch in UTC, returned in local time.
        retVal = retVal.AddSeconds(value)
        Return retVal.ToLocalTime
    End Function

    ''' <summary>
    ''' Returns the UNIX time for "value", which is deemed to be in local system time
    ''' </summary>
    Public Shared Function DateTimeToUNIXTime(value As Date) As Long
        ' ToUniversalTime treats a Date of Unspecified kind as local. CLng rounds fractional
        ' seconds to the nearest whole second rather than truncating.
        Dim retVal As TimeSpan = value.ToUniversalTime.Subtract(UNIXTimeEpoch)
        Return CLng(retVal.TotalSeconds)
    End Function

    ''' <summary>
    ''' Converts a javascript date object to a .NET DateTime object
    ''' </summary>
    Public Shared Function JavascriptDateObjectToDotNetDateTime(o As Object) As Date
        If o Is Nothing OrElse IsDBNull(o) Then Throw New ArgumentNullException("o", "Value required")

        If o.GetType Is GetType(Date) Then
            Return CDate(o)
        Else
            ' Any other type is late-bound: its getVarDate method is invoked by reflection and the
            ' result converted with CDate.
            Return CDate(o.GetType.InvokeMember("getVarDate", System.Reflection.BindingFlags.InvokeMethod, Nothing, o, Nothing))
        End If
    End Function
End Class
