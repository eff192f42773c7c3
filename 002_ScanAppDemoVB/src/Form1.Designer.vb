Partial Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents label5 As System.Windows.Forms.Label
    Friend WithEvents buttonAddSystem As System.Windows.Forms.Button
    Friend WithEvents label4 As System.Windows.Forms.Label
    Friend WithEvents submitButton As System.Windows.Forms.Button
    Friend WithEvents buttonDefault As System.Windows.Forms.Button
    Friend WithEvents triggerButton As System.Windows.Forms.Button
    Friend WithEvents buttonConDis As System.Windows.Forms.Button
    Friend WithEvents textBarcodeBox As System.Windows.Forms.TextBox
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents panel2 As System.Windows.Forms.Panel
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents pictureBox2 As System.Windows.Forms.PictureBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents textBoxSystem As System.Windows.Forms.TextBox
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents ScannerComponent1 As ScanNet.ScannerComponent
    Friend WithEvents tabSetup As System.Windows.Forms.TabPage
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents imgConnectedList As System.Windows.Forms.ImageList
    Friend WithEvents tabScanning As System.Windows.Forms.TabPage
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.MainMenu1 = New System.Windows.Forms.MainMenu
        Me.ScannerComponent1 = New ScanNet.ScannerComponent
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel
        Me.imgConnectedList = New System.Windows.Forms.ImageList
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.tabScanning = New System.Windows.Forms.TabPage
        Me.submitButton = New System.Windows.Forms.Button
        Me.triggerButton = New System.Windows.Forms.Button
        Me.textBarcodeBox = New System.Windows.Forms.TextBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Label1 = New System.Windows.Forms.Label
        Me.PictureBox1 = New System.Windows.Forms.PictureBox
        Me.tabSetup = New System.Windows.Forms.TabPage
        Me.buttonAddSystem = New System.Windows.Forms.Button
        Me.label5 = New System.Windows.Forms.Label
        Me.textBoxSystem = New System.Windows.Forms.TextBox
        Me.label4 = New System.Windows.Forms.Label
        Me.buttonDefault = New System.Windows.Forms.Button
        Me.buttonConDis = New System.Windows.Forms.Button
        Me.label3 = New System.Windows.Forms.Label
        Me.panel2 = New System.Windows.Forms.Panel
        Me.label2 = New System.Windows.Forms.Label
        Me.pictureBox2 = New System.Windows.Forms.PictureBox
        '
        'ScannerComponent1
        '
        Me.ScannerComponent1.ComPort = CType(2, Short)
        '
        'imgConnectedList
        '
        Me.imgConnectedList.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgConnectedList.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgConnectedList.ImageSize = New System.Drawing.Size(16, 16)
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.tabScanning)
        Me.TabControl1.Controls.Add(Me.tabSetup)
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(240, 272)
        '
        'tabScanning
        '
        Me.tabScanning.Controls.Add(Me.submitButton)
        Me.tabScanning.Controls.Add(Me.triggerButton)
        Me.tabScanning.Controls.Add(Me.textBarcodeBox)
        Me.tabScanning.Controls.Add(Me.Panel1)
        Me.tabScanning.Location = New System.Drawing.Point(4, 4)
        Me.tabScanning.Size = New System.Drawing.Size(232, 246)
        Me.tabScanning.Text = "Scanning"
        '
        'submitButton
        '
        Me.submitButton.Location = New System.Drawing.Point(144, 136)
        Me.submitButton.Text = "Submit"
        '
        'triggerButton
        '
        Me.triggerButton.Location = New System.Drawing.Point(8, 80)
        Me.triggerButton.Size = New System.Drawing.Size(208, 40)
        Me.triggerButton.Text = "Scan"
        '
        'textBarcodeBox
        '
        Me.textBarcodeBox.BackColor = System.Drawing.SystemColors.Info
        Me.textBarcodeBox.Location = New System.Drawing.Point(8, 48)
        Me.textBarcodeBox.Size = New System.Drawing.Size(208, 22)
        Me.textBarcodeBox.Text = ""
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.SteelBlue
        Me.Panel1.Controls.Add(Me.Label1)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Size = New System.Drawing.Size(240, 32)
        '
        'Label1
        '
        Me.Label1.ForeColor = System.Drawing.Color.Yellow
        Me.Label1.Location = New System.Drawing.Point(8, 8)
        Me.Label1.Size = New System.Drawing.Size(136, 20)
        Me.Label1.Text = "Scan or type barcode"
        '
        'PictureBox1
        '
        Me.PictureBox1.Location = New System.Drawing.Point(200, 0)
        Me.PictureBox1.Size = New System.Drawing.Size(32, 32)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'tabSetup
        '
        Me.tabSetup.Controls.Add(Me.buttonAddSystem)
        Me.tabSetup.Controls.Add(Me.label5)
        Me.tabSetup.Controls.Add(Me.textBoxSystem)
        Me.tabSetup.Controls.Add(Me.label4)
        Me.tabSetup.Controls.Add(Me.buttonDefault)
        Me.tabSetup.Controls.Add(Me.buttonConDis)
        Me.tabSetup.Controls.Add(Me.label3)
        Me.tabSetup.Controls.Add(Me.panel2)
        Me.tabSetup.Location = New System.Drawing.Point(4, 4)
        Me.tabSetup.Size = New System.Drawing.Size(232, 246)
        Me.tabSetup.Text = "Setup"
        '
        'buttonAddSystem
        '
        Me.buttonAddSystem.Location = New System.Drawing.Point(140, 160)
        Me.buttonAddSystem.Text = "Add"
        '
        'label5
        '
        Me.label5.Location = New System.Drawing.Point(12, 104)
        Me.label5.Text = "Systemsetting(s)"
        '
        'textBoxSystem
        '
        Me.textBoxSystem.Location = New System.Drawing.Point(12, 128)
        Me.textBoxSystem.Size = New System.Drawing.Size(200, 22)
        Me.textBoxSystem.Text = ""
        '
        'label4
        '
        Me.label4.Location = New System.Drawing.Point(12, 72)
        Me.label4.Size = New System.Drawing.Size(208, 20)
        Me.label4.Text = "Control Version:"
        '
        'buttonDefault
        '
        Me.buttonDefault.Location = New System.Drawing.Point(20, 216)
        Me.buttonDefault.Text = "Default"
        '
        'buttonConDis
        '
        Me.buttonConDis.Location = New System.Drawing.Point(140, 216)
        Me.buttonConDis.Text = "button1"
        '
        'label3
        '
        Me.label3.Location = New System.Drawing.Point(12, 48)
        Me.label3.Size = New System.Drawing.Size(208, 20)
        Me.label3.Text = "Module Version:"
        '
        'panel2
        '
        Me.panel2.BackColor = System.Drawing.Color.SteelBlue
        Me.panel2.Controls.Add(Me.label2)
        Me.panel2.Controls.Add(Me.pictureBox2)
        Me.panel2.Location = New System.Drawing.Point(-4, 0)
        Me.panel2.Size = New System.Drawing.Size(240, 32)
        '
        'label2
        '
        Me.label2.ForeColor = System.Drawing.Color.Yellow
        Me.label2.Location = New System.Drawing.Point(8, 8)
        Me.label2.Size = New System.Drawing.Size(152, 20)
        Me.label2.Text = "Setup barcode module"
        '
        'pictureBox2
        '
        Me.pictureBox2.Location = New System.Drawing.Point(200, 0)
        Me.pictureBox2.Size = New System.Drawing.Size(32, 32)
        Me.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage
        '
        'Form1
        '
        Me.Controls.Add(Me.TabControl1)
        Me.Menu = Me.MainMenu1
        Me.Text = "Form1"

    End Sub

#End Region

End Class
