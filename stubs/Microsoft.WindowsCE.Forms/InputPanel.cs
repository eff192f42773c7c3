// Stand-in for the soft input panel of a Windows CE device, which the desktop lacks. The desktop
// has a real keyboard, so the panel only holds whether the forms have it enabled.
using System.ComponentModel;

namespace Microsoft.WindowsCE.Forms
{
	public class InputPanel : Component
	{
		public bool Enabled { get; set; }
	}
}
