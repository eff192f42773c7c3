/*
 * Each test gets a new instance and so a new Desk whose port holds the single barcode
 * 4006381333931, and xUnit disposes it after the test. The tests drive the main form only through
 * Desk, by clicking, typing, switching tabs and raising events, and answer the quantity dialog
 * through OnQuantity. They then check what can be seen from outside: lines sent to the module,
 * texts of message boxes, barcodes shown in quantity dialogs, icon colours, labels and the saved
 * XML.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Microsoft.WindowsCE.Forms;
using ScanNet;
using Xunit;

namespace ScanAppDemo.Tests
{
	// One test a job of shared/JOBS.md, through Form1 and the quantity dialog it opens.
	public class JobTests : IDisposable
	{
		/// <summary>
		/// ARGB values compared with the pixel that Desk.Icon samples.
		/// </summary>
		static readonly int Connected = Color.Blue.ToArgb(), Disconnected = Color.Red.ToArgb();
		readonly Desk desk = new Desk("4006381333931");

		public void Dispose()
		{
			desk.Dispose();
		}

		static string Saved()
		{
			// Read from the current directory, which Desk set to its folder; DisableFormatting
			// yields one line for exact comparison.
			return XElement.Load("barcdata.xml").ToString(SaveOptions.DisableFormatting);
		}

		[Fact]
		public void StartConnectsOnCom2AndSendsTheDefaultSetting()
		{
			desk.Start();
			// Trim drops the newline that Console.WriteLine adds after the single setting line.
			Assert.Equal("COM2 <- U2RZ", desk.Line.ToString().Trim());
			Assert.Equal(Connected, desk.Icon("pictureBox1"));
			Assert.Empty(desk.Messages);
		}

		[Fact]
		public void StartWithNoScannerShowsTheMessageAndStaysDisconnected()
		{
			// Without the port file ConnectScanner throws error code 5 naming COM2, and one
			// message box is expected.
			File.Delete(desk.Port);
			desk.Start();
			Assert.Contains("COM2", Assert.Single(desk.Messages));
			Assert.Equal(Disconnected, desk.Icon("pictureBox1"));
		}

		[Fact]
		public void ScanFillsTheBarcodeBoxAndOpensTheQuantityDialogWithIt()
		{
			string inBox = null;
			desk.Start();
			// Reads the main barcode box while the dialog is still open, before any clearing.
			desk.OnQuantity = q => { inBox = desk.Get<TextBox>("textBarcodeBox").Text; return Desk.Cancel; };
			desk.Click("triggerButton");
			// The scanner reports the barcode on a background thread, so one pump in Click is not
			// enough; wait until the dialog has opened and the box is cleared again.
			desk.Wait(() => desk.Opened.Count > 0 && desk.Get<TextBox>("textBarcodeBox").Text == "");
			Assert.Equal(new[] { "4006381333931" }, desk.Opened);
			Assert.Equal("4006381333931", inBox);
		}

		[Fact]
		public void ScanWithoutAConnectionShowsErrorCode5AndTheDisconnectedIcon()
		{
			desk.Start();
			// Removing the file after a successful start makes the next laser call drop the
			// connection and throw code 5.
			File.Delete(desk.Port);
			desk.Click("triggerButton");
			Assert.StartsWith("Error Code:5\r\n", Assert.Single(desk.Messages));
			Assert.Equal(Disconnected, desk.Icon("pictureBox1"));
			Assert.Empty(desk.Opened);
		}

		[Fact]
		public void SubmitOpensTheQuantityDialogWithTheTypedBarcodeAndNothingWhenEmpty()
		{
			desk.Start();
			desk.Submit("");
			// An empty submit shows one message and opens no dialog.
			Assert.Equal(new[] { "No barcode is entered or scanned." }, desk.Messages);
			Assert.Empty(desk.Opened);
			desk.Submit("123");
			Assert.Equal(new[] { "123" }, desk.Opened);
		}

		[Fact]
		public void OkRecordsANewItemAndCancelRecordsNothing()
		{
			desk.Start();
			desk.OnQuantity = q =>
			{
				Desk.Get<NumericUpDown>(q, "numericUpDownQuant").Text = "7";
				Desk.Get<TextBox>(q, "descriptionTextBox").Text = "Tea";
				return Desk.Ok;
			};
			// OK with quantity 7 and description Tea, then 222 is cancelled; only 111 is saved,
			// and the box is cleared both times.
			desk.Submit("111");
			Assert.Equal("", desk.Get<TextBox>("textBarcodeBox").Text);
			desk.OnQuantity = q => Desk.Cancel;
			desk.Submit("222");
			Assert.Equal("<Scanned><item Barcode=\"111\"><quantity>7</quantity><description>Tea</description></item></Scanned>", Saved());
			Assert.Equal("", desk.Get<TextBox>("textBarcodeBox").Text);
			Assert.Empty(desk.Messages);
		}

		[Fact]
		public void ASavedItemOpensWithItsValuesAndOkUpdatesItInPlace()
		{
			string shown = null;
			desk.Start();
			desk.OnQuantity = q =>
			{
				NumericUpDown quantity = Desk.Get<NumericUpDown>(q, "numericUpDownQuant");
				TextBox description = Desk.Get<TextBox>(q, "descriptionTextBox");
				shown = quantity.Text + "|" + description.Text;
				// The first open shows 0 and an empty description, so "0|" sets 7; the second
				// shows the saved "7|" and sets 9 and Tea.
				quantity.Text = shown == "0|" ? "7" : "9";
				description.Text = shown == "0|" ? "" : "Tea";
				return Desk.Ok;
			};
			desk.Submit("111");
			Assert.Equal("0|", shown);
			desk.Submit("111");
			Assert.Equal("7|", shown);
			// Still a single item for 111, so the second OK replaced the values instead of adding
			// an element.
			Assert.Equal("<Scanned><item Barcode=\"111\"><quantity>9</quantity><description>Tea</description></item></Scanned>", Saved());
			Assert.Empty(desk.Messages);
		}

		[Fact]
		public void LeavingTheQuantityOutsideTheRangeOrNotWholeShowsTheMessageAndSetsALimit()
		{
			List<string> kept = new List<string>();
			desk.Start();
			desk.OnQuantity = q =>
			{
				NumericUpDown quantity = Desk.Get<NumericUpDown>(q, "numericUpDownQuant");
				// Text is typed into the control's inner TextBox, and raising Validating makes the
				// control check it as on leaving the field.
				TextBox typing = quantity.Controls.OfType<TextBox>().Single();
				foreach (string typed in new[] { "5", "1500", "-3", "abc" })
				{
					typing.Text = typed;
					Desk.Raise(quantity, "OnValidating", new CancelEventArgs());
					kept.Add(quantity.Text);
				}
				return Desk.Cancel;
			};
			desk.Submit("111");
			// Expected outcomes: 5 stays, 1500 becomes 1000 and -3 becomes 0 with the range
			// message each, and abc becomes 1 with the invalid-input message.
			Assert.Equal(new[] { "5", "1000", "0", "1" }, kept);
			string range = "Quantity needs to be between 0..1000";
			Assert.Equal(new[] { range, range, "Invalid input for quantity" }, desk.Messages);
		}

		[Fact]
		public void SetupTabShowsTheConnectionAndVersionsAndScanningRefreshesItsIcon()
		{
			// Starting without the port file shows the setup tab in its disconnected state.
			File.Delete(desk.Port);
			desk.Start();
			TabControl tabs = desk.Get<TabControl>("tabControl1");
			tabs.SelectedIndex = 1;
			Assert.Equal(Disconnected, desk.Icon("pictureBox2"));
			Assert.Equal("Connect", desk.Get<Button>("buttonConDis").Text);
			Assert.Equal("Module Version: ????", desk.Get<Label>("label3").Text);
			Assert.Equal("Control Version: " + typeof(ScannerComponent).Assembly.GetName().Version, desk.Get<Label>("label4").Text);
			Assert.False(desk.Get<Button>("buttonDefault").Enabled || desk.Get<Button>("buttonAddSystem").Enabled);
			// An empty port file lets the component connect directly, bypassing the form;
			// returning to the first tab must still show the connected icon.
			File.WriteAllText(desk.Port, "");
			desk.Get<ScannerComponent>("scannerComponent1").ConnectScanner();
			tabs.SelectedIndex = 0;
			Assert.Equal(Connected, desk.Icon("pictureBox1"));
		}

		[Fact]
		public void TheSetupButtonTogglesTheConnectionAndRefreshesTheTab()
		{
			desk.Start();
			desk.Get<TabControl>("tabControl1").SelectedIndex = 1;
			// Start connects, so the first click disconnects and the second reconnects.
			desk.Click("buttonConDis");
			Assert.Equal("Connect", desk.Get<Button>("buttonConDis").Text);
			Assert.False(desk.Get<Button>("buttonDefault").Enabled || desk.Get<Button>("buttonAddSystem").Enabled);
			desk.Click("buttonConDis");
			Assert.Equal("Disconnect", desk.Get<Button>("buttonConDis").Text);
			Assert.Equal(Connected, desk.Icon("pictureBox2"));
			// Built from the component's ModuleVersion for COM2.
			Assert.Equal("Module Version: Stand-in COM2", desk.Get<Label>("label3").Text);
			Assert.True(desk.Get<Button>("buttonDefault").Enabled && desk.Get<Button>("buttonAddSystem").Enabled);
		}

		[Fact]
		public void TheConnectionIconsMenuAsksThenToggles()
		{
			desk.Start();
			// Yes to the question makes the menu's popup disconnect the scanner.
			desk.Answer = DialogResult.Yes;
			Desk.Raise(desk.Get<PictureBox>("pictureBox1").ContextMenu, "OnPopup", EventArgs.Empty);
			Assert.Equal(new[] { "Do you want to disable the barcode reader?" }, desk.Messages);
			Assert.False(desk.Get<ScannerComponent>("scannerComponent1").IsConnected);
		}

		[Fact]
		public void DefaultAndAddSendTheSettingsAndARefusedOneIsShown()
		{
			desk.Start();
			desk.Click("buttonDefault");
			desk.Get<TextBox>("textBoxSystem").Text = "A1B2";
			desk.Click("buttonAddSystem");
			desk.Get<TextBox>("textBoxSystem").Text = "";
			desk.Click("buttonAddSystem");
			desk.Get<ScannerComponent>("scannerComponent1").DisconnectScanner();
			desk.Click("buttonDefault");
			// Default and A1B2 reach COM2; the empty setting is refused with code 2 and Default
			// after disconnecting with code 5, giving three lines and two messages.
			Assert.Equal("COM2 <- U2RZ\nCOM2 <- U2RZ\nCOM2 <- A1B2", desk.Line.ToString().Trim());
			Assert.Equal(2, desk.Messages.Count);
		}

		[Fact]
		public void TheInputPanelIsEnabledWhileATextFieldHasFocus()
		{
			List<bool> enabled = new List<bool>();
			desk.Start();
			// Records the panel state after gaining focus and again after losing it.
			Action<object, InputPanel> focus = (field, panel) =>
			{
				Desk.Raise(field, "OnGotFocus", EventArgs.Empty);
				enabled.Add(panel.Enabled);
				Desk.Raise(field, "OnLostFocus", EventArgs.Empty);
				enabled.Add(panel.Enabled);
			};
			focus(desk.Get<TextBox>("textBarcodeBox"), desk.Get<InputPanel>("inputPanel1"));
			focus(desk.Get<TextBox>("textBoxSystem"), desk.Get<InputPanel>("inputPanel1"));
			desk.OnQuantity = q =>
			{
				focus(Desk.Get<TextBox>(q, "descriptionTextBox"), Desk.Get<InputPanel>(q, "inputPanel1"));
				focus(Desk.Get<NumericUpDown>(q, "numericUpDownQuant"), Desk.Get<InputPanel>(q, "inputPanel1"));
				return Desk.Cancel;
			};
			desk.Submit("111");
			// Each of the four fields enables the panel on focus and disables it on leaving.
			Assert.Equal(new[] { true, false, true, false, true, false, true, false }, enabled);
		}

		[Fact]
		public void ClosingDisconnectsTheScanner()
		{
			// Closing the form itself, not Desk.Dispose, must leave the scanner disconnected.
			desk.Start().Close();
			Assert.False(desk.Get<ScannerComponent>("scannerComponent1").IsConnected);
		}
	}
}
