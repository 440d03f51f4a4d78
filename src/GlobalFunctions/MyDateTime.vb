Imports System
Imports System.Globalization

Namespace GlobalFunctions
''' <summary>
''' Date helpers that return text, mostly ODBC escape literals meant to be spliced into SQL strings.
''' </summary>
Public Class MyDateTime
    ''' <summary>
    ''' Gives local time as "{ ts 'yyyy-MM-dd HH:mm:ss' }". The invariant culture keeps Gregorian
    ''' digits and fixed separators whatever the server culture is.
    ''' </summary>
    Public Function CurrentDateTime() As String
        Dim MyCurrentDateTime As String
        Dim ci As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        MyCurrentDateTime = "{ ts '" & _
        System.DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss", ci) & _
        "' }"

        Return MyCurrentDateTime
    End Function

    ''' <summary>
    ''' Gives the date-only form "{ d 'yyyy-MM-dd' }", built the same way.
    ''' </summary>
    Public Function CurrentDate() As String
        Dim MyCurrentDate As String
        Dim ci As CultureInfo = System.Globalization.CultureInfo.InvariantCulture
        MyCurrentDate = "{ d '" & _
        System.DateTime.Now.ToString("yyyy-MM-dd", ci) & _
        "' }"

        Return MyCurrentDate
    End Function

    ''' <summary>
    ''' Month names follow the current culture. Any FormatType other than the four names returns "".
    ''' </summary>
    Public Function FormatDateTime(ByVal SelDateTime As Date, ByVal FormatType As String) As String
        If FormatType = "DateOnly" Then
            Return Format(SelDateTime, "d MMMM yyyy")
        ElseIf FormatType = "DateAndTime" Then
            Return Format(SelDateTime, "d MMMM yyyy HH:mm:ss")
        ElseIf FormatType = "DayYear" Then
            Return Format(SelDateTime, "MMMM yyyy")
        ElseIf FormatType = "TimeOnly" Then
            Return Format(SelDateTime, "HH:mm:ss")
        Else
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Turns separate day, month and year text into a "{ d '...' }" literal. All blank gives "",
    ''' and anything not numeric or not a real calendar date gives "InvalidDate".
    ''' </summary>
    Public Function FormatDate(ByVal DateValue As String, ByVal MonthValue As String, ByVal YearValue As String) As String
        Dim ymdDateValue, RtnDateValue As String
        Dim dateFormatEntry As Date

        ' And does not short-circuit here, so all three checks always run; every part must be
        ' numeric.
        If IsNumeric(DateValue) And IsNumeric(MonthValue) And IsNumeric(YearValue) Then
            'valid value
            If MonthValue.Length < 2 Then
                MonthValue = "0" & MonthValue
            End If
            If DateValue.Length < 2 Then
                DateValue = "0" & DateValue
            End If

            Try
                ' The built value is used only to check the date: an impossible day such as 31
                ' with month 2 throws, and the catch turns that into "InvalidDate".
                dateFormatEntry = New System.DateTime(CInt(YearValue), CInt(MonthValue), CInt(DateValue), 0, 0, 0)
                ' The literal uses the padded strings, so day "7", month "3" give "-03-07". The
                ' year goes in as typed.
                ymdDateValue = "{ d '" & YearValue & "-" & MonthValue & "-" & DateValue & "' }"
                RtnDateValue = ymdDateValue
            Catch Ex As Exception
                RtnDateValue = "InvalidDate"
            End Try

        Else
            ' Blank for all three means no date was entered; a partial entry is treated as
            ' invalid.
            If Trim(DateValue) = "" And Trim(MonthValue) = "" And Trim(YearValue) = "" Then
                RtnDateValue = ""
            Else
                RtnDateValue = "InvalidDate"
            End If
        End If
        Return RtnDateValue
    End Function

End Class
End Namespace
