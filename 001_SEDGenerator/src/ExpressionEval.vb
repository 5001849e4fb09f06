Imports System.Xml
Imports System.Globalization

Namespace ExpressionEvaluation

    ''' <summary>
    ''' Se lanza cuando la fórmula cita un campo que el artículo no tiene; la regla no se aplica.
    ''' </summary>
    Public Class NotFoundNodeException
        Inherits Exception

        Public Sub New(ByVal reference As String)
            MyBase.New("No se encuentra el campo " & reference)
        End Sub
    End Class

    ''' <summary>
    ''' Evalúa una fórmula de Validation.xml sobre un artículo (ArticuloSED). El lenguaje tiene
    ''' números (cultura invariante), textos entre comillas simples, referencias Grupo.campo (el
    ''' texto de ese campo de ese grupo del artículo), los operadores or and not = &lt;&gt; &lt;
    ''' &gt; &lt;= &gt;= + - * / y paréntesis. Las comparaciones son numéricas cuando los dos lados
    ''' son números y de texto ordinal en otro caso.
    ''' </summary>
    Public Class ExpressionEval
        Private m_formula As String
        Private m_document As XmlDocument
        Private m_node As XmlNode
        ''' <summary>
        ''' m_tokens and m_pos form the parser's shared cursor: EvaluateBool fills and resets them,
        ''' and each parse method reads the token at m_pos and moves past what it consumes.
        ''' </summary>
        Private m_tokens As List(Of String)
        Private m_pos As Integer

        ''' <summary>
        ''' Only stores its arguments; the formula is not tokenized or checked until EvaluateBool,
        ''' so a badly written formula fails there and not here.
        ''' </summary>
        Public Sub New(ByVal formula As String, ByVal document As XmlDocument, ByVal node As XmlNode)
            m_formula = formula
            m_document = document
            m_node = node
        End Sub

        ''' <summary>
        ''' True cuando el artículo incumple la regla. Una fórmula mal escrita o que no da un valor
        ''' lógico lanza una excepción con el motivo.
        ''' </summary>
        Public Function EvaluateBool() As Boolean
            ' Tokenizing and resetting the cursor on each call lets the same evaluator be run more
            ' than once.
            m_tokens = tokenize(m_formula)
            m_pos = 0
            ' Parsing builds a tree of closures and reads no field. Fields are read only when
            ' expr() runs below, so NotFoundNodeException comes from that call, and only for
            ' references that evaluation actually reaches.
            Dim expr As Func(Of Object) = parseOr()
            ' Leftover tokens mean the grammar stopped early: for "1 2", parseOr takes "1", m_pos
            ' is 1 of 2, and this throws naming '2'.
            If m_pos < m_tokens.Count Then
                Throw New Exception("Símbolo inesperado '" & m_tokens(m_pos) & "' en la expresión")
            End If
            Dim result As Object = expr()
            ' A formula such as "Grupo.campo + 1" parses fine but yields a Double, which is
            ' refused here.
            If Not TypeOf result Is Boolean Then
                Throw New Exception("La expresión no da un valor lógico")
            End If
            Return CBool(result)
        End Function

        ''' <summary>
        ''' Splits the formula into quoted texts (quotes kept), words of letters, digits, '_' and
        ''' '.', two-character operators and single symbols. A quote ends at the next quote, so
        ''' quoted text cannot contain one.
        ''' </summary>
        Private Shared Function tokenize(ByVal text As String) As List(Of String)
            Dim tokens As New List(Of String)
            Dim i As Integer = 0
            While i < text.Length
                Dim ch As Char = text(i)
                If Char.IsWhiteSpace(ch) Then
                    i = i + 1
                ElseIf ch = "'"c Then
                    Dim fin As Integer = text.IndexOf("'"c, i + 1)
                    If fin < 0 Then Throw New Exception("Falta cerrar la comilla en la expresión")
                    tokens.Add(text.Substring(i, fin - i + 1))
                    i = fin + 1
                ElseIf Char.IsLetterOrDigit(ch) OrElse ch = "_"c OrElse ch = "."c Then
                    Dim ini As Integer = i
                    While i < text.Length AndAlso (Char.IsLetterOrDigit(text(i)) OrElse text(i) = "_"c OrElse text(i) = "."c)
                        i = i + 1
                    End While
                    tokens.Add(text.Substring(ini, i - ini))
                ElseIf i + 1 < text.Length AndAlso (text.Substring(i, 2) = "<>" OrElse text.Substring(i, 2) = "<=" OrElse text.Substring(i, 2) = ">=") Then
                    tokens.Add(text.Substring(i, 2))
                    i = i + 2
                ElseIf "=<>+-*/()".IndexOf(ch) >= 0 Then
                    tokens.Add(ch)
                    i = i + 1
                Else
                    Throw New Exception("Carácter no válido '" & ch & "' en la expresión")
                End If
            End While
            Return tokens
        End Function

        ''' <summary>
        ''' Gives "" past the end. No real token is empty, since even a quoted one keeps its two
        ''' quotes, so "" always means end of input.
        ''' </summary>
        Private Function peek() As String
            If m_pos < m_tokens.Count Then Return m_tokens(m_pos)
            Return ""
        End Function

        Private Function accept(ByVal token As String) As Boolean
            If String.Compare(peek(), token, StringComparison.OrdinalIgnoreCase) = 0 Then
                m_pos = m_pos + 1
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Precedence from loosest to tightest follows the call chain: or, and, not, one
        ''' comparison, + and -, * and /, unary minus, then operands and parentheses. Each loop
        ''' makes its operator left-associative.
        ''' </summary>
        Private Function parseOr() As Func(Of Object)
            Dim left As Func(Of Object) = parseAnd()
            While accept("or")
                ' Copying to l and r inside the loop gives each closure its own operands;
                ' capturing left directly would make the new closure call itself once left is
                ' reassigned.
                Dim l As Func(Of Object) = left
                Dim r As Func(Of Object) = parseAnd()
                ' OrElse skips the right side when the left is True, so a missing field on the
                ' right is never read in that case.
                left = Function() toBool(l()) OrElse toBool(r())
            End While
            Return left
        End Function

        Private Function parseAnd() As Func(Of Object)
            Dim left As Func(Of Object) = parseNot()
            While accept("and")
                Dim l As Func(Of Object) = left
                Dim r As Func(Of Object) = parseNot()
                left = Function() toBool(l()) AndAlso toBool(r())
            End While
            Return left
        End Function

        ''' <summary>
        ''' Recursive, so "not not x" works. Not binds looser than comparisons, so "not A.b = 1"
        ''' negates the whole comparison.
        ''' </summary>
        Private Function parseNot() As Func(Of Object)
            If accept("not") Then
                Dim operand As Func(Of Object) = parseNot()
                Return Function() Not toBool(operand())
            End If
            Return parseComparison()
        End Function

        ''' <summary>
        ''' Takes at most one comparison: in "1 &lt; 2 &lt; 3" the second "&lt;" is left unconsumed,
        ''' and EvaluateBool rejects it.
        ''' </summary>
        Private Function parseComparison() As Func(Of Object)
            Dim left As Func(Of Object) = parseAdditive()
            Dim op As String = peek()
            If op = "=" OrElse op = "<>" OrElse op = "<" OrElse op = ">" OrElse op = "<=" OrElse op = ">=" Then
                m_pos = m_pos + 1
                Dim right As Func(Of Object) = parseAdditive()
                Return Function() compare(op, left(), right())
            End If
            Return left
        End Function

        ''' <summary>
        ''' Example: "10 - 3 - 2" builds (10 - 3) - 2 = 5. op is declared inside the loop, so each
        ''' closure keeps its own operator.
        ''' </summary>
        Private Function parseAdditive() As Func(Of Object)
            Dim left As Func(Of Object) = parseMultiplicative()
            While peek() = "+" OrElse peek() = "-"
                Dim op As String = m_tokens(m_pos)
                m_pos = m_pos + 1
                Dim l As Func(Of Object) = left
                Dim r As Func(Of Object) = parseMultiplicative()
                left = Function() arithmetic(op, l(), r())
            End While
            Return left
        End Function

        Private Function parseMultiplicative() As Func(Of Object)
            Dim left As Func(Of Object) = parseUnary()
            While peek() = "*" OrElse peek() = "/"
                Dim op As String = m_tokens(m_pos)
                m_pos = m_pos + 1
                Dim l As Func(Of Object) = left
                Dim r As Func(Of Object) = parseUnary()
                left = Function() arithmetic(op, l(), r())
            End While
            Return left
        End Function

        Private Function parseUnary() As Func(Of Object)
            If accept("-") Then
                Dim operand As Func(Of Object) = parseUnary()
                Return Function() -toNumber(operand())
            End If
            Return parsePrimary()
        End Function

        ''' <summary>
        ''' Tries a parenthesised expression, a quoted text, a number and a Grupo.campo reference,
        ''' in that order. Trying the number first makes "1.5" a number, and a word with no dot,
        ''' such as "abc" or a stray "and", reaches the final throw.
        ''' </summary>
        Private Function parsePrimary() As Func(Of Object)
            Dim token As String = peek()
            If token.Length = 0 Then Throw New Exception("La expresión termina antes de tiempo")
            m_pos = m_pos + 1
            If token = "(" Then
                Dim inner As Func(Of Object) = parseOr()
                If Not accept(")") Then Throw New Exception("Falta cerrar un paréntesis en la expresión")
                Return inner
            End If
            If token.StartsWith("'") Then
                ' Strips the surrounding quotes, so 'abc' gives abc.
                Dim text As String = token.Substring(1, token.Length - 2)
                Return Function() text
            End If
            Dim number As Double
            If Double.TryParse(token, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then
                Return Function() number
            End If
            Dim dot As Integer = token.IndexOf(".")
            ' Needs a letter first and a dot that is neither first nor last. The split is at the
            ' first dot, so "A.b.c" reads the path A/b.c.
            If dot > 0 AndAlso dot < token.Length - 1 AndAlso Char.IsLetter(token(0)) Then
                Return Function() reference(token.Substring(0, dot), token.Substring(dot + 1))
            End If
            Throw New Exception("Símbolo inesperado '" & token & "' en la expresión")
        End Function

        ''' <summary>
        ''' El texto del campo, como número si lo es.
        ''' </summary>
        Private Function reference(ByVal group As String, ByVal field As String) As Object
            ' The XPath is relative to the article node, so group and field are nested child
            ' element names under it.
            Dim node As XmlNode = m_node.SelectSingleNode(group & "/" & field)
            If node Is Nothing Then Throw New NotFoundNodeException(group & "." & field)
            Dim number As Double
            ' Numeric field text comes back as a Double so that comparisons against numbers are
            ' numeric. A field holding "007" becomes 7, so comparing it with '007' compares the
            ' texts "7" and "007" and finds them not equal. Other text is returned untrimmed.
            If Double.TryParse(node.InnerText.Trim, NumberStyles.Float, CultureInfo.InvariantCulture, number) Then Return number
            Return node.InnerText
        End Function

        Private Shared Function toBool(ByVal value As Object) As Boolean
            If Not TypeOf value Is Boolean Then Throw New Exception("Se esperaba un valor lógico en la expresión")
            Return CBool(value)
        End Function

        Private Shared Function toNumber(ByVal value As Object) As Double
            If Not TypeOf value Is Double Then Throw New Exception("Se esperaba un número en la expresión")
            Return CDbl(value)
        End Function

        ''' <summary>
        ''' Only the four parsed operators reach here, so Case Else is "/". Division by zero gives
        ''' infinity or NaN, not an exception.
        ''' </summary>
        Private Shared Function arithmetic(ByVal op As String, ByVal left As Object, ByVal right As Object) As Object
            Select Case op
                Case "+" : Return toNumber(left) + toNumber(right)
                Case "-" : Return toNumber(left) - toNumber(right)
                Case "*" : Return toNumber(left) * toNumber(right)
                Case Else : Return toNumber(left) / toNumber(right)
            End Select
        End Function

        Private Shared Function compare(ByVal op As String, ByVal left As Object, ByVal right As Object) As Boolean
            Dim result As Integer
            ' Mixed kinds compare as invariant text, ordinal and case-sensitive. For example, 10
            ' against '9' compares "10" with "9" and finds 10 smaller; booleans become "True" or
            ' "False".
            If TypeOf left Is Double AndAlso TypeOf right Is Double Then
                result = CDbl(left).CompareTo(CDbl(right))
            Else
                result = String.CompareOrdinal(Convert.ToString(left, CultureInfo.InvariantCulture), Convert.ToString(right, CultureInfo.InvariantCulture))
            End If
            Select Case op
                Case "=" : Return result = 0
                Case "<>" : Return result <> 0
                Case "<" : Return result < 0
                Case ">" : Return result > 0
                Case "<=" : Return result <= 0
                Case Else : Return result >= 0
            End Select
        End Function
    End Class

End Namespace
