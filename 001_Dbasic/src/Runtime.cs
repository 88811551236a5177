// The runtime that the generated program b4p.cs runs on: event dispatch to its subs, helper
// functions, and the streams it opens.
using System;
using System.Collections;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace Dbasic
{
	public class CEnhancedObject
	{
		private readonly b4p program;
		// Library objects (not controls) to their names, filled by b4p.cs.
		public Hashtable htShemotAzamim = new Hashtable();

		public CEnhancedObject(b4p program)
		{
			this.program = program;
		}

		public Control GetControlStringOrRef(string name)
		{
			return (Control)program.htControls["_" + name];
		}

		// Calls the sub of that name, if the program has one; the result is what the sub returns.
		internal object CallSub(string subName, params object[] args)
		{
			Delegate sub = program.htSubs[subName] as Delegate;
			return sub == null ? null : sub.DynamicInvoke(args);
		}

		// An EventHandler that calls the sub, or null when the program has none.
		internal EventHandler Handler(string subName)
		{
			if (!program.htSubs.Contains(subName))
				return null;
			return delegate { CallSub(subName); };
		}

		// Library events come with {object, "EventName"} as sender: this calls the sub named
		// <object's name>_<event name>.
		public void MetapelEruim(object sender, EventArgs e)
		{
			object[] source = (object[])sender;
			CallSub(htShemotAzamim[source[0]] + "_" + ((string)source[1]).ToLower(b4p.cul));
		}

		// Joins the object's event of that name (an EventHandler) to the sub.
		public void AddRunTimeEvent(object target, string name, string eventName, string subName)
		{
			target.GetType().GetEvent(eventName, System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Instance
				| System.Reflection.BindingFlags.IgnoreCase).AddEventHandler(target, (EventHandler)delegate { CallSub(subName); });
		}
	}

	public class Other
	{
		private readonly b4p program;

		public Other(b4p program)
		{
			this.program = program;
		}

		// The names of the controls (without "_"), of every form for "", else of that form only.
		public string[] GetControls(string formName)
		{
			ArrayList names = new ArrayList();
			foreach (DictionaryEntry de in program.htControls)
			{
				Control control = de.Value as Control;
				if (de.Value is Dbasic.EnhancedControls.IEnhancedControl
				    && (formName == "" || control != null && control.FindForm() == program.htControls["_" + formName.ToLower(b4p.cul)]))
					names.Add(((string)de.Key).Substring(1));
			}
			return (string[])names.ToArray(typeof(string));
		}

		// "TextBox", "Button", "ImageButton", "ComboBox", ... for the runtime's controls.
		public string ControlType(string name)
		{
			string type = program.htControls["_" + name.ToLower(b4p.cul)].GetType().Name.Replace("CEnhanced", "");
			return type == "Combo" ? "ComboBox" : type;
		}

		public string SubString(string text, int start, int count)
		{
			return text.Substring(start, count);
		}

		public Bitmap GetBitmapFromString(object image)
		{
			return new Bitmap((Image)image);
		}

		public int DirSearch(string arrayListName, string path, string pattern)
		{
			return Fill(arrayListName, path, Directory.GetDirectories(path, pattern));
		}

		public int FileSearch(string arrayListName, string path, string pattern)
		{
			return Fill(arrayListName, path, Directory.GetFiles(path, pattern));
		}

		// Each one found is the folder searched and its name, as the device writes them ("\folder\name").
		private int Fill(string arrayListName, string path, string[] found)
		{
			string folder = path.EndsWith("\\") || path.EndsWith("/") ? path : path + "\\";
			ArrayList list = (ArrayList)program.htControls[arrayListName];
			foreach (string entry in found)
				list.Add(folder + Path.GetFileName(entry));
			return found.Length;
		}
	}

	public interface IStream
	{
		void Close();
	}

	public class CStreamWriter : StreamWriter, IStream
	{
		public CStreamWriter(string path, bool append, Encoding encoding) : base(path, append, encoding) { }
	}

	public class CStreamReader : StreamReader, IStream
	{
		public CStreamReader(string path, Encoding encoding) : base(path, encoding) { }
	}

	public class CStreamRandom : FileStream, IStream
	{
		public CStreamRandom(string path, FileMode mode, FileAccess access) : base(path, mode, access) { }
	}

	// Only a field's type in b4p.cs.
	public class CCompareNumbers
	{
	}
}
