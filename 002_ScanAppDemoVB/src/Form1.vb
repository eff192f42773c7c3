Imports ScanNet
Imports System.Runtime.InteropServices
Imports Microsoft.WindowsCE.Forms

''' <summary>
''' Main scanning form. It connects the scanner at startup, routes scanned barcodes to the quantity
''' form, and manages the connection from the Setup tab.
''' </summary>
Public Class Form1

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' The queue is created before ConnectScanner, so a barcode that arrives right after
        ' connecting already has a queue to go into.
        qData = New System.Collections.Queue()

        ' The icon starts as disconnected and only switches when the connect below succeeds. A
        ' failed connect leaves the form usable but disconnected.
        PictureBox1.Image = imgConnectedList.Images(0)

        'Add any initialization after the InitializeComponent() call

        Try
            ' auto open connection with barcode reader
            If (Not ScannerComponent1.IsConnected) Then
                ScannerComponent1.ConnectScanner()
            End If
            If (ScannerComponent1.IsConnected) Then
                ' set any system settings 
                ' should be a default setting form developer
                ScannerComponent1.SetSystemSettings("U2RZ")
                PictureBox1.Image = imgConnectedList.Images(1)
            End If
        Catch ex As ScannerException
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ' declaration
    Friend bScanned As Boolean
    Friend qData As System.Collections.Queue

    Private Sub ScannerComponent1_ReceivedBarcode(ByVal sender As Object, ByVal e As ScanNet.ReceivedBarcodeEventArgs) Handles ScannerComponent1.ReceivedBarcode
        ' this event will be raised when barcode is scanned by the reader
        bScanned = True
        ' bScanned is set before the text changes, so the TextChanged handler can tell a scanned
        ' value from a typed one.
        Call setbarcodetext(textBarcodeBox, e.Barcode)
    End Sub


    Private Sub setbarcodetext(ByVal sender As System.Windows.Forms.Control, ByVal newBarcode As String)
        ' This handle the barcode notification event in separate handle.
        ' i.e. separate thread
        qData.Enqueue(newBarcode)
        ' Setting sender.Text directly here would update the barcode textbox at a later time.
        sender.Invoke(New System.EventHandler(AddressOf SetBarcodeTextNow))
        ' The thread does not guarentee the attached weak text box is to be updated.
        System.Windows.Forms.Application.DoEvents()
        ' Any updates on the weak text box is to be done in the message loop thread. DoEvents provide 
        'a chance to enter into the message queue of the system.
    End Sub

    ''' <summary>
    ''' Each call takes only one barcode from the queue. If the queue is already empty, it does
    ''' nothing.
    ''' </summary>
    Public Sub SetBarcodeTextNow(ByVal sender As Object, ByVal e As System.EventArgs)
        ' This will run in the thread of the system's message queue.
        If qData.Count > 0 Then
            Dim cntrlSender As System.Windows.Forms.Control
            Dim Data As String
            SyncLock (qData)
                ' In case, queue has more than one barcode. Using synclock will make sure that only one 
                ' "Dequeue" is done at a time.
                Data = Convert.ToString(qData.Dequeue())
            End SyncLock
            cntrlSender = CType(sender, Windows.Forms.Control)
            cntrlSender.Text = Data
            ' update the weak text box now 
            cntrlSender.Update()
        End If
    End Sub

    Private Sub textBarcodeBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBarcodeBox.GotFocus
        ' Enable InputPanel so that user can type barcode manually
        Try
            InputPanel1.Enabled = True
        Catch x As Exception
            MessageBox.Show(x.Message)
        End Try
    End Sub

    Private Sub textBarcodeBox_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBarcodeBox.LostFocus
        ' Disable InputPanel so that will force user to use scanner
        Try
            InputPanel1.Enabled = False
        Catch x As Exception
            MessageBox.Show(x.Message)
        End Try
    End Sub

    Private Sub triggerButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles triggerButton.Click
        ' clicking "Scan" button will turn on laser
        Try
            ScannerComponent1.EnableLaser()
        Catch ex As ScannerException
            ' Error code 5 is the only one that also resets the status icon to disconnected.
            If (ex.ErrorCode = 5) Then
                PictureBox1.Image = imgConnectedList.Images(0)
            End If
            MessageBox.Show("Error Code:" & ex.ErrorCode.ToString() & vbCrLf & ex.Message)
        End Try

    End Sub

    Private Sub submitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles submitButton.Click
        ' Clicked on "submit" button, go to quantity form
        If textBarcodeBox.Text.Length = 0 Then
            MessageBox.Show("No barcode is entered or scanned.")
        Else
            gotoQuantity()
        End If

    End Sub


    Private Sub textBarcodeBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles textBarcodeBox.TextChanged
        ' when barcode is read, the ReceivedBarcode event occurs. In this event, 
        ' the barcode textbox is updated. This change will raise the TextChanged() event.
        ' Whenever "bScanned" is set, the change came from the scanner.
        ' So, we go to the quantity box.
        If bScanned Then
            ' The flag is cleared before gotoQuantity because clearing textBarcodeBox afterwards
            ' raises TextChanged again. Without this, the quantity form would open a second time
            ' with an empty barcode.
            bScanned = False
            gotoQuantity()
        End If

    End Sub

    Private Sub TabControl1_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TabControl1.SelectedIndexChanged

        ' change tabs. 
        ' if tab1 is selected and scanner is connected, show picture box blue
        ' else show it red
        If TabControl1.SelectedIndex = 1 Then
            ' Setup Tab
            Call UpdateSetupTab()
        Else
            ' Convert.ToInt32 turns IsConnected into 0 for False and 1 for True, so image 0 must
            ' stay the disconnected icon and image 1 the connected one, matching the order they
            ' are added in InitializeComponent.
            PictureBox1.Image = imgConnectedList.Images(System.Convert.ToInt32(ScannerComponent1.IsConnected))
        End If

    End Sub

    Private Sub UpdateSetupTab()

        ' Setup tab status. Version and settings controls depend on the connection, but the
        ' control version is shown either way.
        pictureBox2.Image = imgConnectedList.Images(Convert.ToInt32(ScannerComponent1.IsConnected))
        If ScannerComponent1.IsConnected Then
            Me.buttonConDis.Text = "Disconnect"
            Me.label3.Text = "Module Version: " & ScannerComponent1.ModuleVersion
        Else
            Me.buttonConDis.Text = "Connect"
            Me.label3.Text = "Module Version: ????"
        End If
        Me.buttonDefault.Enabled = ScannerComponent1.IsConnected
        Me.buttonAddSystem.Enabled = ScannerComponent1.IsConnected
        Me.label4.Text = "Control Version: " & ScannerComponent1.ControlVersion

    End Sub

    Private Sub buttonConDis_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonConDis.Click
        ' connect/disconnect button is pressed
        ' This button will be used to toggle connect/disconnect

        Try
            ' toggle: If connected, call disconnect. If disconnected, call connect
            If ScannerComponent1.IsConnected Then
                ScannerComponent1.DisconnectScanner()
            Else
                ScannerComponent1.ConnectScanner()
            End If
            ' The tab is refreshed only when the toggle succeeds. After a ScannerException, the
            ' button text and icon stay as they were.
            Call UpdateSetupTab()
        Catch ex As ScannerException
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub buttonDefault_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonDefault.Click
        Try
            ScannerComponent1.SetSystemSettings("U2RZ")
        Catch ex As ScannerException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub buttonAddSystem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttonAddSystem.Click
        Try
            ' The typed text is passed as is. Any ScannerException it causes is reported in a
            ' message box.
            ScannerComponent1.SetSystemSettings(Me.textBoxSystem.Text)
        Catch ex As ScannerException
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub textBoxSystem_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBoxSystem.GotFocus
        ' Enable InputPanel so that user can type settings manually
        Try
            InputPanel1.Enabled = True
        Catch x As Exception
            MessageBox.Show(x.Message)
        End Try

    End Sub

    Private Sub textBoxSystem_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles textBoxSystem.LostFocus
        ' Disable InputPanel so that will force user to use scanner
        Try
            InputPanel1.Enabled = False
        Catch x As Exception
            MessageBox.Show(x.Message)
        End Try

    End Sub

    Private Sub gotoQuantity()
        ' show quantity form/another form

        Try
            Dim newForm As QuantityForm = New QuantityForm()
            newForm.barcodeTextBox.Text = textBarcodeBox.Text
            ' ShowDialog blocks until the quantity form closes, and only then is the barcode box
            ' cleared for the next scan.
            newForm.ShowDialog()
            newForm.Dispose()
            textBarcodeBox.Text = ""
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub Form1_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' disconnect when closing the form
        ScannerComponent1.DisconnectScanner()
    End Sub

End Class
