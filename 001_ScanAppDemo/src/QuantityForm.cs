/*
 * Shows a modal dialog for one barcode's quantity and description and stores them in barcdata.xml,
 * under a Scanned root with one item element per barcode and quantity and description children.
 * The caller sets barcodeTextBox before showing the form. Load then searches the file for an item
 * whose Barcode attribute matches, and when one is found it fills the fields and sets bModified.
 * The OK toolbar button uses that flag to either update the matched item in place or append a new
 * one, then saves the whole document and closes the dialog; Cancel closes it without writing.
 */
using System;
using System.IO;
using System.Drawing;
using System.Windows.Forms;
using System.Xml;
using Microsoft.WindowsCE.Forms;

namespace ScanAppDemo
{
	/// <summary>
	/// Summary description for QuantityForm.
	/// </summary>
	public class QuantityForm : System.Windows.Forms.Form
	{
		public System.Windows.Forms.TextBox barcodeTextBox;
		private System.Windows.Forms.TextBox descriptionTextBox;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.MainMenu mainMenu1;
		private System.Windows.Forms.NumericUpDown numericUpDownQuant;

		private InputPanel inputPanel1;
		private System.Windows.Forms.ToolBar toolBar1;
		private System.Windows.Forms.ImageList imgToolbar;
		private System.Windows.Forms.ToolBarButton btnOk;
		private System.Windows.Forms.ToolBarButton btnCancel;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Label label3;
		/// <summary>
		/// Holds the document read in Load, so btnOK_Click edits and saves that same instance.
		/// </summary>
		XmlDocument xmlDoc = new XmlDocument();
		/// <summary>
		/// True once Load has found an item for this barcode; it tells btnOK_Click to update that
		/// item rather than add a new one.
		/// </summary>
		bool bModified = false;

