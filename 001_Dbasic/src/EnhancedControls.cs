// The controls that the generated program b4p.cs builds its forms from. Each is the WinForms
// control it names; AddEvents joins the events for which the program has a sub <name>_<event>.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Windows.Forms;

namespace Dbasic.EnhancedControls
{
	/// <summary>
	/// Marks the program's own controls, so Other.GetControls can tell them apart from the other
	/// entries in htControls.
	/// </summary>
	public interface IEnhancedControl
	{
		/// <summary>
		/// Each control passes its own name to CEnhancedObject.AddRunTimeEvent, which finds the
		/// event by name regardless of case and joins a handler that calls subName; an event name
		/// the type lacks makes that call throw.
		/// </summary>
		void AddRunTimeEvent(string eventName, string subName);
	}

	public class CEnhancedForm : Form, IEnhancedControl
	{
		/// <summary>
		/// The shared program object: mainForm, quitFlag and htControls are read from it when forms
		/// show and close.
		/// </summary>
		private readonly b4p program;
		/// <summary>
		/// Sub names are built from this name, such as name + "_close".
		/// </summary>
		public string name;
		// Draws on the form's background.
		public Graphics graphics;

		public CEnhancedForm(b4p program)
		{
			this.program = program;
			// Forms fill the screen, as on the device.
			StartPosition = FormStartPosition.Manual;
			Bounds = Screen.PrimaryScreen.Bounds;
			// Made after Bounds is set, so the bitmap has the screen's width and height.
			BackgroundImage = new Bitmap(Width, Height);
			// Drawing here changes the background bitmap, which shows only after the form
			// repaints, as MyBitmap's Invalidate brings about.
			graphics = Graphics.FromImage(BackgroundImage);
		}

		public Bitmap MyBitmap
		{
			set
			{
				// The image is drawn at its own size from the top-left corner, over what is
				// already there; any part beyond the bitmap is cut off.
				graphics.DrawImage(value, 0, 0, value.Width, value.Height);
				Invalidate();
			}
		}

		// The first form shown is the main form, which b4p's constructor runs; a later one comes up
		// over the others.
		public void show()
		{
			// The first form is only recorded here, in mainForm and shownForm; Show is not called
			// for it.
			if (program.mainForm == null)
				program.mainForm = program.shownForm = this;
			else
			{
				Show();
				BringToFront();
				Activate();
			}
		}

		public void close()
		{
			Close();
		}

		// A form other than the main one only hides when it closes, as on the device; closing the
		// main form ends the program.
		protected override void OnFormClosing(FormClosingEventArgs e)
		{
			base.OnFormClosing(e);
			// While the program quits, forms close without hiding and without calling their close
			// sub.
			if (program.quitFlag)
				return;
			if (this != program.mainForm)
			{
				// Cancelling keeps the form and its controls alive, so a later show() can bring it
				// back.
				e.Cancel = true;
				Hide();
			}
			// Both kinds of form call <name>_close; for the main form the close goes on, and
			// OnFormClosed then ends the program.
			program.CEnhancedObject.CallSub(name + "_close");
		}

		protected override void OnFormClosed(FormClosedEventArgs e)
		{
			base.OnFormClosed(e);
			// Skipped when quitFlag is already set.
			if (this == program.mainForm && !program.quitFlag)
				program.CloseProgram();
		}

		/// <summary>
		/// The form gets events only through AddRunTimeEvent and through the close sub called in
		/// OnFormClosing.
		/// </summary>
		public void AddEvents() { }

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedTextBox : TextBox, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedTextBox(b4p program) { this.program = program; }

		public bool multiline
		{
			get { return Multiline; }
			set { Multiline = value; }
		}

		public void AddEvents() { }

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedLabel : Label, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedLabel(b4p program) { this.program = program; }

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedButton : Button, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedButton(b4p program) { this.program = program; }

		public void AddEvents()
		{
			// Handler gives null when the program has no <name>_click sub, and then no sub is
			// called; name must be set before this runs.
			Click += program.CEnhancedObject.Handler(name + "_click");
		}

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	// A button that draws its image (centred or stretched) and its text; with Transparent, the
	// program's transColor in the image and the background let the form show through.
	public class CEnhancedImageButton : Control, IEnhancedControl
	{
		private readonly b4p program;
		private Bitmap image;
		private bool transparent;
		public string name;
		public string imageMode = "cCenterImage";

