Imports System.Text.RegularExpressions

Namespace Utilities
    ''' <summary>
    ''' The filter and criteria texts that the pages hand the library are written in Access's
    ''' dialect; ToSql makes them MariaDB's: #yyyy-MM-dd [HH:mm[:ss]]# dates become quoted
    ''' literals, "= -1" (Access's True) becomes "&lt;&gt; 0", an empty "In ()" matches nothing,
    ''' and Like patterns take % and _ for * and ?.
    ''' </summary>
    Friend NotInheritable Class FilterExpression
        Private Shared ReadOnly AccessDate As New Regex("#\s*(\d{4}-\d{1,2}-\d{1,2}(?:\s+\d{1,2}:\d{2}(?::\d{2})?)?)\s*#")
        Private Shared ReadOnly AccessTrue As New Regex("([\w.\]]+)\s*=\s*-1(?![\d.])")
        Private Shared ReadOnly EmptyIn As New Regex("\bIn\s*\(\s*\)", RegexOptions.IgnoreCase)
        Private Shared ReadOnly LikePattern As New Regex("\bLike\s+'((?:[^']|'')*)'", RegexOptions.IgnoreCase)

        Friend Shared Function ToSql(filter As String) As String
            If String.IsNullOrWhiteSpace(filter) Then Return ""
            Dim sql As String = AccessDate.Replace(filter, "'$1'")
            sql = AccessTrue.Replace(sql, "$1<>0")
            sql = EmptyIn.Replace(sql, "In (NULL)")
            Return LikePattern.Replace(sql, Function(m) "Like '" & m.Groups(1).Value.Replace("*", "%").Replace("?", "_") & "'")
        End Function

        ''' <summary>" WHERE filter" in MariaDB's dialect, or "" for an empty filter.</summary>
        Friend Shared Function Where(filter As String) As String
            Dim sql As String = ToSql(filter).Trim()
            If sql = "" Then Return ""
            Return If(sql.StartsWith("where ", StringComparison.OrdinalIgnoreCase), " ", " WHERE ") & sql
        End Function
    End Class
End Namespace
