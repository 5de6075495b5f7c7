' Stands in for Outlook's item filtering (Items.Restrict/Find) and for its MAPI property names (the
' schema names that PropertyAccessor and "@SQL=" filters take).
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Outlook

    Friend Module Mapi
        Friend Const PublicStrings As String = "{00020329-0000-0000-C000-000000000046}"

        ''' <summary>
        ''' Turns a schema name into the key an item stores it under: "tag:0037" for a proptag (any
        ''' type), "user:Name" for a named property of PS_PUBLIC_STRINGS (Outlook's user properties),
        ''' "string:{GUID}/Name" and "id:{GUID}/8516" for other named properties.
        ''' </summary>
        Friend Function Key(schema As String) As String
            Dim s = schema.Trim()
            Dim m = Regex.Match(s, "/mapi/proptag/0x([0-9a-f]{4})([0-9a-f]{4})$", RegexOptions.IgnoreCase)
            If m.Success Then Return "tag:" & m.Groups(1).Value.ToUpperInvariant()
            m = Regex.Match(s, "/mapi/string/(\{[0-9a-f-]+\})/(.+?)(/[0-9a-f]{8})?$", RegexOptions.IgnoreCase)
            If m.Success Then
                If String.Equals(m.Groups(1).Value, PublicStrings, StringComparison.OrdinalIgnoreCase) Then Return "user:" & m.Groups(2).Value
                Return "string:" & m.Groups(1).Value.ToUpperInvariant() & "/" & m.Groups(2).Value
            End If
            m = Regex.Match(s, "/mapi/id/(\{[0-9a-f-]+\})/(?:0x)?([0-9a-f]{4})([0-9a-f]{4})?$", RegexOptions.IgnoreCase)
            If m.Success Then Return "id:" & m.Groups(1).Value.ToUpperInvariant() & "/" & m.Groups(2).Value.ToUpperInvariant()
            ' Only these three urn:schemas names are turned into proptag keys; Outlook accepts
            ' many more (such as urn:schemas:httpmail:datereceived), which here fall through as
            ' lowercased text instead.
            Select Case s.ToLowerInvariant()
                Case "urn:schemas:httpmail:textdescription" : Return "tag:1000"
                Case "urn:schemas:httpmail:subject" : Return "tag:0037"
                Case "urn:schemas:httpmail:htmldescription" : Return "tag:1013"
            End Select
            Return s.ToLowerInvariant()
        End Function
    End Module

    ''' <summary>Orders property values: missing first, then dates, numbers or text (case-insensitive).</summary>
    Friend Class ValueComparer
        Implements IComparer(Of Object)

        Public Function Compare(x As Object, y As Object) As Integer Implements IComparer(Of Object).Compare
            If x Is Nothing OrElse y Is Nothing Then Return If(x Is Nothing, 0, 1) - If(y Is Nothing, 0, 1)
            If TypeOf x Is Date AndAlso TypeOf y Is Date Then Return CDate(x).CompareTo(CDate(y))
            If IsNumeric(x) AndAlso IsNumeric(y) AndAlso Not TypeOf x Is String Then Return CDbl(x).CompareTo(CDbl(y))
            Return String.Compare(x.ToString(), y.ToString(), StringComparison.OrdinalIgnoreCase)
        End Function
    End Class

    ''' <summary>
    ''' A parsed Restrict/Find filter. Jet: "[Name] op 'value'" where Name is an item property or a
    ''' user property. DASL ("@SQL="): "schema" op 'value', "schema" like '%x%', "schema" is [not] null.
    ''' Conditions join with And/Or/Not and parentheses. A missing property matches only "is null".
    ''' </summary>
    Friend Class Filter
        Private ReadOnly m_Tokens As New List(Of String)
        Private m_Pos As Integer
        Private ReadOnly m_Root As Func(Of StoreItem, Boolean)

        Friend Sub New(text As String)
            Dim s = text.Trim()
            If s.StartsWith("@SQL=", StringComparison.OrdinalIgnoreCase) Then s = s.Substring(5)
            Tokenize(s)
            m_Root = ParseOr()
            If m_Pos < m_Tokens.Count Then Throw New ArgumentException("Cannot parse the condition: " & text)
        End Sub

        Friend Function Matches(item As StoreItem) As Boolean
            Return m_Root(item)
        End Function

        Private Sub Tokenize(s As String)
            Dim i = 0
            While i < s.Length
                Dim c = s(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "["c Then
                    Dim e = s.IndexOf("]"c, i)
                    m_Tokens.Add("F" & s.Substring(i + 1, e - i - 1)) : i = e + 1
                ElseIf c = """"c Then
                    Dim e = s.IndexOf(""""c, i + 1)
                    m_Tokens.Add("F" & s.Substring(i + 1, e - i - 1)) : i = e + 1
                ElseIf c = "'"c Then
                    Dim sb As New System.Text.StringBuilder()
                    i += 1
                    While i < s.Length
                        If s(i) = "'"c Then
                            If i + 1 < s.Length AndAlso s(i + 1) = "'"c Then sb.Append("'"c) : i += 2 : Continue While
                            Exit While
                        End If
                        sb.Append(s(i)) : i += 1
                    End While
                    m_Tokens.Add("V" & sb.ToString()) : i += 1
                ElseIf c = "("c OrElse c = ")"c Then
                    m_Tokens.Add("P" & c) : i += 1
                ElseIf "<>=".IndexOf(c) >= 0 Then
                    Dim op = c.ToString()
                    If i + 1 < s.Length AndAlso "<>=".IndexOf(s(i + 1)) >= 0 Then op &= s(i + 1)
                    m_Tokens.Add("O" & op) : i += op.Length
                Else
                    Dim st = i
                    While i < s.Length AndAlso Not Char.IsWhiteSpace(s(i)) AndAlso "()<>='""[".IndexOf(s(i)) < 0
                        i += 1
                    End While
                    Dim w = s.Substring(st, i - st)
                    Select Case w.ToUpperInvariant()
                        Case "AND", "OR", "NOT", "LIKE", "IS", "NULL" : m_Tokens.Add("K" & w.ToUpperInvariant())
                        Case Else : m_Tokens.Add("V" & w)
                    End Select
                End If
            End While
        End Sub

        Private Function Peek() As String
            Return If(m_Pos < m_Tokens.Count, m_Tokens(m_Pos), "")
        End Function

        Private Function Take() As String
            m_Pos += 1
            Return m_Tokens(m_Pos - 1)
        End Function

        Private Function ParseOr() As Func(Of StoreItem, Boolean)
            Dim left = ParseAnd()
            While Peek() = "KOR"
                Take()
                Dim l = left, r = ParseAnd()
                left = Function(i) l(i) OrElse r(i)
            End While
            Return left
        End Function

        Private Function ParseAnd() As Func(Of StoreItem, Boolean)
            Dim left = ParseNot()
            While Peek() = "KAND"
                Take()
                Dim l = left, r = ParseNot()
                left = Function(i) l(i) AndAlso r(i)
            End While
            Return left
        End Function

        Private Function ParseNot() As Func(Of StoreItem, Boolean)
            If Peek() = "KNOT" Then
                Take()
                Dim inner = ParseNot()
                Return Function(i) Not inner(i)
            End If
            If Peek() = "P(" Then
                Take()
                Dim inner = ParseOr()
                If Take() <> "P)" Then Throw New ArgumentException("Missing ) in the condition.")
                Return inner
            End If
            Dim field = Take()
            If Not field.StartsWith("F") Then Throw New ArgumentException("A property name was expected: " & field.Substring(1))
            Dim name = field.Substring(1)
            Dim op = Take()
            ' Is Null and Like are accepted after a bracketed Jet name too, though Outlook allows
            ' them only in DASL filters. DASL content-index keywords such as ci_startswith or
            ' ci_phrasematch are not recognised: they arrive as a value token in the operator
            ' slot, and parsing throws.
            If op = "KIS" Then
                Dim negate = Peek() = "KNOT"
                If negate Then Take()
                If Take() <> "KNULL" Then Throw New ArgumentException("Null was expected after Is.")
                Return Function(i) (i.FieldValue(name) Is Nothing) <> negate
            End If
            Dim value = Take().Substring(1)
            If op = "KLIKE" Then
                Dim pattern = "^" & Regex.Escape(value).Replace("%", ".*").Replace("_", ".") & "$"
                Return Function(i)
                           Dim v = i.FieldValue(name)
                           Return v IsNot Nothing AndAlso Regex.IsMatch(v.ToString(), pattern, RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                       End Function
            End If
            If Not op.StartsWith("O") Then Throw New ArgumentException("An operator was expected after " & name & ".")
            Dim oper = op.Substring(1)
            Return Function(i) Compare(i.FieldValue(name), oper, value)
        End Function

        Private Shared Function Compare(actual As Object, op As String, text As String) As Boolean
            If actual Is Nothing Then Return False
            Dim c As Integer
            If TypeOf actual Is Date Then
                Dim d As Date
                If Not TryDate(text, d) Then Return False
                ' Jet and DASL compare to the minute.
                c = Truncate(CDate(actual)).CompareTo(Truncate(d))
            ElseIf TypeOf actual Is Boolean Then
                Dim b = text.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse text = "1" OrElse text = "-1"
                c = CBool(actual).CompareTo(b)
            ElseIf IsNumeric(actual) AndAlso Not TypeOf actual Is String Then
                Dim n As Double
                If Not Double.TryParse(text, NumberStyles.Any, CultureInfo.InvariantCulture, n) Then Return False
                c = CDbl(actual).CompareTo(n)
            Else
                c = String.Compare(actual.ToString(), text, StringComparison.OrdinalIgnoreCase)
            End If
            Select Case op
                Case "=" : Return c = 0
                Case "<>" : Return c <> 0
                Case "<" : Return c < 0
                Case "<=" : Return c <= 0
                Case ">" : Return c > 0
                Case ">=" : Return c >= 0
            End Select
            Throw New ArgumentException("Unknown operator " & op)
        End Function

        Private Shared Function Truncate(d As Date) As Date
            Return New Date(d.Year, d.Month, d.Day, d.Hour, d.Minute, 0)
        End Function

        Private Shared Function TryDate(text As String, ByRef d As Date) As Boolean
            ' Outlook reads Jet filter dates in the user's regional format. This stub tries en-US
            ' first, so a day-first date string is read month-first whenever both readings are
            ' valid.
            Return Date.TryParse(text, CultureInfo.GetCultureInfo("en-US"), DateTimeStyles.None, d) OrElse
                   Date.TryParse(text, CultureInfo.CurrentCulture, DateTimeStyles.None, d)
        End Function
    End Class

End Namespace
