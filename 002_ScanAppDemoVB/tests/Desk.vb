Imports System.IO
Imports System.Reflection
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs Form1 in a folder of its own, with a scanner port file holding the given barcodes, and
' answers the dialogs it opens as a user would: each message box with Answer, each quantity
' dialog by clicking the toolbar button that OnQuantity returns (0 OK, 1 Cancel).
Friend NotInheritable Class Desk
    Implements IDisposable

    Public Const Ok As Integer = 0, Cancel As Integer = 1
    Public ReadOnly Port As String
    Public ReadOnly Messages As New List(Of String)
    Public ReadOnly Opened As New List(Of String)
    Public ReadOnly Line As New StringWriter()
    Public OnQuantity As Func(Of QuantityForm, Integer) = Function(q) Cancel
    Public Answer As DialogResult = DialogResult.OK
    Public Window As Form1
    ''' <summary>
    ''' Each Desk gets its own random temp folder, so files the form writes by relative path never
    ''' mix between tests.
    ''' </summary>
    ReadOnly folder As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
    ReadOnly home As String = Environment.CurrentDirectory
    ReadOnly stdout As TextWriter = Console.Out
    ''' <summary>
    ''' A Windows Forms timer ticks only while messages are pumped, whether by DoEvents in Wait or
    ''' by a modal dialog's own loop, so dialogs are answered even while a click is still blocked
    ''' inside one.
    ''' </summary>
    ReadOnly timer As New Timer With {.Interval = 20}
    ReadOnly answered As New HashSet(Of Form)
    ''' <summary>
    ''' Set by Fail or by Press; it is never cleared, so once set every later Wait throws.
    ''' </summary>
    Dim failure As Exception

    Public Sub New(ParamArray barcodes As String())
        Directory.CreateDirectory(folder)
        Environment.CurrentDirectory = folder
        Port = Path.Combine(folder, "COM2.txt")
        ' One barcode per line; with no barcodes the port file is empty but still exists.
        File.WriteAllLines(Port, barcodes)
        Environment.SetEnvironmentVariable("SCANNET_PORT", Port)
        ' Console output goes to Line, where tests read what the form sends to the port.
        Console.SetOut(Line)
        AddHandler Application.ThreadException, AddressOf Fail
        AddHandler timer.Tick, AddressOf AnswerDialogs
        timer.Start()
    End Sub

    Public Function Start() As Form1
        Window = New Form1()
        Window.Show()
        Application.DoEvents()
        Return Window
    End Function

    ' Raises a control's event through its protected On... method, as the control itself does.
    Public Shared Sub Raise(control As Object, method As String, e As EventArgs)
        ' GetMethod matches the argument's runtime type exactly, so e must be the very type the
        ' On... method declares, e.g. MouseEventArgs for OnMouseDown.
        control.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance, Nothing, {e.GetType()}, Nothing).Invoke(control, {e})
    End Sub

    Public Sub Click(button As Button)
        Raise(button, "OnClick", EventArgs.Empty)
        ' The loop body runs at least once, so this pumps messages once and then throws any
        ' recorded failure; a modal dialog opened by OnClick has already been answered when Raise
        ' returns.
        Wait(Function() True)
    End Sub

    Public Sub Submit(barcode As String)
        Window.textBarcodeBox.Text = barcode
        Click(Window.submitButton)
    End Sub

    Public Shared Function Icon(pictureBox As PictureBox) As Integer
        ' The pixel at (8, 8), as ARGB, tells which status image is showing.
        Return CType(pictureBox.Image, Bitmap).GetPixel(8, 8).ToArgb()
    End Function

    Public Sub Wait(done As Func(Of Boolean))
        Dim clock As Stopwatch = Stopwatch.StartNew()
        ' Returns once done() holds or 5 s pass; a timeout throws nothing itself, so the test's
        ' asserts then fail.
        Do
            Application.DoEvents()
        Loop Until done() OrElse clock.ElapsedMilliseconds >= 5000
        If failure IsNot Nothing Then Throw New Exception("Failed while a dialog was open", failure)
    End Sub

    Private Sub AnswerDialogs(sender As Object, e As EventArgs)
        ' ToList copies the matches before any dialog closes. answered.Add returns False for a
        ' form already seen, so each form is handled once, and a form that is not yet visible is
        ' left for a later tick.
        For Each dialog As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible AndAlso answered.Add(f)).ToList()
            Dim quantity As QuantityForm = TryCast(dialog, QuantityForm)
            If quantity IsNot Nothing Then
                ' Outside the tick, so that a message box it opens is answered by later ticks.
                quantity.BeginInvoke(New MethodInvoker(Sub() Press(quantity)))
            ElseIf dialog.GetType().Name = "MessageBoxForm" Then
                Messages.Add(CStr(dialog.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)))
                ' Setting DialogResult on a modal form closes it, and its ShowDialog returns
                ' Answer.
                dialog.DialogResult = Answer
            ElseIf dialog IsNot Window Then
                dialog.Close()
            End If
        Next
    End Sub

    Private Sub Press(quantity As QuantityForm)
        Opened.Add(quantity.barcodeTextBox.Text)
        Dim button As Integer = Cancel
        Try
            ' If the callback throws, the exception is recorded and Cancel is pressed, so the
            ' modal loop still ends.
            button = OnQuantity(quantity)
        Catch e As Exception
            failure = e
        End Try
        ' A click lands on whatever control lies on top of the button.
        Dim toolBar As ToolBar = quantity.ToolBar1
        Dim face As Rectangle = toolBar.Buttons(button).Rectangle
        ' Centre of the button in the dialog's client coordinates: a toolbar at (0, 240) with a
        ' face at (24, 0, 24, 22) gives (36, 251).
        Dim point As New Point(toolBar.Left + face.Left + face.Width \ 2, toolBar.Top + face.Top + face.Height \ 2)
        Dim clicked As Control = quantity.GetChildAtPoint(point)
        Dim mouse As New MouseEventArgs(MouseButtons.Left, 1, point.X - clicked.Left, point.Y - clicked.Top, 0)
        Raise(clicked, "OnMouseDown", mouse)
        Raise(clicked, "OnMouseUp", mouse)
        ' A dialog still open here is cancelled so the test cannot hang, and this becomes the
        ' failure unless one was already recorded.
        If quantity.DialogResult = DialogResult.None Then
            If failure Is Nothing Then failure = New Exception("The quantity dialog did not close on its toolbar")
            quantity.DialogResult = DialogResult.Cancel
        End If
    End Sub

    Private Sub Fail(sender As Object, e As Threading.ThreadExceptionEventArgs)
        failure = e.Exception
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The timer stops first so no tick touches forms during teardown; the directory is
        ' restored before the folder is deleted, because the current directory lies inside it.
        timer.Dispose()
        If Window IsNot Nothing AndAlso Not Window.IsDisposed Then Window.Close()
        RemoveHandler Application.ThreadException, AddressOf Fail
        Console.SetOut(stdout)
        Environment.CurrentDirectory = home
        Directory.Delete(folder, True)
    End Sub

End Class
