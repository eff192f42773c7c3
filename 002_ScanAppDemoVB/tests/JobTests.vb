Imports System.ComponentModel
Imports System.IO
Imports Microsoft.WindowsCE.Forms
Imports ScanNet
Imports Xunit

' One test a job of shared/JOBS.md, through Form1 and the quantity dialog it opens.
Public Class JobTests
    Implements IDisposable

    ''' <summary>
    ''' The ARGB values that Desk.Icon is compared against to tell the connected status image from
    ''' the disconnected one.
    ''' </summary>
    Shared ReadOnly Connected As Integer = Color.Blue.ToArgb(), Disconnected As Integer = Color.Red.ToArgb()
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test has its own Desk with one barcode on
    ''' the port; Dispose undoes it afterwards.
    ''' </summary>
    ReadOnly desk As New Desk("4006381333931")

    Public Sub Dispose() Implements IDisposable.Dispose
        desk.Dispose()
    End Sub

    Shared Function Saved() As String
        ' Relative to the Desk's folder; disabling formatting gives one line to compare whole.
        Return XElement.Load("barcdata.xml").ToString(SaveOptions.DisableFormatting)
    End Function

    <Fact>
    Public Sub StartConnectsOnCom2AndSendsTheDefaultSetting()
        Dim form As Form1 = desk.Start()
        ' Connecting at start sends the default setting U2RZ, which Desk captures from the
        ' console.
        Assert.Equal("COM2 <- U2RZ", desk.Line.ToString().Trim())
        Assert.Equal(Connected, Desk.Icon(form.PictureBox1))
        Assert.Empty(desk.Messages)
    End Sub

    <Fact>
    Public Sub StartWithNoScannerShowsTheMessageAndStaysDisconnected()
        ' With no port file, the connection at start fails and exactly one message naming COM2 is
        ' shown.
        File.Delete(desk.Port)
        Dim form As Form1 = desk.Start()
        Assert.Contains("COM2", Assert.Single(desk.Messages))
        Assert.Equal(Disconnected, Desk.Icon(form.PictureBox1))
    End Sub

    <Fact>
    Public Sub ScanFillsTheBarcodeBoxAndOpensTheQuantityDialogWithIt()
        Dim inBox As String = Nothing
        Dim form As Form1 = desk.Start()
        ' Reads the barcode box while the dialog is still open, before the form clears it.
        desk.OnQuantity = Function(q)
                              inBox = form.textBarcodeBox.Text
                              Return Desk.Cancel
                          End Function
        desk.Click(form.triggerButton)
        ' Waits until the dialog has been answered and the box has been emptied again.
        desk.Wait(Function() desk.Opened.Count > 0 AndAlso form.textBarcodeBox.Text = "")
        Assert.Equal({"4006381333931"}, desk.Opened)
        Assert.Equal("4006381333931", inBox)
    End Sub

    <Fact>
    Public Sub ScanWithoutAConnectionShowsErrorCode5AndTheDisconnectedIcon()
        Dim form As Form1 = desk.Start()
        ' Removing the port file after connecting makes the scan itself fail.
        File.Delete(desk.Port)
        desk.Click(form.triggerButton)
        ' The error text begins with the code and a CRLF; no dialog opens.
        Assert.StartsWith("Error Code:5" & vbCrLf, Assert.Single(desk.Messages))
        Assert.Equal(Disconnected, Desk.Icon(form.PictureBox1))
        Assert.Empty(desk.Opened)
    End Sub

    <Fact>
    Public Sub SubmitOpensTheQuantityDialogWithTheTypedBarcodeAndNothingWhenEmpty()
        desk.Start()
        ' An empty submit gives only the message, with no dialog.
        desk.Submit("")
        Assert.Equal({"No barcode is entered or scanned."}, desk.Messages)
        Assert.Empty(desk.Opened)
        desk.Submit("123")
        Assert.Equal({"123"}, desk.Opened)
    End Sub

    <Fact>
    Public Sub OkRecordsANewItemAndCancelRecordsNothing()
        Dim form As Form1 = desk.Start()
        desk.OnQuantity = Function(q)
                              q.numericUpDownQuant.Text = "7"
                              q.descriptionTextBox.Text = "Tea"
                              Return Desk.Ok
                          End Function
        desk.Submit("111")
        ' The box is emptied after OK, and, as checked below, after Cancel too.
        Assert.Equal("", form.textBarcodeBox.Text)
        desk.OnQuantity = Function(q) Desk.Cancel
        desk.Submit("222")
        ' Only the OK'd barcode is saved; the cancelled 222 leaves no item.
        Assert.Equal("<Scanned><item barcode=""111""><quantity>7</quantity><description>Tea</description></item></Scanned>", Saved())
        Assert.Equal("", form.textBarcodeBox.Text)
        Assert.Empty(desk.Messages)
    End Sub

    <Fact>
    Public Sub ASavedItemOpensWithItsValuesAndOkUpdatesItInPlace()
        Dim shown As String = Nothing
        desk.Start()
        ' The first opening shows quantity 0 and no description ("0|"), and the callback stores 7;
        ' the second opening shows "7|", and the callback stores 9 and Tea.
        desk.OnQuantity = Function(q)
                              shown = q.numericUpDownQuant.Text & "|" & q.descriptionTextBox.Text
                              q.numericUpDownQuant.Text = If(shown = "0|", "7", "9")
                              q.descriptionTextBox.Text = If(shown = "0|", "", "Tea")
                              Return Desk.Ok
                          End Function
        desk.Submit("111")
        Assert.Equal("0|", shown)
        desk.Submit("111")
        Assert.Equal("7|", shown)
        ' One item holding the second values, so OK on a saved barcode replaces it rather than
        ' adding another.
        Assert.Equal("<Scanned><item barcode=""111""><quantity>9</quantity><description>Tea</description></item></Scanned>", Saved())
        Assert.Empty(desk.Messages)
    End Sub

    <Fact>
    Public Sub LeavingTheQuantityOutsideTheRangeOrNotWholeShowsTheMessageAndSetsALimit()
        Dim kept As New List(Of String)
        desk.Start()
        desk.OnQuantity = Function(q)
                              ' Text is typed into the NumericUpDown's inner TextBox, and
                              ' Validating is raised directly after each value, as leaving the
                              ' field would.
                              Dim typing As TextBox = q.numericUpDownQuant.Controls.OfType(Of TextBox)().Single()
                              For Each typed As String In {"5", "1500", "-3", "abc"}
                                  typing.Text = typed
                                  Desk.Raise(q.numericUpDownQuant, "OnValidating", New CancelEventArgs())
                                  kept.Add(q.numericUpDownQuant.Text)
                              Next
                              Return Desk.Cancel
                          End Function
        desk.Submit("111")
        ' 5 stays as typed; 1500 is clamped to 1000 and -3 to 0; abc becomes 1.
        Assert.Equal({"5", "1000", "0", "1"}, kept)
        Dim range As String = "Quantity needs to be between 0..1000"
        ' Only the three rejected inputs show a message, and the two out-of-range ones share the
        ' same text.
        Assert.Equal({range, range, "Invalid input for quantity"}, desk.Messages)
    End Sub

    <Fact>
    Public Sub SetupTabShowsTheConnectionAndVersionsAndScanningRefreshesItsIcon()
        File.Delete(desk.Port)
        Dim form As Form1 = desk.Start()
        ' Selecting the setup tab refreshes its icon, button text, version labels and button
        ' states from the current connection.
        form.TabControl1.SelectedIndex = 1
        Assert.Equal(Disconnected, Desk.Icon(form.pictureBox2))
        Assert.Equal("Connect", form.buttonConDis.Text)
        Assert.Equal("Module Version: ????", form.label3.Text)
        ' The control version is the scanner component's assembly version.
        Assert.Equal("Control Version: " & GetType(ScannerComponent).Assembly.GetName().Version.ToString(), form.label4.Text)
        Assert.False(form.buttonDefault.Enabled OrElse form.buttonAddSystem.Enabled)
        ' An empty port file is enough to connect.
        File.WriteAllText(desk.Port, "")
        form.ScannerComponent1.ConnectScanner()
        ' Switching back to the first tab brings its icon up to date with the new connection.
        form.TabControl1.SelectedIndex = 0
        Assert.Equal(Connected, Desk.Icon(form.PictureBox1))
    End Sub

    <Fact>
    Public Sub TheSetupButtonTogglesTheConnectionAndRefreshesTheTab()
        Dim form As Form1 = desk.Start()
        form.TabControl1.SelectedIndex = 1
        ' The form connected at start, so the first click disconnects and the second reconnects.
        desk.Click(form.buttonConDis)
        Assert.Equal("Connect", form.buttonConDis.Text)
        Assert.False(form.buttonDefault.Enabled OrElse form.buttonAddSystem.Enabled)
        desk.Click(form.buttonConDis)
        Assert.Equal("Disconnect", form.buttonConDis.Text)
        Assert.Equal(Connected, Desk.Icon(form.pictureBox2))
        ' Once connected, the module version is read from the port.
        Assert.Equal("Module Version: Stand-in COM2", form.label3.Text)
        Assert.True(form.buttonDefault.Enabled AndAlso form.buttonAddSystem.Enabled)
    End Sub

    <Fact>
    Public Sub DefaultAndAddSendTheSettingsAndARefusedOneIsShown()
        Dim form As Form1 = desk.Start()
        ' The sequence is: Default, a code, an empty code, then Default after disconnecting; only
        ' three settings reach the port, and the last two actions show the two messages.
        desk.Click(form.buttonDefault)
        form.textBoxSystem.Text = "A1B2"
        desk.Click(form.buttonAddSystem)
        form.textBoxSystem.Text = ""
        desk.Click(form.buttonAddSystem)
        form.ScannerComponent1.DisconnectScanner()
        desk.Click(form.buttonDefault)
        Assert.Equal("COM2 <- U2RZ" & vbLf & "COM2 <- U2RZ" & vbLf & "COM2 <- A1B2", desk.Line.ToString().Trim())
        Assert.Equal(2, desk.Messages.Count)
    End Sub

    <Fact>
    Public Sub TheInputPanelIsEnabledWhileATextFieldHasFocus()
        Dim enabled As New List(Of Boolean)
        Dim form As Form1 = desk.Start()
        ' Raises focus events directly and records the panel's Enabled after each, so every field
        ' adds True then False.
        Dim focus = Sub(field As Control, panel As InputPanel)
                        Desk.Raise(field, "OnGotFocus", EventArgs.Empty)
                        enabled.Add(panel.Enabled)
                        Desk.Raise(field, "OnLostFocus", EventArgs.Empty)
                        enabled.Add(panel.Enabled)
                    End Sub
        focus(form.textBarcodeBox, form.InputPanel1)
        focus(form.textBoxSystem, form.InputPanel1)
        ' The dialog's fields have an input panel of their own, checked while the dialog is open.
        desk.OnQuantity = Function(q)
                              focus(q.descriptionTextBox, q.InputPanel1)
                              focus(q.numericUpDownQuant, q.InputPanel1)
                              Return Desk.Cancel
                          End Function
        desk.Submit("111")
        Assert.Equal({True, False, True, False, True, False, True, False}, enabled)
    End Sub

    <Fact>
    Public Sub ClosingDisconnectsTheScanner()
        Dim form As Form1 = desk.Start()
        form.Close()
        ' Closing the form must leave the scanner disconnected.
        Assert.False(form.ScannerComponent1.IsConnected)
    End Sub

End Class
