Partial Class QuantityForm
    Inherits System.Windows.Forms.Form

    Friend WithEvents panel1 As System.Windows.Forms.Panel
    Friend WithEvents label3 As System.Windows.Forms.Label
    Friend WithEvents label1 As System.Windows.Forms.Label
    Friend WithEvents numericUpDownQuant As System.Windows.Forms.NumericUpDown
    Friend WithEvents label2 As System.Windows.Forms.Label
    Friend WithEvents descriptionTextBox As System.Windows.Forms.TextBox
    Public WithEvents barcodeTextBox As System.Windows.Forms.TextBox
    Friend WithEvents InputPanel1 As Microsoft.WindowsCE.Forms.InputPanel
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents ToolBar1 As System.Windows.Forms.ToolBar
    Friend WithEvents imgToolbar As System.Windows.Forms.ImageList
    Friend WithEvents btnOk As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnCancel As System.Windows.Forms.ToolBarButton

    'Form overrides dispose to clean up the component list.
    Overloads Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(QuantityForm))
        Me.panel1 = New System.Windows.Forms.Panel()
        Me.label3 = New System.Windows.Forms.Label()
        Me.label1 = New System.Windows.Forms.Label()
        Me.numericUpDownQuant = New System.Windows.Forms.NumericUpDown()
        Me.label2 = New System.Windows.Forms.Label()
        Me.descriptionTextBox = New System.Windows.Forms.TextBox()
        Me.barcodeTextBox = New System.Windows.Forms.TextBox()
        Me.InputPanel1 = New Microsoft.WindowsCE.Forms.InputPanel()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.ToolBar1 = New System.Windows.Forms.ToolBar()
        Me.imgToolbar = New System.Windows.Forms.ImageList()
        Me.btnOk = New System.Windows.Forms.ToolBarButton()
        Me.btnCancel = New System.Windows.Forms.ToolBarButton()
        '
        'panel1
        '
        Me.panel1.BackColor = System.Drawing.Color.SteelBlue
        Me.panel1.Controls.Add(Me.label3)
        Me.panel1.Size = New System.Drawing.Size(240, 32)
        '
        'label3
        '
        Me.label3.ForeColor = System.Drawing.Color.Yellow
        Me.label3.Location = New System.Drawing.Point(8, 8)
        Me.label3.Size = New System.Drawing.Size(152, 20)
        Me.label3.Text = "Description && quantity"
        '
        'label1
        '
        Me.label1.Location = New System.Drawing.Point(8, 72)
        Me.label1.Text = "Description:"
        '
        'numericUpDownQuant
        '
        Me.numericUpDownQuant.Location = New System.Drawing.Point(80, 168)
        Me.numericUpDownQuant.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        '
        'label2
        '
        Me.label2.Location = New System.Drawing.Point(8, 168)
        Me.label2.Size = New System.Drawing.Size(64, 20)
        Me.label2.Text = "Quantity:"
        '
        'descriptionTextBox
        '
        Me.descriptionTextBox.Location = New System.Drawing.Point(8, 96)
        Me.descriptionTextBox.Multiline = True
        Me.descriptionTextBox.Size = New System.Drawing.Size(224, 64)
        Me.descriptionTextBox.Text = "This box should contain some comment description about the scanned barcode"
        '
        'barcodeTextBox
        '
        Me.barcodeTextBox.Location = New System.Drawing.Point(8, 40)
        Me.barcodeTextBox.ReadOnly = True
        Me.barcodeTextBox.Size = New System.Drawing.Size(224, 22)
        Me.barcodeTextBox.Text = "textBox1"
        '
        'ToolBar1
        '
        Me.ToolBar1.Buttons.Add(Me.btnOk)
        Me.ToolBar1.Buttons.Add(Me.btnCancel)
        Me.ToolBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ToolBar1.ImageList = Me.imgToolbar
        '
        'imgToolbar
        '
        Me.imgToolbar.Images.Add(CType(resources.GetObject("resource"), System.Drawing.Image))
        Me.imgToolbar.Images.Add(CType(resources.GetObject("resource1"), System.Drawing.Image))
        Me.imgToolbar.ImageSize = New System.Drawing.Size(16, 16)
        '
        'btnOk
        '
        Me.btnOk.ImageIndex = 0
        '
        'btnCancel
        '
        Me.btnCancel.ImageIndex = 1
        '
        'QuantityForm
        '
        Me.ControlBox = False
        Me.Controls.Add(Me.panel1)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.numericUpDownQuant)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.descriptionTextBox)
        Me.Controls.Add(Me.barcodeTextBox)
        Me.Controls.Add(Me.ToolBar1)
        Me.Menu = Me.MainMenu1
        Me.Text = "QuantityForm"

    End Sub

End Class
