' Evaluates text expressions made of numbers, quoted strings, named variables, assignments and
' built-in functions, and returns the result as an Object. Evaluate drives a recursive-descent
' chain: evalExp1 handles "name = expr", evalExp2 handles + and -, evalExp3 handles * / %,
' evalExp4 handles right-associative ^, evalExp5 handles signs and function calls, evalExp6
' handles brackets, and atom handles literals and variable reads. Every level shares one cursor
' (mexp, mexpidx) and the current token (mtoken, mtokentype), which only GetToken advances. Each
' level therefore expects the first token of its operand to be loaded already, and leaves the
' token after the operand loaded. Variables persist in mVarCollection across calls until Clear,
' and mArgNum, set as a side effect of IsFunction while tokenizing, tells evalExp5 how to read a
' function's arguments.
Option Explicit On

Public Class clsParser
  ''' <summary>
  ''' Holds one clsVar per assigned name in first-assignment order, and the 1-based indices from
  ''' GetVarIdx point into it.
  ''' </summary>
  Private mVarCollection As New Collection
  Private mUnknownVarCollection As New Collection
  ''' <summary>
  ''' VB string literals have no escapes, so this marker is the two characters backslash and zero,
  ''' and a first-character test on it sees a backslash, which matches no operator.
  ''' </summary>
  Private EOE As String = "\0"
  Private mexp As String = ""
  ''' <summary>
  ''' Counts the characters of mexp already consumed (0-based), so GetToken reads the next character
  ''' with Mid(mexp, mexpidx + 1, 1).
  ''' </summary>
  Private mexpidx As Integer = 0
  Private mtoken As String = ""
  Private mtokentype As TokenTypes = TokenTypes.None
  ''' <summary>
  ''' Holds the arity of the function name most recently tokenized: 0 means no argument, 1 means a
  ''' single operand, and anything else means a bracketed comma list.
  ''' </summary>
  Protected mArgNum As Integer = 1

  Private Enum TokenTypes
    None
    Delimiter
    Variable
    Number
    CharString
    ReservedFunction
  End Enum

  Private Enum VariableTypes
    vDouble
    vInteger
    vString
  End Enum

  Private Class clsVar
    Public VarName As String = ""
    Public Value As Object

    Public ValueType As VariableTypes
  End Class


  ''' <summary>
  ''' Drops every variable but leaves the tokenizer state as it is.
  ''' </summary>
  Public Sub Clear()
    mVarCollection = New Collection
  End Sub

  ''' <summary>
  ''' Returns Nothing rather than an empty array when no variable has been assigned yet.
  ''' </summary>
  Public Function GetVariableNames() As String()
    Dim s() As String
    Dim i As Integer
    Dim v As clsVar

    If mVarCollection.Count = 0 Then
      Return Nothing
    Else
      ReDim s(mVarCollection.Count - 1)
      For i = 1 To mVarCollection.Count
        v = CType(mVarCollection.Item(i), clsVar)
        s(i - 1) = v.VarName
      Next
      Return s
    End If
  End Function

  ''' <summary>
  ''' Tokenizes without evaluating and lists each Variable token in order, duplicates included,
  ''' leaving out function names, numbers and strings. Commas become spaces because a comma is no
  ''' delimiter and would otherwise glue "a,b" into one name. It overwrites the shared cursor and
  ''' mArgNum just as Evaluate does.
  ''' </summary>
  Public Function GetVariableNames(ByVal exp As String) As String()
    Dim s() As String = Nothing
    Dim varidx As Integer = 0

    mexp = Replace(exp, ",", " ") : mexpidx = 0
    GetToken()
    Do While mtoken <> EOE
      If mtokentype = TokenTypes.Variable Then
        ReDim Preserve s(varidx)
        s(varidx) = mtoken
        varidx += 1
      End If
      GetToken()
    Loop
    Return s
  End Function

  ''' <summary>
  ''' The whole text must be consumed: for "2 3" the chain stops after 2 with mtoken "3", so "Syntax
  ''' Error" is raised.
  ''' </summary>
  Public Function Evaluate(ByVal expstr As String) As Object
    Dim result As Object = Nothing

    mexp = expstr : mexpidx = 0

    GetToken()
    If mtoken = EOE Then
      Throw New Exception("No expression")
    End If
    result = evalExp1()

    If (mtoken <> EOE) Then
      Throw New Exception("Syntax Error")
    End If
    Return result
  End Function

  ''' <summary>
  ''' An assignment needs one token of lookahead: after a variable name, the next token is read, and
  ''' if it is not "=" the cursor is rewound so evalExp2 sees the name first. For "x = 2+3" this
  ''' creates x if needed, stores 5 and returns 5.
  ''' </summary>
  Private Function evalExp1() As Object
    Dim result As Object = Nothing

    Dim varidx As Integer = 0
    Dim svToken As String
    Dim stptt As TokenTypes = TokenTypes.None
    Dim svToken2 As String = ""
    If (mtokentype = TokenTypes.Variable) Then
      svToken = mtoken
      stptt = mtokentype

      GetToken()
      If (mtoken <> "=") Then
        Putback()
        ' Putback moves only the cursor, so the name and its type are restored by hand.
        mtoken = svToken : mtokentype = stptt
      Else
        ' GetVarIdx reads the name from mtoken, so the name must be back in mtoken before the
        ' call.
        mtoken = svToken
        varidx = GetVarIdx()
        GetToken()
        result = evalExp2()
        SetVar(varidx, result)
        Return result
      End If
    End If

    Return evalExp2()
  End Function

  ''' <summary>
  ''' Works left-associatively, so "5-2-1" gives (5-2)-1 = 2, and the operator is taken from the
  ''' first character of the current token.
  ''' </summary>
  Private Function evalExp2() As Object
    Dim result As Object = Nothing

    Dim op As Char = Nothing
    Dim partialresult As Object = Nothing

    result = evalExp3()

    op = CChar(Mid(mtoken, 1, 1))
    Do While (op = "+" Or op = "-")
      GetToken()
      partialresult = evalExp3()
      Select Case (op)
        Case "-"
          If TypeOf result Is String Or TypeOf partialresult Is String Then
            Throw New Exception("Strings cannot be subtracted!")
          Else
            result = result - partialresult
          End If
        Case "+"
          ' When either side is a string, + joins their text forms, so "a" + 1 gives "a1";
          ' otherwise late binding adds the two numbers.
          If TypeOf result Is String Or TypeOf partialresult Is String Then
            Dim s As String = result.ToString() + partialresult.ToString()
            result = s
          Else
            result = result + partialresult
          End If
      End Select
      op = CChar(Mid(mtoken, 1, 1))
    Loop

    Return result
  End Function

  ''' <summary>
  ''' Works left-associatively, so "8/4*2" gives 4.
  ''' </summary>
  Private Function evalExp3() As Object
    Dim result As Object = Nothing

    Dim op As Char = Nothing
    Dim partialresult As Object = Nothing

    result = evalExp4()

    op = CChar(Mid(mtoken, 1, 1))
    Do While (op = "*" Or op = "/" Or op = "%")
      GetToken()
      partialresult = evalExp4()

      Select Case (op)
        Case "*"
          result = result * partialresult
        Case "/"
          ' The divisor is checked before the late-bound division, and Mod on Doubles keeps
          ' fractions, so 7.5 % 2 gives 1.5.
          If (partialresult = 0.0) Then
            Throw New Exception("Divided By Zero")
          End If
          result = result / partialresult
        Case "%"
          If (partialresult = 0.0) Then
            Throw New Exception("Divided By Zero")
          End If
          result = result Mod partialresult
      End Select
      op = CChar(Mid(mtoken, 1, 1))
    Loop

    Return result
  End Function

  ''' <summary>
  ''' Recursing into itself for the exponent makes ^ right-associative: "2^3^2" gives 2^9 = 512. The
  ''' exponent goes through evalExp5, so "2^-1" gives 0.5.
  ''' </summary>
  Private Function evalExp4() As Object
    Dim result As Object
    Dim partialresult As Object

    result = evalExp5()

    If (mtoken = "^") Then
      GetToken()
      partialresult = evalExp4()
      result = result ^ partialresult
    End If

    Return result
  End Function

  ''' <summary>
  ''' A leading "+" is consumed and dropped, while "-" is kept in op. A function name is handled by
  ''' its arity: 0 goes to ExecFunc0, 1 falls through to the single operand below, and any other
  ''' arity starts the raw comma-list scan.
  ''' </summary>
  Private Function evalExp5() As Object
    Dim result As Object = Nothing
    Dim op As String = ""

    If (mtokentype = TokenTypes.Delimiter) And _
       ((mtoken = "+") Or (mtoken = "-")) Then
      op = mtoken
      GetToken()
    ElseIf mtokentype = TokenTypes.ReservedFunction Then
      op = mtoken
      GetToken()
      ' The token after the name, expected to be "(", is already loaded, and the two GetToken
      ' calls pass ")" and load what follows, so "pi()*2" continues at "*".
      If mArgNum = 0 Then
        result = ExecFunc0(op)
        mArgNum = 1
        GetToken() : GetToken()
        Return result
      ElseIf mArgNum <> 1 Then
        Dim args() As String
        Dim pcnt As Integer = 0
        Dim args_idx As Integer = 0
        ReDim args(0) : args_idx = 0
        ' mexpidx is the 0-based position just past "(", so adding 1 gives Mid the 1-based
        ' position of the next character. At the end of the loop it is the 1-based position of the
        ' closing ")", which equals the 0-based position after it, so the final GetToken resumes
        ' behind the call.
        mexpidx += 1
        Dim c As String = Mid(mexp, mexpidx, 1)
        ' pcnt tracks bracket depth, so only top-level commas split the arguments:
        ' "max(min(1,2),3)" yields "min(1,2)" and "3".
        While Not (c = ")" And pcnt = 0)
          ' Mid past the end gives "", so a missing closing bracket ends the scan here.
          If c = "" Then Throw New Exception("Unbalanced Parenthesis")
          If c = "," And pcnt = 0 Then
            args_idx += 1
            ReDim Preserve args(args_idx)
          Else
            args(args_idx) = CStr(args(args_idx) + Mid(mexp, mexpidx, 1))
            If Mid(mexp, mexpidx, 1) = "(" Then
              pcnt += 1
            ElseIf Mid(mexp, mexpidx, 1) = ")" Then
              pcnt -= 1
            End If
          End If
          mexpidx += 1
          c = Mid(mexp, mexpidx, 1)
        End While

        Dim varV() As Object
        Dim cnt As Integer
        Dim curexp As String, curexpidx As Integer
        Dim curtokentype As TokenTypes, curtoken As String
        Dim saveArgNum As Integer
        ReDim varV(args.Length - 1)
        For cnt = 0 To args.Length - 1
          ' An argument that exactly matches a defined name takes that variable's value directly;
          ' anything else, even " b" with its space, is evaluated as a sub-expression.
          If IsVariable(CStr(args(cnt))) Then
            varV(cnt) = FindVar(CStr(args(cnt)))
          Else
            ' Evaluate reuses the shared cursor and mArgNum, so saving and restoring them here
            ' lets arguments hold their own function calls. Any failure inside an argument
            ' surfaces only as "Unanalyzed argument".
            curexp = mexp : curexpidx = mexpidx
            curtokentype = mtokentype : curtoken = mtoken
            saveArgNum = mArgNum
            Try
              varV(cnt) = Evaluate(CStr(args(cnt)))
            Catch ex As Exception
              Throw New Exception("Unanalyzed argument")
            End Try
            mexp = curexp : mexpidx = curexpidx
            mtokentype = curtokentype : mtoken = curtoken
            mArgNum = saveArgNum
          End If
        Next

        ' The handler is chosen by how many arguments were actually found, not by mArgNum.
        Select Case args.Length
          Case 2
            result = ExecFunc2(op, varV(0), varV(1))
          Case 3
            result = ExecFunc3(op, varV(0), varV(1), varV(2))
          Case 4
            result = ExecFunc4(op, varV(0), varV(1), varV(2), varV(3))
          Case Is > 4
            result = ExecFuncMore(op, varV)
        End Select

        ' Resets the arity so later tokens do not take the list path.
        mArgNum = 1
        GetToken()
        Return result
      End If
    End If

    ' Unary signs and one-argument functions apply only to the next bracket, atom or function
    ' call, so "-2^2" gives 4, "sin x^2" is (sin x)^2 and "-sin(x)" is -(sin(x)).
    If mtokentype = TokenTypes.ReservedFunction Then
      result = evalExp5()
    Else
      result = evalExp6()
    End If

    ' Reaching the IsFunction test also makes IsFunction set mArgNum again for op.
    If (op = "-") Then
      result = -result
    ElseIf (IsFunction(op)) Then
      result = ExecFunc(op, result)
    End If

    Return result
  End Function

  ''' <summary>
  ''' A bracket restarts at evalExp2 rather than evalExp1, so an assignment cannot appear inside
  ''' brackets.
  ''' </summary>
  Private Function evalExp6() As Object
    Dim result As Object
    If (mtoken = "(") Then
      GetToken()
      result = evalExp2()
      If (mtoken <> ")") Then
        Throw New Exception("Unbalanced Parenthesis")
      End If
      GetToken()
    Else
      result = atom()
    End If
    Return result
  End Function

  ''' <summary>
  ''' Every number becomes a Double, parsed with the invariant culture after commas are turned into
  ''' dots, so "2,5" gives 2.5. A string comes back without its quotes, and any other token, such as
  ''' an operator or EOE, raises "Syntax Error".
  ''' </summary>
  Private Function atom() As Object
    Dim result As Object

    Select Case (mtokentype)
      Case TokenTypes.Number
        Try
          result = Double.Parse(Replace(mtoken, ",", "."), Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception
          Throw New Exception("Syntax Error")
        End Try
        GetToken()
      Case TokenTypes.Variable
        result = FindVar(mtoken)
        GetToken()
      Case TokenTypes.CharString
        result = mtoken
        GetToken()
      Case Else
        Throw New Exception("Syntax Error")
    End Select
    Return result
  End Function

  ''' <summary>
  ''' Searches linearly for an exact name and raises "Undefined Variable" for any name never
  ''' assigned.
  ''' </summary>
  Private Function FindVar(ByVal varname As String) As Object
    Dim i As Integer
    Dim v As clsVar
    For i = 1 To mVarCollection.Count
      v = CType(mVarCollection.Item(i), clsVar)
      If v.VarName = varname Then Return v.Value
    Next
    Throw New Exception("Undefined Variable")
  End Function

  ''' <summary>
  ''' Rewinds by the length of the current token; the whitespace skipped before it is not restored,
  ''' but GetToken skips it again. EOE consumed nothing, so there is nothing to undo.
  ''' </summary>
  Private Sub Putback()
    If mtoken = EOE Then : Exit Sub : End If
    Dim i As Integer
    For i = 0 To Len(mtoken) - 1
      mexpidx -= 1
    Next
  End Sub

  ''' <summary>
  ''' Returns the 1-based index of the name in mtoken, appending a new clsVar with no value when the
  ''' name is absent, so that SetVar can fill it next.
  ''' </summary>
  Private Function GetVarIdx() As Integer
    Dim i As Integer
    Dim v As clsVar

    If mVarCollection.Count = 0 Then
      Dim vv As New clsVar()
      vv.VarName = mtoken
      mVarCollection.Add(vv)
      Return 1
    End If

    For i = 1 To mVarCollection.Count
      v = CType(mVarCollection.Item(i), clsVar)
      If v.VarName = mtoken Then Return i
    Next
    Dim vvv As New clsVar
    vvv.VarName = mtoken
    mVarCollection.Add(vvv)
    Return mVarCollection.Count
  End Function

  ''' <summary>
  ''' Tags the value by its kind: 3.0 rounds to 3 with a difference of 0 and becomes vInteger, while
  ''' 2.5 becomes vDouble.
  ''' </summary>
  Private Sub SetVar(ByVal varid As Integer, ByVal varvalue As Object)
    Dim v As clsVar
    v = CType(mVarCollection.Item(varid), clsVar)
    If TypeOf varvalue Is String Then
      v.ValueType = VariableTypes.vString
    Else
      Dim ivalue As Double
      ' Whole values such as 4.0 are tagged vInteger, but Value keeps the Double.
      ivalue = Math.Round(varvalue)
      If (ivalue - varvalue = 0) Then
        v.ValueType = VariableTypes.vInteger
      Else
        v.ValueType = VariableTypes.vDouble
      End If
    End If
    v.Value = varvalue
  End Sub

  Private Function IsVariable(ByVal varname As String) As Boolean
    If mVarCollection.Count = 0 Then Return False
    Dim d As clsVar
    For Each d In mVarCollection
      If d.VarName = varname Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' A delimiter is a single character, words and numbers run up to the next delimiter, and the end
  ''' of the text yields EOE.
  ''' </summary>
  Private Sub GetToken()
    mtokentype = TokenTypes.None
    mtoken = ""

    If (mexpidx = mexp.Length) Then : mtoken = EOE : Exit Sub : End If

    Do While (mexpidx < mexp.Length And Char.IsWhiteSpace(CChar(Mid(mexp, mexpidx + 1, 1))))
      mexpidx += 1
    Loop

    If mexpidx = mexp.Length Then : mtoken = EOE : Exit Sub : End If

    If IsDelim(CChar(Mid(mexp, mexpidx + 1, 1))) Then
      mtoken += Mid(mexp, mexpidx + 1, 1)
      mexpidx += 1
      mtokentype = TokenTypes.Delimiter

    ElseIf Char.IsLetter(CChar(Mid(mexp, mexpidx + 1, 1))) Then
      ' A word ends only at a delimiter, so "x1" and "a,b" are single tokens, and IsFunction both
      ' decides its type and sets mArgNum.
      Do While Not IsDelim(CChar(Mid(mexp, mexpidx + 1, 1)))
        mtoken += Mid(mexp, mexpidx + 1, 1)
        mexpidx += 1
        If mexpidx >= mexp.Length Then Exit Do
      Loop
      If IsFunction(mtoken) Then
        mtokentype = TokenTypes.ReservedFunction
      Else
        mtokentype = TokenTypes.Variable
      End If

    ElseIf Char.IsDigit(CChar(Mid(mexp, mexpidx + 1, 1))) Then
      Do While Not IsDelim(CChar(Mid(mexp, mexpidx + 1, 1)))
        ' After an "e" the next character is taken as well, so an exponent sign is not read as an
        ' operator: "1e-3" stays one token, while "e" at the end or before a letter raises "Syntax
        ' Error".
        If LCase(Mid(mexp, mexpidx + 1, 1)) = "e" Then
          If mexpidx + 1 < mexp.Length Then
            If Not Char.IsLetter(CChar(Mid(mexp, mexpidx + 2, 1))) Then
              mtoken += Mid(mexp, mexpidx + 1, 2)
              mexpidx += 2
            Else
              Throw New Exception("Syntax Error")
            End If
          Else
            Throw New Exception("Syntax Error")
          End If
        Else
          mtoken += Mid(mexp, mexpidx + 1, 1)
          mexpidx += 1
        End If
        If mexpidx >= mexp.Length Then Exit Do
      Loop
      mtokentype = TokenTypes.Number

    ElseIf Mid(mexp, mexpidx + 1, 1) = chr(34) Then
      ' The token keeps the content without its quotes and allows no escapes. Mid past the end
      ' gives "", so an unterminated string pushes mexpidx beyond Length and raises "Syntax
      ' Error".
      mexpidx += 1
      Do While Not Mid(mexp, mexpidx + 1, 1) = chr(34) And mexpidx <= mexp.Length
        mtoken += Mid(mexp, mexpidx + 1, 1)
        mexpidx += 1
      Loop
      If mexpidx > mexp.Length Then Throw New Exception("Syntax Error")
      mexpidx += 1
      mtokentype = TokenTypes.CharString

    Else
      ' Any other character, such as "," "." or "#", is reported as EOE without being consumed, so
      ' parsing stops there as if the expression had ended.
      mtoken = EOE
      Exit Sub
    End If
  End Sub

  Private Function IsDelim(ByVal c As Char) As Boolean
    If InStr(" +-/*%^=()", c) > 0 Then Return True
    Return False
  End Function

  ''' <summary>
  ''' Matches names case-insensitively and records the arity as a side effect: 0 for pi, 2 for max
  ''' and min, 3 for mid, and 1 otherwise. mArgNum is already 1 when IsFunctionExt runs, so an
  ''' override that accepts a list must set it itself.
  ''' </summary>
  Public Function IsFunction(ByVal vname As String) As Boolean
    mArgNum = 1
    Select Case LCase(vname)
      Case "sin" : Return True
      Case "cos" : Return True
      Case "tan" : Return True
      Case "log" : Return True
      Case "ln" : Return True
      Case "exp" : Return True
      Case "sqrt" : Return True
      Case "abs" : Return True
      Case "len" : Return True
      Case "max" : mArgNum = 2 : Return True
      Case "min" : mArgNum = 2 : Return True
      Case "mid" : mArgNum = 3 : Return True
      Case "pi" : mArgNum = 0 : Return True
    End Select
    Return IsFunctionExt(vname)
  End Function

  Protected Overridable Function IsFunctionExt(ByVal fn As String) As Boolean
    Return False
  End Function

  ''' <summary>
  ''' The trigonometric functions work in radians, log is base 10 and ln is natural. len accepts
  ''' only strings, and any other name is passed to ExecFuncExt.
  ''' </summary>
  Private Function ExecFunc(ByVal fn As String, ByVal v As Object) As Object
    Select Case LCase(fn)
      Case "sin" : Return Math.Sin(CDbl(v))
      Case "cos" : Return Math.Cos(CDbl(v))
      Case "tan" : Return Math.Tan(CDbl(v))
      Case "log" : Return Math.Log10(CDbl(v))
      Case "ln" : Return Math.Log(CDbl(v))
      Case "exp" : Return Math.Exp(CDbl(v))
      Case "sqrt" : Return Math.Sqrt(CDbl(v))
      Case "abs" : Return Math.Abs(v)
      Case "len"
        If TypeOf v Is String Then
          Return Len(v)
        Else
          Throw New Exception("Argument needs to be string!")
        End If
      Case Else
        Return ExecFuncExt(fn, v)
    End Select
  End Function

  ''' <summary>
  ''' Returns 0.0 by default, so a name accepted by IsFunctionExt without a matching override
  ''' evaluates to 0.0.
  ''' </summary>
  Protected Overridable Function ExecFuncExt(ByVal fn As String, ByVal v As Object) As Object
    Return 0.0
  End Function

  ''' <summary>
  ''' max and min rely on late binding to pick a Math overload, and every other name is passed to
  ''' ExecFunc2Ext.
  ''' </summary>
  Private Function ExecFunc2(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object) As Object
    Select Case LCase(fn)
      Case "max" : Return Math.Max(arg1, arg2)
      Case "min" : Return Math.Min(arg1, arg2)
      Case Else : Return ExecFunc2Ext(fn, arg1, arg2)
    End Select
  End Function

  Protected Overridable Function ExecFunc2Ext(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object) As Object
    Return 0.0
  End Function

  ''' <summary>
  ''' The start and length are parsed from text and are 1-based, so mid("hello",2,3) gives "ell",
  ''' while a non-whole number such as 2.5 fails Integer.Parse.
  ''' </summary>
  Private Function ExecFunc3(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object) As Object
    Select Case LCase(fn)
      Case "mid"
        If TypeOf arg1 Is String Then
          Dim i, len As Integer
          i = Integer.Parse(CStr(arg2)) : len = Integer.Parse(CStr(arg3))
          Return Mid(CStr(arg1), i, len)
        Else
          Throw New Exception("The 1st argument needs to be STRING")
        End If
      Case Else : Return ExecFunc3Ext(fn, arg1, arg2, arg3)
    End Select
  End Function

  Protected Overridable Function ExecFunc3Ext(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object) As Object
    Return 0.0
  End Function

  ''' <summary>
  ''' No built-in function takes four arguments, so every name is passed straight to ExecFunc4Ext.
  ''' </summary>
  Private Function ExecFunc4(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As Object) As Object
    Select Case ""
      Case Else : Return ExecFunc4Ext(fn, arg1, arg2, arg3, arg4)
    End Select
  End Function

  Protected Overridable Function ExecFunc4Ext(ByVal fn As String, ByVal arg1 As Object, ByVal arg2 As Object, ByVal arg3 As Object, ByVal arg4 As Object) As Object
    Return 0.0
  End Function

  ''' <summary>
  ''' Passes the whole argument array to ExecFuncMoreExt.
  ''' </summary>
  Private Function ExecFuncMore(ByVal fn As String, ByVal arg() As Object) As Object
    Select Case ""
      Case Else : Return ExecFuncMoreExt(fn, arg)
    End Select
  End Function

  Protected Overridable Function ExecFuncMoreExt(ByVal fn As String, ByVal arg() As Object) As Object
    Return 0.0
  End Function

  ''' <summary>
  ''' Returns pi as a Double and passes any other name to ExecFunc0Ext.
  ''' </summary>
  Private Function ExecFunc0(ByVal fn As String) As Object
    Select Case LCase(fn)
      Case "pi" : Return CDbl(Math.PI)
      Case Else : Return ExecFunc0Ext(fn)
    End Select
  End Function

  Protected Overridable Function ExecFunc0Ext(ByVal fn As String) As Object
    Return 0.0
  End Function

End Class
