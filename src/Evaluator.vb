''' <summary>
''' Evaluates an arithmetic expression: numbers, + - * /, parentheses and unary minus, with the
''' usual precedence. Any name in the expression is asked for through the GetVariable event.
''' </summary>
Public Class Evaluator

#Region "Members"

    ''' <summary>
    ''' Handlers set value by reference; if it stays Nothing, ParseFactor throws, and any value it
    ''' is given must convert with CDbl.
    ''' </summary>
    Public Event GetVariable(ByVal name As String, ByRef value As Object)

    Private m_sExpression As String
    ''' <summary>
    ''' Index of the next unread character, shared by all the Parse functions; each one moves it
    ''' past what it consumed.
    ''' </summary>
    Private m_iPos As Integer

#End Region

#Region "Eval"

    Public Function Eval(ByVal sExpression As String) As Double
        ' Spaces are removed before parsing, so "1 2" is read as the number 12.
        m_sExpression = sExpression.Replace(" ", "")
        m_iPos = 0
        Dim dResult As Double = ParseSum()
        ' Leftover input means parsing stopped early: "2)" parses 2, then stops at ")".
        If m_iPos < m_sExpression.Length Then
            Throw New FormatException("Unexpected '" & m_sExpression.Substring(m_iPos, 1) & "' in " & sExpression)
        End If
        Return dResult
    End Function

    Private Function ParseSum() As Double
        Dim dValue As Double = ParseProduct()
        ' Looping here makes + and - left-associative: "8-3-2" gives (8-3)-2 = 3.
        Do While m_iPos < m_sExpression.Length AndAlso "+-".Contains(m_sExpression(m_iPos))
            m_iPos += 1
            ' The operator was just skipped, so it is read at m_iPos - 1.
            If m_sExpression(m_iPos - 1) = "+" Then dValue += ParseProduct() Else dValue -= ParseProduct()
        Loop
        Return dValue
    End Function

    Private Function ParseProduct() As Double
        Dim dValue As Double = ParseFactor()
        Do While m_iPos < m_sExpression.Length AndAlso "*/".Contains(m_sExpression(m_iPos))
            m_iPos += 1
            ' Dividing by zero follows Double rules and gives infinity or NaN, not an exception.
            If m_sExpression(m_iPos - 1) = "*" Then dValue *= ParseFactor() Else dValue /= ParseFactor()
        Loop
        Return dValue
    End Function

    Private Function ParseFactor() As Double
        If m_iPos >= m_sExpression.Length Then Throw New FormatException("Unexpected end of " & m_sExpression)
        Dim cNext As Char = m_sExpression(m_iPos)
        Dim iStart As Integer = m_iPos
        If cNext = "-"c OrElse cNext = "+"c Then
            m_iPos += 1
            ' Recursing into ParseFactor makes the sign bind tighter than *, so "-2*3" is (-2)*3
            ' and "--2" is 2.
            Return If(cNext = "-"c, -ParseFactor(), ParseFactor())
        ElseIf cNext = "("c Then
            m_iPos += 1
            Dim dValue As Double = ParseSum()
            If m_iPos >= m_sExpression.Length OrElse m_sExpression(m_iPos) <> ")"c Then Throw New FormatException("Missing ) in " & m_sExpression)
            m_iPos += 1
            Return dValue
        ElseIf Char.IsDigit(cNext) OrElse cNext = "."c Then
            ' Digits and dots are taken greedily, so Double.Parse rejects "1.2.3".
            Do While m_iPos < m_sExpression.Length AndAlso (Char.IsDigit(m_sExpression(m_iPos)) OrElse m_sExpression(m_iPos) = "."c)
                m_iPos += 1
            Loop
            Return Double.Parse(m_sExpression.Substring(iStart, m_iPos - iStart), Globalization.CultureInfo.InvariantCulture)
        ElseIf Char.IsLetter(cNext) Then
            ' A name starts with a letter and may go on with digits, as in "x1".
            Do While m_iPos < m_sExpression.Length AndAlso Char.IsLetterOrDigit(m_sExpression(m_iPos))
                m_iPos += 1
            Loop
            Dim sName As String = m_sExpression.Substring(iStart, m_iPos - iStart)
            Dim objValue As Object = Nothing
            RaiseEvent GetVariable(sName, objValue)
            If objValue Is Nothing Then Throw New ArgumentException("Unknown name " & sName)
            Return CDbl(objValue)
        End If
        Throw New FormatException("Unexpected '" & cNext & "' in " & m_sExpression)
    End Function

#End Region

End Class
