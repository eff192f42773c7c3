/*
 * Gives each test a throwaway working folder, a port file of barcodes found through SCANNET_PORT,
 * and a StringWriter in place of standard output, and Dispose puts the folder, console and
 * handlers back. A 20 ms timer answers each newly visible form once, whenever messages are pumped,
 * including inside a modal dialog's own loop. Exceptions from the UI thread or from OnQuantity are
 * stored and rethrown by Wait, which Click, and so Submit, calls. The folder, environment variable
 * and console belong to the whole process, so the assembly runs its tests one at a time.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ScanAppDemo.Tests
{
	// Runs Form1 in a folder of its own, with a scanner port file holding the given barcodes, and
	// answers the dialogs it opens as a user would: each message box with Answer, each quantity
	// dialog by pressing the toolbar button that OnQuantity returns (0 OK, 1 Cancel).
	sealed class Desk : IDisposable
	{
		/// <summary>
		/// Indexes into the quantity dialog's toolbar Buttons collection, as used by Press.
		/// </summary>
		public const int Ok = 0, Cancel = 1;
		public readonly string Port;
		public readonly List<string> Messages = new List<string>();
		public readonly List<string> Opened = new List<string>();
		public readonly StringWriter Line = new StringWriter();
		/// <summary>
		/// By default every quantity dialog is cancelled without touching its fields.
		/// </summary>
		public Func<QuantityForm, int> OnQuantity = q => Cancel;
		public DialogResult Answer = DialogResult.OK;
		public Form1 Form;
		readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
		readonly string home = Environment.CurrentDirectory;
		readonly TextWriter stdout = Console.Out;
		/// <summary>
		/// A Windows Forms timer, so ticks run on the UI thread only while messages are pumped by
		/// DoEvents or a modal loop.
		/// </summary>
		readonly Timer timer = new Timer { Interval = 20 };
		/// <summary>
		/// HashSet.Add returns false for a form already seen, so the filter in AnswerDialogs both
		/// tests and records; the main form is recorded too and then skipped.
		/// </summary>
		readonly HashSet<Form> answered = new HashSet<Form>();
		/// <summary>
		/// Never cleared, so once set, every later Wait throws.
		/// </summary>
		Exception failure;

		public Desk(params string[] barcodes)
		{
			Directory.CreateDirectory(folder);
			// Relative file names such as barcdata.xml now resolve inside the temporary folder.
			Environment.CurrentDirectory = folder;
			Port = Path.Combine(folder, "COM2.txt");
			File.WriteAllLines(Port, barcodes);
			Environment.SetEnvironmentVariable("SCANNET_PORT", Port);
			Console.SetOut(Line);
			Application.ThreadException += Fail;
			timer.Tick += AnswerDialogs;
			timer.Start();
		}

		public Form1 Start()
		{
			Form = new Form1();
			Form.Show();
			// Lets the form's startup handlers run; any message box they open is answered by the
			// timer inside its modal loop.
			Application.DoEvents();
			return Form;
		}

		public T Get<T>(string name)
		{
			return Get<T>(Form, name);
		}

		public static T Get<T>(object owner, string name)
		{
			// GetField returns null for an unknown name, so a misspelt field ends in a
			// NullReferenceException.
			return (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Public | BindingFlags.Instance).GetValue(owner);
		}

		// Raises a control's event through its protected On... method, as the control itself does.
		public static void Raise(object control, string method, EventArgs e)
		{
			// The parameter type is matched exactly from e, so passing MouseEventArgs finds
			// OnMouseDown(MouseEventArgs).
			control.GetType().GetMethod(method, BindingFlags.NonPublic | BindingFlags.Instance, null, new[] { e.GetType() }, null).Invoke(control, new object[] { e });
		}

		public void Click(string button)
		{
			Raise(Get<Button>(button), "OnClick", EventArgs.Empty);
			// The do-while in Wait pumps messages at least once, so the click's handlers run and
			// any stored failure is thrown here.
			Wait(() => true);
		}

		public void Submit(string barcode)
		{
			Get<TextBox>("textBarcodeBox").Text = barcode;
			Click("submitButton");
		}

		public int Icon(string pictureBox)
		{
			// The colour at pixel (8, 8) stands for the whole icon; tests compare it with the ARGB
			// of pure blue or red.
			return ((Bitmap)Get<PictureBox>(pictureBox).Image).GetPixel(8, 8).ToArgb();
		}

		public void Wait(Func<bool> done)
		{
			Stopwatch clock = Stopwatch.StartNew();
			do
				Application.DoEvents();
			while (!done() && clock.ElapsedMilliseconds < 5000);
			if (failure != null)
				throw new Exception("Failed while a dialog was open", failure);
		}

		void AnswerDialogs(object sender, EventArgs e)
		{
			// ToList takes a snapshot, because closing or answering a form changes OpenForms
			// during the loop.
			foreach (Form dialog in Application.OpenForms.Cast<Form>().Where(f => f.Visible && answered.Add(f)).ToList())
			{
				QuantityForm quantity = dialog as QuantityForm;
				if (quantity != null)
					// Outside the tick, so that a message box it opens is answered by later ticks.
					quantity.BeginInvoke(new MethodInvoker(() => Press(quantity)));
				else if (dialog.GetType().Name == "MessageBoxForm")
				{
					Messages.Add(Get<string>(dialog, "msgbox_text"));
					// Setting DialogResult on a modal form closes it and makes the box return that
					// value.
					dialog.DialogResult = Answer;
				}
				else if (dialog != Form)
					dialog.Close();
			}
		}

		void Press(QuantityForm quantity)
		{
			Opened.Add(quantity.barcodeTextBox.Text);
			// Stays Cancel when the callback throws, so the dialog still closes.
			int button = Cancel;
			try
			{
				button = OnQuantity(quantity);
			}
			catch (Exception e)
			{
				failure = e;
			}
			ToolBar toolBar = Get<ToolBar>(quantity, "toolBar1");
			// A click lands on whatever control lies on top of the button.
			Rectangle face = toolBar.Buttons[button].Rectangle;
			// Centre of the chosen button in the dialog's client coordinates: a toolbar at (0,
			// 240) with a button rectangle of (24, 2, 24, 22) gives (36, 253).
			Point point = new Point(toolBar.Left + face.Left + face.Width / 2, toolBar.Top + face.Top + face.Height / 2);
			Control clicked = quantity.GetChildAtPoint(point);
			// Mouse coordinates are relative to the control that was hit, not to the dialog.
			MouseEventArgs mouse = new MouseEventArgs(MouseButtons.Left, 1, point.X - clicked.Left, point.Y - clicked.Top, 0);
			Raise(clicked, "OnMouseDown", mouse);
			Raise(clicked, "OnMouseUp", mouse);
			if (quantity.DialogResult == DialogResult.None)
			{
				// An earlier failure from the callback is kept, and cancelling stops the modal
				// loop so the test cannot hang.
				failure = failure ?? new Exception("The quantity dialog did not close on its toolbar");
				quantity.DialogResult = DialogResult.Cancel;
			}
		}

		void Fail(object sender, System.Threading.ThreadExceptionEventArgs e)
		{
			failure = e.Exception;
		}

		public void Dispose()
		{
			timer.Dispose();
			if (Form != null && !Form.IsDisposed)
				Form.Close();
			Application.ThreadException -= Fail;
			Console.SetOut(stdout);
			Environment.CurrentDirectory = home;
			// Runs after the working directory is restored, so the folder is no longer current
			// while it is deleted.
			Directory.Delete(folder, true);
		}
	}
}
