Imports Xunit

Public Class ParserTests
  <Fact>
  Public Sub EvaluatesExpressionWithVariablesAndFunctions()
    Dim p As New clsParser.clsParser
    ' An assignment stores the variable for later expressions.
    p.Evaluate("a=2")
    Assert.Equal(2.0 ^ 3 + Math.Sqrt(16) * Math.Sin(0) - 1, CDbl(p.Evaluate("a^3+sqrt(16)*sin(0)-1")), 9)
    ' Exponentiation is right-associative: 3^2 = 9 first, then 2^9 = 512, not (2^3)^2 = 64.
    Assert.Equal(512.0, CDbl(p.Evaluate("a^3^2")), 9)
    Assert.Equal(-Math.Sin(2.0), CDbl(p.Evaluate("-sin(a)")), 9)
    ' Worked example: -max(2,3) × 2 = -6, plus 1 gives -5.
    Assert.Equal(1.0 - 2 * 3, CDbl(p.Evaluate("1+-max(a,3)*2")), 9)
    ' Unary plus and a function with no arguments both parse.
    Assert.Equal(Math.PI, CDbl(p.Evaluate("+pi()")), 9)
    ' Only the assigned a is listed; function names are not variables.
    Assert.Equal(New String() {"a"}, p.GetVariableNames())
  End Sub

  <Fact>
  Public Sub MalformedExpressionsThrow()
    Dim p As New clsParser.clsParser
    ' These exact message texts are asserted, so changing the wording breaks these tests.
    Assert.Equal("Unbalanced Parenthesis", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("(1+2")).Message)
    Assert.Equal("Undefined Variable", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("b+1")).Message)
    Assert.Equal("Divided By Zero", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("1/0")).Message)
    Assert.Equal("Unbalanced Parenthesis", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("max(1,2")).Message)
  End Sub

  <Fact>
  Public Sub AssignsValuesBeyondIntegerRange()
    Dim p As New clsParser.clsParser
    ' 1e10 is beyond Int32 range, and the assignment returns the stored value.
    Assert.Equal(10000000000.0, CDbl(p.Evaluate("x=1e10")))
    Assert.Equal(20000000000.0, CDbl(p.Evaluate("x*2")))
  End Sub

  <Fact>
  Public Sub ParsesNumbersWhateverTheCulture()
    Dim saved = Threading.Thread.CurrentThread.CurrentCulture
    ' de-DE uses a comma as its decimal separator.
    Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
    Try
      Dim p As New clsParser.clsParser
      ' A point decimal still parses as 1.5 under the comma culture.
      Assert.Equal(3.0, CDbl(p.Evaluate("1.5*2")), 9)
      ' Under de-DE, CStr(1.5) gives "1,5", and the parser reads "y=1,5*2" as 3.
      Assert.Equal(3.0, CDbl(p.Evaluate("y=" & CStr(1.5) & "*2")), 9)
    Finally
      ' The culture is restored in Finally so later tests on this thread are not affected.
      Threading.Thread.CurrentThread.CurrentCulture = saved
    End Try
  End Sub

  <Fact>
  Public Sub ListsEachVariableOfAnExpression()
    Dim p As New clsParser.clsParser
    ' Names come back once each, in order of appearance. Function names and the numeric arguments
    ' of sin give none.
    Assert.Equal(New String() {"a", "b", "c"}, p.GetVariableNames("max(a,b)*c+sin(1,5)"))
  End Sub
End Class
