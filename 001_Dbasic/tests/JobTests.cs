/*
 * Checks the main form's startup and the settings form, the zip box, the history panel, copying
 * the link, Exit, and Upload with no file chosen. The settings and history files lie in the
 * program's folder, so each test deletes or writes them before the program starts. Menu finds
 * items by their text, starting from the main form's menu.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Dbasic.EnhancedControls;
using Xunit;

namespace DbasicTests
{
	public class JobTests
	{
		private static readonly string Sett = ProgramRun.FilePath("sett.dat");
		private static readonly string History = ProgramRun.FilePath("history.txt");

		/// <summary>
		/// Walks the menu path by item text from the main form's MainMenu. Single fails if a text
		/// is missing or appears twice. MainMenu and MenuItem both derive from Menu, so one
		/// variable holds each level.
		/// </summary>
		private static MenuItem Menu(ProgramRun run, params string[] path)
		{
			Menu menu = run.Program.mainForm.Menu;
			foreach (string text in path)
				menu = menu.MenuItems.Cast<MenuItem>().Single(m => m.Text == text);
			return (MenuItem)menu;
		}

		[Fact]
		public void StartOpensTheMainFormAndKeepsTheLoginInSettings()
		{
			// With no settings file the program starts with its defaults and writes them to the
			// file.
			File.Delete(Sett);
			ProgramRun.Start(StartSteps);
			Assert.Equal(new[] { "demo-user", "default" }, File.ReadAllLines(Sett));

			// Once the file exists, its two lines fill the login and password boxes.
			File.WriteAllLines(Sett, new[] { "someone", "secret" });
			ProgramRun.Start(run => Steps.After(() =>
			{
				Assert.Equal("someone", run.Control<TextBox>("logintext").Text);
				Assert.Equal("secret", run.Control<TextBox>("passtext").Text);
			}));
		}

		private static IEnumerable<Func<bool>> StartSteps(ProgramRun run)
		{
			CEnhancedForm main = run.Control<CEnhancedForm>("main");
			// The step waits until the main form is visible; the checks after it run when the
			// enumerator moves on.
			yield return () => main.Visible;
			Assert.Same(main, run.Program.mainForm);
			Assert.Equal("Narod Uploader", main.Text);
			Assert.Equal("ftp.narod.ru", run.Control<ComboBox>("adrestext").SelectedItem);
			Assert.Equal("upload", run.Control<TextBox>("foldertext").Text);
			Assert.True(run.Control<TextBox>("filetext").Multiline);
			Assert.True(run.Control<CheckBox>("zipcheck").Checked);
			// il1 holds 7 entries.
			Assert.Equal(7, run.Control<ArrayList>("il1").Count);
			Assert.Equal(95, run.Control<CEnhancedImageButton>("bupload").MyBitmap.Width);
			Assert.Equal("demo-user", run.Control<TextBox>("logintext").Text);
			Assert.Equal("YOUR_PASSWORD", run.Control<TextBox>("passtext").Text);

			// The layout is doubled on a screen 480 wide, e.g. bbrowse at (10, 115, 95, 25)
			// becomes (20, 230, 190, 50).
			int scale = Screen.PrimaryScreen.Bounds.Width == 480 ? 2 : 1;
			Assert.Equal(new System.Drawing.Rectangle(10 * scale, 115 * scale, 95 * scale, 25 * scale), run.Control<Control>("bbrowse").Bounds);
			Assert.Equal(new System.Drawing.Rectangle(5 * scale, 5 * scale, 230 * scale, 225 * scale), run.Control<Control>("histlist").Bounds);
		}

		[Fact]
		public void SettingsAreWrittenWhenTheirFormCloses()
		{
			File.Delete(Sett);
			ProgramRun.Start(run => Steps.After(
				() => Menu(run, "Меню", "Настройки").PerformClick(),
				() =>
				{
					CEnhancedForm sett = run.Control<CEnhancedForm>("sett");
					Assert.True(sett.Visible);
					// The password box masks what is typed.
					Assert.NotEqual('\0', run.Control<TextBox>("passtext").PasswordChar);
					run.Control<TextBox>("logintext").Text = "user1";
					// Closing the settings form hides it and writes the file. It writes again on
					// every later close, which the second Close below relies on.
					sett.Close();
					Assert.False(sett.Visible);
					Assert.Equal(new[] { "user1", "default" }, File.ReadAllLines(Sett));
					run.Control<TextBox>("passtext").Text = "pw";
					sett.Close();
					Assert.Equal(new[] { "user1", "pw" }, File.ReadAllLines(Sett));
				}));
		}

		[Fact]
		public void ZipBoxTogglesTheZipName()
		{
			ProgramRun.Start(run => Steps.After(
				() => run.Click("zipcheck"),
				() => Assert.False(run.Control<TextBox>("zipname").Enabled),
				() => run.Click("zipcheck"),
				() => Assert.True(run.Control<TextBox>("zipname").Enabled)));
		}

		[Fact]
		public void HistoryShowsCopiesAndClearsTheUrls()
		{
			File.WriteAllLines(History, new[] { "http://a/1", "http://a/2" });
			ProgramRun.Start(run => Steps.After(
				() => Menu(run, "Меню", "История").PerformClick(),
				() =>
				{
					ListBox list = run.Control<ListBox>("histlist");
					Assert.True(run.Control<Panel>("phist").Visible);
					Assert.True(Menu(run, "Меню", "История").Checked);
					Assert.Equal(new object[] { "http://a/1", "http://a/2" }, list.Items.Cast<object>());
					// Picking a line in the history copies it to the clipboard.
					list.SelectedIndex = 1;
					Assert.Equal("http://a/2", Clipboard.GetText());
				},
				() => Menu(run, "Меню", "История").PerformClick(),
				() => Assert.False(run.Control<Panel>("phist").Visible),
				() => Menu(run, "Меню", "История").PerformClick(),
				() => run.Click("bhistclose"),
				() => Assert.False(run.Control<Panel>("phist").Visible),
				() => Menu(run, "Меню", "История").PerformClick(),
				() => Assert.Equal(new object[] { "http://a/1", "http://a/2" }, run.Control<ListBox>("histlist").Items.Cast<object>()),
				() => run.Click("bhistclear"),
				() =>
				{
					Assert.Empty(run.Control<ListBox>("histlist").Items);
					Assert.Equal("", File.ReadAllText(History));
					Assert.False(run.Control<Panel>("phist").Visible);
				}));
		}

		[Fact]
		public void CopyPutsTheUrlOnTheClipboard()
		{
			ProgramRun.Start(run => Steps.After(
				() => run.Control<TextBox>("urltext").Text = "http://demo-user.narod.ru/upload/1.zip",
				() => run.Click("bcopy"),
				() => Assert.Equal("http://demo-user.narod.ru/upload/1.zip", Clipboard.GetText())));
		}

		[Fact]
		public void ExitClosesTheProgram()
		{
			ProgramRun run = ProgramRun.Start(r => Steps.After(() => Menu(r, "Выйти").PerformClick()));
			// Exit sets quitFlag and empties htControls.
			Assert.True(run.Program.quitFlag);
			Assert.Empty(run.Program.htControls);
		}

		[Fact]
		public void UploadWithNoFileAsksForOne()
		{
			// With no file chosen, Upload brings up one message and the status stays hidden.
			ProgramRun run = ProgramRun.Start(r => Steps.After(
				() => r.Click("bupload"),
				() => Assert.False(r.Control<Control>("lstatus").Visible)));
			Assert.Equal(new[] { "Выберите файл!" }, run.Messages);
		}
	}
}
