/*
 * Runs a small FTP file uploader built from forms, controls and helper libraries. The constructor
 * calls initialize to build every form and control and to register each sub by name in htSubs. It
 * then calls _globals and _app_start to load images, saved settings and the file browser before
 * the message loop starts. The user picks files in the browse form, and _bupload_click zips them
 * if needed, connects to port 21 and starts the _twait timer. _twait_tick then runs the FTP
 * dialogue as a state machine on var_stage, opens a passive data connection and calls _sendfile,
 * and each uploaded URL is appended to history.txt. Numbers are kept as strings and parsed through
 * the en-US culture cul, and each sub catches its own exceptions and reports them through
 * ShowError.
 */
using System;
using System.IO;
using System.Drawing;
using System.Text;
using System.Globalization;
using Microsoft.WindowsCE.Forms;
using System.Windows.Forms;
using System.Collections;
using FormLib;
using BinaryFile;
using Bitwise;
using dzZipLib;
using fgControls.fgControls;
using HTTP;
using Listview.Listview; 
using Network;
using Dbasic.EnhancedControls;
namespace Dbasic
{
	/// <summary>
	/// Holds all program state as fields: the control registry, the open streams, the FTP stage and
	/// the selected files. Every sub reads and writes these fields directly instead of passing
	/// values, so the order in which subs run matters.
	/// </summary>
	public class b4p
	{
		public System.Collections.CaseInsensitiveComparer caseNotCompare;
		public System.Collections.Comparer caseCompare;
		public CCompareNumbers numbersCompare;
		/// <summary>
		/// Helper instance used for substring, control listing, directory and file searches and
		/// bitmap conversion. It is built in the constructor before initialize runs.
		/// </summary>
		private Other Other;
		/// <summary>
		/// Date and time patterns assigned in the constructor; no code in this class reads them
		/// after that.
		/// </summary>
		public string dateFormat;
		public string timeFormat;
		/// <summary>
		/// Program directory with its "file:" URI prefix stripped. The data files (img.dat,
		/// sett.dat, history.txt and the temp archive) are all built from it.
		/// </summary>
		public string b4pdir;
		private string[] var_args;
		/// <summary>
		/// Holds the string "true" or "false" rather than a bool. When it is "true", _app_start
		/// builds the list-view file browser, browsing is enabled, and the root folder is "\"
		/// instead of "C:".
		/// </summary>
		private string cPPC;
		/// <summary>
		/// Thread that ran the constructor, which is also the thread that runs the message loop.
		/// </summary>
		public System.Threading.Thread tdRunning;
		/// <summary>
		/// Set only in the retry path of _bupload_click, just before the method calls itself again
		/// to show the connection-failure message.
		/// </summary>
		public Exception lastError;
		/// <summary>
		/// The constructor does all the work, including Application.Run, so Main returns only after
		/// the message loop ends or after loading failed and its message box was dismissed.
		/// </summary>
		private static void Main(string[] args)
		{
			new b4p(args);
		}
		/// <summary>
		/// If the control registered under name implements IEnhancedControl, it attaches the
		/// handler itself. Any other registered object is passed to CEnhancedObject together with
		/// its name, so the generic hook knows which entry it is.
		/// </summary>
		private void AddRuntimeEvent(string name, string eventName, string subName)
		{
			if (htControls[name] is IEnhancedControl)
				((IEnhancedControl)htControls[name]).AddRunTimeEvent(eventName, subName);
			else
				CEnhancedObject.AddRunTimeEvent(htControls[name], name, eventName, subName);
		}	
		/// <summary>
		/// Treats "" and "0" as equal in either order, because an unset numeric value is an empty
		/// string. Example: CompareEqual("0", "") is true, but CompareEqual("00", "0") is false,
		/// since everything else is a plain ordinal string comparison.
		/// </summary>
		public bool CompareEqual(string rSide, string lSide)
		{
			if ((lSide == "" && rSide == "0") || (lSide == "0" && rSide == ""))
				return true;
			return lSide == rSide;
		}
		/// <summary>
		/// Returns true when the program is quitting or the user answers No, and false when
		/// execution should continue. Callers here ignore the result and return "" either way.
		/// </summary>
		public bool ShowError(Exception ex, string subName)
		{
			// Resets the cursor so a wait cursor set before the failure does not stay on screen
			// behind the dialog.
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
			// Once shutdown has begun, errors are swallowed silently so closing forms cannot raise
			// a chain of dialogs.
			if (quitFlag)
				return true;
			ArrayList timers = new ArrayList();
			// Collects only the timers that are currently enabled. Timers that were already off
			// stay off when the others are restored below.
			foreach (DictionaryEntry de in htControls)
			{
				object o = de.Value;
				// Pausing the timers stops their tick handlers, such as _twait_tick, from firing
				// again while the modal box is open.
				if (o is System.Windows.Forms.Timer && ((System.Windows.Forms.Timer)o).Enabled)
				{
					((System.Windows.Forms.Timer)o).Enabled = false;
					timers.Add(o);
				}
			}
			if (System.Windows.Forms.MessageBox.Show("An error occurred on sub " + subName + ".\r\n\r\n" + ex.Message + "\r\nContinue?"
			   			, "Basic4ppc", System.Windows.Forms.MessageBoxButtons.YesNo, 
   						System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.No)
			{
				// The flag is set before the main form closes, so any error raised during the
				// close returns early at the check above.
				quitFlag = true;
				if (mainForm != null)
					mainForm.Close();
				return true;
			}
			// The user chose to continue, so exactly the timers paused above are switched back on.
			foreach (System.Windows.Forms.Timer o in timers)
				o.Enabled = true;
			return false;
		}
		public CEnhancedForm mainForm = null;
		/// <summary>
		/// Form passed to Application.Run after start-up. If it is still null when _app_start
		/// returns, the constructor ends without a message loop.
		/// </summary>
		public CEnhancedForm shownForm = null;
		public Color transColor = System.Drawing.Color.Violet;
		/// <summary>
		/// Shuts everything down in a fixed order. It first sets quitFlag so ShowError stays
		/// silent, then clears the object-to-name map, closes every open stream, closes the
		/// secondary forms, stops the timers, and finally disposes every disposable registry entry.
		/// </summary>
		public void CloseProgram()
		{
			quitFlag = true;
			shownForm = null;
			if (CEnhancedObject.htShemotAzamim != null)
				CEnhancedObject.htShemotAzamim.Clear();
			// Streams must be closed before htStreams is cleared, because after the clear the
			// handles are no longer reachable.
			foreach (DictionaryEntry de in htStreams)
			 	((IStream)de.Value).Close();
			htStreams.Clear();
			foreach (DictionaryEntry de in htControls)
			{
				Object o = de.Value;
				// The main form is skipped by this Close call; every other registered form is
				// closed here.
				if (o is CEnhancedForm && o != mainForm)
					((CEnhancedForm)o).Close();
				else if (o is System.Windows.Forms.Timer)
				{
					((System.Windows.Forms.Timer)o).Enabled = false;
				}
				// Each Dispose call is wrapped on its own, so one failing object does not stop
				// cleanup of the entries after it.
				try {
					if (o != null && o is IDisposable)
						((IDisposable)o).Dispose();
				}catch{}
			}
			htControls.Clear();
			System.GC.Collect();
			System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default;
		}
		public SolidBrush foreBrush = new SolidBrush(Color.Violet);
		public CEnhancedObject CEnhancedObject = null;
		public bool quitFlag = false;
		/// <summary>
		/// Maps each sub name, such as "_bupload_click", to its delegate. It is filled in
		/// initialize so that subs can be looked up by name.
		/// </summary>
		public Hashtable htSubs = new Hashtable();
		/// <summary>
		/// Registry of every control, list and library object, keyed by the field name including
		/// its leading underscore, such as "_fileslist". ShowError, CloseProgram, the control
		/// scaling in _app_start and the Remove/Add replacements all depend on those keys matching.
		/// </summary>
		public Hashtable htControls = new Hashtable();
		public System.Text.ASCIIEncoding ae = new System.Text.ASCIIEncoding();
		public string sender = "";
		/// <summary>
		/// Open file streams keyed by short handle names, here "c" and "f1". Hashtable.Add throws
		/// if the key is already present, so each user must close and remove its handle before the
		/// same name is opened again.
		/// </summary>
		public Hashtable htStreams = new Hashtable();
		/// <summary>
		/// Fixed en-US culture used for every number-to-string conversion and back, so "." stays
		/// the decimal separator whatever the device locale is.
		/// </summary>
		public static CultureInfo cul = new CultureInfo("en-US", false);
		/// <summary>
		/// Start-up order matters: initialize creates the controls that _globals and _app_start
		/// use, and _app_start must run before Application.Run because it shows the main form.
		/// </summary>
		public b4p(string[] args)
		{
			try
			{
				var_args = args;
				CEnhancedObject = new CEnhancedObject(this);
				Other = new Other(this);
				dateFormat = "MM/dd/yyyy";
				timeFormat = "HH:mm";
				tdRunning = System.Threading.Thread.CurrentThread;
				// CodeBase is a URI-style path. After GetDirectoryName it begins with "file:\" on
				// the device or "file:" elsewhere, and that prefix is removed below.
				b4pdir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase);
				cPPC = "true";
				// The C# literal "file:\\" is the six characters file:\, so for example
				// "file:\Program Files\App" becomes "\Program Files\App". cPPC turns "false" only
				// in this branch and only off Windows CE; the "file:" branch below leaves it
				// "true".
				if (b4pdir.StartsWith("file:\\"))
				{
					b4pdir = b4pdir.Remove(0,6);
					if (System.Environment.OSVersion.Platform != System.PlatformID.WinCE)
						cPPC = "false";
				}
				else if (b4pdir.StartsWith("file:"))
					b4pdir = b4pdir.Remove(0, 5);
				initialize();
				_globals();
				_app_start();

				// Blocks here until the shown form closes; all later work happens in event
				// handlers on this thread.
				if (shownForm != null)
					System.Windows.Forms.Application.Run(shownForm);
			}
			catch(Exception ex)
			{
				// Any exception during start-up ends up here, and the constructor then returns,
				// which also ends Main.
				System.Windows.Forms.MessageBox.Show("Error loading program.\n" + ex.Message, "Basic4ppc", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Hand, System.Windows.Forms.MessageBoxDefaultButton.Button1);
			}
		}
		/// <summary>
		/// Carries the loop variable var_i of _bupload_click into the call it makes to itself from
		/// its catch block.
		/// </summary>
		private string[] localVars = null;
		private Random rnd = new Random();
		/// <summary>
		/// Soft-input panel; _bbrowse_click turns it off before the browse form opens.
		/// </summary>
		private InputPanel inputPanel = new InputPanel();
		/// <summary>
		/// Every sub returns a string and takes zero to three string arguments; these four delegate
		/// types cover all the entries in htSubs.
		/// </summary>
		public delegate string del0();
			public delegate string del1(string a);
			public delegate string del2(string a, string b);
			/// <summary>
			/// Resets the shared arrays to empty. var_row is the only one given a size: its three
			/// slots hold name, type and size for each row that _opendialog adds.
			/// </summary>
			public delegate string del3(string a, string b, string c);private string _globals()
		 {
			try{
		var_f = new string[0];
		var_controls = new string[0];
		var_row = new string[3];
		var_entries = new string[0];
		var_ip = new string[0];
		var_bufferbits = new Byte[0];
		var_bytearray = new Byte[0];
		var_sarray = new string[0];
			return "";
}catch(Exception e1){ShowError(e1, "_globals"); return "";}
}private string _histlist_selectionchanged(string var_index, string var_value)
		 {
			try{
		_hw.SetClipboardData(var_value);
			return "";
}catch(Exception e1){ShowError(e1, "_histlist_selectionchanged"); return "";}
}private string _bcoren_click()
		 {
			try{
		if (cPPC.ToLower(cul) == "true")
		{
			_opendialog("*", "\\");
		}
		else
		{
			_opendialog("*", "C:");
		}
			return "";
}catch(Exception e1){ShowError(e1, "_bcoren_click"); return "";}
}private string _bdirup_click()
		 {
			try{
		if (_browsetext.Text == "\\" || _browsetext.Text == "c:\\")
		{
			return "";
		}
		_opendialog("*", System.IO.Path.GetDirectoryName(_browsetext.Text.Remove((_browsetext.Text.Length-1), 1)));
			return "";
}catch(Exception e1){ShowError(e1, "_bdirup_click"); return "";}
}private string _twait_tick()
		 {
			string tMpCmd = "";
			string tR = "";
			string tL = "";
			string tRd = "";
			string var_sip = "";
			string var_iport = "";
			string var_sportstring = "";
			string var_iportlow = "";
			string var_iindex = "";
			try{
		if (_client.DataAvailable())
		{
			var_bufferbits = new Byte[4096];
			// ReadBytes returns the number of bytes it read. That count is passed through a string
			// and parsed back to decide how many buffer bytes become text.
			tRd = _stream.ReadBytes((byte[])var_bufferbits, 4096).ToString(cul);
			tL = _bit.BytesToString((byte[])var_bufferbits, 0, (int)(tRd == "" ? 0 : Double.Parse(tRd, cul)));
			tMpCmd = tL;
			// Example: the reply "220 Service ready" gives tR = "220".
			tR = Other.SubString(tMpCmd, 0, 3);
			// The reply is acted on only when both character tests pass. Otherwise this chunk is
			// ignored and the same stage waits for the next tick.
			if (Other.SubString(tMpCmd, 1, 1) != " " && Other.SubString(tMpCmd, 4, 1) != "-")
			{
				Boolean tMb1 = false;
				string tMpCmd1 = var_stage;
				// Emulates a select-case on var_stage. Each branch sets tMb1 and breaks, and a
				// stage that matches no branch leaves the loop at the test at its end, because
				// tMpCmd1 is not empty.
				while(true)
				{
					if (tMpCmd1 == "CONNECT")
					{
						// 220 is the greeting code; the login name from settings is sent next.
						if (CompareEqual(tR, "220"))
						{
							_lstatus.Text = "Проверка логина...";
							_stream.WriteBytes(_stream.StringToBytes("USER " + var_slogin + "\r\n"));
							var_stage = "USER";
						}
						else
						{
							// On any failed reply the dialogue ends: the timer stops, the control
							// connection closes, and the status labels are cleared and hidden.
							// var_stage keeps its value until the next upload sets it back to
							// CONNECT.
							System.Windows.Forms.MessageBox.Show("CONNECT Error: " + tMpCmd + "\r" + tL, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
							_twait.Enabled = false;
							_client.Close();
							_linfo.Text = "";
							_lstatus.Text = "";
							_linfo.Visible = false;
							_lstatus.Visible = false;
						}
						tMb1 = true;
						break;
					}
					else if (tMpCmd1 == "USER")
					{
						// 331 asks for a password; the password from settings is sent.
						if (CompareEqual(tR, "331"))
						{
							_lstatus.Text = "Проверка пароля...";
							_stream.WriteBytes(_stream.StringToBytes("PASS " + var_spass + "\r\n"));
							var_stage = "PASS";
						}
						else
						{
							System.Windows.Forms.MessageBox.Show("USER Error: " + tMpCmd + "\r" + tL, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
							_twait.Enabled = false;
							_client.Close();
							_linfo.Text = "";
							_lstatus.Text = "";
							_linfo.Visible = false;
							_lstatus.Visible = false;
						}
						tMb1 = true;
						break;
					}
					else if (tMpCmd1 == "PASS")
					{
						_lstatus.Text = "Проверка каталога...";
						// 230 means the login succeeded. An empty folder name skips CWD and goes
						// straight to binary mode.
						if (CompareEqual(tR, "230"))
						{
							if (CompareEqual(var_sservdir, ""))
							{
								_stream.WriteBytes(_stream.StringToBytes("TYPE I\r\n"));
								var_stage = "TYPE";
							}
							else
							{
								_stream.WriteBytes(_stream.StringToBytes("CWD " + var_sservdir + "\r\n"));
								var_stage = "CWD";
							}
						}
						else
						{
							System.Windows.Forms.MessageBox.Show("PASS Error: " + tMpCmd + "\r" + tL, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
							_twait.Enabled = false;
							_client.Close();
							_linfo.Text = "";
							_lstatus.Text = "";
							_linfo.Visible = false;
							_lstatus.Visible = false;
						}
						tMb1 = true;
						break;
					}
					else if (tMpCmd1 == "CWD")
					{
						// 250 means the folder change was accepted, so binary transfer mode is
						// requested next.
						if (CompareEqual(tR, "250"))
						{
							_stream.WriteBytes(_stream.StringToBytes("TYPE I\r\n"));
							var_stage = "TYPE";
						}
						else
						{
							System.Windows.Forms.MessageBox.Show("CWD Error: " + tMpCmd + "\r" + tL, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
							_twait.Enabled = false;
							_client.Close();
							_linfo.Text = "";
							_lstatus.Text = "";
							_linfo.Visible = false;
							_lstatus.Visible = false;
						}
						tMb1 = true;
						break;
					}
					else if (tMpCmd1 == "TYPE")
					{
						// 200 accepts TYPE I, and the passive-mode request follows.
						if (CompareEqual(tR, "200"))
						{
							_stream.WriteBytes(_stream.StringToBytes("PASV\r\n"));
							var_stage = "PASV";
						}
						else
						{
							System.Windows.Forms.MessageBox.Show("Error: " + tMpCmd + "\r" + tL, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
							_twait.Enabled = false;
							_client.Close();
							_linfo.Text = "";
							_lstatus.Text = "";
							_linfo.Visible = false;
							_lstatus.Visible = false;
						}
						tMb1 = true;
						break;
					}
					else if (tMpCmd1 == "PASV")
					{
						// The first call takes the text after the first '(' and the second cuts it
						// at the next ')', which leaves only the six comma-separated numbers.
						var_sportstring = _nthfield(tMpCmd, "(", "2");
						var_sportstring = _nthfield(var_sportstring, ")", "1");
						// The old registry entry is removed before the new one is added because
						// Hashtable.Add throws on an existing key. htShemotAzamim maps each object
						// back to its name.
						htControls.Remove("_clientdata");
						_clientdata = new Client(); 
						htControls.Add("_clientdata", _clientdata);
						if (!CEnhancedObject.htShemotAzamim.Contains(_clientdata))
							CEnhancedObject.htShemotAzamim.Add(_clientdata, "_clientdata");
						var_sip = _nthfield(var_sportstring, ",", "1") + "." + _nthfield(var_sportstring, ",", "2") + "." + _nthfield(var_sportstring, ",", "3") + "." + _nthfield(var_sportstring, ",", "4");
						var_iport = _nthfield(var_sportstring, ",", "5");
						var_iportlow = _nthfield(var_sportstring, ",", "6");
						var_sportstring = ((var_iport == "" ? 0 : Double.Parse(var_iport, cul)) * 256 + (var_iportlow == "" ? 0 : Double.Parse(var_iportlow, cul))).ToString(cul);
						_clientdata.Connect(var_sip, (int)(var_sportstring == "" ? 0 : Double.Parse(var_sportstring, cul)));
						htControls.Remove("_streamdata");
						_streamdata = new BinaryFile.BinaryFile(_clientdata.GetStream() , false); 
						htControls.Add("_streamdata", _streamdata);
						if (!CEnhancedObject.htShemotAzamim.Contains(_streamdata))
							CEnhancedObject.htShemotAzamim.Add(_streamdata, "_streamdata");
						// The data connection is already open when STOR is sent, so the server can
						// start the transfer as soon as it replies.
						_stream.WriteBytes(_stream.StringToBytes("STOR " + var_sfilename + "\r\n"));
						var_stage = "STOR";
						tMb1 = true;
						break;
					}
					else if (tMpCmd1 == "STOR")
					{
						_lstatus.Text = "Загрузка файла...";
						// 150 and 125 both mean the data channel is ready. The timer is stopped
						// first so no tick can re-enter the dialogue while _sendfile blocks this
						// thread.
						if (CompareEqual(tR, "150") || CompareEqual(tR, "125"))
						{
							_twait.Enabled = false;
							// "false" is what _sendfile returns after an error it has already
							// reported, so nothing else is done.
							if (_sendfile() == "false")
							{
								return "";
							}
							if (_zipcheck.Checked)
							{
								_urltext.Text = "http://" + var_slogin + "." + _adrestext.Items[_adrestext.SelectedIndex].ToString().Replace("ftp.", "") + "/" + _foldertext.Text + "/" + _zipname.Text + ".zip";
								System.IO.File.Delete(System.IO.Path.Combine(b4pdir, (b4pdir + "\\temp")));
							}
							else
							{
								// var_iindex is never assigned in this method, so it stays "" and
								// is read as 0: the URL names the first selected file.
								_urltext.Text = "http://" + var_slogin + "." + _adrestext.Items[_adrestext.SelectedIndex].ToString().Replace("ftp.", "") + "/" + _foldertext.Text + "/" + System.IO.Path.GetFileName(_files[(int)(var_iindex == "" ? 0 : Double.Parse(var_iindex, cul))].ToString());
							}
							// Opens history.txt in append mode and adds the URL as one line. The
							// "c" handle is then closed and removed, which frees the name for
							// later use.
							htStreams.Add("c", new CStreamWriter(System.IO.Path.Combine(b4pdir, (b4pdir + "\\history.txt")), true, Encoding.UTF8));
							((StreamWriter)htStreams["c"]).WriteLine(_urltext.Text);
							if (htStreams.Contains("c"))
							{
								((IStream)htStreams["c"]).Close();
								htStreams.Remove("c");
								System.GC.Collect();
							}
						}
						else if (CompareEqual(tR, "226"))
						{
							_stream.WriteBytes(_stream.StringToBytes("QUIT\r\n"));
						}
						else
						{
							System.Windows.Forms.MessageBox.Show("STOR Error: " + tMpCmd + "\r" + tL, "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
							_twait.Enabled = false;
							_client.Close();
							_clientdata.Close();
							_linfo.Text = "";
							_lstatus.Text = "";
							_linfo.Visible = false;
							_lstatus.Visible = false;
						}
						tMb1 = true;
						break;
					}
					if (tMb1 || tMpCmd1 != "")
						break;
					tMpCmd1 = "0";
				}
			}
		}
			return "";
}catch(Exception e1){ShowError(e1, "_twait_tick"); return "";}
}private string _bcopy_click()
		 {
			try{
		_hw.SetClipboardData(_urltext.Text);
			return "";
}catch(Exception e1){ShowError(e1, "_bcopy_click"); return "";}
}
		/// <summary>
		/// Retry marker for _bupload_click. The catch block sets it to tErrFlag, and the call it
		/// then makes to itself sees 1, shows the failure and resets it to 0.
		/// </summary>
		private int err_bupload_click = 0;
		
		/// <summary>
		/// Prepares the upload and opens the control connection. It picks or builds the file to
		/// send, creates fresh network objects, optionally makes an HTTP request first on the
		/// device, connects to port 21, and hands control to _twait_tick by setting var_stage to
		/// CONNECT and enabling the timer.
		/// </summary>
		private string _bupload_click()
		 {
			string var_i = "";
			int tErrFlag = 0;
			double tcFor1,tdFor1;
			try 
			{
		// Second-pass path after a failure: var_i is restored from localVars, the "could not
		// connect" message is shown, the labels are hidden and the method returns without
		// retrying.
		if (err_bupload_click > 0)
		{
			var_i = localVars[0];
			if (err_bupload_click == 1)
			{
				err_bupload_click = 0;
				System.Windows.Forms.MessageBox.Show("Неудалось подключиться!", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
				_linfo.Text = "";
				_lstatus.Text = "";
				_linfo.Visible = false;
				_lstatus.Visible = false;
				return "";
			}
		}
		// The text box lists the selected paths, so an empty box means nothing is selected and the
		// user is asked to choose a file.
		if (_filetext.Text == "")
		{
			System.Windows.Forms.MessageBox.Show("Выберите файл!", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
			return "";
		}
		_lstatus.Visible = true;
		_linfo.Visible = true;
		// More than one file is always packed into a zip, because only one file is sent per
		// session.
		if (_files.Count > 1)
		{
			_zipcheck.Checked = true;
		}
		if (_zipcheck.Checked)
		{
			_lstatus.Text = "Архивация...";
			// Copies the ArrayList into a string array for ZipFiles. Example: three files run the
			// loop for var_i = 0, 1 and 2, with tcFor1 = 2 as the inclusive upper bound.
			var_f = new string[_files.Count];
			var_i = "0";
			tcFor1 = _files.Count - 1;tdFor1 = Double.Parse(var_i, cul);
			while(tdFor1 <= tcFor1)
			{
				((string[])var_f)[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))] = _files[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString();
				var_i = (++tdFor1).ToString(cul);
			}
			// A leftover archive from an earlier run is deleted before zipping.
			if (System.IO.File.Exists(System.IO.Path.Combine(b4pdir, (b4pdir + "\\temp"))))
			{
				System.IO.File.Delete(System.IO.Path.Combine(b4pdir, (b4pdir + "\\temp")));
			}
			_zip.ZipFiles((string[])var_f, (b4pdir + "\\temp"));
			// The remote name comes from the archive-name box plus ".zip", and the local path
			// points at the temp archive in the program directory.
			var_sfilename = _zipname.Text + ".zip";
			var_sfilepath = (b4pdir + "\\temp");
		}
		else
		{
			// When not zipping, the first selected file is sent under its own file name.
			var_sfilepath = _files[0].ToString();
			var_sfilename = System.IO.Path.GetFileName(_files[0].ToString());
		}
		// From this point on, exceptions such as a refused connection go to the retry path in the
		// catch block instead of straight to ShowError.
		tErrFlag = 1;
		_urltext.Text = "";
		// Every upload creates new client and bitwise helper objects and replaces the previous
		// registry entries.
		htControls.Remove("_client");
		_client = new Client(); 
		htControls.Add("_client", _client);
		if (!CEnhancedObject.htShemotAzamim.Contains(_client))
			CEnhancedObject.htShemotAzamim.Add(_client, "_client");
		htControls.Remove("_bit");
		_bit = new Bitwise.Bitwise(); 
		htControls.Add("_bit", _bit);
		if (!CEnhancedObject.htShemotAzamim.Contains(_bit))
			CEnhancedObject.htShemotAzamim.Add(_bit, "_bit");
		var_sservdir = _foldertext.Text;
		// On the device only, an HTTP request with a 90 000 ms (90 s) timeout is made first. The
		// response is closed without being read, and a failure here already counts as a connection
		// failure.
		if (cPPC == "true")
		{
			_lstatus.Text = "Открытие соединения...";
			htControls.Remove("_request");
			_request = new HTTP.WebRequest("http://ya.ru"); 
			htControls.Add("_request", _request);
			if (!CEnhancedObject.htShemotAzamim.Contains(_request))
				CEnhancedObject.htShemotAzamim.Add(_request, "_request");
			htControls.Remove("_response");
			_response = new HTTP.WebResponse(); 
			htControls.Add("_response", _response);
			if (!CEnhancedObject.htShemotAzamim.Contains(_response))
				CEnhancedObject.htShemotAzamim.Add(_response, "_response");
			_request.TimeOut = 90000;
			_response.Value = _request.GetResponse();
			_response.Close();
		}

		_lstatus.Text = "Соединение...";
		// GetIP2 resolves the host chosen in the combo box, and port 21 is the FTP control port.
		_client.Connect(_client.GetIP2(_adrestext.Items[_adrestext.SelectedIndex].ToString()), 21);
		htControls.Remove("_stream");
		// The control stream wraps the socket's stream; _twait_tick reads replies from it and
		// writes commands to it.
		_stream = new BinaryFile.BinaryFile(_client.GetStream() , false); 
		htControls.Add("_stream", _stream);
		if (!CEnhancedObject.htShemotAzamim.Contains(_stream))
			CEnhancedObject.htShemotAzamim.Add(_stream, "_stream");
		// The dialogue starts in CONNECT and waits for the server greeting on the next timer tick.
		var_stage = "CONNECT";
		_twait.Enabled = true;
			return "";
}			catch (Exception e)
			{
				if (tErrFlag>0)
				{
					lastError = e;
					err_bupload_click=tErrFlag;
					localVars = new string[1]{var_i};
					return _bupload_click();
				}
				ShowError(e, "_bupload_click");
			}
			return "";
		}
/// <summary>
/// Overwrites sett.dat with two lines: the login and the password. The placeholder text
/// "YOUR_PASSWORD" is stored as "default", which _app_start maps back. The in-memory values used by
/// the FTP dialogue are updated afterwards.
/// </summary>
private string _sett_close()
		 {
			try{
		htStreams.Add("c", new CStreamWriter(System.IO.Path.Combine(b4pdir, (b4pdir + "\\sett.dat")), false, Encoding.UTF8));
		((StreamWriter)htStreams["c"]).WriteLine(_logintext.Text);
		if (_passtext.Text == "YOUR_PASSWORD")
		{
			((StreamWriter)htStreams["c"]).WriteLine("default");
		}
		else
		{
			((StreamWriter)htStreams["c"]).WriteLine(_passtext.Text);
		}
		if (htStreams.Contains("c"))
		{
			((IStream)htStreams["c"]).Close();
			htStreams.Remove("c");
			System.GC.Collect();
		}
		var_slogin = _logintext.Text;
		var_spass = _passtext.Text;
			return "";
}catch(Exception e1){ShowError(e1, "_sett_close"); return "";}
}private string _mhist_click()
		 {
			string tMpCmd = "";
			string tL = "";
			try{
		if (_mhist.Checked)
		{
			_phist.Visible = false;
			_histlist.Items.Clear();
			_mhist.Checked = false;
		}
		else
		{
			if (System.IO.File.Exists(System.IO.Path.Combine(b4pdir, (b4pdir + "\\history.txt"))))
			{
				htStreams.Add("c", new CStreamReader(System.IO.Path.Combine(b4pdir, (b4pdir + "\\history.txt")), Encoding.UTF8));
				tMpCmd = ((StreamReader)htStreams["c"]).ReadLine();
				// A null from ReadLine becomes the marker "@eof@", which ends the loop. A file
				// line that is literally "@eof@" would also stop reading there.
				tL = tMpCmd == null ? "@eof@" : tMpCmd;
				while(CompareEqual(tL, "@eof@") == false)
				{
					_histlist.Items.Add(tL);
					tMpCmd = ((StreamReader)htStreams["c"]).ReadLine();
					tL = tMpCmd == null ? "@eof@" : tMpCmd;
				}
				if (htStreams.Contains("c"))
				{
					((IStream)htStreams["c"]).Close();
					htStreams.Remove("c");
					System.GC.Collect();
				}
			}
			// The panel is moved to the top-left corner so it covers the main form while open.
			_phist.Top = 0;
			_phist.Left = 0;
			_phist.Visible = true;
			_mhist.Checked = true;
		}
			return "";
}catch(Exception e1){ShowError(e1, "_mhist_click"); return "";}
}private string _bbrowse_click()
		 {
			try{
		if (cPPC.ToLower(cul) == "true")
		{
			inputPanel.Enabled = false;
			_opendialog("*", "");
			_browse.show();
		}
			return "";
}catch(Exception e1){ShowError(e1, "_bbrowse_click"); return "";}
}private string _mbclose_click()
		 {
			try{
		_browse.close();
			return "";
}catch(Exception e1){ShowError(e1, "_mbclose_click"); return "";}
}private string _zipcheck_click()
		 {
			try{
		if (_zipname.Enabled)
		{
			_zipname.Enabled = false;
		}
		else
		{
			_zipname.Enabled = true;
		}
			return "";
}catch(Exception e1){ShowError(e1, "_zipcheck_click"); return "";}
}private string _fileslist_doubleclick()
		 {
			try{
		if (_fileslist.Cellget("Имя", _fileslist.SelectedRow) == "...")
		{
			_bdirup_click();
			return "";
		}
		if (_fileslist.Cellget("Тип", _fileslist.SelectedRow) == "DIR")
		{
			// _browsetext already ends with "\", so appending the folder name gives its full path,
			// and _opendialog adds the next trailing "\".
			_opendialog("*", _browsetext.Text + _fileslist.Cellget("Имя", _fileslist.SelectedRow));
		}
			return "";
}catch(Exception e1){ShowError(e1, "_fileslist_doubleclick"); return "";}
}private string _nthfield(string var_sstring, string var_sseperator, string var_iindex)
		 {
			try{
		var_sarray = var_sstring.Split(var_sseperator.ToCharArray());
		if (((Array)var_sarray).GetLength(0) < (var_iindex == "" ? 0 : Double.Parse(var_iindex, cul)))
		{
			return "";
		}
			return ((string[])var_sarray)[(int)((var_iindex == "" ? 0 : Double.Parse(var_iindex, cul)) - 1)];
}catch(Exception e1){ShowError(e1, "_nthfield"); return "";}
}private string _app_start()
		 {
			string tMpCmd = "";
			string tL = "";
			string var_icontrol = "";
			string var_j = "";
			string var_i = "";
			double tcFor1,tdFor1;
			try{
		int var_itmp = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width;
		// The layout is designed for 240 pixels, so a 480-pixel screen doubles each control's
		// position and size. Example: Left 5 becomes 10 and Width 230 becomes 460.
		if (var_itmp == 480)
		{
			var_controls = Other.GetControls("");
			var_icontrol = "0";
			tcFor1 = ((Array)var_controls).GetLength(0) - 1;tdFor1 = Double.Parse(var_icontrol, cul);
			while(tdFor1 <= tcFor1)
			{
				Boolean tMb1 = false;
				string tMpCmd1 = Other.ControlType(((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))]);
				while(true)
				{
					// Only these control types are scaled; forms, menus, timers, lists and library
					// objects are left unchanged.
					if (tMpCmd1 == "ListBox" || tMpCmd1 == "NumUpDown" || tMpCmd1 == "Button" || tMpCmd1 == "TextBox" || tMpCmd1 == "Label" || tMpCmd1 == "ComboBox" || tMpCmd1 == "Panel" || tMpCmd1 == "RadioBtn" || tMpCmd1 == "Table" || tMpCmd1 == "ImageButton" || tMpCmd1 == "CheckBox" || tMpCmd1 == "Image")
					{
						((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Left = 2 * ((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Left;
						((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Top = 2 * ((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Top;
						((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Height = 2 * ((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Height;
						((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Width = 2 * ((System.Windows.Forms.Control)htControls["_" + ((string[])var_controls)[(int)(var_icontrol == "" ? 0 : Double.Parse(var_icontrol, cul))].ToLower(cul)]).Width;
						tMb1 = true;
						break;
					}
					if (tMb1 || tMpCmd1 != "")
						break;
					tMpCmd1 = "0";
				}
				var_icontrol = (++tdFor1).ToString(cul);
			}
		}
		htControls.Remove("_fgfiletext"); 
		_fgfiletext = new fgTextBox((System.Windows.Forms.TextBox)CEnhancedObject.GetControlStringOrRef("filetext"), 0); 
		htControls.Add("_fgfiletext", _fgfiletext);
		if (!CEnhancedObject.htShemotAzamim.Contains(_fgfiletext))
			CEnhancedObject.htShemotAzamim.Add(_fgfiletext, "_fgfiletext");
		_fgfiletext.IgnoreKey(true);
		htControls.Remove("_hw");
		_hw = new System.Hardware(); 
		htControls.Add("_hw", _hw);
		if (!CEnhancedObject.htShemotAzamim.Contains(_hw))
			CEnhancedObject.htShemotAzamim.Add(_hw, "_hw");
		htControls.Remove("_zip");
		_zip = new dzZipLib.dzZipLib(); 
		htControls.Add("_zip", _zip);
		if (!CEnhancedObject.htShemotAzamim.Contains(_zip))
			CEnhancedObject.htShemotAzamim.Add(_zip, "_zip");
		htControls.Remove("_flib");
		_flib = new FormLib.FormLib((System.Windows.Forms.Form)CEnhancedObject.GetControlStringOrRef("main") , this); 
		htControls.Add("_flib", _flib);
		if (!CEnhancedObject.htShemotAzamim.Contains(_flib))
			CEnhancedObject.htShemotAzamim.Add(_flib, "_flib");
		_flib.SetPasswordTextBox((System.Windows.Forms.TextBox)CEnhancedObject.GetControlStringOrRef("passtext"));
		// img.dat holds an Int32 count followed by that many images, each read with RetrieveImage
		// into _il1. The code below indexes _il1 up to 6, so the file needs at least seven images;
		// with fewer, the index fails and ShowError reports it.
		htStreams.Add("c", new CStreamRandom(System.IO.Path.Combine(b4pdir, (b4pdir + "\\img.dat")), System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite));
		htControls.Remove("_bin");
		_bin = new BinaryFile.BinaryFile((System.IO.Stream)htStreams["c"] , false); 
		htControls.Add("_bin", _bin);
		if (!CEnhancedObject.htShemotAzamim.Contains(_bin))
			CEnhancedObject.htShemotAzamim.Add(_bin, "_bin");
		var_i = _bin.ReadInt32().ToString(cul);
		var_j = "1";
		tcFor1 = (var_i == "" ? 0 : Double.Parse(var_i, cul));tdFor1 = Double.Parse(var_j, cul);
		while(tdFor1 <= tcFor1)
		{
			_il1.Add(Other.GetBitmapFromString(_bin.RetrieveImage()));
			var_j = (++tdFor1).ToString(cul);
		}
		if (htStreams.Contains("c"))
		{
			((IStream)htStreams["c"]).Close();
			htStreams.Remove("c");
			System.GC.Collect();
		}
		htControls.Remove("_fgil");
		_fgil = new fgControls.fgControls.fgImageList(); 
		htControls.Add("_fgil", _fgil);
		if (!CEnhancedObject.htShemotAzamim.Contains(_fgil))
			CEnhancedObject.htShemotAzamim.Add(_fgil, "_fgil");
		// Image 0 and image 1 go into the list control's image list. _opendialog reuses _il1[1]
		// for folder rows and _il1[2] for file rows.
		_fgil.ImgAdd((System.Drawing.Image)_il1[0]);
		_fgil.ImgAdd((System.Drawing.Image)_il1[1]);
		// Images 3 to 6 become the bitmaps of the main form and the browse, copy and upload
		// buttons.
		_main.MyBitmap = Other.GetBitmapFromString(_il1[3]);
		_bbrowse.MyBitmap = Other.GetBitmapFromString(_il1[4]);
		_bcopy.MyBitmap = Other.GetBitmapFromString(_il1[5]);
		_bupload.MyBitmap = Other.GetBitmapFromString(_il1[6]);
		htControls.Remove("_fgbrowsetext");
		_fgbrowsetext = new fgTextBox((System.Windows.Forms.TextBox)CEnhancedObject.GetControlStringOrRef("browsetext") , 0); 
		htControls.Add("_fgbrowsetext", _fgbrowsetext);
		if (!CEnhancedObject.htShemotAzamim.Contains(_fgbrowsetext))
			CEnhancedObject.htShemotAzamim.Add(_fgbrowsetext, "_fgbrowsetext");
		_fgbrowsetext.ReadOnly = true;
		// On the first run, sett.dat is created with the default login and the word "default" in
		// place of a password.
		if (!System.IO.File.Exists(System.IO.Path.Combine(b4pdir, (b4pdir + "\\sett.dat"))))
		{
			htStreams.Add("c", new CStreamWriter(System.IO.Path.Combine(b4pdir, (b4pdir + "\\sett.dat")), false, Encoding.UTF8));
			((StreamWriter)htStreams["c"]).WriteLine(_logintext.Text);
			((StreamWriter)htStreams["c"]).WriteLine("default");
			if (htStreams.Contains("c"))
			{
				((IStream)htStreams["c"]).Close();
				htStreams.Remove("c");
				System.GC.Collect();
			}
		}
		// Reads two lines, the login and then the password. A missing line becomes "@eof@", and
		// "default" is shown as the placeholder text.
		htStreams.Add("c", new CStreamReader(System.IO.Path.Combine(b4pdir, (b4pdir + "\\sett.dat")), Encoding.UTF8));
		tMpCmd = ((StreamReader)htStreams["c"]).ReadLine();
		var_slogin = tMpCmd == null ? "@eof@" : tMpCmd;
		tL = ((StreamReader)htStreams["c"]).ReadLine();
		var_spass = tL == null ? "@eof@" : tL;
		if (CompareEqual(var_spass, "default"))
		{
			var_spass = "YOUR_PASSWORD";
		}
		if (htStreams.Contains("c"))
		{
			((IStream)htStreams["c"]).Close();
			htStreams.Remove("c");
			System.GC.Collect();
		}
		_logintext.Text = var_slogin;
		_passtext.Text = var_spass;
		// The list view, its columns and its double-click handler exist only on the device. Their
		// widths fit the screen: 140+40+60 = 240 pixels, or 280+80+120 = 480 pixels.
		if (cPPC.ToLower(cul) == "true")
		{
			htControls.Remove("_cltip");
			_cltip = new Listview.Listview.ColumnType(); 
			htControls.Add("_cltip", _cltip);
			if (!CEnhancedObject.htShemotAzamim.Contains(_cltip))
				CEnhancedObject.htShemotAzamim.Add(_cltip, "_cltip");
			htControls.Remove("_fgfilename");
			_fgfilename = new fgTextBox((System.Windows.Forms.TextBox)CEnhancedObject.GetControlStringOrRef("filetext") , 0); 
			htControls.Add("_fgfilename", _fgfilename);
			if (!CEnhancedObject.htShemotAzamim.Contains(_fgfilename))
				CEnhancedObject.htShemotAzamim.Add(_fgfilename, "_fgfilename");
			_fgfilename.IgnoreKey(true);
			if (System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width <= 240)
			{
				htControls.Remove("_fileslist"); 
				_fileslist = new Listview.Listview.Listview(CEnhancedObject.GetControlStringOrRef("browse") , 0, 20, 240, 250); 
				htControls.Add("_fileslist", _fileslist);
				if (!CEnhancedObject.htShemotAzamim.Contains(_fileslist))
					CEnhancedObject.htShemotAzamim.Add(_fileslist, "_fileslist");
				// Double-clicks are routed through CEnhancedObject's dispatcher, which is how
				// _fileslist_doubleclick is reached.
				_fileslist.DoubleClick += new System.EventHandler(CEnhancedObject.MetapelEruim);
				_fileslist.AddColumn("Имя", 140, 0, true, _cltip.NText);
				_fileslist.AddColumn("Тип", 40, 0, true, _cltip.NText);
				_fileslist.AddColumn("Размер", 60, 0, true, _cltip.Filesize);
			}
			else
			{
				htControls.Remove("_fileslist");
				_fileslist = new Listview.Listview.Listview(CEnhancedObject.GetControlStringOrRef("browse") , 0, 40, 480, 500); 
				htControls.Add("_fileslist", _fileslist);
				if (!CEnhancedObject.htShemotAzamim.Contains(_fileslist))
					CEnhancedObject.htShemotAzamim.Add(_fileslist, "_fileslist");
				_fileslist.DoubleClick += new System.EventHandler(CEnhancedObject.MetapelEruim);
				_fileslist.AddColumn("Имя", 280, 0, true, _cltip.NText);
				_fileslist.AddColumn("Тип", 80, 0, true, _cltip.NText);
				_fileslist.AddColumn("Размер", 120, 0, true, _cltip.Filesize);
			}
			_fileslist.CheckBoxes = true;
			_fileslist.FullRowSelect = true;
			_fileslist.BackColor = System.Drawing.Color.FromArgb(-1);
			// Row icons come from _fgil. _opendialog adds one image per row, so image index and
			// row index stay equal.
			_fileslist.ImageListSmall = _fgil.Value;
		}
		// The combo box starts on its first host, because _bupload_click reads
		// Items[SelectedIndex].
		_adrestext.SelectedIndex = 0;
		_main.show();
		_flib.MinimizeBox = true;
			return "";
}catch(Exception e1){ShowError(e1, "_app_start"); return "";}
}private string _mexit_click()
		 {
			try{
		if (mainForm!=null) mainForm.Close();else CloseProgram();
			return "";
}catch(Exception e1){ShowError(e1, "_mexit_click"); return "";}
}private string _bhistclear_click()
		 {
			try{
		_histlist.Items.Clear();
		System.IO.File.Delete(System.IO.Path.Combine(b4pdir, (b4pdir + "\\history.txt")));
		htStreams.Add("c", new CStreamWriter(System.IO.Path.Combine(b4pdir, (b4pdir + "\\history.txt")), false, Encoding.UTF8));
		if (htStreams.Contains("c"))
		{
			((IStream)htStreams["c"]).Close();
			htStreams.Remove("c");
			System.GC.Collect();
		}
		_phist.Visible = false;
		_mhist.Checked = false;
			return "";
}catch(Exception e1){ShowError(e1, "_bhistclear_click"); return "";}
}private string _mbselect_click()
		 {
			string var_i = "";
			double tdFor1,tcFor1;
			try{
		_files.Clear();
		_filetext.Text = "";
		_urltext.Text = "";
		var_i = "0";
		tcFor1 = _fileslist.RowCount - 1;tdFor1 = Double.Parse(var_i, cul);
		while(tdFor1 <= tcFor1)
		{
			if (_fileslist.CheckedRow((int)(var_i == "" ? 0 : Double.Parse(var_i, cul))))
			{
				if (_fileslist.Cellget("Тип", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul))) != "DIR")
				{
					_filetext.Text = _filetext.Text + _browsetext.Text + _fileslist.Cellget("Имя", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul))) + (_fileslist.Cellget("Тип", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul))) == "" ? "" : "." + _fileslist.Cellget("Тип", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul)))) + "\r\n";
					_files.Add((_browsetext.Text + _fileslist.Cellget("Имя", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul))) + (_fileslist.Cellget("Тип", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul))) == "" ? "" : "." + _fileslist.Cellget("Тип", (int)(var_i == "" ? 0 : Double.Parse(var_i, cul))))));
				}
				else
				{
					// Checked folders are not added; a message says folder upload is not
					// supported.
					System.Windows.Forms.MessageBox.Show("Загрузка папок пока невозможна!", "", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1);
				}
			}
			var_i = (++tdFor1).ToString(cul);
		}
		_browse.close();
			return "";
}catch(Exception e1){ShowError(e1, "_mbselect_click"); return "";}
}private string _bhistclose_click()
		 {
			try{
		_histlist.Items.Clear();
		_phist.Visible = false;
		_mhist.Checked = false;
			return "";
}catch(Exception e1){ShowError(e1, "_bhistclose_click"); return "";}
}private string _opendialog(string var_pattern, string var_path)
		 {
			string var_i = "";
			double tdFor1,tcFor1;
			try{
		_fgil.clear();
		_browsetext.Text = var_path + "\\";
		_fileslist.RemoveAllRows();
		// The root is passed as "\", and this check stops it from becoming "\\".
		if (CompareEqual(var_path, "\\"))
		{
			_browsetext.Text = var_path;
		}
		_al1.Clear();
		_fileslist.RemoveAllRows();
		// The search fills the list whose registry name it is given, here "_al1"; that list is
		// cleared before each search.
		Other.DirSearch("_al1", _browsetext.Text, "*");
		((string[])var_row)[0] = "...";
		((string[])var_row)[1] = "";
		((string[])var_row)[2] = "";
		_fgil.ImgAdd((System.Drawing.Image)_il1[1]);
		_fileslist.AddRow((string[])var_row);
		_fileslist.ImageIndex(0);
		var_i = "0";
		tcFor1 = _al1.Count - 1;tdFor1 = Double.Parse(var_i, cul);
		while(tdFor1 <= tcFor1)
		{
			((string[])var_row)[0] = System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString());
			((string[])var_row)[1] = "DIR";
			((string[])var_row)[2] = "";
			_fgil.ImgAdd((System.Drawing.Image)_il1[1]);
			_fileslist.AddRow((string[])var_row);
			_fileslist.ImageIndex(_fileslist.RowCount - 1);
			var_i = (++tdFor1).ToString(cul);
		}
		_al1.Clear();
		Other.FileSearch("_al1", _browsetext.Text, var_pattern);
		var_i = "0";
		tcFor1 = _al1.Count - 1;tdFor1 = Double.Parse(var_i, cul);
		while(tdFor1 <= tcFor1)
		{
			// The name is split at its first dot. Example: "archive.tar.gz" shows as name
			// "archive" and type "tar.gz"; a name without a dot gets an empty type.
			if (System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString()).IndexOf(".", 0) == -1)
			{
				((string[])var_row)[0] = System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString());
				((string[])var_row)[1] = "";
			}
			else
			{
				((string[])var_row)[0] = Other.SubString(System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString()), 0, System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString()).IndexOf(".", 0));
				((string[])var_row)[1] = System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString()).Remove(0, System.IO.Path.GetFileName(_al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString()).IndexOf(".", 0) + 1);
			}
			((string[])var_row)[2] = System.Math.Round(((double)new System.IO.FileInfo(System.IO.Path.Combine(b4pdir, _al1[(int)(var_i == "" ? 0 : Double.Parse(var_i, cul))].ToString())).Length / 1024), 0).ToString(cul) + "kb";
			_fgil.ImgAdd((System.Drawing.Image)_il1[2]);
			_fileslist.AddRow((string[])var_row);
			_fileslist.ImageIndex(_fileslist.RowCount - 1);
			var_i = (++tdFor1).ToString(cul);
		}
		_browse.show();
			return "";
}catch(Exception e1){ShowError(e1, "_opendialog"); return "";}
}private string _msett_click()
		 {
			try{
		_sett.show();
			return "";
}catch(Exception e1){ShowError(e1, "_msett_click"); return "";}
}private string _sendfile()
		 {
			string var_bytessent = "";
			string var_filelength = "";
			string var_chunksize = "";
			string var_percent = "";
			string tRd = "";
			try{
		htStreams.Add("f1", new CStreamRandom(System.IO.Path.Combine(b4pdir, var_sfilepath), System.IO.FileMode.OpenOrCreate, System.IO.FileAccess.ReadWrite));
		htControls.Remove("_streamfile");
		_streamfile = new BinaryFile.BinaryFile((System.IO.Stream)htStreams["f1"] , false); 
		htControls.Add("_streamfile", _streamfile);
		if (!CEnhancedObject.htShemotAzamim.Contains(_streamfile))
			CEnhancedObject.htShemotAzamim.Add(_streamfile, "_streamfile");
		var_filelength = new System.IO.FileInfo(System.IO.Path.Combine(b4pdir, var_sfilepath)).Length.ToString(cul);
		if ((var_filelength == "" ? 0 : Double.Parse(var_filelength, cul)) > 100)
		{
			var_chunksize = System.Math.Round(((var_filelength == "" ? 0 : Double.Parse(var_filelength, cul)) / 100), 0).ToString(cul);
		}
		else
		{
			var_chunksize = "1";
		}
		// The buffer is allocated once; each read fills at most chunksize bytes of it.
		var_bytearray = new Byte[(int)(var_chunksize == "" ? 0 : Double.Parse(var_chunksize, cul))];
		var_bytessent = "0";
		while(((var_bytessent == "" ? 0 : Double.Parse(var_bytessent, cul)) < (var_filelength == "" ? 0 : Double.Parse(var_filelength, cul))))
		{
			// Only the bytes actually read are written, so a short final chunk sends exactly the
			// remainder.
			tRd = _streamfile.ReadBytes((byte[])var_bytearray, (int)(var_chunksize == "" ? 0 : Double.Parse(var_chunksize, cul))).ToString(cul);
			_streamdata.WriteBytes((byte[])var_bytearray, 0, (int)(tRd == "" ? 0 : Double.Parse(tRd, cul)));
			var_bytessent = ((var_bytessent == "" ? 0 : Double.Parse(var_bytessent, cul)) + (tRd == "" ? 0 : Double.Parse(tRd, cul))).ToString(cul);
			// The percentage counts chunks rather than bytes; it is exact only when the length
			// divides evenly into 100 chunks.
			var_percent = ((var_percent == "" ? 0 : Double.Parse(var_percent, cul)) + 1).ToString(cul);
			if ((var_percent == "" ? 0 : Double.Parse(var_percent, cul)) > 100)
			{
				var_percent = "100";
			}
			_linfo.Text = System.Math.Round((var_bytessent == "" ? 0 : Double.Parse(var_bytessent, cul)) / 1024, 0).ToString(cul) + "kb/" + System.Math.Round((var_filelength == "" ? 0 : Double.Parse(var_filelength, cul)) / 1024, 0).ToString(cul) + "kb         " + var_percent + "%";
			// The loop blocks the UI thread, so the form is redrawn here to show the progress
			// text.
			_main.Refresh();
		}
			return "";
}catch(Exception e1){ShowError(e1, "_sendfile"); return "false";}
finally{
		if (htStreams.Contains("f1"))
		{
			((IStream)htStreams["f1"]).Close();
			htStreams.Remove("f1");
			System.GC.Collect();
		}
		_linfo.Text = "";
		_lstatus.Text = "";
		_linfo.Visible = false;
		_lstatus.Visible = false;
		_client.Close();
		_clientdata.Close();
}
}
		/// <summary>
		/// Registers the 22 subs by name, then builds every form, control, menu, list and timer and
		/// adds each to htControls under its name. A menu finds its parent by registry name through
		/// AddToObject, so each parent is registered before its children.
		/// </summary>
		private void initialize()
		{
			htSubs.Add("_sendfile", new del0(_sendfile));
			htSubs.Add("_msett_click", new del0(_msett_click));
			htSubs.Add("_opendialog", new del2(_opendialog));
			htSubs.Add("_bhistclose_click", new del0(_bhistclose_click));
			htSubs.Add("_mbselect_click", new del0(_mbselect_click));
			htSubs.Add("_bhistclear_click", new del0(_bhistclear_click));
			htSubs.Add("_mexit_click", new del0(_mexit_click));
			htSubs.Add("_app_start", new del0(_app_start));
			htSubs.Add("_nthfield", new del3(_nthfield));
			htSubs.Add("_fileslist_doubleclick", new del0(_fileslist_doubleclick));
			htSubs.Add("_zipcheck_click", new del0(_zipcheck_click));
			htSubs.Add("_mbclose_click", new del0(_mbclose_click));
			htSubs.Add("_bbrowse_click", new del0(_bbrowse_click));
			htSubs.Add("_mhist_click", new del0(_mhist_click));
			htSubs.Add("_sett_close", new del0(_sett_close));
			htSubs.Add("_bupload_click", new del0(_bupload_click));
			htSubs.Add("_bcopy_click", new del0(_bcopy_click));
			htSubs.Add("_twait_tick", new del0(_twait_tick));
			htSubs.Add("_bdirup_click", new del0(_bdirup_click));
			htSubs.Add("_bcoren_click", new del0(_bcoren_click));
			htSubs.Add("_histlist_selectionchanged", new del2(_histlist_selectionchanged));
			htSubs.Add("_globals", new del0(_globals));

			_sett = new CEnhancedForm(this);
			_sett.name = "_sett";
			_sett.Text = "Settings";
			_sett.BackColor = Color.FromArgb(-1);
			// Paints the form background once with its back colour through the form's graphics
			// object.
			_sett.graphics.FillRectangle(new SolidBrush(_sett.BackColor), 0, 0, _sett.Width, _sett.Height);
			_sett.AddEvents();
			htControls.Add("_sett", _sett);

			_files = new ArrayList();
			htControls.Add("_files", _files);

			_passtext = new CEnhancedTextBox(this);
			_passtext.name = "_passtext";
			_passtext.Left = 5;
			_passtext.Top = 62;
			_passtext.Width = 225;
			_passtext.Height = 22;
			// Placeholder password text; _sett_close saves it as "default" rather than as a
			// password.
			_passtext.Text = "YOUR_PASSWORD";
			_passtext.BackColor = Color.FromArgb(-1);
			_passtext.ForeColor = Color.FromArgb(-16777216);
			_passtext.Enabled = true;
			_passtext.Visible = true;
			_passtext.Font = new Font(_passtext.Font.Name, 9f, _passtext.Font.Style);
			_passtext.multiline = false;
			_passtext.AddEvents();
			_sett.Controls.Add(_passtext);
			htControls.Add("_passtext", _passtext);

			_logintext = new CEnhancedTextBox(this);
			_logintext.name = "_logintext";
			_logintext.Left = 5;
			_logintext.Top = 22;
			_logintext.Width = 225;
			_logintext.Height = 22;
			_logintext.Text = "demo-user";
			_logintext.BackColor = Color.FromArgb(-1);
			_logintext.ForeColor = Color.FromArgb(-16777216);
			_logintext.Enabled = true;
			_logintext.Visible = true;
			_logintext.Font = new Font(_logintext.Font.Name, 9f, _logintext.Font.Style);
			_logintext.multiline = false;
			_logintext.AddEvents();
			_sett.Controls.Add(_logintext);
			htControls.Add("_logintext", _logintext);

			_label3 = new CEnhancedLabel(this);
			_label3.name = "_label3";
			_label3.Left = 5;
			_label3.Top = 45;
			_label3.Width = 190;
			_label3.Height = 20;
			_label3.Text = "Пароль:";
			_label3.BackColor = Color.FromArgb(-1);
			_label3.ForeColor = Color.FromArgb(-16777216);
			_label3.Enabled = true;
			_label3.Visible = true;
			_label3.Font = new Font(_label3.Font.Name, 9f, _label3.Font.Style);
			_sett.Controls.Add(_label3);
			htControls.Add("_label3", _label3);

			_label2 = new CEnhancedLabel(this);
			_label2.name = "_label2";
			_label2.Left = 5;
			_label2.Top = 5;
			_label2.Width = 190;
			_label2.Height = 20;
			_label2.Text = "Логин:";
			_label2.BackColor = Color.FromArgb(-1);
			_label2.ForeColor = Color.FromArgb(-16777216);
			_label2.Enabled = true;
			_label2.Visible = true;
			_label2.Font = new Font(_label2.Font.Name, 9f, _label2.Font.Style);
			_sett.Controls.Add(_label2);
			htControls.Add("_label2", _label2);

			_browse = new CEnhancedForm(this);
			_browse.name = "_browse";
			_browse.Text = "Browse";
			_browse.BackColor = Color.FromArgb(-1);
			_browse.graphics.FillRectangle(new SolidBrush(_browse.BackColor), 0, 0, _browse.Width, _browse.Height);
			_browse.AddEvents();
			htControls.Add("_browse", _browse);

			_bdirup = new CEnhancedButton(this);
			_bdirup.name = "_bdirup";
			_bdirup.Left = 210;
			_bdirup.Top = 0;
			_bdirup.Width = 30;
			_bdirup.Height = 20;
			_bdirup.Text = "...";
			_bdirup.BackColor = Color.FromArgb(-1);
			_bdirup.ForeColor = Color.FromArgb(-16777216);
			_bdirup.Enabled = true;
			_bdirup.Visible = true;
			_bdirup.Font = new Font(_bdirup.Font.Name, 11f, _bdirup.Font.Style);
			_bdirup.AddEvents();
			_browse.Controls.Add(_bdirup);
			htControls.Add("_bdirup", _bdirup);

			_bcoren = new CEnhancedButton(this);
			_bcoren.name = "_bcoren";
			_bcoren.Left = 190;
			_bcoren.Top = 0;
			_bcoren.Width = 20;
			_bcoren.Height = 20;
			_bcoren.Text = "\\";
			_bcoren.BackColor = Color.FromArgb(-1);
			_bcoren.ForeColor = Color.FromArgb(-16777216);
			_bcoren.Enabled = true;
			_bcoren.Visible = true;
			_bcoren.Font = new Font(_bcoren.Font.Name, 10f, _bcoren.Font.Style);
			_bcoren.AddEvents();
			_browse.Controls.Add(_bcoren);
			htControls.Add("_bcoren", _bcoren);

			_browsetext = new CEnhancedTextBox(this);
			_browsetext.name = "_browsetext";
			_browsetext.Left = 0;
			_browsetext.Top = 0;
			_browsetext.Width = 190;
			_browsetext.Height = 20;
			_browsetext.Text = "";
			_browsetext.BackColor = Color.FromArgb(-1);
			_browsetext.ForeColor = Color.FromArgb(-16777216);
			_browsetext.Enabled = true;
			_browsetext.Visible = true;
			_browsetext.Font = new Font(_browsetext.Font.Name, 8f, _browsetext.Font.Style);
			_browsetext.multiline = false;
			_browsetext.AddEvents();
			_browse.Controls.Add(_browsetext);
			htControls.Add("_browsetext", _browsetext);

			_il1 = new ArrayList();
			htControls.Add("_il1", _il1);
			_al1 = new ArrayList();
			htControls.Add("_al1", _al1);

			_mbselect = new CEnhancedMenu(this);
			_mbselect.name = "_mbselect";
			_mbselect.Text = "Выбрать";
			_mbselect.Enabled = true;
			_mbselect.Checked = false;
			_mbselect.AddToObject("_browse");
			_mbselect.AddEvents();
			htControls.Add("_mbselect", _mbselect);

			_mbclose = new CEnhancedMenu(this);
			_mbclose.name = "_mbclose";
			_mbclose.Text = "Назад";
			_mbclose.Enabled = true;
			_mbclose.Checked = false;
			_mbclose.AddToObject("_browse");
			_mbclose.AddEvents();
			htControls.Add("_mbclose", _mbclose);

			_main = new CEnhancedForm(this);
			_main.name = "_main";
			_main.Text = "Narod Uploader";
			_main.BackColor = Color.FromArgb(-8355712);
			_main.graphics.FillRectangle(new SolidBrush(_main.BackColor), 0, 0, _main.Width, _main.Height);
			_main.AddEvents();
			htControls.Add("_main", _main);

			_phist = new CEnhancedPanel(this);
			_phist.name = "_phist";
			_phist.Left = 218;
			_phist.Top = 248;
			_phist.Width = 240;
			_phist.Height = 270;
			_phist.BackColor = Color.FromArgb(-8355840);
			_phist.Enabled = true;
			// Starts hidden; _mhist_click shows the panel at the top-left corner.
			_phist.Visible = false;
			_phist.AddEvents();
			_main.Controls.Add(_phist);
			htControls.Add("_phist", _phist);

			_imagebutton9 = new CEnhancedImageButton(this);
			_imagebutton9.name = "_imagebutton9";
			_imagebutton9.Left = 150;
			_imagebutton9.Top = 0;
			_imagebutton9.Width = 45;
			_imagebutton9.Height = 20;
			_imagebutton9.Text = "Папка:";
			_imagebutton9.BackColor = Color.FromArgb(-2830136);
			_imagebutton9.ForeColor = Color.FromArgb(-256);
			_imagebutton9.imageMode = "cCenterImage";
			_imagebutton9.Transparent = true;
			_imagebutton9.Enabled = false;
			_imagebutton9.Visible = true;
			_imagebutton9.Font = new Font(_imagebutton9.Font.Name, 8f, _imagebutton9.Font.Style);
			_imagebutton9.AddEvents();
			_main.Controls.Add(_imagebutton9);
			htControls.Add("_imagebutton9", _imagebutton9);

			_imagebutton8 = new CEnhancedImageButton(this);
			_imagebutton8.name = "_imagebutton8";
			_imagebutton8.Left = 5;
			_imagebutton8.Top = 0;
			_imagebutton8.Width = 60;
			_imagebutton8.Height = 20;
			_imagebutton8.Text = "Хостинг:";
			_imagebutton8.BackColor = Color.FromArgb(-2830136);
			_imagebutton8.ForeColor = Color.FromArgb(-256);
			_imagebutton8.imageMode = "cCenterImage";
			_imagebutton8.Transparent = true;
			_imagebutton8.Enabled = false;
			_imagebutton8.Visible = true;
			_imagebutton8.Font = new Font(_imagebutton8.Font.Name, 8f, _imagebutton8.Font.Style);
			_imagebutton8.AddEvents();
			_main.Controls.Add(_imagebutton8);
			htControls.Add("_imagebutton8", _imagebutton8);

			_imagebutton7 = new CEnhancedImageButton(this);
			_imagebutton7.name = "_imagebutton7";
			_imagebutton7.Left = 5;
			_imagebutton7.Top = 90;
			_imagebutton7.Width = 40;
			_imagebutton7.Height = 20;
			_imagebutton7.Text = "Имя:";
			_imagebutton7.BackColor = Color.FromArgb(-2830136);
			_imagebutton7.ForeColor = Color.FromArgb(-256);
			_imagebutton7.imageMode = "cCenterImage";
			_imagebutton7.Transparent = true;
			_imagebutton7.Enabled = false;
			_imagebutton7.Visible = true;
			_imagebutton7.Font = new Font(_imagebutton7.Font.Name, 8f, _imagebutton7.Font.Style);
			_imagebutton7.AddEvents();
			_main.Controls.Add(_imagebutton7);
			htControls.Add("_imagebutton7", _imagebutton7);

			_bhistclear = new CEnhancedButton(this);
			_bhistclear.name = "_bhistclear";
			_bhistclear.Left = 120;
			_bhistclear.Top = 235;
			_bhistclear.Width = 115;
			_bhistclear.Height = 30;
			_bhistclear.Text = "Очистить";
			_bhistclear.BackColor = Color.FromArgb(-8355776);
			_bhistclear.ForeColor = Color.FromArgb(-16777216);
			_bhistclear.Enabled = true;
			_bhistclear.Visible = true;
			_bhistclear.Font = new Font(_bhistclear.Font.Name, 14f, _bhistclear.Font.Style);
			_bhistclear.AddEvents();
			_phist.Controls.Add(_bhistclear);
			htControls.Add("_bhistclear", _bhistclear);

			_bhistclose = new CEnhancedButton(this);
			_bhistclose.name = "_bhistclose";
			_bhistclose.Left = 5;
			_bhistclose.Top = 235;
			_bhistclose.Width = 110;
			_bhistclose.Height = 30;
			_bhistclose.Text = "Скрыть";
			_bhistclose.BackColor = Color.FromArgb(-8355776);
			_bhistclose.ForeColor = Color.FromArgb(-16777216);
			_bhistclose.Enabled = true;
			_bhistclose.Visible = true;
			_bhistclose.Font = new Font(_bhistclose.Font.Name, 14f, _bhistclose.Font.Style);
			_bhistclose.AddEvents();
			_phist.Controls.Add(_bhistclose);
			htControls.Add("_bhistclose", _bhistclose);

			_histlist = new CEnhancedListBox(this);
			_histlist.name = "_histlist";
			_histlist.Left = 5;
			_histlist.Top = 5;
			_histlist.Width = 230;
			_histlist.Height = 225;
			_histlist.Text = "";
			_histlist.BackColor = Color.FromArgb(-8355776);
			_histlist.ForeColor = Color.FromArgb(-16777216);
			_histlist.Enabled = true;
			_histlist.Visible = true;
			_histlist.Font = new Font(_histlist.Font.Name, 8f, _histlist.Font.Style);
			_phist.Controls.Add(_histlist);
			htControls.Add("_histlist", _histlist);
			_histlist.AddEvents();

			_linfo = new CEnhancedImageButton(this);
			_linfo.name = "_linfo";
			_linfo.Left = 5;
			_linfo.Top = 165;
			_linfo.Width = 230;
			_linfo.Height = 20;
			_linfo.Text = "";
			_linfo.BackColor = Color.FromArgb(-2830136);
			_linfo.ForeColor = Color.FromArgb(-256);
			_linfo.imageMode = "cCenterImage";
			_linfo.Transparent = true;
			_linfo.Enabled = false;
			// The progress and status labels stay hidden until an upload starts, and the upload
			// code hides them again when it finishes or fails.
			_linfo.Visible = false;
			_linfo.Font = new Font(_linfo.Font.Name, 8f, _linfo.Font.Style);
			_linfo.AddEvents();
			_main.Controls.Add(_linfo);
			htControls.Add("_linfo", _linfo);

			_lstatus = new CEnhancedImageButton(this);
			_lstatus.name = "_lstatus";
			_lstatus.Left = 5;
			_lstatus.Top = 145;
			_lstatus.Width = 230;
			_lstatus.Height = 20;
			_lstatus.Text = "";
			_lstatus.BackColor = Color.FromArgb(-2830136);
			_lstatus.ForeColor = Color.FromArgb(-256);
			_lstatus.imageMode = "cCenterImage";
			_lstatus.Transparent = true;
			_lstatus.Enabled = false;
			_lstatus.Visible = false;
			_lstatus.Font = new Font(_lstatus.Font.Name, 8f, _lstatus.Font.Style);
			_lstatus.AddEvents();
			_main.Controls.Add(_lstatus);
			htControls.Add("_lstatus", _lstatus);

			_twait = new CEnhancedTimer(this);
			_twait.name = "_twait";
			_twait.Enabled = false;
			// 500 ms between polls of the control connection during the FTP dialogue.
			_twait.Interval = 500;
			_twait.AddEvents();
			htControls.Add("_twait", _twait);

			_zipname = new CEnhancedTextBox(this);
			_zipname.name = "_zipname";
			_zipname.Left = 45;
			_zipname.Top = 90;
			_zipname.Width = 65;
			_zipname.Height = 20;
			// Default archive name, so an unchanged upload produces "1.zip".
			_zipname.Text = "1";
			_zipname.BackColor = Color.FromArgb(-8355776);
			_zipname.ForeColor = Color.FromArgb(-256);
			_zipname.Enabled = true;
			_zipname.Visible = true;
			_zipname.Font = new Font(_zipname.Font.Name, 8f, _zipname.Font.Style);
			_zipname.multiline = false;
			_zipname.AddEvents();
			_main.Controls.Add(_zipname);
			htControls.Add("_zipname", _zipname);

			_foldertext = new CEnhancedTextBox(this);
			_foldertext.name = "_foldertext";
			_foldertext.Left = 150;
			_foldertext.Top = 20;
			_foldertext.Width = 85;
			_foldertext.Height = 20;
			// Default remote folder; an empty value skips CWD in _twait_tick.
			_foldertext.Text = "upload";
			_foldertext.BackColor = Color.FromArgb(-8355776);
			_foldertext.ForeColor = Color.FromArgb(-256);
			_foldertext.Enabled = true;
			_foldertext.Visible = true;
			_foldertext.Font = new Font(_foldertext.Font.Name, 8f, _foldertext.Font.Style);
			_foldertext.multiline = false;
			_foldertext.AddEvents();
			_main.Controls.Add(_foldertext);
			htControls.Add("_foldertext", _foldertext);

			_adrestext = new CEnhancedCombo(this);
			_adrestext.name = "_adrestext";
			_adrestext.Left = 5;
			_adrestext.Top = 20;
			_adrestext.Width = 140;
			_adrestext.Height = 20;
			_adrestext.Text = "";
			_adrestext.BackColor = Color.FromArgb(-8355776);
			_adrestext.ForeColor = Color.FromArgb(-256);
			_adrestext.Enabled = true;
			_adrestext.Visible = true;
			_adrestext.Font = new Font(_adrestext.Font.Name, 8f, _adrestext.Font.Style);
			_adrestext.Items.Add("ftp.narod.ru");
			_main.Controls.Add(_adrestext);
			htControls.Add("_adrestext", _adrestext);
			_adrestext.AddEvents();

			_al2 = new ArrayList();
			htControls.Add("_al2", _al2);

			_babout = new CEnhancedImageButton(this);
			_babout.name = "_babout";
			_babout.Left = 0;
			_babout.Top = 250;
			_babout.Width = 240;
			_babout.Height = 20;
			_babout.Text = "Created by Norvetor, ver.0.5";
			_babout.BackColor = Color.FromArgb(-2830136);
			_babout.ForeColor = Color.FromArgb(-256);
			_babout.imageMode = "cCenterImage";
			_babout.Transparent = true;
			_babout.Enabled = false;
			_babout.Visible = true;
			_babout.Font = new Font(_babout.Font.Name, 10f, _babout.Font.Style);
			_babout.AddEvents();
			_main.Controls.Add(_babout);
			htControls.Add("_babout", _babout);

			_zipcheck = new CEnhancedCheckBox(this);
			_zipcheck.name = "_zipcheck";
			_zipcheck.Left = 115;
			_zipcheck.Top = 90;
			_zipcheck.Width = 135;
			_zipcheck.Height = 20;
			_zipcheck.Text = "Упаковывать в Zip?";
			_zipcheck.BackColor = Color.FromArgb(-8355776);
			_zipcheck.ForeColor = Color.FromArgb(-256);
			_zipcheck.Enabled = true;
			_zipcheck.Visible = true;
			// Starts checked, so uploads are zipped unless the user unchecks it.
			_zipcheck.Checked = true;
			_zipcheck.Font = new Font(_zipcheck.Font.Name, 9f, _zipcheck.Font.Style);
			_zipcheck.AddEvents();
			_main.Controls.Add(_zipcheck);
			htControls.Add("_zipcheck", _zipcheck);

			_bcopy = new CEnhancedImageButton(this);
			_bcopy.name = "_bcopy";
			_bcopy.Left = 140;
			_bcopy.Top = 215;
			_bcopy.Width = 95;
			_bcopy.Height = 25;
			_bcopy.Text = "";
			_bcopy.BackColor = Color.FromArgb(-2830136);
			_bcopy.ForeColor = Color.FromArgb(-16777216);
			_bcopy.imageMode = "cStretchImage";
			_bcopy.Transparent = true;
			_bcopy.Enabled = true;
			_bcopy.Visible = true;
			_bcopy.Font = new Font(_bcopy.Font.Name, 9f, _bcopy.Font.Style);
			_bcopy.AddEvents();
			_main.Controls.Add(_bcopy);
			htControls.Add("_bcopy", _bcopy);

			_bbrowse = new CEnhancedImageButton(this);
			_bbrowse.name = "_bbrowse";
			_bbrowse.Left = 10;
			_bbrowse.Top = 115;
			_bbrowse.Width = 95;
			_bbrowse.Height = 25;
			_bbrowse.Text = "";
			_bbrowse.BackColor = Color.FromArgb(-2830136);
			_bbrowse.ForeColor = Color.FromArgb(-16777216);
			_bbrowse.imageMode = "cStretchImage";
			_bbrowse.Transparent = true;
			_bbrowse.Enabled = true;
			_bbrowse.Visible = true;
			_bbrowse.Font = new Font(_bbrowse.Font.Name, 9f, _bbrowse.Font.Style);
			_bbrowse.AddEvents();
			_main.Controls.Add(_bbrowse);
			htControls.Add("_bbrowse", _bbrowse);

			_bupload = new CEnhancedImageButton(this);
			_bupload.name = "_bupload";
			_bupload.Left = 135;
			_bupload.Top = 115;
			_bupload.Width = 95;
			_bupload.Height = 25;
			_bupload.Text = "";
			_bupload.BackColor = Color.FromArgb(-2830136);
			_bupload.ForeColor = Color.FromArgb(-16777216);
			_bupload.imageMode = "cStretchImage";
			_bupload.Transparent = true;
			_bupload.Enabled = true;
			_bupload.Visible = true;
			_bupload.Font = new Font(_bupload.Font.Name, 9f, _bupload.Font.Style);
			_bupload.AddEvents();
			_main.Controls.Add(_bupload);
			htControls.Add("_bupload", _bupload);

			_il = new ArrayList();
			htControls.Add("_il", _il);

			_openfile = new System.Windows.Forms.OpenFileDialog();
			_openfile.Filter = "All Files|*.*";
			htControls.Add("_openfile", _openfile);

			_urltext = new CEnhancedTextBox(this);
			_urltext.name = "_urltext";
			_urltext.Left = 5;
			_urltext.Top = 190;
			_urltext.Width = 230;
			_urltext.Height = 22;
			_urltext.Text = "";
			_urltext.BackColor = Color.FromArgb(-8355776);
			_urltext.ForeColor = Color.FromArgb(-256);
			_urltext.Enabled = true;
			_urltext.Visible = true;
			_urltext.Font = new Font(_urltext.Font.Name, 9f, _urltext.Font.Style);
			_urltext.multiline = false;
			_urltext.AddEvents();
			_main.Controls.Add(_urltext);
			htControls.Add("_urltext", _urltext);

			_filetext = new CEnhancedTextBox(this);
			_filetext.name = "_filetext";
			_filetext.Left = 5;
			_filetext.Top = 43;
			_filetext.Width = 230;
			_filetext.Height = 45;
			_filetext.Text = "";
			_filetext.BackColor = Color.FromArgb(-8355776);
			_filetext.ForeColor = Color.FromArgb(-256);
			_filetext.Enabled = true;
			_filetext.Visible = true;
			_filetext.Font = new Font(_filetext.Font.Name, 8f, _filetext.Font.Style);
			_filetext.multiline = true;
			_filetext.AddEvents();
			_main.Controls.Add(_filetext);
			htControls.Add("_filetext", _filetext);

			_menu1 = new CEnhancedMenu(this);
			_menu1.name = "_menu1";
			_menu1.Text = "Меню";
			_menu1.Enabled = true;
			_menu1.Checked = false;
			_menu1.AddToObject("_main");
			_menu1.AddEvents();
			htControls.Add("_menu1", _menu1);

			_mhist = new CEnhancedMenu(this);
			_mhist.name = "_mhist";
			_mhist.Text = "История";
			_mhist.Enabled = true;
			_mhist.Checked = false;
			_mhist.AddToObject("_menu1");
			_mhist.AddEvents();
			htControls.Add("_mhist", _mhist);

			_menu7 = new CEnhancedMenu(this);
			_menu7.name = "_menu7";
			_menu7.Text = "-";
			_menu7.Enabled = true;
			_menu7.Checked = false;
			_menu7.AddToObject("_menu1");
			_menu7.AddEvents();
			htControls.Add("_menu7", _menu7);

			_msett = new CEnhancedMenu(this);
			_msett.name = "_msett";
			_msett.Text = "Настройки";
			_msett.Enabled = true;
			_msett.Checked = false;
			_msett.AddToObject("_menu1");
			_msett.AddEvents();
			htControls.Add("_msett", _msett);

			_mexit = new CEnhancedMenu(this);
			_mexit.name = "_mexit";
			_mexit.Text = "Выйти";
			_mexit.Enabled = true;
			_mexit.Checked = false;
			_mexit.AddToObject("_main");
			_mexit.AddEvents();
			htControls.Add("_mexit", _mexit);
		}
		private Dbasic.EnhancedControls.CEnhancedForm _sett = null;
		private System.Collections.ArrayList _files = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _passtext = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _logintext = null;
		private Dbasic.EnhancedControls.CEnhancedLabel _label3 = null;
		private Dbasic.EnhancedControls.CEnhancedLabel _label2 = null;
		private Dbasic.EnhancedControls.CEnhancedForm _browse = null;
		private Dbasic.EnhancedControls.CEnhancedButton _bdirup = null;
		private Dbasic.EnhancedControls.CEnhancedButton _bcoren = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _browsetext = null;
		/// <summary>
		/// Images loaded from img.dat, in file order; code elsewhere relies on their positions 0 to
		/// 6.
		/// </summary>
		private System.Collections.ArrayList _il1 = null;
		/// <summary>
		/// Scratch list refilled by the directory and file searches in _opendialog.
		/// </summary>
		private System.Collections.ArrayList _al1 = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _mbselect = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _mbclose = null;
		private Dbasic.EnhancedControls.CEnhancedForm _main = null;
		private Dbasic.EnhancedControls.CEnhancedPanel _phist = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _imagebutton9 = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _imagebutton8 = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _imagebutton7 = null;
		private Dbasic.EnhancedControls.CEnhancedButton _bhistclear = null;
		private Dbasic.EnhancedControls.CEnhancedButton _bhistclose = null;
		private Dbasic.EnhancedControls.CEnhancedListBox _histlist = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _linfo = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _lstatus = null;
		private Dbasic.EnhancedControls.CEnhancedTimer _twait = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _zipname = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _foldertext = null;
		private Dbasic.EnhancedControls.CEnhancedCombo _adrestext = null;
		private System.Collections.ArrayList _al2 = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _babout = null;
		private Dbasic.EnhancedControls.CEnhancedCheckBox _zipcheck = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _bcopy = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _bbrowse = null;
		private Dbasic.EnhancedControls.CEnhancedImageButton _bupload = null;
		private System.Collections.ArrayList _il = null;
		private System.Windows.Forms.OpenFileDialog _openfile = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _urltext = null;
		private Dbasic.EnhancedControls.CEnhancedTextBox _filetext = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _menu1 = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _mhist = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _menu7 = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _msett = null;
		private Dbasic.EnhancedControls.CEnhancedMenu _mexit = null;
		private fgControls.fgControls.fgTextBox _fgfiletext = null;
		private Listview.Listview.Listview _fileslist = null;
		/// <summary>
		/// Passive-mode data connection, created anew in the PASV stage and closed by _sendfile.
		/// </summary>
		private Network.Client _clientdata = null;
		private dzZipLib.dzZipLib _zip = null;
		private fgControls.fgControls.fgImageList _fgil = null;
		private BinaryFile.BinaryFile _streamdata = null;
		/// <summary>
		/// FTP control connection on port 21, created anew by each upload.
		/// </summary>
		private Network.Client _client = null;
		private fgControls.fgControls.fgTextBox _fgbrowsetext = null;
		private HTTP.WebResponse _response = null;
		private fgControls.fgControls.fgTextBox _fgfilename = null;
		/// <summary>
		/// Control-channel stream used by _twait_tick for reading replies and sending commands.
		/// </summary>
		private BinaryFile.BinaryFile _stream = null;
		private BinaryFile.BinaryFile _bin = null;
		private BinaryFile.BinaryFile _streamfile = null;
		private System.Hardware _hw = null;
		private FormLib.FormLib _flib = null;
		private HTTP.WebRequest _request = null;
		private Bitwise.Bitwise _bit = null;
		private Listview.Listview.ColumnType _cltip = null;
		/// <summary>
		/// The shared arrays are typed as object so they can be replaced with arrays of other
		/// lengths, and each use casts them back.
		/// </summary>
		private object var_f = null;
		private object var_controls = null;
		private object var_row = null;
		private object var_entries = null;
		private object var_ip = null;
		private object var_bufferbits = null;
		private object var_bytearray = null;
		private object var_sarray = null;
		private string var_sservdir = "";
		private string var_spass = "";
		/// <summary>
		/// Current FTP step, one of CONNECT, USER, PASS, CWD, TYPE, PASV or STOR. _twait_tick
		/// decides its next command from it.
		/// </summary>
		private string var_stage = "";
		private string var_sfilename = "";
		/// <summary>
		/// Local path of the file to send: the temp archive or the first selected file.
		/// </summary>
		private string var_sfilepath = "";
		private string var_slogin = "";
}
}
