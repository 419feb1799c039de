' Stand-in for SQL Server over SQLite: the translation of this project's T-SQL to SQLite.
' - statements separated only by line breaks are cut apart (a line that starts with CREATE, ALTER,
'   INSERT, UPDATE, DELETE or DROP outside brackets starts a new one);
' - [brackets], dbo. prefixes and CLUSTERED go; OtherDb.dbo.Table reads OtherDb.Table (attached);
' - SELECT TOP n becomes LIMIT n at the end of that SELECT; Alias=expression in a select list becomes
'   expression AS Alias; DELETE tbl becomes DELETE FROM tbl;
' - GETDATE(), GETDATE()-n (n days back), ISNULL, LEFT, RIGHT and CONVERT(DATE, x) become SQLite calls
'   that give the same value;
' - text columns of a CREATE TABLE or ALTER TABLE ADD compare without case (COLLATE NOCASE), and
'   VARCHAR(MAX) is a plain VARCHAR;
' - SQLite refuses a non-constant default in ALTER TABLE ADD, so there GETDATE() is written as the
'   time of the ALTER, a constant.
' Dates are text yyyy-MM-dd HH:mm:ss.fff, so that text comparison orders them.
Namespace System.Data.SqlClient

    Friend Module TSql

        Private Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
        Private Const SqlNow As String = "strftime('%Y-%m-%d %H:%M:%f','now','localtime')"
        Private Const Opt As RegexOptions = RegexOptions.IgnoreCase
        Private ReadOnly arrStarts() As String = {"CREATE", "ALTER", "INSERT", "UPDATE", "DELETE", "DROP"}
        Private ReadOnly arrListEnds() As String = {"FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION"}
        Private ReadOnly arrNotAlias() As String = {"FROM", "WHERE", "AND", "OR", "THEN", "ELSE", "END", "WHEN", "ORDER", "GROUP", "AS"}

        Friend Function FormatDate(dtm As Date) As String
            Return dtm.ToString(DateFormat, CultureInfo.InvariantCulture)
        End Function

        Friend Function ParseDate(str As String) As Date
            Return Date.Parse(str, CultureInfo.InvariantCulture)
        End Function

        Friend Function IsDateText(str As String) As Boolean
            Return Regex.IsMatch(str, "^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$")
        End Function

        ''' <summary>The .NET type of a declared SQL type, or Nothing when the type says nothing.</summary>
        Friend Function KindOf(strType As String) As Type
            Dim s As String = If(strType, "").ToLowerInvariant()
            If s = "" Then Return Nothing
            If s.Contains("bit") Then Return GetType(Boolean)
            If s.Contains("bigint") Then Return GetType(Long)
            If s.Contains("int") Then Return GetType(Integer)
            If s.Contains("dec") OrElse s.Contains("numeric") OrElse s.Contains("money") Then Return GetType(Decimal)
            If s.Contains("float") OrElse s.Contains("real") OrElse s.Contains("double") Then Return GetType(Double)
            If s.Contains("date") OrElse s.Contains("time") Then Return GetType(Date)
            If s.Contains("char") OrElse s.Contains("text") Then Return GetType(String)
            Return Nothing
        End Function

        ''' <summary>Translates a command text; the type of each CAST(x AS type) AS Alias goes into dicCasts.</summary>
        Friend Function Translate(strSQL As String, dicCasts As Dictionary(Of String, String)) As String
            Dim lstLiterals As New List(Of String)
            Dim s As String = Regex.Replace(strSQL, "'(?:[^']|'')*'", Function(m)
                                                                        lstLiterals.Add(m.Value)
                                                                        Return ChrW(1) & (lstLiterals.Count - 1) & ChrW(1)
                                                                    End Function)
            s = s.Replace("[", "").Replace("]", "")
            s = Regex.Replace(s, "\b(\w+)\.dbo\.", "$1.", Opt)
            s = Regex.Replace(s, "\bdbo\.", "", Opt)
            s = Regex.Replace(s, "\b(NON)?CLUSTERED\b", "", Opt)
            s = Regex.Replace(s, "\bISNULL\s*\(", "IFNULL(", Opt)
            s = Regex.Replace(s, "\bLEFT\s*\(", "TSQL_LEFT(", Opt)
            s = Regex.Replace(s, "\bRIGHT\s*\(", "TSQL_RIGHT(", Opt)
            s = Regex.Replace(s, "\bCONVERT\s*\(\s*DATE\s*,", "strftime('%Y-%m-%d 00:00:00.000',", Opt)
            s = Regex.Replace(s, "\bCOLLATE\s+\w*_CS_\w*", "COLLATE BINARY", Opt)
            s = Regex.Replace(s, "\bCOLLATE\s+\w*_CI_\w*", "COLLATE NOCASE", Opt)

            Dim lstOut As New List(Of String)
            For Each st In SplitStatements(s)
                If Regex.IsMatch(st, "^\s*(CREATE|ALTER)\s+TABLE\b", Opt) Then
                    st = Regex.Replace(st, "\b(n?varchar|n?char|n?text)\b(\s*\(\s*\d+\s*\))?", "$0 COLLATE NOCASE", Opt)
                    st = Regex.Replace(st, "\(\s*MAX\s*\)", "", Opt)
                End If
                If Regex.IsMatch(st, "^\s*ALTER\s+TABLE\b", Opt) Then
                    st = Regex.Replace(st, "\bGETDATE\s*\(\s*\)", "'" & FormatDate(Date.Now) & "'", Opt)
                End If
                st = Regex.Replace(st, "\bGETDATE\s*\(\s*\)\s*-\s*(\d+)", SqlNow.Replace("'localtime'", "'localtime','-$1 days'"), Opt)
                st = Regex.Replace(st, "\bGETDATE\s*\(\s*\)", SqlNow, Opt)
                st = Regex.Replace(st, "^(\s*DELETE)\s+(?!FROM\b)", "$1 FROM ", Opt)
                st = RewriteTop(st)
                st = RewriteAliases(st)
                If dicCasts IsNot Nothing Then CollectCasts(st, dicCasts)
                lstOut.Add(st)
            Next
            s = String.Join(";" & vbLf, lstOut)
            Return Regex.Replace(s, ChrW(1) & "(\d+)" & ChrW(1), Function(m) lstLiterals(CInt(m.Groups(1).Value)))
        End Function

        Private Function SplitStatements(s As String) As List(Of String)
            Dim lstRes As New List(Of String)
            Dim sb As New Text.StringBuilder
            Dim intDepth As Integer = 0
            For Each strLine In Regex.Split(s, "(?<=\n)")
                Dim strTrim As String = strLine.TrimStart()
                Dim bolStart As Boolean = arrStarts.Any(Function(k) Regex.IsMatch(strTrim, "^" & k & "\b", Opt))
                If bolStart AndAlso intDepth = 0 AndAlso sb.ToString().Trim() <> "" Then
                    lstRes.Add(sb.ToString())
                    sb.Clear()
                End If
                sb.Append(strLine)
                intDepth += strLine.Count(Function(c) c = "("c) - strLine.Count(Function(c) c = ")"c)
            Next
            lstRes.Add(sb.ToString())
            Return lstRes.Select(Function(x) x.Trim().TrimEnd(";"c)).Where(Function(x) x <> "").ToList()
        End Function

        ''' <summary>Index of the first ")" that closes the bracket level at intFrom, or the end.</summary>
        Private Function LevelEnd(s As String, intFrom As Integer) As Integer
            Dim intDepth As Integer = 0
            For i = intFrom To s.Length - 1
                If s(i) = "("c Then
                    intDepth += 1
                ElseIf s(i) = ")"c Then
                    If intDepth = 0 Then Return i
                    intDepth -= 1
                End If
            Next
            Return s.Length
        End Function

        Private Function RewriteTop(st As String) As String
            Do
                Dim m = Regex.Match(st, "\bSELECT(\s+DISTINCT)?\s+TOP\s*\(?\s*(\d+)\s*\)?", Opt)
                If Not m.Success Then Return st
                Dim strHead As String = "SELECT" & m.Groups(1).Value & " "
                st = st.Remove(m.Index, m.Length).Insert(m.Index, strHead)
                Dim intEnd As Integer = LevelEnd(st, m.Index + strHead.Length)
                st = st.Insert(intEnd, " LIMIT " & m.Groups(2).Value & " ")
            Loop
        End Function

        Private Function IsWordAt(s As String, i As Integer, strWord As String) As Boolean
            If i > 0 AndAlso (Char.IsLetterOrDigit(s(i - 1)) OrElse s(i - 1) = "_"c) Then Return False
            If String.Compare(s, i, strWord, 0, strWord.Length, StringComparison.OrdinalIgnoreCase) <> 0 Then Return False
            Dim j As Integer = i + strWord.Length
            Return j >= s.Length OrElse Not (Char.IsLetterOrDigit(s(j)) OrElse s(j) = "_"c)
        End Function

        Private Function RewriteAliases(st As String) As String
            Dim lstSelects = Regex.Matches(st, "\bSELECT\b(\s+DISTINCT\b)?", Opt).Cast(Of Match)().Reverse().ToList()
            For Each m In lstSelects
                Dim lstItems As New List(Of Integer())
                Dim intStart As Integer = m.Index + m.Length
                Dim intDepth As Integer = 0
                Dim i As Integer = intStart
                While i < st.Length
                    Dim c As Char = st(i)
                    If c = "("c Then
                        intDepth += 1
                    ElseIf c = ")"c Then
                        If intDepth = 0 Then Exit While
                        intDepth -= 1
                    ElseIf c = ","c AndAlso intDepth = 0 Then
                        lstItems.Add({intStart, i})
                        intStart = i + 1
                    ElseIf intDepth = 0 AndAlso arrListEnds.Any(Function(w) IsWordAt(st, i, w)) Then
                        Exit While
                    End If
                    i += 1
                End While
                lstItems.Add({intStart, i})
                lstItems.Reverse()
                For Each item In lstItems
                    Dim strItem As String = st.Substring(item(0), item(1) - item(0))
                    Dim mm = Regex.Match(strItem, "^(\s*)([A-Za-z_]\w*)\s*=(?!=)\s*([\s\S]*?)(\s*)$")
                    If mm.Success Then
                        st = st.Remove(item(0), item(1) - item(0)).Insert(item(0), mm.Groups(1).Value & mm.Groups(3).Value & " AS " & mm.Groups(2).Value & mm.Groups(4).Value)
                    End If
                Next
            Next
            Return st
        End Function

        Private Sub CollectCasts(st As String, dicCasts As Dictionary(Of String, String))
            For Each m As Match In Regex.Matches(st, "\bCAST\s*\(", Opt)
                Dim intOpen As Integer = m.Index + m.Length
                Dim intClose As Integer = LevelEnd(st, intOpen)
                If intClose >= st.Length Then Continue For
                Dim mType = Regex.Match(st.Substring(intOpen, intClose - intOpen), "\bAS\s+([A-Za-z]+)\s*(\([^()]*\))?\s*$", Opt)
                Dim mAlias = Regex.Match(st.Substring(intClose + 1), "^\s+(?:AS\s+)?([A-Za-z_]\w*)", Opt)
                If mType.Success AndAlso mAlias.Success AndAlso Not arrNotAlias.Contains(mAlias.Groups(1).Value.ToUpperInvariant()) Then
                    dicCasts(mAlias.Groups(1).Value) = mType.Groups(1).Value
                End If
            Next
        End Sub

    End Module

End Namespace
