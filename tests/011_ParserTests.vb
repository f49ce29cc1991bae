Imports Xunit

Public Class ParserTests
  <Fact>
  Public Sub EvaluatesExpressionWithVariablesAndFunctions()
    Dim p As New clsParser.clsParser
    p.Evaluate("a=2")
    Assert.Equal(2.0 ^ 3 + Math.Sqrt(16) * Math.Sin(0) - 1, CDbl(p.Evaluate("a^3+sqrt(16)*sin(0)-1")), 9)
    Assert.Equal(512.0, CDbl(p.Evaluate("a^3^2")), 9)
    Assert.Equal(New String() {"a"}, p.GetVariableNames())
  End Sub

  <Fact>
  Public Sub MalformedExpressionsThrow()
    Dim p As New clsParser.clsParser
    Assert.Equal("Unbalanced Parenthesis", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("(1+2")).Message)
    Assert.Equal("Undefined Variable", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("b+1")).Message)
    Assert.Equal("Divided By Zero", Assert.ThrowsAny(Of Exception)(Function() p.Evaluate("1/0")).Message)
  End Sub
End Class
