/*
 * Hosts a two-tab handheld barcode screen: the Scanning tab takes a barcode from the serial
 * scanner component or from typing, and the Setup tab connects, disconnects and configures that
 * scanner. A barcode from the scanner arrives through the ReceivedBarcode event, is queued and
 * handed to the UI thread, and writing it into the text box fires TextChanged. TextChanged opens
 * QuantityForm only when the bScanned flag marks the text as scanned, while typed barcodes reach
 * QuantityForm through the Submit button. The connection icon uses image 1 of imgConnectedList
 * when connected and image 0 otherwise, and is refreshed on tab changes, on connecting and on some
 * scan errors.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using Microsoft.WindowsCE.Forms;
using ScanNet;

namespace ScanAppDemo
{
	/// <summary>
	/// Summary description for Form1.
	/// </summary>
	public class Form1 : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Label label1;
		/// <summary>
		/// Reads barcodes over COM port 2, as set in InitializeComponent; its IsConnected state
		/// drives the icons, button text and enabled buttons on both tabs.
		/// </summary>
		private ScannerComponent scannerComponent1;
		/// <summary>
		/// Set only when a barcode comes from the scanner, so TextChanged can tell scanned text
		/// from typed or cleared text.
		/// </summary>
		private bool bScanned = false;
		private InputPanel inputPanel1;
		private System.Windows.Forms.TextBox textBarcodeBox;
		private System.Windows.Forms.Button triggerButton;
		private System.Windows.Forms.Button submitButton;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.TabControl tabControl1;
		private System.Windows.Forms.TabPage tabScanning;
		private System.Windows.Forms.TabPage tabSetup;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.PictureBox pictureBox1;
		private System.Windows.Forms.ContextMenu contextMenuConnect;
		private System.Windows.Forms.ImageList imgConnectedList;
		private System.Windows.Forms.Panel panel2;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.PictureBox pictureBox2;
		private System.Windows.Forms.Button buttonConDis;
		private System.Windows.Forms.Button buttonDefault;
		private System.Windows.Forms.Label label3;
		private System.Windows.Forms.Label label4;
		private System.Windows.Forms.Label label5;
		private System.Windows.Forms.Button buttonAddSystem;
		private System.Windows.Forms.TextBox textBoxSystem;

		public Form1()
		{
			InitializeComponent();

			// Show the disconnected icon first so it stays in place if connecting fails or throws.
			pictureBox1.Image = imgConnectedList.Images[0];

			try
			{
				if(!scannerComponent1.IsConnected)
					scannerComponent1.ConnectScanner();
				if(scannerComponent1.IsConnected)
				{
					// Applies the same settings string as the Default button, right after a
					// successful connection.
					scannerComponent1.SetSystemSettings("U2RZ");
					pictureBox1.Image = imgConnectedList.Images[1];
				}
			}
			catch (ScannerException e)
			{
				MessageBox.Show(e.Message);
			}
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(Form1));
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.label1 = new System.Windows.Forms.Label();
			this.scannerComponent1 = new ScanNet.ScannerComponent();
			this.inputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel();
			this.textBarcodeBox = new System.Windows.Forms.TextBox();
			this.triggerButton = new System.Windows.Forms.Button();
			this.submitButton = new System.Windows.Forms.Button();
			this.tabControl1 = new System.Windows.Forms.TabControl();
			this.tabScanning = new System.Windows.Forms.TabPage();
			this.panel1 = new System.Windows.Forms.Panel();
			this.pictureBox1 = new System.Windows.Forms.PictureBox();
			this.contextMenuConnect = new System.Windows.Forms.ContextMenu();
			this.tabSetup = new System.Windows.Forms.TabPage();
			this.buttonAddSystem = new System.Windows.Forms.Button();
			this.label5 = new System.Windows.Forms.Label();
			this.textBoxSystem = new System.Windows.Forms.TextBox();
			this.label4 = new System.Windows.Forms.Label();
			this.label3 = new System.Windows.Forms.Label();
			this.buttonDefault = new System.Windows.Forms.Button();
			this.buttonConDis = new System.Windows.Forms.Button();
			this.panel2 = new System.Windows.Forms.Panel();
			this.label2 = new System.Windows.Forms.Label();
			this.pictureBox2 = new System.Windows.Forms.PictureBox();
			this.imgConnectedList = new System.Windows.Forms.ImageList();
			// 
			// label1
			// 
			this.label1.ForeColor = System.Drawing.Color.Yellow;
			this.label1.Location = new System.Drawing.Point(8, 8);
			this.label1.Size = new System.Drawing.Size(152, 20);
			this.label1.Text = "Scan or type barcode";
			// 
			// scannerComponent1
			// 
			this.scannerComponent1.ComPort = 2;
			this.scannerComponent1.ReceivedBarcode += new ScanNet.ScannerComponent.ReceivedBarcodeEventHandler(this.scannerComponent1_ReceivedBarcode);
			// 
			// textBarcodeBox
			// 
			this.textBarcodeBox.BackColor = System.Drawing.SystemColors.Info;
			this.textBarcodeBox.Location = new System.Drawing.Point(8, 48);
			this.textBarcodeBox.Size = new System.Drawing.Size(208, 22);
			this.textBarcodeBox.Text = "";
			this.textBarcodeBox.LostFocus += new System.EventHandler(this.textBarcodeBox_LostFocus);
			this.textBarcodeBox.GotFocus += new System.EventHandler(this.textBarcodeBox_GotFocus);
			this.textBarcodeBox.TextChanged += new System.EventHandler(this.textBarcodeBox_TextChanged);
			// 
			// triggerButton
			// 
			this.triggerButton.Location = new System.Drawing.Point(8, 80);
			this.triggerButton.Size = new System.Drawing.Size(208, 40);
			this.triggerButton.Text = "Scan";
			this.triggerButton.Click += new System.EventHandler(this.triggerButton_Click);
			// 
			// submitButton
			// 
			this.submitButton.Location = new System.Drawing.Point(144, 152);
			this.submitButton.Text = "Submit";
			this.submitButton.Click += new System.EventHandler(this.submitButton_Click);
			// 
			// tabControl1
			// 
			this.tabControl1.Controls.Add(this.tabScanning);
			this.tabControl1.Controls.Add(this.tabSetup);
			this.tabControl1.SelectedIndex = 0;
			this.tabControl1.Size = new System.Drawing.Size(240, 272);
			this.tabControl1.SelectedIndexChanged += new System.EventHandler(this.tabControl1_SelectedIndexChanged);
			// 
			// tabScanning
			// 
			this.tabScanning.Controls.Add(this.panel1);
			this.tabScanning.Controls.Add(this.textBarcodeBox);
			this.tabScanning.Controls.Add(this.triggerButton);
			this.tabScanning.Controls.Add(this.submitButton);
			this.tabScanning.Location = new System.Drawing.Point(4, 4);
			this.tabScanning.Size = new System.Drawing.Size(232, 246);
			this.tabScanning.Text = "Scanning";
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.SteelBlue;
			this.panel1.Controls.Add(this.label1);
			this.panel1.Controls.Add(this.pictureBox1);
			this.panel1.Size = new System.Drawing.Size(240, 32);
			// 
			// pictureBox1
			// 
			this.pictureBox1.ContextMenu = this.contextMenuConnect;
			this.pictureBox1.Location = new System.Drawing.Point(200, 0);
			this.pictureBox1.Size = new System.Drawing.Size(32, 32);
			this.pictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			// 
			// contextMenuConnect
			// 
			this.contextMenuConnect.Popup += new System.EventHandler(this.contextMenuConnect_Popup);
			// 
			// tabSetup
			// 
			this.tabSetup.Controls.Add(this.buttonAddSystem);
			this.tabSetup.Controls.Add(this.label5);
			this.tabSetup.Controls.Add(this.textBoxSystem);
			this.tabSetup.Controls.Add(this.label4);
			this.tabSetup.Controls.Add(this.label3);
			this.tabSetup.Controls.Add(this.buttonDefault);
			this.tabSetup.Controls.Add(this.buttonConDis);
			this.tabSetup.Controls.Add(this.panel2);
			this.tabSetup.Location = new System.Drawing.Point(4, 4);
			this.tabSetup.Size = new System.Drawing.Size(232, 246);
			this.tabSetup.Text = "Setup";
			// 
			// buttonAddSystem
			// 
			this.buttonAddSystem.Location = new System.Drawing.Point(144, 160);
			this.buttonAddSystem.Text = "Add";
			this.buttonAddSystem.Click += new System.EventHandler(this.buttonAddSystem_Click);
			// 
			// label5
			// 
			this.label5.Location = new System.Drawing.Point(16, 104);
			this.label5.Text = "Systemsetting(s)";
			// 
			// textBoxSystem
			// 
			this.textBoxSystem.Location = new System.Drawing.Point(16, 128);
			this.textBoxSystem.Size = new System.Drawing.Size(200, 22);
			this.textBoxSystem.Text = "";
			this.textBoxSystem.LostFocus += new System.EventHandler(this.textBoxSystem_LostFocus);
			this.textBoxSystem.GotFocus += new System.EventHandler(this.textBoxSystem_GotFocus);
			// 
			// label4
			// 
			this.label4.Location = new System.Drawing.Point(16, 72);
			this.label4.Size = new System.Drawing.Size(208, 20);
			this.label4.Text = "Control Version:";
			// 
			// label3
			// 
			this.label3.Location = new System.Drawing.Point(16, 48);
			this.label3.Size = new System.Drawing.Size(208, 20);
			this.label3.Text = "Module Version:";
			// 
			// buttonDefault
			// 
			this.buttonDefault.Location = new System.Drawing.Point(24, 216);
			this.buttonDefault.Text = "Default";
			this.buttonDefault.Click += new System.EventHandler(this.buttonDefault_Click);
			// 
			// buttonConDis
			// 
			this.buttonConDis.Location = new System.Drawing.Point(144, 216);
			this.buttonConDis.Text = "button1";
			this.buttonConDis.Click += new System.EventHandler(this.buttonConDis_Click);
			// 
			// panel2
			// 
			this.panel2.BackColor = System.Drawing.Color.SteelBlue;
			this.panel2.Controls.Add(this.label2);
			this.panel2.Controls.Add(this.pictureBox2);
			this.panel2.Size = new System.Drawing.Size(240, 32);
			// 
			// label2
			// 
			this.label2.ForeColor = System.Drawing.Color.Yellow;
			this.label2.Location = new System.Drawing.Point(8, 8);
			this.label2.Size = new System.Drawing.Size(152, 20);
			this.label2.Text = "Setup barcode module";
			// 
			// pictureBox2
			// 
			this.pictureBox2.Location = new System.Drawing.Point(200, 0);
			this.pictureBox2.Size = new System.Drawing.Size(32, 32);
			this.pictureBox2.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
			// 
			// imgConnectedList
			// 
			this.imgConnectedList.Images.Add((System.Drawing.Image)(resources.GetObject("resource")));
			this.imgConnectedList.Images.Add((System.Drawing.Image)(resources.GetObject("resource1")));
			this.imgConnectedList.ImageSize = new System.Drawing.Size(16, 16);
			// 
			// Form1
			// 
			this.Controls.Add(this.tabControl1);
			this.Menu = this.mainMenu1;
			this.Text = "Form1";
			this.Closing += new System.ComponentModel.CancelEventHandler(this.Form1_Closing);
			}
		#endregion

		/// <summary>
		/// The main entry point for the application.
		/// </summary>
		static void Main() 
		{
			Application.Run(new Form1());
		}

		/// <summary>
		/// The flag is set before the text is written so that the TextChanged handler fired by that
		/// write sees it.
		/// </summary>
		private void scannerComponent1_ReceivedBarcode(object sender, ReceivedBarcodeEventArgs e)
		{
			bScanned = true;
			setbarcodetext(textBarcodeBox, e.Barcode);
		}

		/// <summary>
		/// Carries barcodes from the scanner event to SetBarcodeText; each Invoke dequeues one
		/// item.
		/// </summary>
		Queue qData = new Queue();
		private void setbarcodetext(Control sender, string newBarcode)
		{
			qData.Enqueue(newBarcode);
			// Invoke runs SetBarcodeText on the thread that owns the control, and SetBarcodeText
			// treats its sender as the control to fill.
			sender.Invoke(new System.EventHandler(SetBarcodeText));
			Application.DoEvents();
		}
		/// <summary>
		/// Returns without change when the queue is empty; otherwise writes the oldest queued
		/// barcode into the sender control and repaints it at once.
		/// </summary>
		public void SetBarcodeText(object sender, EventArgs e)
		{
			if(0 == qData.Count)
				return;
			
			string data = null;

			lock (qData)
			{
				data = (string)qData.Dequeue();
			}

			Control control = (Control) sender;
			control.Text = data;
			control.Update();
		}

		private void textBarcodeBox_GotFocus(object sender, System.EventArgs e)
		{
			try
			{
				inputPanel1.Enabled=true;
			}
			catch (Exception exc)
			{
				MessageBox.Show(exc.Message);
			}
		}

		private void textBarcodeBox_LostFocus(object sender, System.EventArgs e)
		{

			try
			{
				inputPanel1.Enabled=false;
			}
			catch (Exception exc)
			{
				MessageBox.Show(exc.Message);
			}
		}

		private void triggerButton_Click(object sender, System.EventArgs e)
		{
			try
			{
				scannerComponent1.EnableLaser();
			}
			catch(ScannerException ex)
			{
				// Error code 5 resets the header icon to the disconnected image before the error
				// is shown.
				if(5 == ex.ErrorCode)
					pictureBox1.Image = imgConnectedList.Images[0];
				MessageBox.Show("Error Code:" + ex.ErrorCode.ToString() + "\r\n" +  ex.Message);
			}
		}

		private void submitButton_Click(object sender, System.EventArgs e)
		{
			if (textBarcodeBox.Text.Length == 0) // -- Validation check
				MessageBox.Show("No barcode is entered or scanned.");
			else
				gotoQuantity();
		}

		private void textBarcodeBox_TextChanged(object sender, System.EventArgs e)
		{
			if (bScanned)
			{
				// Cleared before opening the dialog because gotoQuantity empties the text box
				// afterwards, which fires this handler again; with the flag still set, that would
				// reopen the dialog with an empty barcode.
				bScanned=false;
				gotoQuantity();
			}
		}

		private void gotoQuantity()
		{
			try
			{
				// The barcode must be copied into the dialog before ShowDialog, since QuantityForm
				// looks it up in its Load handler.
				QuantityForm quantityForm = new QuantityForm();
				quantityForm.barcodeTextBox.Text = textBarcodeBox.Text;
				quantityForm.ShowDialog();
				quantityForm.Dispose();
				// Cleared whether the dialog was confirmed or cancelled, ready for the next
				// barcode.
				textBarcodeBox.Text = "";
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message);
			}
		}

		/// Event handler for the context menu connect
		private void contextMenuConnect_Popup(object sender, System.EventArgs e)
		{
			string strMessage;

			if(scannerComponent1.IsConnected)
				strMessage = "Do you want to disable the barcode reader?"; 
			else
				strMessage = "Do you want to enable the barcode reader?"; 
			
			// Answering Yes toggles the connection; the header icon is refreshed on the next tab
			// change.
			if(DialogResult.Yes == MessageBox.Show(strMessage, "Question", MessageBoxButtons.YesNo, MessageBoxIcon.Question, MessageBoxDefaultButton.Button1))
			{
				try
				{
					if(scannerComponent1.IsConnected)
						scannerComponent1.DisconnectScanner();
					else
						scannerComponent1.ConnectScanner();
				}
				catch(ScannerException ex)
				{
					MessageBox.Show(ex.Message);					
				}
			}
		}

		private void tabControl1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Index 1 is the Setup page, which is rebuilt from the scanner state; any other index
			// refreshes the Scanning header icon.
			if(1 == tabControl1.SelectedIndex) // -- Setup Page
				UpdateSetupTab();
			else
				pictureBox1.Image = imgConnectedList.Images[scannerComponent1.IsConnected ? 1 : 0];
		}

		private void UpdateSetupTab()
		{
			pictureBox2.Image = imgConnectedList.Images[scannerComponent1.IsConnected ? 1 : 0];
			buttonConDis.Text = scannerComponent1.IsConnected ? "Disconnect" : "Connect";
			buttonDefault.Enabled = scannerComponent1.IsConnected;
			buttonAddSystem.Enabled = scannerComponent1.IsConnected;
			// The module version is read only while connected; the control version is shown in
			// either state.
			label3.Text = "Module Version: " + (scannerComponent1.IsConnected ? scannerComponent1.ModuleVersion : "????");
			label4.Text = "Control Version: " + scannerComponent1.ControlVersion;
		}

		private void buttonConDis_Click(object sender, System.EventArgs e)
		{
			try
			{
				if(scannerComponent1.IsConnected)
					scannerComponent1.DisconnectScanner();
				else
					scannerComponent1.ConnectScanner();
				// Refreshes after the toggle so the button names the opposite action; this is
				// skipped if the toggle throws.
				UpdateSetupTab();
			}
			catch(ScannerException ex)
			{
				MessageBox.Show(ex.Message);					
			}
		}

		private void buttonDefault_Click(object sender, System.EventArgs e)
		{
			try
			{
				scannerComponent1.SetSystemSettings("U2RZ");
			}
			catch(ScannerException ex)
			{
				MessageBox.Show(ex.Message);					
			}
		}

		private void buttonAddSystem_Click(object sender, System.EventArgs e)
		{
			try
			{
				// Passes the typed text to the scanner as it stands; a rejection surfaces as a
				// ScannerException message.
				scannerComponent1.SetSystemSettings(textBoxSystem.Text);
			}
			catch(ScannerException ex)
			{
				MessageBox.Show(ex.Message);					
			}

		}

		private void textBoxSystem_GotFocus(object sender, System.EventArgs e)
		{
			try
			{
				inputPanel1.Enabled=true;
			}
			catch (Exception exc)
			{
				MessageBox.Show(exc.Message);
			}
		}

		private void textBoxSystem_LostFocus(object sender, System.EventArgs e)
		{
		
			try
			{
				inputPanel1.Enabled=false;
			}
			catch (Exception exc)
			{
				MessageBox.Show(exc.Message);
			}
		}

		private void Form1_Closing(object sender, System.ComponentModel.CancelEventArgs e)
		{
			scannerComponent1.DisconnectScanner();
		}

	}
}