		public QuantityForm()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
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
			System.Resources.ResourceManager resources = new System.Resources.ResourceManager(typeof(QuantityForm));
			this.inputPanel1 = new Microsoft.WindowsCE.Forms.InputPanel();
			this.barcodeTextBox = new System.Windows.Forms.TextBox();
			this.descriptionTextBox = new System.Windows.Forms.TextBox();
			this.numericUpDownQuant = new System.Windows.Forms.NumericUpDown();
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.mainMenu1 = new System.Windows.Forms.MainMenu();
			this.toolBar1 = new System.Windows.Forms.ToolBar();
			this.btnOk = new System.Windows.Forms.ToolBarButton();
			this.btnCancel = new System.Windows.Forms.ToolBarButton();
			this.imgToolbar = new System.Windows.Forms.ImageList();
			this.panel1 = new System.Windows.Forms.Panel();
			this.label3 = new System.Windows.Forms.Label();
			// 
			// barcodeTextBox
			// 
			this.barcodeTextBox.Location = new System.Drawing.Point(9, 44);
			this.barcodeTextBox.ReadOnly = true;
			this.barcodeTextBox.Size = new System.Drawing.Size(224, 22);
			this.barcodeTextBox.Text = "textBox1";
			// 
			// descriptionTextBox
			// 
			this.descriptionTextBox.Location = new System.Drawing.Point(9, 100);
			this.descriptionTextBox.Multiline = true;
			this.descriptionTextBox.Size = new System.Drawing.Size(224, 64);
			this.descriptionTextBox.Text = "This box should contain some comment description about the scanned barcode";
			this.descriptionTextBox.LostFocus += new System.EventHandler(this.descriptionTextBox_LostFocus);
			this.descriptionTextBox.GotFocus += new System.EventHandler(this.descriptionTextBox_GotFocus);
			// 
			// numericUpDownQuant
			// 
			this.numericUpDownQuant.Location = new System.Drawing.Point(81, 170);
			this.numericUpDownQuant.Maximum = new System.Decimal(new int[] {
			1000,
			0,
			0,
			0});
			this.numericUpDownQuant.LostFocus += new System.EventHandler(this.numericUpDownQuant_LostFocus);
			this.numericUpDownQuant.Validating += new System.ComponentModel.CancelEventHandler(this.numericUpDownQuant_Validating);
			this.numericUpDownQuant.GotFocus += new System.EventHandler(this.numericUpDownQuant_GotFocus);
			// 
			// label1
			// 
			this.label1.Location = new System.Drawing.Point(11, 75);
			this.label1.Text = "Description:";
			// 
			// label2
			// 
			this.label2.Location = new System.Drawing.Point(9, 171);
			this.label2.Size = new System.Drawing.Size(64, 20);
			this.label2.Text = "Quantity:";
			// 
			// toolBar1
			// 
			this.toolBar1.Buttons.Add(this.btnOk);
			this.toolBar1.Buttons.Add(this.btnCancel);
			this.toolBar1.ImageList = this.imgToolbar;
			this.toolBar1.Dock = System.Windows.Forms.DockStyle.Bottom;
			this.toolBar1.ButtonClick += new System.Windows.Forms.ToolBarButtonClickEventHandler(this.toolBar1_ButtonClick);
			// 
			// btnOk
			// 
			this.btnOk.ImageIndex = 0;
			// 
			// btnCancel
			// 
			this.btnCancel.ImageIndex = 1;
			// 
			// imgToolbar
			// 
			this.imgToolbar.Images.Add((System.Drawing.Image)(resources.GetObject("resource")));
			this.imgToolbar.Images.Add((System.Drawing.Image)(resources.GetObject("resource1")));
			this.imgToolbar.ImageSize = new System.Drawing.Size(16, 16);
			// 
			// panel1
			// 
			this.panel1.BackColor = System.Drawing.Color.SteelBlue;
			this.panel1.Controls.Add(this.label3);
			this.panel1.Size = new System.Drawing.Size(240, 32);
			// 
			// label3
			// 
			this.label3.Font = new System.Drawing.Font("Tahoma", 9f, System.Drawing.FontStyle.Regular);
			this.label3.ForeColor = System.Drawing.Color.Yellow;
			this.label3.Location = new System.Drawing.Point(8, 8);
			this.label3.Size = new System.Drawing.Size(152, 20);
			this.label3.Text = "Description && quantity";
			// 
			// QuantityForm
			// 
			this.ControlBox = false;
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.numericUpDownQuant);
			this.Controls.Add(this.descriptionTextBox);
			this.Controls.Add(this.barcodeTextBox);
			this.Controls.Add(this.toolBar1);
			this.Menu = this.mainMenu1;
			this.Text = "QuantityForm";
			this.Load += new System.EventHandler(this.QuantityForm_Load);

		}
		#endregion

		
		//**************************
		// Event Handling
		//**************************

		//**************************
		// EventHandler: DescriptionTextBox's GotFocus
		//**************************
		private void descriptionTextBox_GotFocus(object sender, System.EventArgs e)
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

		//**************************
		// EventHandler: DescriptionTextBox's LostFocus
		//**************************
		private void descriptionTextBox_LostFocus(object sender, System.EventArgs e)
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

		//**************************
		// EventHandler: numericUpDown's GotFocus
		//**************************
		private void numericUpDownQuant_GotFocus(object sender, System.EventArgs e)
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

		//**************************
		// EventHandler: numericUpDown's LostFocus
		//**************************
		private void numericUpDownQuant_LostFocus(object sender, System.EventArgs e)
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

		/// <summary>
		/// Clamps out-of-range values instead of cancelling validation: 1500 becomes 1000 and -3
		/// becomes 0, and text that Convert.ToInt32 cannot parse, such as "abc", becomes 1.
		/// </summary>
		private void numericUpDownQuant_Validating(object sender, System.ComponentModel.CancelEventArgs e)
		{
			try
			{
				int qty = System.Convert.ToInt32(numericUpDownQuant.Text);
				if( 1000 < qty || 0 > qty)
				{	
					MessageBox.Show("Quantity needs to be between 0..1000", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
					if( 1000 < qty )
						numericUpDownQuant.Text = "1000";
					else
						numericUpDownQuant.Text = "0";
				}
			}
			catch(Exception)
			{
				MessageBox.Show("Invalid input for quantity", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
				numericUpDownQuant.Text = "1"; 
			}
		}

		//**************************
		// EventHandler: Form startup
		//**************************
		private void QuantityForm_Load(object sender, System.EventArgs e)
		{
			try
			{
				// Replaces the designer placeholder text, so a barcode not yet in the file starts
				// with an empty description and quantity 0.
				descriptionTextBox.Text = "";
				numericUpDownQuant.Text = "0";

				xmlDoc = new XmlDocument();
				//---------------------
				// Open XML file
				//---------------------
				if( File.Exists("barcdata.xml") )
				{
					xmlDoc.Load("barcdata.xml");
					XmlNodeList list = xmlDoc.GetElementsByTagName("item");

					// Only the first matching item is used, because the loop breaks on a match.
					foreach(XmlElement item in list) 
					{
						if( 0 == item.GetAttribute("Barcode").CompareTo(barcodeTextBox.Text))
						{
							bModified = true;

							// Each item's first child is quantity and the next is description; a
							// description saved empty loads back with no text node, so its
							// InnerText is used.
							XmlNode node = item.FirstChild;
							//-- quantity
							numericUpDownQuant.Text	= node.FirstChild.Value;
							//-- description
							node = node.NextSibling;
							descriptionTextBox.Text = node.InnerText;
							break;
						}
					}
				}
				else
				{
					// With no file yet, an empty Scanned root is written so btnOK_Click has a
					// DocumentElement to append to.
					XmlElement xmlScanned = xmlDoc.CreateElement("Scanned");
					xmlDoc.AppendChild(xmlScanned);
					xmlDoc.Save("barcdata.xml");
				}
			}
			catch (Exception exception)
			{
				// Load errors, such as an unreadable file, are shown and the dialog stays open
				// with the reset fields.
				MessageBox.Show(exception.Message);
			}
		}

		private void toolBar1_ButtonClick(object sender, System.Windows.Forms.ToolBarButtonClickEventArgs e)
		{
			// Buttons are told apart by position: index 0 is OK and index 1 is Cancel, matching
			// the order they were added to the toolbar.
			switch(toolBar1.Buttons.IndexOf(e.Button))
			{
				case 0: 
					btnOK_Click();
					break;
				case 1: 
					btnCancel_Click();
					break;								
			}
		}
		
		//**************************
		// Button 'OK' handler
		//**************************
		private void btnOK_Click()
		{
			
			try
			{
				if(bModified)
				{
					XmlNodeList list = xmlDoc.GetElementsByTagName("item");
					
					foreach(XmlElement item in list) 
					{
						if( 0 == item.GetAttribute("Barcode").CompareTo(barcodeTextBox.Text))
						{
							bModified = true;

							// Writes back through the same first-child and next-sibling layout
							// that Load read, overwriting the quantity element's existing text
							// node.
							XmlNode node = item.FirstChild;
							//-- quantity
							node.FirstChild.Value = numericUpDownQuant.Text;
							//-- description
							node = node.NextSibling;
							node.InnerText = descriptionTextBox.Text;
							break;
						}
					}
				}
				else
				{
					// New items take the layout Load expects: quantity as the first child and
					// description as the second, each holding one text node.
					XmlElement item = xmlDoc.CreateElement("item");
					item.SetAttribute("Barcode", barcodeTextBox.Text);	

					//-- quantity
					XmlElement quant = xmlDoc.CreateElement("quantity");
					XmlText qty = xmlDoc.CreateTextNode(numericUpDownQuant.Text);
					quant.AppendChild(qty);
					item.AppendChild(quant);
				
					//-- description
					XmlElement desc = xmlDoc.CreateElement("description");
					XmlText text = xmlDoc.CreateTextNode(descriptionTextBox.Text);
					desc.AppendChild(text);
					item.AppendChild(desc);
				
					// Appended under the Scanned root; nothing reaches disk until the Save below.
					xmlDoc.DocumentElement.AppendChild(item);
				}
				xmlDoc.Save("barcdata.xml");
				
				// Setting DialogResult closes the modal dialog and returns control to gotoQuantity
				// in the main form; it is skipped if saving throws, so the dialog stays open.
				DialogResult = DialogResult.OK;
			}
			catch (Exception exception)
			{
				MessageBox.Show(exception.Message);
			}

		}
		
		//**************************
		// Button 'Cancel' handler
		//**************************
		private void btnCancel_Click()
		{
			// Closes the dialog without saving; any edits exist only in memory and are discarded
			// with the form.
			DialogResult = DialogResult.Cancel;
		}
	}
}
