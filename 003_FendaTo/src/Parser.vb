Namespace FendaToCommon

    ''' <summary>
    ''' Success is 0 and the failures follow as 1 to 4. Parse returns the first failure it finds,
    ''' checking characters first, then emptiness, then parentheses, then grammar.
    ''' </summary>
    Public Enum ParseResultEnum
        Success = 0
        EmptyExpression
        InvalidCharacter
        UnbalancedParentheses
        SyntaxError
    End Enum

    ''' <summary>
    ''' Checks the syntax of a UHMI expression and collects the variable names (ids) it uses.
    ''' Ids are written bare, as the editor inserts them (frmAddTagv2): a letter, "_" or "$" first,
    ''' then letters, digits and "_ $ . [ ]", the characters a variable name may hold
    ''' (VerifySupport.CheckValidChar), e.g. "Line1.Speed", "Drive[2]". Operators: + - * / \ ^ Mod,
    ''' = == &lt;&gt; != &lt; &gt; &lt;= &gt;=, And Or Xor Not (also &amp;&amp; || &amp; | !), and parentheses.
    ''' Constants are numbers and "quoted text". A name directly followed by "(" is a function
    ''' whose arguments are separated by commas; the function name is not an id.
    ''' </summary>
    Public Class Parser
        ''' <summary>
        ''' Never Nothing, because the constructor turns Nothing into an empty string; Parse then
        ''' reports EmptyExpression for it.
        ''' </summary>
        Private ReadOnly sExpression As String
        ''' <summary>
        ''' Rebuilt by every Tokenize call. nPosition is the cursor into it, shared by Peek and the
        ''' Parse methods, which move it forward as they consume tokens.
        ''' </summary>
        Private oTokens As List(Of String)
        Private nPosition As Integer
        Private ReadOnly oIds As New List(Of String)

        Public Sub New(ByVal sExpressionText As String)
            sExpression = If(sExpressionText, "")
        End Sub

        ''' <summary>The ids named in the expression, each once, in order of first use. Filled by Parse.</summary>
        Public Function GetIds() As List(Of String)
            ' Returns the live list, not a copy. The next Parse clears and refills it, and every
            ' failed Parse leaves it empty.
            Return oIds
        End Function

        Public Function Parse() As ParseResultEnum
            oIds.Clear()
            Dim eResult As ParseResultEnum = Tokenize()
            If eResult <> ParseResultEnum.Success Then Return eResult
            If oTokens.Count = 0 Then Return ParseResultEnum.EmptyExpression
            ' Parentheses are counted before the grammar runs, so an imbalance gets its own
            ' result: ")a(" drops to -1 at the first token, and "(a" ends at 1.
            Dim nDepth As Integer = 0
            For Each sToken As String In oTokens
                If sToken = "(" Then nDepth += 1
                If sToken = ")" Then nDepth -= 1
                If nDepth < 0 Then Return ParseResultEnum.UnbalancedParentheses
            Next
            If nDepth <> 0 Then Return ParseResultEnum.UnbalancedParentheses
            nPosition = 0
            ' Tokens left after a complete expression are a syntax error. For example, "2x"
            ' tokenizes as "2" and "x", and "x" is left over.
            If Not ParseBinary(0) OrElse nPosition < oTokens.Count Then
                ' Ids collected before the failure are dropped, so callers never see a partial
                ' list.
                oIds.Clear()
                Return ParseResultEnum.SyntaxError
            End If
            Return ParseResultEnum.Success
        End Function

        ' Binary operators by level, lowest precedence first.
        Private Shared ReadOnly asLevels()() As String = {
            New String() {"OR", "||", "|", "XOR"},
            New String() {"AND", "&&", "&"},
            New String() {"=", "==", "<>", "!=", "<", ">", "<=", ">="},
            New String() {"+", "-"},
            New String() {"*", "/", "\", "MOD"},
            New String() {"^"}}

        Private Function Peek() As String
            If nPosition < oTokens.Count Then Return oTokens(nPosition)
            Return Nothing
        End Function

        ''' <summary>
        ''' Recursive descent over asLevels. Each level parses its operands at the next higher level
        ''' and loops over its own operators, so operators are left-associative and higher levels
        ''' bind tighter. In "a + b * c", level 3 reads a, sees "+", and level 4 then reads b * c as
        ''' one operand. Past the last level, control passes to ParseUnary.
        ''' </summary>
        Private Function ParseBinary(ByVal nLevel As Integer) As Boolean
            If nLevel = asLevels.Length Then Return ParseUnary()
            If Not ParseBinary(nLevel + 1) Then Return False
            ' Operators are compared upper-cased, so "and", "And" and "AND" all match.
            Do While Peek() IsNot Nothing AndAlso Array.IndexOf(asLevels(nLevel), UCase(Peek())) >= 0
                nPosition += 1
                If Not ParseBinary(nLevel + 1) Then Return False
            Loop
            Return True
        End Function

        ''' <summary>
        ''' Prefix signs and negations may repeat ("--a", "Not !a") and bind only to the following
        ''' primary, so "-a ^ b" is read as (-a) ^ b.
        ''' </summary>
        Private Function ParseUnary() As Boolean
            Select Case UCase(Peek())
                Case "-", "+", "NOT", "!"
                    nPosition += 1
                    Return ParseUnary()
            End Select
            Return ParsePrimary()
        End Function

        Private Function ParsePrimary() As Boolean
            Dim sToken As String = Peek()
            If sToken Is Nothing Then Return False
            nPosition += 1
            If sToken = "(" Then
                If Not ParseBinary(0) OrElse Peek() <> ")" Then Return False
                nPosition += 1
                Return True
            End If
            ' The tokenizer only yields tokens starting with a digit, "." or a quote for numbers
            ' and complete quoted texts, so these are accepted as constants without further
            ' checks.
            If Char.IsDigit(sToken(0)) OrElse sToken(0) = "."c OrElse sToken(0) = """"c Then Return True
            ' Operator tokens and the word operators arrive here when an operand is missing, as in
            ' "a +" or "a And Or b", and fail the parse.
            If Not IsNameStart(sToken(0)) OrElse IsKeyword(sToken) Then Return False
            ' Whitespace is dropped by the tokenizer, so "f (x)" is a call just like "f(x)".
            If Peek() = "(" Then
                ' A function call: name(argument, ...)
                nPosition += 1
                ' "f()" with no arguments is accepted.
                If Peek() = ")" Then
                    nPosition += 1
                    Return True
                End If
                Do
                    ' Each argument is a full expression. A trailing comma, as in "f(a,)", fails
                    ' because ")" cannot start an operand.
                    If Not ParseBinary(0) Then Return False
                    If Peek() = "," Then
                        nPosition += 1
                    Else
                        Exit Do
                    End If
                Loop
                If Peek() <> ")" Then Return False
                nPosition += 1
                Return True
            End If
            ' Ids are matched case-sensitively. So "a + a * b" lists a and b once each, but "a +
            ' A" lists both.
            If Not oIds.Contains(sToken) Then oIds.Add(sToken)
            Return True
        End Function

        Private Shared Function IsKeyword(ByVal sToken As String) As Boolean
            Select Case UCase(sToken)
                Case "AND", "OR", "XOR", "NOT", "MOD"
                    Return True
            End Select
            Return False
        End Function

        Private Shared Function IsNameStart(ByVal c As Char) As Boolean
            Return Char.IsLetter(c) OrElse c = "_"c OrElse c = "$"c
        End Function

        Private Shared Function IsNameChar(ByVal c As Char) As Boolean
            ' ".", "[" and "]" are allowed only after the first character. So "Drive[2].Speed" is
            ' one token, while ".5" starts a number.
            Return IsNameStart(c) OrElse Char.IsDigit(c) OrElse c = "."c OrElse c = "["c OrElse c = "]"c
        End Function

        Private Function Tokenize() As ParseResultEnum
            oTokens = New List(Of String)
            Dim n As Integer = 0
            Dim nLength As Integer = sExpression.Length
            Do While n < nLength
                Dim c As Char = sExpression(n)
                Dim nStart As Integer = n
                If Char.IsWhiteSpace(c) Then
                    n += 1
                    Continue Do
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso n + 1 < nLength AndAlso Char.IsDigit(sExpression(n + 1))) Then
                    Do While n < nLength AndAlso (Char.IsDigit(sExpression(n)) OrElse sExpression(n) = "."c)
                        n += 1
                    Loop
                    ' An exponent with an optional sign may follow the digits, so "1.5e-3" is one
                    ' token. Any letter after a number other than E starts a new token.
                    If n < nLength AndAlso UCase(sExpression(n)) = "E" Then
                        n += 1
                        If n < nLength AndAlso (sExpression(n) = "+"c OrElse sExpression(n) = "-"c) Then n += 1
                        Do While n < nLength AndAlso Char.IsDigit(sExpression(n))
                            n += 1
                        Loop
                    End If
                ElseIf IsNameStart(c) Then
                    Do While n < nLength AndAlso IsNameChar(sExpression(n))
                        n += 1
                    Loop
                ElseIf c = """"c Then
                    ' The text runs to the next quote, with both quotes kept in the token. Without
                    ' a closing quote, the result is SyntaxError rather than InvalidCharacter.
                    n = sExpression.IndexOf(""""c, n + 1)
                    If n < 0 Then Return ParseResultEnum.SyntaxError
                    n += 1
                ElseIf n + 1 < nLength AndAlso Array.IndexOf({"<>", "<=", ">=", "==", "!=", "&&", "||"}, sExpression.Substring(n, 2)) >= 0 Then
                    n += 2
                ElseIf "+-*/\^=<>&|!(),".IndexOf(c) >= 0 Then
                    n += 1
                Else
                    ' Any other character, such as "#" or ";", ends tokenizing at once.
                    Return ParseResultEnum.InvalidCharacter
                End If
                ' Whitespace never reaches here because it continues the loop. Every other branch
                ' has moved n past the token.
                oTokens.Add(sExpression.Substring(nStart, n - nStart))
            Loop
            Return ParseResultEnum.Success
        End Function

    End Class

End Namespace
