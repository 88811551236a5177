// Stand-in for the FormLib library: the form settings that b4p.cs asks of it.
using System.Windows.Forms;

namespace FormLib
{
	public class FormLib
	{
		private readonly Form form;

		public FormLib(Form form, object program)
		{
			this.form = form;
		}

		public void SetPasswordTextBox(TextBox box)
		{
			box.PasswordChar = '*';
		}

		public bool MinimizeBox
		{
			set { form.MinimizeBox = value; }
		}
	}
}
