' Part of the SollaTor host stand-in (see Host.vb): a small Scheme evaluator for the commands the
' project sends (define, lambda, set!, begin, if, quote, lists and the host procedures below).
' Geometry procedures only make placeholder entities that can be named and found again; the
' analysis saves write uniform maps and candela tables in the host's text layouts and blank
' images.
Imports System.Drawing.Imaging

''' <summary>
''' Evaluates Scheme text that arrives in fragments: Submit buffers it until the parentheses
''' balance, Parse reads the forms, and Eval handles special forms and user procedures before it
''' falls back to Builtin for host procedures. Named entities, the active part and the plot quantity
''' are shared state that Builtin's file, entity and analysis procedures read and reset.
''' </summary>
Public Class Scheme

    Public Class Entity
        Public Id As Integer
        Public Name As String = ""
    End Class

    Public Class Part
        Public Id As Integer
    End Class

    Private Class Sym
        Public Name As String
    End Class

    Private Class Proc
        Public Params As List(Of Object)
        Public Body As List(Of Object)
    End Class

    ' Procedures whose results are bodies, faces, edges or wires.
    Private Shared ReadOnly EntityMakers() As String = {"edge:", "sheet:", "sweep:law", "wire-body", "solid:", "bool:",
        "entity:copy", "tools:face-in-body", "slinterface:build-body"}

    Private ReadOnly Globals As New Dictionary(Of String, Object)
    Private ReadOnly Named As New Dictionary(Of String, Entity)
    Private mBuffer As String = ""
    Private mNextEntity As Integer = 1
    Private mNextPart As Integer = 2
    Private mActivePart As Part = New Part With {.Id = 1}
    Private mPlotQuantity As Integer = 0

    ''' <summary>
    ''' Adds a fragment to the buffer and, once its parentheses balance, evaluates it. Returns the
    ''' printed value of the last form, "" for an incomplete fragment, or an error text.
    ''' </summary>
    Public Function Submit(ByVal text As String) As String
        mBuffer &= text
        If Depth(mBuffer) > 0 Then Return ""
        Dim src As String = mBuffer
        mBuffer = ""
        Try
            Dim result As Object = Nothing
            For Each form As Object In Parse(src)
                result = Eval(form, Nothing)
            Next
            Return Print(result)
        Catch ex As Exception
            Return "*** Error: " & ex.Message
        End Try
    End Function

    Private Shared Function Depth(ByVal s As String) As Integer
        Dim d As Integer = 0, inStr As Boolean = False, i As Integer = 0
        Do While i < s.Length
            Dim c As Char = s(i)
            If inStr Then
                If c = "\"c Then i += 1 Else If c = """"c Then inStr = False
            ElseIf c = """"c Then
                inStr = True
            ElseIf c = ";"c Then
                Do While i < s.Length AndAlso s(i) <> vbLf : i += 1 : Loop
            ElseIf c = "("c Then
                d += 1
            ElseIf c = ")"c Then
                d -= 1
            End If
            i += 1
        Loop
        Return d
    End Function

    Private Shared Function Parse(ByVal s As String) As List(Of Object)
        Dim forms As New List(Of Object), pos As Integer = 0
        Do
            SkipBlank(s, pos)
            If pos >= s.Length Then Return forms
            forms.Add(ReadForm(s, pos))
        Loop
    End Function

    Private Shared Sub SkipBlank(ByVal s As String, ByRef pos As Integer)
        Do While pos < s.Length
            If s(pos) = ";"c Then
                Do While pos < s.Length AndAlso s(pos) <> vbLf : pos += 1 : Loop
            ElseIf Char.IsWhiteSpace(s(pos)) Then
                pos += 1
            Else
                Exit Do
            End If
        Loop
    End Sub

    Private Shared Function ReadForm(ByVal s As String, ByRef pos As Integer) As Object
        Dim c As Char = s(pos)
        If c = "("c Then
            pos += 1
            Dim lst As New List(Of Object)
            Do
                SkipBlank(s, pos)
                If pos >= s.Length Then Throw New Exception("missing )")
                If s(pos) = ")"c Then pos += 1 : Return lst
                lst.Add(ReadForm(s, pos))
            Loop
        ElseIf c = ")"c Then
            Throw New Exception("unexpected )")
        ElseIf c = "'"c Then
            pos += 1
            Return New List(Of Object) From {New Sym With {.Name = "quote"}, ReadForm(s, pos)}
        ElseIf c = """"c Then
            Dim sb As New Text.StringBuilder
            pos += 1
            Do While s(pos) <> """"c
                If s(pos) = "\"c Then pos += 1
                sb.Append(s(pos))
                pos += 1
            Loop
            pos += 1
            Return sb.ToString()
        End If
        Dim start As Integer = pos
        Do While pos < s.Length AndAlso Not Char.IsWhiteSpace(s(pos)) AndAlso "()""".IndexOf(s(pos)) < 0
            pos += 1
        Loop
        Dim tok As String = s.Substring(start, pos - start)
        If tok = "#t" Then Return True
        If tok = "#f" Then Return False
        Dim d As Double
        If Double.TryParse(tok, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
        Return New Sym With {.Name = tok}
    End Function

    Private Function Eval(ByVal x As Object, ByVal env As Dictionary(Of String, Object)) As Object
        If TypeOf x Is Sym Then
            Dim name As String = DirectCast(x, Sym).Name
            If env IsNot Nothing AndAlso env.ContainsKey(name) Then Return env(name)
            If Globals.ContainsKey(name) Then Return Globals(name)
            Throw New Exception("Unbound variable: " & name)
        End If
        Dim l As List(Of Object) = TryCast(x, List(Of Object))
        If l Is Nothing OrElse l.Count = 0 Then Return x
        Dim head As Sym = TryCast(l(0), Sym)
        Dim op As String = If(head Is Nothing, "", head.Name)
        Select Case op
            Case "quote"
                Return l(1)
            Case "define", "set!"
                Dim target As Object = l(1), value As Object
                If TypeOf target Is List(Of Object) Then
                    Dim sig As List(Of Object) = DirectCast(target, List(Of Object))
                    target = sig(0)
                    value = New Proc With {.Params = sig.Skip(1).ToList(), .Body = l.Skip(2).ToList()}
                Else
                    value = Eval(l(2), env)
                End If
                Dim name As String = DirectCast(target, Sym).Name
                ' A set! of a name that is not yet bound makes a new global, where standard Scheme
                ' signals an error.
                If env IsNot Nothing AndAlso (op = "define" OrElse env.ContainsKey(name)) Then env(name) = value Else Globals(name) = value
                Return name
            Case "lambda"
                Return New Proc With {.Params = DirectCast(l(1), List(Of Object)), .Body = l.Skip(2).ToList()}
            Case "begin"
                Return EvalBody(l.Skip(1), env)
            Case "if"
                If Not False.Equals(Eval(l(1), env)) Then Return Eval(l(2), env)
                Return If(l.Count > 3, Eval(l(3), env), False)
        End Select
        Dim args As List(Of Object) = l.Skip(1).Select(Function(a) Eval(a, env)).ToList()
        Dim f As Object = Nothing
        If head Is Nothing Then
            f = Eval(l(0), env)
        ElseIf (env IsNot Nothing AndAlso env.ContainsKey(op)) OrElse Globals.ContainsKey(op) Then
            f = Eval(head, env)
        End If
        Dim p As Proc = TryCast(f, Proc)
        If p Is Nothing Then Return Builtin(op, args)
        Dim local As New Dictionary(Of String, Object)
        For i As Integer = 0 To p.Params.Count - 1
            ' Missing arguments are bound to #f and extra ones are dropped, where standard Scheme
            ' signals an arity error.
            local(DirectCast(p.Params(i), Sym).Name) = If(i < args.Count, args(i), False)
        Next
        Return EvalBody(p.Body, local)
    End Function

    Private Function EvalBody(ByVal body As IEnumerable(Of Object), ByVal env As Dictionary(Of String, Object)) As Object
        Dim result As Object = True
        For Each form As Object In body
            result = Eval(form, env)
        Next
        Return result
    End Function

    Private Function NewEntity() As Entity
        mNextEntity += 1
        Return New Entity With {.Id = mNextEntity}
    End Function

    Private Function Builtin(ByVal op As String, ByVal a As List(Of Object)) As Object
        Select Case op
            Case "list"
                Return a
            Case "car"
                ' A car of a value that is not a list returns the value itself, where standard
                ' Scheme signals an error.
                Return If(TypeOf a(0) Is List(Of Object), DirectCast(a(0), List(Of Object))(0), a(0))
            Case "length"
                Return CDbl(DirectCast(a(0), List(Of Object)).Count)
            Case "+"
                Return a.Sum(Function(v) CDbl(v))
            Case "*"
                Return a.Aggregate(1.0, Function(s, v) s * CDbl(v))
            Case "-"
                Return If(a.Count = 1, -CDbl(a(0)), CDbl(a(0)) - a.Skip(1).Sum(Function(v) CDbl(v)))
            Case "/"
                Return CDbl(a(0)) / CDbl(a(1))
            Case "env:active-part"
                Return If(mActivePart, CObj(False))
            Case "file:new", "file:open"
                If op = "file:open" AndAlso Not File.Exists(CStr(a(0))) Then Return False
                mActivePart = New Part With {.Id = mNextPart}
                mNextPart += 1
                Named.Clear()
                Return mActivePart
            Case "file:close", "file:close-all"
                mActivePart = Nothing
                Named.Clear()
                Return True
            Case "file:save-as"
                File.WriteAllLines(CStr(a(0)), Named.Keys)
                Return True
            Case "file:load-scheme"
                EvalBody(Parse(File.ReadAllText(CStr(a(0)))), Nothing)
                Return True
            Case "file:get-property-database"
                Return PropertyDb.DbPath()
            Case "tools:database-import"
                Return File.Exists(CStr(a(0)))
            Case "entity:get-by-name"
                Return If(Named.ContainsKey(CStr(a(0))), Named(CStr(a(0))), CObj(False))
            Case "entity:get-by-names"
                If Not Named.ContainsKey(CStr(a(0))) OrElse Not Named.ContainsKey(CStr(a(1))) Then Return False
                Return Named(CStr(a(1)))
            Case "entity:get-name"
                Dim e As Entity = TryCast(a(0), Entity)
                Return If(e Is Nothing OrElse e.Name = "", CObj(False), e.Name)
            Case "property:apply-name"
                Dim e As Entity = DirectCast(a(0), Entity)
                e.Name = CStr(a(1))
                Named(e.Name) = e
                Return True
            Case "entity:delete"
                For Each e As Entity In a.OfType(Of Entity)()
                    If e.Name <> "" AndAlso Named.ContainsKey(e.Name) AndAlso Named(e.Name) Is e Then Named.Remove(e.Name)
                Next
                Return True
            Case "entity:transform"
                Return a(0)
            Case "ray:get-ents"
                Return New List(Of Object) From {NewEntity()}
            Case "open-output-file"
                Return New StreamWriter(CStr(a(0)))
            Case "display"
                ' Without a port argument nothing is written, where standard Scheme display writes
                ' to the current output port.
                If a.Count > 1 Then DirectCast(a(1), StreamWriter).Write(If(TypeOf a(0) Is String, a(0), Print(a(0))))
                Return True
            Case "close-output-port"
                DirectCast(a(0), StreamWriter).Close()
                Return True
            Case "analysis:irradiance-set-plot-quantities"
                mPlotQuantity = CInt(a(0))
                Return True
            Case "analysis:irradiance-save"
                SaveMap(CStr(a(0)))
                Return True
            Case "analysis:candela-save-txt"
                SaveCandela(CStr(a(1)))
                Return True
            Case "analysis:candela-save-bmp"
                SaveImage(CStr(a(1)))
                Return True
        End Select
        ' Any other procedure name, bound or not, gives #t, or a fresh entity for the maker
        ' prefixes, where standard Scheme reports an unbound variable.
        If EntityMakers.Any(Function(m) op.StartsWith(m)) Then Return NewEntity()
        Return True
    End Function

    Private Shared Function Print(ByVal v As Object) As String
        If v Is Nothing Then Return ""
        If TypeOf v Is Boolean Then Return If(CBool(v), "#t", "#f")
        If TypeOf v Is Double Then
            Dim d As Double = CDbl(v)
            If d = Math.Floor(d) AndAlso Math.Abs(d) < 1.0E+15 Then Return CLng(d).ToString()
            Return d.ToString("R", CultureInfo.InvariantCulture)
        End If
        If TypeOf v Is String Then Return """" & CStr(v).Replace("\", "\\").Replace("""", "\""") & """"
        If TypeOf v Is Entity Then Return "#[entity " & DirectCast(v, Entity).Id & " 1]"
        If TypeOf v Is Part Then Return "#[part " & DirectCast(v, Part).Id & "]"
        If TypeOf v Is List(Of Object) Then Return "(" & String.Join(" ", DirectCast(v, List(Of Object)).Select(AddressOf Print)) & ")"
        If TypeOf v Is Sym Then Return DirectCast(v, Sym).Name
        If TypeOf v Is Proc Then Return "#[compound-procedure]"
        Return "#[" & v.GetType().Name.ToLower() & "]"
    End Function

    ' An irradiance (quantity 0), CIE xy (1) or CIE u'v' (2) map: the text layout 014 reads, or a
    ' blank image for any other extension.
    Private Sub SaveMap(ByVal fname As String)
        If Not fname.ToLower().EndsWith(".txt") Then SaveImage(fname) : Return
        Const n As Integer = 21
        Dim q As Integer = Math.Min(Math.Max(mPlotQuantity, 0), 2)
        Dim cell As String = {"1", "(0.3333,0.3333)", "(0.2105,0.4737)"}(q)
        Using w As New StreamWriter(fname)
            w.WriteLine("SollaTor stand-in Release: 7 0 0")
            w.WriteLine(If(q = 0, "Irradiance Map Data", "CIE Color Map Data") & " for part " & If(mActivePart Is Nothing, 0, mActivePart.Id))
            w.WriteLine("Projected Plane")
            w.WriteLine("Top Left: (-1,1,0)")
            w.WriteLine("Top Right: (1,1,0)")
            w.WriteLine("Bottom Left: (-1,-1,0)")
            w.WriteLine("Bottom Right: (1,-1,0)")
            w.WriteLine("Total Rays: 1000")
            w.WriteLine("Min: 1 Max: 1 Ave: 1")
            w.WriteLine("Total Flux: 4 W")
            w.WriteLine("Map smoothing is off")
            If q > 0 Then w.WriteLine({"", "CIE data is in xy coordinates", "CIE data is in u'v' coordinates"}(q))
            w.WriteLine("The map grid size is " & n & " by " & n)
            w.WriteLine("Map count: 1")
            w.WriteLine("Data cells are " & (2 / n).ToString(CultureInfo.InvariantCulture) & " by " & (2 / n).ToString(CultureInfo.InvariantCulture))
            w.WriteLine("Data:")
            For i As Integer = 1 To n
                w.WriteLine(String.Join(vbTab, Enumerable.Repeat(cell, n)))
            Next
        End Using
    End Sub

    ' A uniform polar candela table (100 cd) in the text layout 016 reads.
    Private Sub SaveCandela(ByVal fname As String)
        Using w As New StreamWriter(fname)
            w.WriteLine("SollaTor stand-in")
            w.WriteLine("Polar Candela Distribution")
            w.WriteLine("Data generated at " & DateTime.Now.ToString("s"))
            w.WriteLine(String.Join(" ", Enumerable.Range(0, 72).Select(Function(i) (i * 5).ToString())))
            For t As Integer = 0 To 180 Step 5
                w.WriteLine(t & " " & String.Join(" ", Enumerable.Repeat("100", 72)))
            Next
        End Using
    End Sub

    Private Shared Sub SaveImage(ByVal fname As String)
        Using bmp As New Bitmap(64, 64)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
            End Using
            Using fs As New FileStream(fname, FileMode.Create)
                bmp.Save(fs, ImageFormat.Bmp)
            End Using
        End Using
    End Sub

End Class