		public CEnhancedImageButton(b4p program)
		{
			this.program = program;
			// SupportsTransparentBackColor lets Transparent set Color.Transparent, which WinForms
			// otherwise refuses; ResizeRedraw repaints on resize, since the image's place depends
			// on the size.
			SetStyle(ControlStyles.SupportsTransparentBackColor | ControlStyles.ResizeRedraw, true);
		}

		public Bitmap MyBitmap
		{
			get { return image; }
			set { image = value; Invalidate(); }
		}

		public bool Transparent
		{
			get { return transparent; }
			// Setting false leaves BackColor as it is.
			set { transparent = value; if (value) BackColor = Color.Transparent; }
		}

		protected override void OnTextChanged(EventArgs e)
		{
			base.OnTextChanged(e);
			// The text is drawn in OnPaint, so a new text needs a repaint.
			Invalidate();
		}

		protected override void OnPaint(PaintEventArgs e)
		{
			if (image != null)
			{
				ImageAttributes attributes = new ImageAttributes();
				if (transparent)
					attributes.SetColorKey(program.transColor, program.transColor);
				// Any mode but "cStretchImage" centres the image. For example, a 100x60 control
				// and a 40x20 image give (30, 20, 40, 20); an image larger than the control gets
				// negative offsets and is clipped.
				Rectangle to = imageMode == "cStretchImage" ? ClientRectangle
					: new Rectangle((Width - image.Width) / 2, (Height - image.Height) / 2, image.Width, image.Height);
				e.Graphics.DrawImage(image, to, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, attributes);
			}
			// The text goes over the image, centred both ways.
			TextRenderer.DrawText(e.Graphics, Text, Font, ClientRectangle, ForeColor,
				TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
			// Called last, so Paint handlers draw over the image and the text.
			base.OnPaint(e);
		}

		public void AddEvents()
		{
			Click += program.CEnhancedObject.Handler(name + "_click");
		}

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedCheckBox : CheckBox, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedCheckBox(b4p program) { this.program = program; }

		public void AddEvents()
		{
			Click += program.CEnhancedObject.Handler(name + "_click");
		}

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedCombo : ComboBox, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedCombo(b4p program)
		{
			this.program = program;
			// Items can only be picked, not typed.
			DropDownStyle = ComboBoxStyle.DropDownList;
		}

		public void AddEvents() { }

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedListBox : ListBox, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedListBox(b4p program) { this.program = program; }

		// selectionchanged gets the index and the value of the item picked.
		public void AddEvents()
		{
			SelectedIndexChanged += delegate
			{
				// SelectedIndex is -1 when the selection is cleared, and no sub is called then.
				if (SelectedIndex >= 0)
					program.CEnhancedObject.CallSub(name + "_selectionchanged", SelectedIndex.ToString(b4p.cul), SelectedItem.ToString());
			};
		}

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedPanel : Panel, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedPanel(b4p program) { this.program = program; }

		public void AddEvents() { }

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedTimer : Timer, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedTimer(b4p program) { this.program = program; }

		public void AddEvents()
		{
			// The tick sub is called each Interval while the timer is enabled.
			Tick += program.CEnhancedObject.Handler(name + "_tick");
		}

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}

	public class CEnhancedMenu : MenuItem, IEnhancedControl
	{
		private readonly b4p program;
		public string name;

		public CEnhancedMenu(b4p program) { this.program = program; }

		// Puts the item on a form's main menu, or under another menu item.
		public void AddToObject(string objectName)
		{
			// The name is used as the key just as given; a target that is neither a Form nor a
			// MenuItem fails the cast.
			object target = program.htControls[objectName];
			if (target is Form)
			{
				Form form = (Form)target;
				// The first item put on a form creates its MainMenu, and later ones are added to
				// it in order.
				if (form.Menu == null)
					form.Menu = new MainMenu();
				form.Menu.MenuItems.Add(this);
			}
			else
				((MenuItem)target).MenuItems.Add(this);
		}

		public void AddEvents()
		{
			// As with buttons, nothing is called when the program has no <name>_click sub.
			Click += program.CEnhancedObject.Handler(name + "_click");
		}

		public void AddRunTimeEvent(string eventName, string subName)
		{
			program.CEnhancedObject.AddRunTimeEvent(this, name, eventName, subName);
		}
	}
}
