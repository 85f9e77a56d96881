' Stand-in for the POS suite's shared helper library (CLRUtility.Utilitys), which is not to be had
' here: only the members the pages call.
Namespace CLRUtility

    Public Class Utilitys

        ''' <summary>The SQL date literal for a date, quoted, e.g. '2026-10-01'.</summary>
        Public Shared Function FormatDate(ByVal value As Date) As String
            Return "'" & value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture) & "'"
        End Function

        ''' <summary>
        ''' A month and a year picker: selects named name_month and name_year, with the given month and
        ''' year selected and the years from yearsBefore before to yearsAfter after the given year. The
        ''' pages ask only for month and year, so the display mode, the day and the other switches
        ''' are taken and not used.
        ''' </summary>
        Public Shared Function ShowDropDownListDate(ByVal name As String, ByVal cssClass As String, ByVal displayMode As Integer,
                                                    ByVal selectDay As Integer, ByVal selectMonth As Integer, ByVal selectYear As Integer,
                                                    ByVal yearsBefore As Integer, ByVal yearsAfter As Integer,
                                                    ByVal ParamArray switches() As Boolean) As String
            Dim html As New StringBuilder
            html.Append("<select name=""" & name & "_month"" id=""" & name & "_month"" class=""" & cssClass & """>")
            For m As Integer = 1 To 12
                html.Append("<option value=""" & m & """" & If(m = selectMonth, " selected=""selected""", "") & ">" & m & "</option>")
            Next
            html.Append("</select> <select name=""" & name & "_year"" id=""" & name & "_year"" class=""" & cssClass & """>")
            For y As Integer = selectYear - yearsBefore To selectYear + yearsAfter
                html.Append("<option value=""" & y & """" & If(y = selectYear, " selected=""selected""", "") & ">" & y & "</option>")
            Next
            html.Append("</select>")
            Return html.ToString
        End Function

    End Class

End Namespace
