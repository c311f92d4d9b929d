Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Partial Public Class DatabaseConnection
    ''' <summary>
    ''' Turns a filter in the pages' Access/DataView dialect into a MariaDB condition:
    ''' #yyyy-MM-dd# (or any date CDate reads) becomes a quoted date, "=-1" and "=True" become
    ''' "&lt;&gt;0", "=False" "=0", an empty "In ()" matches nothing, [Name] `Name`, and "*" in a Like pattern "%". In (...) and
    ''' Like need nothing. Quoted text is kept as text (its backslashes escaped). "" means no
    ''' condition.
    ''' </summary>
    Friend Shared Function AccessFilter(filter As String) As String
        If filter Is Nothing OrElse filter.Trim() = "" Then Return "1=1"
        Dim result As New StringBuilder()
        Dim plain As New StringBuilder()
        Dim i As Integer = 0
        While i < filter.Length
            Dim c As Char = filter(i)
            If c = "'"c OrElse c = "#"c OrElse c = "["c Then
                Dim closing As Char = If(c = "["c, "]"c, c)
                Dim j As Integer = i + 1
                Dim text As New StringBuilder()
                While j < filter.Length
                    If filter(j) = closing Then
                        If c = "'"c AndAlso j + 1 < filter.Length AndAlso filter(j + 1) = "'"c Then
                            text.Append("'"c)
                            j += 2
                            Continue While
                        End If
                        Exit While
                    End If
                    text.Append(filter(j))
                    j += 1
                End While
                Dim afterLike As Boolean = Regex.IsMatch(plain.ToString(), "\blike\s*$", RegexOptions.IgnoreCase)
                result.Append(Booleans(plain.ToString()))
                plain.Clear()
                If c = "#"c Then
                    result.Append("'" & CDate(text.ToString()).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'")
                ElseIf c = "["c Then
                    result.Append("`" & text.ToString().Replace("`", "``") & "`")
                Else
                    Dim value As String = text.ToString().Replace("\", "\\").Replace("'", "''")
                    If afterLike Then value = value.Replace("*", "%")
                    result.Append("'" & value & "'")
                End If
                i = j + 1
            Else
                plain.Append(c)
                i += 1
            End If
        End While
        Return result.Append(Booleans(plain.ToString())).ToString()
    End Function

    ''' <summary>The dialect's true and false outside quoted text.</summary>
    Private Shared Function Booleans(text As String) As String
        text = Regex.Replace(text, "\bIn\s*\(\s*\)", "In (NULL)", RegexOptions.IgnoreCase)
        text = Regex.Replace(text, "(?<![<>!])=\s*(-1|True)\b", "<>0", RegexOptions.IgnoreCase)
        Return Regex.Replace(text, "(?<![<>!])=\s*False\b", "=0", RegexOptions.IgnoreCase)
    End Function
End Class
