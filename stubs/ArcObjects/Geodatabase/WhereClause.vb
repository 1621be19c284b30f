' Part of the stand-in for ArcObjects (ESRI.ArcGIS.Geodatabase): the where-clause evaluator of the
' in-memory geodatabase (a small working replacement), written for this project. It is not ESRI's code.
' It understands comparisons (= <> != < > <= >=), IN (...), IS [NOT] NULL, [NOT] LIKE, BETWEEN,
' AND, OR, NOT and parentheses, with field names plain, "quoted" or [bracketed], and numbers or
' 'text' as values. An empty clause selects every row.
Option Strict Off

Imports System.Collections.Generic
Imports System.Globalization
Imports System.Text

Namespace ESRI.ArcGIS.Geodatabase

    Friend NotInheritable Class WhereClause

        Private Enum TokKind
            Ident
            Number
            Text
            Op
            LParen
            RParen
            Comma
            EndOfText
        End Enum

        Private Structure Tok
            Public Kind As TokKind
            Public Text As String
            Public Sub New(kind As TokKind, text As String)
                Me.Kind = kind
                Me.Text = text
            End Sub
        End Structure

        ''' <summary>A value getter: the value of a field name for the current row.</summary>
        Friend Delegate Function FieldGetter(name As String) As Object

        Private MustInherit Class Node
            Public MustOverride Function Eval(getter As FieldGetter) As Boolean
        End Class

        Private Class AndNode
            Inherits Node
            Public A, B As Node
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Return A.Eval(getter) AndAlso B.Eval(getter)
            End Function
        End Class

        Private Class OrNode
            Inherits Node
            Public A, B As Node
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Return A.Eval(getter) OrElse B.Eval(getter)
            End Function
        End Class

        Private Class NotNode
            Inherits Node
            Public A As Node
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Return Not A.Eval(getter)
            End Function
        End Class

        Private Class TrueNode
            Inherits Node
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Return True
            End Function
        End Class

        ''' <summary>An operand: a field reference or a literal.</summary>
        Private Class Operand
            Public FieldName As String
            Public Literal As Object
            Public Function Value(getter As FieldGetter) As Object
                If FieldName IsNot Nothing Then Return getter(FieldName)
                Return Literal
            End Function
        End Class

        Private Class CompareNode
            Inherits Node
            Public Left, Right As Operand
            Public Op As String
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Dim c As Integer
                If Not CompareValues(Left.Value(getter), Right.Value(getter), c) Then Return False
                Select Case Op
                    Case "=" : Return c = 0
                    Case "<>", "!=" : Return c <> 0
                    Case "<" : Return c < 0
                    Case ">" : Return c > 0
                    Case "<=" : Return c <= 0
                    Case ">=" : Return c >= 0
                End Select
                Return False
            End Function
        End Class

        Private Class InNode
            Inherits Node
            Public Left As Operand
            Public Items As New List(Of Operand)
            Public Negate As Boolean
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Dim v = Left.Value(getter)
                If IsNull(v) Then Return False
                Dim found As Boolean = False
                For Each it In Items
                    Dim c As Integer
                    If CompareValues(v, it.Value(getter), c) AndAlso c = 0 Then
                        found = True
                        Exit For
                    End If
                Next
                Return found Xor Negate
            End Function
        End Class

        Private Class NullNode
            Inherits Node
            Public Left As Operand
            Public Negate As Boolean
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Return IsNull(Left.Value(getter)) Xor Negate
            End Function
        End Class

        Private Class LikeNode
            Inherits Node
            Public Left As Operand
            Public Pattern As System.Text.RegularExpressions.Regex
            Public Negate As Boolean
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Dim v = Left.Value(getter)
                If IsNull(v) Then Return False
                Return Pattern.IsMatch(Convert.ToString(v, CultureInfo.InvariantCulture)) Xor Negate
            End Function
        End Class

        Private Class BetweenNode
            Inherits Node
            Public Left, Low, High As Operand
            Public Negate As Boolean
            Public Overrides Function Eval(getter As FieldGetter) As Boolean
                Dim v = Left.Value(getter)
                Dim c1, c2 As Integer
                If Not CompareValues(v, Low.Value(getter), c1) OrElse Not CompareValues(v, High.Value(getter), c2) Then Return False
                Return (c1 >= 0 AndAlso c2 <= 0) Xor Negate
            End Function
        End Class

        Private ReadOnly m_root As Node
        Private m_tokens As List(Of Tok)
        Private m_pos As Integer

        Private Shared ReadOnly s_cache As New Dictionary(Of String, WhereClause)

        Private Sub New(text As String)
            If String.IsNullOrWhiteSpace(text) Then
                m_root = New TrueNode()
                Return
            End If
            m_tokens = Tokenize(text)
            m_pos = 0
            m_root = ParseOr()
            If Peek().Kind <> TokKind.EndOfText Then Throw New ArgumentException("Invalid where clause: " & text)
        End Sub

        ''' <summary>The parsed clause (cached); throws ArgumentException on a clause it cannot read.</summary>
        Friend Shared Function Parse(text As String) As WhereClause
            Dim key As String = If(text, String.Empty)
            SyncLock s_cache
                Dim w As WhereClause = Nothing
                If s_cache.TryGetValue(key, w) Then Return w
                w = New WhereClause(key)
                s_cache(key) = w
                Return w
            End SyncLock
        End Function

        Friend Function Matches(getter As FieldGetter) As Boolean
            Return m_root.Eval(getter)
        End Function

        ' ---- values ----

        Private Shared Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse TypeOf v Is DBNull
        End Function

        Private Shared Function IsNumber(v As Object) As Boolean
            Return TypeOf v Is Short OrElse TypeOf v Is Integer OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse
                   TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Byte OrElse TypeOf v Is Boolean
        End Function

        Private Shared Function CompareValues(a As Object, b As Object, ByRef result As Integer) As Boolean
            If IsNull(a) OrElse IsNull(b) Then Return False
            Dim da, db As Double
            If (IsNumber(a) OrElse IsNumber(b)) AndAlso ToDouble(a, da) AndAlso ToDouble(b, db) Then
                result = da.CompareTo(db)
                Return True
            End If
            If TypeOf a Is Date OrElse TypeOf b Is Date Then
                Dim ta, tb As Date
                If Date.TryParse(Convert.ToString(a, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, ta) AndAlso
                   Date.TryParse(Convert.ToString(b, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, tb) Then
                    result = ta.CompareTo(tb)
                    Return True
                End If
            End If
            result = String.CompareOrdinal(Convert.ToString(a, CultureInfo.InvariantCulture), Convert.ToString(b, CultureInfo.InvariantCulture))
            Return True
        End Function

        Private Shared Function ToDouble(v As Object, ByRef d As Double) As Boolean
            If IsNumber(v) Then
                d = Convert.ToDouble(v, CultureInfo.InvariantCulture)
                Return True
            End If
            Return Double.TryParse(Convert.ToString(v, CultureInfo.InvariantCulture), NumberStyles.Float, CultureInfo.InvariantCulture, d)
        End Function

        ' ---- parser ----

        Private Function Peek() As Tok
            Return m_tokens(m_pos)
        End Function

        Private Function NextTok() As Tok
            Dim t = m_tokens(m_pos)
            If t.Kind <> TokKind.EndOfText Then m_pos += 1
            Return t
        End Function

        Private Function IsKeyword(t As Tok, word As String) As Boolean
            Return t.Kind = TokKind.Ident AndAlso String.Equals(t.Text, word, StringComparison.OrdinalIgnoreCase)
        End Function

        Private Function ParseOr() As Node
            Dim left = ParseAnd()
            While IsKeyword(Peek(), "OR")
                NextTok()
                left = New OrNode With {.A = left, .B = ParseAnd()}
            End While
            Return left
        End Function

        Private Function ParseAnd() As Node
            Dim left = ParseNot()
            While IsKeyword(Peek(), "AND")
                NextTok()
                left = New AndNode With {.A = left, .B = ParseNot()}
            End While
            Return left
        End Function

        Private Function ParseNot() As Node
            If IsKeyword(Peek(), "NOT") Then
                NextTok()
                Return New NotNode With {.A = ParseNot()}
            End If
            If Peek().Kind = TokKind.LParen Then
                NextTok()
                Dim inner = ParseOr()
                Expect(TokKind.RParen)
                Return inner
            End If
            Return ParseComparison()
        End Function

        Private Sub Expect(kind As TokKind)
            Dim t = NextTok()
            If t.Kind <> kind Then Throw New ArgumentException("Invalid where clause near '" & t.Text & "'")
        End Sub

        Private Function ParseOperand() As Operand
            Dim t = NextTok()
            Select Case t.Kind
                Case TokKind.Ident
                    Return New Operand With {.FieldName = t.Text}
                Case TokKind.Number
                    Return New Operand With {.Literal = Double.Parse(t.Text, CultureInfo.InvariantCulture)}
                Case TokKind.Text
                    Return New Operand With {.Literal = t.Text}
                Case TokKind.Op
                    If t.Text = "-" AndAlso Peek().Kind = TokKind.Number Then
                        Return New Operand With {.Literal = -Double.Parse(NextTok().Text, CultureInfo.InvariantCulture)}
                    End If
            End Select
            Throw New ArgumentException("Invalid where clause near '" & t.Text & "'")
        End Function

        Private Function ParseComparison() As Node
            Dim left = ParseOperand()
            Dim t = Peek()
            Dim negate As Boolean = False
            If IsKeyword(t, "NOT") Then
                NextTok()
                negate = True
                t = Peek()
            End If
            If IsKeyword(t, "IN") Then
                NextTok()
                Expect(TokKind.LParen)
                Dim n As New InNode With {.Left = left, .Negate = negate}
                If Peek().Kind <> TokKind.RParen Then
                    n.Items.Add(ParseOperand())
                    While Peek().Kind = TokKind.Comma
                        NextTok()
                        n.Items.Add(ParseOperand())
                    End While
                End If
                Expect(TokKind.RParen)
                Return n
            End If
            If IsKeyword(t, "LIKE") Then
                NextTok()
                Dim p = ParseOperand()
                Return New LikeNode With {.Left = left, .Negate = negate, .Pattern = LikeToRegex(CStr(p.Literal))}
            End If
            If IsKeyword(t, "BETWEEN") Then
                NextTok()
                Dim lo = ParseOperand()
                If Not IsKeyword(NextTok(), "AND") Then Throw New ArgumentException("Invalid where clause: BETWEEN without AND")
                Dim hi = ParseOperand()
                Return New BetweenNode With {.Left = left, .Low = lo, .High = hi, .Negate = negate}
            End If
            If negate Then Throw New ArgumentException("Invalid where clause near NOT")
            If IsKeyword(t, "IS") Then
                NextTok()
                Dim neg As Boolean = False
                If IsKeyword(Peek(), "NOT") Then
                    NextTok()
                    neg = True
                End If
                If Not IsKeyword(NextTok(), "NULL") Then Throw New ArgumentException("Invalid where clause: IS without NULL")
                Return New NullNode With {.Left = left, .Negate = neg}
            End If
            If t.Kind = TokKind.Op Then
                NextTok()
                Return New CompareNode With {.Left = left, .Op = t.Text, .Right = ParseOperand()}
            End If
            Throw New ArgumentException("Invalid where clause near '" & t.Text & "'")
        End Function

        Private Shared Function LikeToRegex(pattern As String) As System.Text.RegularExpressions.Regex
            Dim sb As New StringBuilder("^")
            For Each ch As Char In If(pattern, String.Empty)
                Select Case ch
                    Case "%"c : sb.Append(".*")
                    Case "_"c : sb.Append(".")
                    Case Else : sb.Append(System.Text.RegularExpressions.Regex.Escape(ch.ToString()))
                End Select
            Next
            sb.Append("$")
            Return New System.Text.RegularExpressions.Regex(sb.ToString(), System.Text.RegularExpressions.RegexOptions.Singleline)
        End Function

        Private Shared Function Tokenize(text As String) As List(Of Tok)
            Dim list As New List(Of Tok)
            Dim i As Integer = 0
            While i < text.Length
                Dim c As Char = text(i)
                If Char.IsWhiteSpace(c) Then
                    i += 1
                ElseIf c = "'"c Then
                    Dim sb As New StringBuilder()
                    i += 1
                    While i < text.Length
                        If text(i) = "'"c Then
                            If i + 1 < text.Length AndAlso text(i + 1) = "'"c Then
                                sb.Append("'"c)
                                i += 2
                                Continue While
                            End If
                            Exit While
                        End If
                        sb.Append(text(i))
                        i += 1
                    End While
                    i += 1
                    list.Add(New Tok(TokKind.Text, sb.ToString()))
                ElseIf c = """"c OrElse c = "["c Then
                    Dim close As Char = If(c = "["c, "]"c, """"c)
                    Dim j As Integer = text.IndexOf(close, i + 1)
                    If j < 0 Then j = text.Length
                    list.Add(New Tok(TokKind.Ident, text.Substring(i + 1, j - i - 1)))
                    i = j + 1
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < text.Length AndAlso Char.IsDigit(text(i + 1))) Then
                    Dim j As Integer = i
                    While j < text.Length AndAlso (Char.IsDigit(text(j)) OrElse text(j) = "."c OrElse text(j) = "e"c OrElse text(j) = "E"c OrElse
                                                   ((text(j) = "-"c OrElse text(j) = "+"c) AndAlso j > i AndAlso (text(j - 1) = "e"c OrElse text(j - 1) = "E"c)))
                        j += 1
                    End While
                    list.Add(New Tok(TokKind.Number, text.Substring(i, j - i)))
                    i = j
                ElseIf Char.IsLetter(c) OrElse c = "_"c Then
                    Dim j As Integer = i
                    While j < text.Length AndAlso (Char.IsLetterOrDigit(text(j)) OrElse text(j) = "_"c OrElse text(j) = "."c)
                        j += 1
                    End While
                    list.Add(New Tok(TokKind.Ident, text.Substring(i, j - i)))
                    i = j
                ElseIf c = "("c Then
                    list.Add(New Tok(TokKind.LParen, "("))
                    i += 1
                ElseIf c = ")"c Then
                    list.Add(New Tok(TokKind.RParen, ")"))
                    i += 1
                ElseIf c = ","c Then
                    list.Add(New Tok(TokKind.Comma, ","))
                    i += 1
                ElseIf "<>=!-".IndexOf(c) >= 0 Then
                    Dim two As String = If(i + 1 < text.Length, text.Substring(i, 2), String.Empty)
                    If two = "<>" OrElse two = "<=" OrElse two = ">=" OrElse two = "!=" Then
                        list.Add(New Tok(TokKind.Op, two))
                        i += 2
                    Else
                        list.Add(New Tok(TokKind.Op, c.ToString()))
                        i += 1
                    End If
                Else
                    Throw New ArgumentException("Invalid character in where clause: " & c)
                End If
            End While
            list.Add(New Tok(TokKind.EndOfText, String.Empty))
            Return list
        End Function

    End Class

End Namespace
