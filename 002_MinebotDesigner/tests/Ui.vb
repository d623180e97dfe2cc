''' <summary>
''' Every test body runs on one STA thread (Mono's X11 forms are kept to one thread) with
''' that thread's default Form1 (as Selector sees it); modal dialogs (InputBox, MsgBox, file
''' dialogs) are answered from Answers by a timer. Disposed default forms come back new.
''' </summary>
Module Ui
    Public Answers As New Queue(Of String)
    Public Said As New List(Of String)
    Public Dir As String
    Private busy As Form, waited As Integer
    Private ReadOnly work As New Concurrent.BlockingCollection(Of Action)
    Private ReadOnly sta As Threading.Thread = Start()

    Private Function Start() As Threading.Thread
        Dim t As New Threading.Thread(Sub()
                                          For Each w In work.GetConsumingEnumerable() : w() : Next
                                      End Sub) With {.IsBackground = True}
        t.SetApartmentState(Threading.ApartmentState.STA)
        t.Start()
        Return t
    End Function

    Sub Run(body As Action(Of Form1))
        Dim err As Exception = Nothing
        Dim done As New Threading.ManualResetEventSlim
        work.Add(
            Sub()
                Dim tm As New Timer With {.Interval = 50}
                Dim config = GetType(Form).Assembly.GetType("System.Windows.Forms.MWFConfig")
                Dim was = config.GetMethod("GetValue").Invoke(Nothing, {"FileDialog", "LastFolder"})
                Try
                    Answers.Clear() : Said.Clear() : busy = Nothing
                    Dir = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
                    ' Mono's file dialogs hang when the folder they remember is gone: point them here.
                    config.GetMethod("SetValue").Invoke(Nothing, {"FileDialog", "LastFolder", Dir})
                    AddHandler tm.Tick, AddressOf Answer
                    tm.Start()
                    Dim forms = GetType(Form1).Assembly.GetType("Minebot_Designer.My.MyProject").GetProperty("Forms", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
                    Dim f As Form1 = forms.GetType().GetProperty("Form1").GetValue(forms)
                    f.Show()
                    Application.DoEvents()
                    body(f)
                    Assert.Empty(Answers)
                Catch ex As Exception
                    err = ex
                Finally
                    tm.Dispose()
                    config.GetMethod("SetValue").Invoke(Nothing, {"FileDialog", "LastFolder", If(was, Path.GetTempPath())})
                    For Each o In Application.OpenForms.Cast(Of Form).ToArray() : o.Dispose() : Next
                    done.Set()
                End Try
            End Sub)
        Assert.True(done.Wait(30000), "hung")
        Directory.Delete(Dir, True)
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>Once a new dialog has shown a tick, types the next answer into it and accepts it, or clicks the button of that name.</summary>
    Private Sub Answer(sender As Object, e As EventArgs)
        Dim d = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal And o.Visible)
        If d Is Nothing Or d IsNot busy Then busy = d : waited = 0 : Return
        If Answers.Count = 0 Then busy.Close() : Return ' until it goes: Mono's file dialogs may ignore the first
        waited += 1
        If waited <> 1 Then Return
        Dim a = Answers.Dequeue()
        Dim text = busy.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        If text IsNot Nothing Then Said.Add(text.GetValue(busy))
        Dim box = busy.Controls.Cast(Of Control).FirstOrDefault(Function(c) TypeOf c Is TextBox OrElse TypeOf c Is ComboBox AndAlso CType(c, ComboBox).DropDownStyle = ComboBoxStyle.DropDown)
        If box Is Nothing Then
            busy.Controls.OfType(Of Button).First(Function(b) b.Text = a).PerformClick()
        Else
            box.Text = a
            CType(busy.AcceptButton, Button).PerformClick()
        End If
    End Sub

    Sub Say(ParamArray a() As String)
        For Each s In a : Answers.Enqueue(s) : Next
    End Sub

    Function Item(f As Form, name As String) As ToolStripMenuItem
        Dim all = f.MainMenuStrip.Items.OfType(Of ToolStripMenuItem).ToList()
        For i = 0 To 2 : all.AddRange(all.SelectMany(Function(m) m.DropDownItems.OfType(Of ToolStripMenuItem)).ToList()) : Next
        Return all.First(Function(m) m.Name = (name & "ToolStripMenuItem").Replace("1ToolStripMenuItem", "ToolStripMenuItem1"))
    End Function

    Sub Menu(f As Form, name As String)
        Item(f, name).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>Picks a block in the Selector window the way a person does: type it, press Choose.</summary>
    Sub Choose(f As Form, block As String)
        Menu(f, "ClickToSelectBlock")
        Dim s = Application.OpenForms("Selector")
        s.Controls("ComboBox1").Text = block
        CType(s.Controls("Button1"), Button).PerformClick()
        Application.DoEvents()
    End Sub

    Function Cells(f As Form) As List(Of Panel)
        Return f.Controls.OfType(Of Panel).ToList()
    End Function

    ''' <summary>Raises a control's event (Click, MouseEnter, MouseClick) as the window system would.</summary>
    Sub Raise(c As Control, ev As String, Optional e As EventArgs = Nothing)
        GetType(Control).GetMethod("On" & ev, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(c, {If(e, EventArgs.Empty)})
    End Sub

    Sub Paint(f As Form, block As String, ParamArray at() As Integer)
        Choose(f, block)
        For Each i In at : Raise(Cells(f)(i), "Click") : Next
    End Sub

    Function Lines(name As String) As String()
        Return File.ReadAllLines(InDir(name))
    End Function

    Function InDir(name As String) As String
        Return Path.Combine(Dir, name)
    End Function
End Module
