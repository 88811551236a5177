using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Dbasic;
using Dbasic.EnhancedControls;
using Xunit;

namespace DbasicTests
{
	// Starts the program as its Main does. The steps run from a timer inside the program's message
	// loop; each yields a condition to wait for. Message boxes are read and closed as they open.
	// The run ends by closing the main form.
	public class ProgramRun
	{
		public static readonly string Folder = Path.GetDirectoryName(typeof(b4p).Assembly.Location);
		public readonly List<string> Messages = new List<string>();
		public b4p Program;

		public static string FilePath(string name)
		{
			return Path.Combine(Folder, name);
		}

		public T Control<T>(string name)
		{
			return (T)Program.htControls["_" + name];
		}

		public void Click(string name)
		{
			object target = Program.htControls["_" + name];
			if (target is MenuItem)
				((MenuItem)target).PerformClick();
			else
				typeof(Control).GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(target, new object[] { EventArgs.Empty });
		}

		public static ProgramRun Start(Func<ProgramRun, IEnumerable<Func<bool>>> steps, int seconds = 30, bool errorShown = false)
		{
			ProgramRun run = new ProgramRun();
			Exception failure = null;
			IEnumerator<Func<bool>> step = null;
			DateTime deadline = DateTime.Now.AddSeconds(seconds);
			// A timer does not tick again while its own tick runs, so a second one answers the
			// message boxes that a step opens.
			Timer boxes = new Timer { Interval = 50 };
			boxes.Tick += delegate
			{
				Form box = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.GetType().Name == "MessageBoxForm");
				if (box != null)
				{
					run.Messages.Add((string)box.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(box));
					box.Close();
				}
			};
			Timer timer = new Timer { Interval = 50 };
			timer.Tick += delegate
			{
				try
				{
					if (DateTime.Now > deadline)
						throw new TimeoutException("The program's steps did not end in time.");
					if (run.Program == null)
					{
						CEnhancedForm main = Application.OpenForms.OfType<CEnhancedForm>().FirstOrDefault();
						if (main == null)
							return;
						run.Program = (b4p)typeof(CEnhancedForm).GetField("program", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(main);
						step = steps(run).GetEnumerator();
					}
					while (step.Current == null || step.Current())
						if (!step.MoveNext())
						{
							timer.Stop();
							if (!run.Program.quitFlag)
								run.Program.mainForm.Close();
							return;
						}
				}
				catch (Exception e)
				{
					failure = e;
					timer.Stop();
					foreach (Form f in Application.OpenForms.Cast<Form>().ToArray())
						f.Close();
				}
			};
			timer.Start();
			boxes.Start();
			new b4p(new string[0]);
			timer.Dispose();
			boxes.Dispose();
			if (failure != null)
				throw new Exception("A step failed; messages: " + string.Join(" | ", run.Messages), failure);
			Assert.NotNull(run.Program);
			if (!errorShown)
				Assert.DoesNotContain(run.Messages, m => m.StartsWith("An error occurred"));
			return run;
		}
	}

	public static class Steps
	{
		// Actions that run one after another once the main form is up.
		public static IEnumerable<Func<bool>> After(params Action[] actions)
		{
			yield return () => Application.OpenForms.OfType<CEnhancedForm>().Any(f => f.Visible);
			foreach (Action action in actions)
			{
				action();
				yield return () => true;
			}
		}
	}
}
