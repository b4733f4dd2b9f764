Imports System.Reflection

' Helpers for the tests of the Windows Forms demos written in Visual Basic.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>
Module Ui
    Const Any As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    ' Begins (True) or ends (False) behind the stand-in's licence check; only tests set this flag.
    Sub Licensed(ByVal granted As Boolean)
        GetType(MailBee.Global).GetField("licensed", Any).SetValue(Nothing, granted)
    End Sub

    ' Creates the main form of a demo program, as its Main does.
    Function NewForm(ByVal program As String) As Form
        Return CType(Activator.CreateInstance(Assembly.Load(program).GetType("FormMain")), Form)
    End Function

    ' A control or other member of a form; WithEvents members are properties.
    Function Member(ByVal target As Object, ByVal name As String) As Object
        Dim prop As PropertyInfo = target.GetType().GetProperty(name, Any)
        If prop IsNot Nothing Then Return prop.GetValue(target)
        Return target.GetType().GetField(name, Any).GetValue(target)
    End Function

    Function CallMethod(ByVal target As Object, ByVal name As String, ByVal ParamArray args() As Object) As Object
        Try
            Return target.GetType().GetMethod(name, Any).Invoke(target, args)
        Catch e As TargetInvocationException
            Throw e.InnerException
        End Try
    End Function

    ' Calls an event handler as its control does.
    Sub Click(ByVal form As Object, ByVal handler As String, Optional ByVal sender As Object = Nothing)
        CallMethod(form, handler, sender, EventArgs.Empty)
    End Sub

    ' Runs the action, pumping messages until done() holds (at most 30 s), and answers each modal
    ' dialog that opens meanwhile with answer's result (OK by default; None leaves the dialog to
    ' close itself). Returns each dialog's text:
    ' a message box's message, else the form's title.
    Function Dialogs(ByVal action As Action, Optional ByVal done As Func(Of Boolean) = Nothing,
                     Optional ByVal answer As Func(Of Form, DialogResult) = Nothing) As List(Of String)
        Dim shown As New List(Of String)
        Dim timer As New Timer()
        timer.Interval = 50
        AddHandler timer.Tick, Sub()
                                   For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Modal).ToList()
                                       Dim message As FieldInfo = dialog.GetType().GetField("msgbox_text", Any)
                                       shown.Add(If(message IsNot Nothing, CStr(message.GetValue(dialog)), dialog.Text))
                                       Dim result As DialogResult = If(answer Is Nothing, DialogResult.OK, answer(dialog))
                                       If result <> DialogResult.None Then dialog.DialogResult = result
                                   Next
                               End Sub
        timer.Start()
        Try
            action()
            Dim limit As DateTime = DateTime.Now.AddSeconds(30)
            While done IsNot Nothing AndAlso Not done() AndAlso DateTime.Now < limit
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            End While
        Finally
            timer.Dispose()
        End Try
        Return shown
    End Function
End Module
