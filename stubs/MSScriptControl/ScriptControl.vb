' Plain stand-in for the Windows VBScript ScriptControl. It runs only a small subset of VBScript:
' Dim, "name = expr", calls of Subs and of members of added objects, and Sub ... End Sub blocks
' (one statement a line, ' comments). Expressions are "strings", numbers, variables, object
' members, calls with (args) and & joins. Names are case-insensitive; anything else is an error.
Public Class ScriptControl
    ''' <summary>
    ''' Language, AllowUI and Timeout are stored but never read, so this stub always runs its
    ''' VBScript subset and never stops a long script. The Windows control, by contrast, picks its
    ''' engine by Language and can halt scripts that run past Timeout milliseconds.
    ''' </summary>
    Public Language As String, AllowUI As Boolean, Timeout As Integer
    Private Shared ReadOnly IC As StringComparer = StringComparer.OrdinalIgnoreCase
    Private vars As New Dictionary(Of String, Object)(IC), objs As New Dictionary(Of String, Object)(IC)
    Private subs As New Dictionary(Of String, String()())(IC), globs As New List(Of Object)
    Private loc As Dictionary(Of String, Object), t As List(Of String), p As Integer

    Public Sub AddObject(name As String, obj As Object, Optional addMembers As Boolean = False)
        objs(name) = obj
        If addMembers Then globs.Add(obj)
    End Sub

    ' Subs are kept (a new one replaces one of the same name); other lines run at once.
    Public Sub AddCode(code As String)
        Dim ns As New Dictionary(Of String, String()())(IC), top As New List(Of String)
        Dim b As List(Of String) = Nothing, ps As New List(Of String), nm = ""
        For Each l In code.Split(ChrW(10), ChrW(13))
            Dim k = Lex(l)
            If k.Count = 0 Then
            ElseIf IC.Equals(k(0), "sub") Then
                If b IsNot Nothing OrElse k.Count < 2 Then Throw New Exception("Syntax error")
                nm = k(1) : b = New List(Of String) : ps.Clear()
                For i = 2 To k.Count - 1
                    If Name(k(i)) AndAlso Not IC.Equals(k(i), "byval") AndAlso Not IC.Equals(k(i), "byref") Then ps.Add(k(i))
                Next
            ElseIf IC.Equals(k(0), "end") AndAlso k.Count > 1 AndAlso IC.Equals(k(1), "sub") Then
                If b Is Nothing Then Throw New Exception("Syntax error")
                ns(nm) = {ps.ToArray(), b.ToArray()} : b = Nothing
            ElseIf b IsNot Nothing Then
                b.Add(l)
            Else
                top.Add(l)
            End If
        Next
        If b IsNot Nothing Then Throw New Exception("Expected 'End Sub'")
        For Each s In ns : subs(s.Key) = s.Value : Next
        For Each s In top : ExecuteStatement(s) : Next
    End Sub

    Public Sub ExecuteStatement(statement As String)
        Run(statement, False)
    End Sub

    ''' <summary>
    ''' In the Windows control, Eval reads "a = b" as a comparison. Here any "=" after the first
    ''' operand ends in an "Expected end of statement" error.
    ''' </summary>
    Public Function Eval(expression As String) As Object
        Return Run(expression, True)
    End Function

    Private Function Run(s As String, ex As Boolean) As Object
        Dim ot = t, op = p
        t = Lex(s) : p = 0
        Try
            Dim r As Object = Nothing
            If ex Then r = Expr() Else If t.Count > 0 Then Stmt()
            If p < t.Count Then Throw New Exception("Expected end of statement")
            Return r
        Finally
            t = ot : p = op
        End Try
    End Function

    Private Sub Stmt()
        Dim n = Ident()
        If IC.Equals(n, "dim") Then
            Dim c = If(loc, vars)
            Do
                c(Ident()) = Nothing
            Loop While Eat(",")
        ElseIf Eat("=") Then
            Dim v = Expr()
            Dim c = If(loc IsNot Nothing AndAlso (loc.ContainsKey(n) OrElse Not vars.ContainsKey(n)), loc, vars)
            c(n) = v
        Else
            If IC.Equals(n, "call") Then n = Ident()
            Dim o As Object = Nothing
            If Eat(".") Then o = Obj(n) : n = Ident() Else o = Target(n)
            Invoke(o, n, Args(True), True)
        End If
    End Sub

    Private Function Expr() As Object
        Dim r = Prim()
        While Eat("&")
            r = r & Prim()
        End While
        Return r
    End Function

    Private Function Prim() As Object
        If p >= t.Count Then Throw New Exception("Expected expression")
        Dim k = t(p)
        p += 1
        If k(0) = """"c Then Return k.Substring(1)
        If Char.IsDigit(k(0)) Then Return If(k.Contains(".") OrElse k.Length > 9, CObj(Val(k)), CInt(k))
        If k = "(" Then Prim = Expr() : Need(")") : Return Prim
        If Not Name(k) Then Throw New Exception("Syntax error")
        If Eat(".") Then Return Invoke(Obj(k), Ident(), Args(False), False)
        If Peek("(") OrElse subs.ContainsKey(k) Then Return Invoke(Target(k), k, Args(False), False)
        Dim g As Object = Nothing
        If Var(k, g) Then Return g
        g = Glob(k)
        If g IsNot Nothing Then Return NewLateBinding.LateGet(g, Nothing, k, New Object() {}, Nothing, Nothing, Nothing)
        Return Nothing
    End Function

    ' Arguments after a name: "(a, b)", or for a statement also "a, b" without brackets.
    Private Function Args(st As Boolean) As Object()
        Dim a As New List(Of Object), par = Peek("(")
        If par AndAlso st Then
            Dim d = 0, j = p
            Do
                d += If(t(j) = "(", 1, If(t(j) = ")", -1, 0))
                j += 1
            Loop Until d = 0 OrElse j = t.Count
            par = j = t.Count
        End If
        If par Then p += 1
        If (par AndAlso Not Peek(")")) OrElse (st AndAlso Not par AndAlso p < t.Count) Then
            Do
                a.Add(Expr())
            Loop While Eat(",")
        End If
        If par Then Need(")")
        Return a.ToArray()
    End Function

    ' Nothing for a Sub of AddCode, else the addMembers object with that member.
    Private Function Target(m As String) As Object
        If subs.ContainsKey(m) Then Return Nothing
        Target = Glob(m)
        If Target Is Nothing Then Throw New Exception("Sub or Function not defined: '" & m & "'")
    End Function

    Private Function Invoke(o As Object, m As String, a As Object(), st As Boolean) As Object
        If o Is Nothing Then
            Dim sd = subs(m), ol = loc
            If a.Length <> sd(0).Length Then Throw New Exception("Wrong number of arguments: '" & m & "'")
            loc = New Dictionary(Of String, Object)(IC)
            For i = 0 To a.Length - 1 : loc(sd(0)(i)) = a(i) : Next
            Try
                For Each l In sd(1) : Run(l, False) : Next
            Finally
                loc = ol
            End Try
            Return Nothing
        End If
        If Not st Then Return NewLateBinding.LateGet(o, Nothing, m, a, Nothing, Nothing, Nothing)
        NewLateBinding.LateCall(o, Nothing, m, a, Nothing, Nothing, Nothing, True)
        Return Nothing
    End Function

    Private Function Glob(m As String) As Object
        For Each g In globs
            If g.GetType().GetMember(m, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static Or BindingFlags.IgnoreCase).Length > 0 Then Return g
        Next
        Return Nothing
    End Function

    Private Function Var(n As String, ByRef o As Object) As Boolean
        Return (loc IsNot Nothing AndAlso loc.TryGetValue(n, o)) OrElse vars.TryGetValue(n, o) OrElse objs.TryGetValue(n, o)
    End Function

    Private Function Obj(n As String) As Object
        Dim o As Object = Nothing
        Var(n, o)
        If o Is Nothing Then Throw New Exception("Object required: '" & n & "'")
        Return o
    End Function

    Private Function Peek(s As String) As Boolean
        Return p < t.Count AndAlso IC.Equals(t(p), s)
    End Function

    Private Function Eat(s As String) As Boolean
        Eat = Peek(s)
        If Eat Then p += 1
    End Function

    Private Sub Need(s As String)
        If Not Eat(s) Then Throw New Exception("Expected '" & s & "'")
    End Sub

    Private Function Ident() As String
        If p >= t.Count OrElse Not Name(t(p)) Then Throw New Exception("Expected identifier")
        p += 1
        Return t(p - 1)
    End Function

    Private Shared Function Name(k As String) As Boolean
        Return Char.IsLetter(k(0)) OrElse k(0) = "_"c
    End Function

    ' Tokens: names, numbers, one-character symbols, and strings kept as a quote plus their text.
    Private Shared Function Lex(s As String) As List(Of String)
        Lex = New List(Of String)
        For Each m As Match In Regex.Matches(s, """(?:[^""]|"""")*""|'.*|\w+(?:\.\d+)?|\S")
            Dim v = m.Value
            If v(0) = "'"c Then Exit For
            If v = """" Then Throw New Exception("Unterminated string constant")
            If v(0) = """"c Then v = """" & v.Substring(1, v.Length - 2).Replace("""""", """")
            Lex.Add(v)
        Next
    End Function
End Class
