// Stand-in for the device's on-screen keyboard (Microsoft.WindowsCE.Forms.InputPanel), a part of the
// device that is not here: it only keeps whether it is enabled.
namespace Microsoft.WindowsCE.Forms
{
	public class InputPanel
	{
		public bool Enabled { get; set; }
	}
}
