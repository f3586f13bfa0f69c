<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Answers the modal windows that a piece of the program opens while it runs, as a user would,
''' and reaches the program's own members by name.
''' </summary>
Public Module ModalAnswers

    ''' <summary>
    ''' Runs action; each modal form shown meanwhile goes to answer with its message text, and the
    ''' DialogResult answered closes it (None leaves it open). Returns the texts answered.
    ''' </summary>
    Public Function Run(ByVal action As Action, ByVal answer As Func(Of Form, String, DialogResult)) As List(Of String)
        Dim seen As New List(Of String)
        Dim forms As New HashSet(Of Form)
        Dim answered As New HashSet(Of Form)
        Using timer As New Timer With {.Interval = 50}
            AddHandler timer.Tick, Sub()
                                       forms.UnionWith(Application.OpenForms.Cast(Of Form)())
                                       answered.RemoveWhere(Function(f) Not f.Visible)
                                       For Each form As Form In forms.ToArray()
                                           If form.Modal AndAlso form.Visible AndAlso Not answered.Contains(form) Then
                                               Dim text As String = MessageText(form)
                                               Dim result As DialogResult = answer(form, text)
                                               If result <> DialogResult.None Then
                                                   seen.Add(text)
                                                   answered.Add(form)
                                                   form.DialogResult = DialogResult.None
                                                   form.DialogResult = result
                                               End If
                                           End If
                                       Next
                                   End Sub
            timer.Start()
            action()
        End Using
        ' A closed dialog lets go of its owner, so that its finalizer lays out no form.
        For Each form As Form In forms
            If Not form.Visible Then form.Owner = Nothing
        Next
        Return seen
    End Function

    Public Function MessageText(ByVal form As Form) As String
        Dim message As FieldInfo = form.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return If(message IsNot Nothing, CStr(message.GetValue(form)), form.Text)
    End Function

    ''' <summary>
    ''' Starts the program in folder as a user does, acts on its windows with xdotool (waiting for
    ''' the window searched for) and returns whether the program then ended.
    ''' </summary>
    Public Function StartAndAct(ByVal folder As String, ByVal exe As String, ByVal xdotool As String) As Boolean
        Using app As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("mono", exe) With {.UseShellExecute = False, .WorkingDirectory = folder})
            Using act As Diagnostics.Process = Diagnostics.Process.Start(New Diagnostics.ProcessStartInfo("timeout", "20 xdotool " & xdotool) With {.UseShellExecute = False})
                act.WaitForExit()
            End Using
            Dim ended As Boolean = app.WaitForExit(20000)
            If Not ended Then app.Kill()
            Return ended
        End Using
    End Function

    ''' <summary>The About dialogs that the form's context menu and its system menu item open.</summary>
    Public Function AboutDialogsShown(ByVal form As Form, ByVal systemMenuId As Integer) As Integer
        Dim shown As New List(Of Form)
        Dim answer As Func(Of Form, String, DialogResult) = Function(f, t)
                                                                shown.Add(f)
                                                                Return DialogResult.OK
                                                            End Function
        Run(Sub() form.ContextMenu.MenuItems(0).PerformClick(), answer)
        Run(Sub() CallMember(form, "WndProc", Message.Create(form.Handle, &H112, New IntPtr(systemMenuId), IntPtr.Zero)), answer)
        Return shown.OfType(Of TELDEDOR.HostTools.Common.Dialogs.AboutDialog)().Count()
    End Function

    ''' <summary>
    ''' Closes a program's form, answering Yes to what it asks, and disposes it with the dialogs it
    ''' owns, so that no finalizer lays out a form that is gone.
    ''' </summary>
    Public Sub Shutdown(ByVal app As Form)
        If app Is Nothing Then Return
        For Each owned As Form In app.OwnedForms
            owned.Owner = Nothing
            owned.Dispose()
        Next
        If app.IsDisposed Then Return
        Run(Sub() app.Close(), Function(f, t) DialogResult.Yes)
        app.Dispose()
    End Sub

    ''' <summary>Lets the message loop run until done, ten seconds at most.</summary>
    Public Sub PumpUntil(ByVal done As Func(Of Boolean))
        Dim until As Date = Date.Now.AddSeconds(10)
        While Not done() AndAlso Date.Now < until
            Pump(20)
        End While
    End Sub

    ''' <summary>Lets the message loop run for ms milliseconds.</summary>
    Public Sub Pump(ByVal ms As Integer)
        Dim until As Date = Date.Now.AddMilliseconds(ms)
        While Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
    End Sub

    Private Const Any As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static

    Public Function Member(ByVal owner As Object, ByVal name As String) As Object
        Dim type As Type = owner.GetType()
        While type IsNot Nothing
            Dim f As FieldInfo = type.GetField(name, Any Or BindingFlags.DeclaredOnly)
            If f IsNot Nothing Then Return f.GetValue(owner)
            Dim p As PropertyInfo = type.GetProperty(name, Any Or BindingFlags.DeclaredOnly)
            If p IsNot Nothing Then Return p.GetValue(owner, Nothing)
            type = type.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function

    Public Sub SetField(ByVal owner As Object, ByVal name As String, ByVal value As Object)
        owner.GetType().GetField(name, Any).SetValue(owner, value)
    End Sub

    Public Function CallMember(ByVal owner As Object, ByVal name As String, ParamArray args As Object()) As Object
        Dim type As Type = owner.GetType()
        While type IsNot Nothing
            Dim m As MethodInfo = type.GetMethods(Any Or BindingFlags.DeclaredOnly).FirstOrDefault(Function(x) x.Name = name AndAlso x.GetParameters().Length = args.Length)
            If m IsNot Nothing Then
                Try
                    Return m.Invoke(owner, args)
                Catch e As TargetInvocationException
                    Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(e.InnerException).Throw()
                End Try
            End If
            type = type.BaseType
        End While
        Throw New MissingMemberException(name)
    End Function
End Module

''' <summary>
''' The tests of a program whose window holds a test panel: each starts the program from the
''' folder that holds it and its engine, drives the panel as the user does, and shuts it down.
''' </summary>
Public MustInherit Class TestPanelTests(Of TApp As Form, TPanel As Control)
    Implements IDisposable

    Protected ReadOnly mFolder As String = AppDomain.CurrentDomain.BaseDirectory
    Protected mApp As TApp
    Protected mControl As TPanel

    Protected Sub New()
        ' The program looks for its engine in its working folder.
        Environment.CurrentDirectory = mFolder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Shutdown(mApp)
    End Sub

    ''' <summary>The panel's test list.</summary>
    Protected ReadOnly Property List() As ListBox
        Get
            Return CType(Member(mControl, "ListTests"), ListBox)
        End Get
    End Property

    Protected Function Button(ByVal name As String) As Button
        Return CType(Member(mControl, name), Button)
    End Function

    Protected Sub SelectTest(ByVal name As String)
        List.SelectedItem = List.Items.Cast(Of TELDEDOR.HostTools.Common.TestControl.TestBase)().First(Function(t) t.Name = name)
    End Sub

    ''' <summary>The text of the panel's report window, without carriage returns.</summary>
    Protected Function Report(Optional ByVal window As Integer = 0) As String
        Return CType(Member(mControl, "mReportWindows"), TextBox())(window).Text.Replace(vbCr, "")
    End Function

    ''' <summary>
    ''' Runs a listed test as the user does, with the values typed into its edits in order, and
    ''' returns the messages it showed and the lines it reported in both windows.
    ''' </summary>
    Protected Function RunTest(ByVal name As String, ParamArray values As String()) As String
        SelectTest(name)
        For i As Integer = 0 To values.Length - 1
            ' Typed into the edit's text box, or chosen in its list, whichever it shows.
            CType(Member(mControl, "ArgumentEdit" & i), Control).Controls.Cast(Of Control)().Last(Function(c) c.Visible).Text = values(i)
        Next
        Dim before As Integer = Report(0).Length, beforeResults As Integer = Report(1).Length
        Dim messages As List(Of String) = Run(Sub() CallMember(List, "OnDoubleClick", EventArgs.Empty), Function(form, text) DialogResult.OK)
        Return String.Join(vbLf, messages) & Report(0).Substring(before) & Report(1).Substring(beforeResults)
    End Function
End Class
