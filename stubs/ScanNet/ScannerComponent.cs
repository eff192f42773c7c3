// Stand-in for the ScanNet SDK of the barcode scanner module, which these machines lack. The
// module on port COM<ComPort> is a text file named by the environment variable SCANNET_PORT: each
// line is one barcode that the laser reads, in order. Settings sent to the module are written to
// standard output.
using System;
using System.ComponentModel;
using System.IO;
using System.Threading;

namespace ScanNet
{
	public class ScannerComponent : Component
	{
		public delegate void ReceivedBarcodeEventHandler(object sender, ReceivedBarcodeEventArgs e);

		public event ReceivedBarcodeEventHandler ReceivedBarcode;

		int linesRead;

		public short ComPort { get; set; }

		public bool IsConnected { get; private set; }

		public string ModuleVersion
		{
			get { return "Stand-in " + Port; }
		}

		public string ControlVersion
		{
			get { return typeof(ScannerComponent).Assembly.GetName().Version.ToString(); }
		}

		string Port
		{
			get { return "COM" + ComPort; }
		}

		static string PortFile
		{
			get { return Environment.GetEnvironmentVariable("SCANNET_PORT"); }
		}

		static bool PortAnswers
		{
			get { return !string.IsNullOrEmpty(PortFile) && File.Exists(PortFile); }
		}

		public void ConnectScanner()
		{
			if (!PortAnswers)
				throw new ScannerException(5, "No scanner module answers on " + Port + ".");
			IsConnected = true;
		}

		public void DisconnectScanner()
		{
			IsConnected = false;
		}

		public void EnableLaser()
		{
			CheckConnection();
			string[] lines = File.ReadAllLines(PortFile);
			if (linesRead >= lines.Length)
				return;
			string barcode = lines[linesRead++];
			// The module's receive thread reports the barcode, not the caller's thread.
			Thread receiver = new Thread(() =>
			{
				ReceivedBarcodeEventHandler handler = ReceivedBarcode;
				if (handler != null)
					handler(this, new ReceivedBarcodeEventArgs(barcode));
			});
			receiver.IsBackground = true;
			receiver.Start();
		}

		public void SetSystemSettings(string settings)
		{
			CheckConnection();
			if (string.IsNullOrEmpty(settings))
				throw new ScannerException(2, "The module on " + Port + " refused an empty setting.");
			Console.WriteLine(Port + " <- " + settings);
		}

		void CheckConnection()
		{
			if (IsConnected && !PortAnswers)
				IsConnected = false;
			if (!IsConnected)
				throw new ScannerException(5, "The scanner module on " + Port + " is not connected.");
		}
	}

	public class ReceivedBarcodeEventArgs : EventArgs
	{
		public ReceivedBarcodeEventArgs(string barcode)
		{
			Barcode = barcode;
		}

		public string Barcode { get; private set; }
	}

	public class ScannerException : Exception
	{
		public ScannerException(int errorCode, string message) : base(message)
		{
			ErrorCode = errorCode;
		}

		public int ErrorCode { get; private set; }
	}
}
