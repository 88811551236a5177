/*
 * Checks the browse dialog and the upload against FTP and HTTP servers started from Python on this
 * machine. Each test gets its own temporary folder with files to pick, and writes the settings and
 * history files into the program's folder before the program starts. Every test drives the program
 * through ProgramRun.Start and Steps.After. The upload tests add conditions that wait for the
 * upload to finish, because it ends some time after the click. Dispose kills the servers that a
 * test started and deletes its folder.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Dbasic.EnhancedControls;
using Xunit;

namespace DbasicTests
{
	// Browse and Upload against real servers on this machine: ftp.narod.ru and ya.ru point at
	// 127.0.0.1 through the hosts file that test.sh mounts for the run.
	public class BrowseUploadTests : IDisposable
	{
		/// <summary>
		/// xUnit makes a new instance for each test, so each test has its own folder under the temp
		/// path.
		/// </summary>
		private readonly string folder = Path.Combine(Path.GetTempPath(), "narod" + Guid.NewGuid().ToString("N"));
		private readonly List<Process> servers = new List<Process>();
		/// <summary>
		/// 5000 bytes whose values run 0 to 255 and then wrap back to 0, since the cast to byte
		/// keeps only the low byte. The browse list shows this file as "5kb".
		/// </summary>
		private readonly byte[] big = Enumerable.Range(0, 5000).Select(i => (byte)i).ToArray();

		public BrowseUploadTests()
		{
			// The files folder is what the browse tests list; ftp/upload is where the FTP server
			// stores what is uploaded.
			Directory.CreateDirectory(Path.Combine(folder, "files", "sub"));
			Directory.CreateDirectory(Path.Combine(folder, "ftp", "upload"));
			File.WriteAllBytes(Path.Combine(folder, "files", "a.txt"), big);
			File.WriteAllText(Path.Combine(folder, "files", "b.dat"), "0123456789");
			File.WriteAllText(Path.Combine(folder, "files", "sub", "c.txt"), "c");
			// The program reads its login from sett.dat, one value per line; these match the FTP
			// server's user and password.
			File.WriteAllLines(ProgramRun.FilePath("sett.dat"), new[] { "tester", "secret" });
			File.WriteAllText(ProgramRun.FilePath("history.txt"), "");
		}

		public void Dispose()
		{
			foreach (Process server in servers)
			{
				// Waiting for the exit frees ports 21 and 80 before the next test starts its own
				// servers.
				server.Kill();
				server.WaitForExit();
			}
			Directory.Delete(folder, true);
		}

		// Debian's pyftpdlib (a user with a password, a writable root) and Python's HTTP server.
		private void StartServers()
		{
			// -w lets the user write, and -d makes the ftp folder the FTP root, so an upload to
			// "upload" lands in ftp/upload.
			Start(21, "-m pyftpdlib -i 127.0.0.1 -p 21 -w -u tester -P secret -d " + Path.Combine(folder, "ftp"));
			// The HTTP server serves the whole test folder on port 80.
			Start(80, "-m http.server 80 --bind 127.0.0.1 --directory " + folder);
		}

		private void Start(int port, string arguments)
		{
			servers.Add(Process.Start(new ProcessStartInfo("/usr/bin/python3", arguments) { UseShellExecute = false }));
			// Tries to connect every 50 ms until the server listens. The filter catches only tries
			// 0 to 99, so the 101st failure throws and fails the test.
			for (int i = 0; ; i++)
				try
				{
					new TcpClient("127.0.0.1", port).Close();
					return;
				}
				catch (SocketException) when (i < 100)
				{
					Thread.Sleep(50);
				}
		}

		private static System.Windows.Forms.ListView Files(ProgramRun run)
		{
			// Single throws if the browse form has no ListView or more than one.
			return run.Control<CEnhancedForm>("browse").Controls.OfType<System.Windows.Forms.ListView>().Single();
		}

		private static string[] Rows(ProgramRun run)
		{
			// A row is the text of each subitem joined by spaces, e.g. "a txt 5kb". "sub DIR "
			// ends in a space because its last subitem is empty.
			return Files(run).Items.Cast<ListViewItem>()
				.Select(i => string.Join(" ", i.SubItems.Cast<ListViewItem.ListViewSubItem>().Select(s => s.Text))).ToArray();
		}

		private static void DoubleClick(ProgramRun run, string name)
		{
			System.Windows.Forms.ListView list = Files(run);
			list.Items.Cast<ListViewItem>().First(i => i.Text == name).Selected = true;
			// Selecting the item and then calling the protected OnItemActivate raises
			// ItemActivate, as a double-click would.
			typeof(System.Windows.Forms.ListView).GetMethod("OnItemActivate", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(list, new object[] { EventArgs.Empty });
		}

		// Browse from the root to the test's folder, as the double-clicks on its folders would.
		private void OpenFolder(ProgramRun run)
		{
			// The click shows the browse form at the root. The program's _opendialog sub is then
			// called directly with the test folder, written with backslashes.
			run.Click("bbrowse");
			Assert.True(run.Control<CEnhancedForm>("browse").Visible);
			Assert.Equal("...", Rows(run)[0].Trim());
			((Delegate)run.Program.htSubs["_opendialog"]).DynamicInvoke("*", Path.Combine(folder, "files").Replace('/', '\\'));
		}

		private void Choose(ProgramRun run, params string[] names)
		{
			// Ticks the items whose text is one of the names, given without extension, and unticks
			// all others.
			foreach (ListViewItem item in Files(run).Items)
				item.Checked = names.Contains(item.Text);
			run.Click("mbselect");
		}

		[Fact]
		public void BrowseListsFoldersAndFilesAndChoosesTheTickedFiles()
		{
			// Ends in "/" because the chosen paths below are compared after their backslashes
			// become slashes.
			string files = Path.Combine(folder, "files") + "/";
			ProgramRun run = ProgramRun.Start(r => Steps.After(
				() => OpenFolder(r),
				() =>
				{
					Assert.Equal("...", Rows(r)[0].Trim());
					// After "..." the rows are sorted, so this line checks only which rows there
					// are; the next line checks that the folder comes first.
					Assert.Equal(new[] { "a txt 5kb", "b dat 0kb", "sub DIR " }, Rows(r).Skip(1).OrderBy(x => x));
					Assert.Equal("sub DIR ", Rows(r)[1]);
					Assert.True(Files(r).CheckBoxes);
					DoubleClick(r, "sub");
				},
				() =>
				{
					// Rows inside sub: "..." with its two empty subitems, then the one file.
					Assert.Equal(new[] { "...  ", "c txt 0kb" }, Rows(r));
					DoubleClick(r, "...");
				},
				() =>
				{
					// Back in the test folder: "..." plus a, b and sub.
					Assert.Equal(4, Rows(r).Length);
					DoubleClick(r, "sub");
				},
				() => r.Click("bdirup"),
				() => Assert.Equal(4, Rows(r).Length),
				() => r.Click("bcoren"),
				() =>
				{
					Assert.Equal("\\", r.Control<TextBox>("browsetext").Text);
					OpenFolder(r);
					// Ticking the folder sub brings up the message checked at the end; only the
					// two files end up in the files list.
					Choose(r, "a", "b", "sub");
				},
				() =>
				{
					Assert.False(r.Control<CEnhancedForm>("browse").Visible);
					Assert.Equal(new[] { files + "a.txt", files + "b.dat" },
						r.Control<ArrayList>("files").Cast<string>().Select(f => f.Replace('\\', '/')).OrderBy(f => f));
					Assert.Equal(2, r.Control<TextBox>("filetext").Lines.Count(l => l != ""));
				}));
			// The folder message is the only message box of the run.
			Assert.Equal(new[] { "Загрузка папок пока невозможна!" }, run.Messages);
		}

		[Fact]
		public void UploadSendsOneFileAsItIs()
		{
			StartServers();
			// The expected link is built from the login tester and the upload folder.
			string url = "http://tester.narod.ru/upload/a.txt";
			// Unticking zipcheck, which starts ticked, sends the file as it is. The two conditions
			// wait for the link and then for the file on the server.
			ProgramRun.Start(r => Steps.After(
				() => OpenFolder(r),
				() => Choose(r, "a"),
				() => r.Click("zipcheck"),
				() => r.Click("bupload")).Concat(new Func<bool>[]
				{
					() => r.Control<TextBox>("urltext").Text == url,
					() => File.Exists(Path.Combine(folder, "ftp", "upload", "a.txt")),
				}));
			// The upload must match the original byte for byte.
			Assert.Equal(big, File.ReadAllBytes(Path.Combine(folder, "ftp", "upload", "a.txt")));
			Assert.Equal(new[] { url }, File.ReadAllLines(ProgramRun.FilePath("history.txt")));
		}

		// pyftpdlib that resets the first data connection as the transfer starts, as a network that drops.
		private const string CutFirstTransfer = @"import socket, struct, sys
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import DTPHandler, FTPHandler
from pyftpdlib.servers import FTPServer
class Cut(DTPHandler):
    first = [True]
    def enable_receiving(self, type, cmd):
        DTPHandler.enable_receiving(self, type, cmd)
        if Cut.first:
            Cut.first.pop()
            self.socket.setsockopt(socket.SOL_SOCKET, socket.SO_LINGER, struct.pack('ii', 1, 0))
            self.close()
users = DummyAuthorizer()
users.add_user('tester', 'secret', sys.argv[1], perm='elradfmw')
FTPHandler.authorizer, FTPHandler.dtp_handler = users, Cut
FTPServer(('127.0.0.1', 21), FTPHandler).serve_forever()
";

		[Fact]
		public void UploadCutOffIsNotKeptAndTheNextOneGoesThrough()
		{
			File.WriteAllText(Path.Combine(folder, "cut.py"), CutFirstTransfer);
			// Runs the script with /usr/bin/python3, passing the ftp folder as the FTP root.
			Start(21, Path.Combine(folder, "cut.py") + " " + Path.Combine(folder, "ftp"));
			Start(80, "-m http.server 80 --bind 127.0.0.1 --directory " + folder);
			string url = "http://tester.narod.ru/upload/a.txt";
			// errorShown allows the error message that the cut transfer brings up. The first
			// condition waits for that message and for the upload to end, either with the status
			// hidden or with a link set.
			ProgramRun run = ProgramRun.Start(r => Steps.After(
				() => OpenFolder(r),
				() => Choose(r, "a"),
				() => r.Click("zipcheck"),
				() => r.Click("bupload")).Concat(new Func<bool>[]
				{
					() => r.Messages.Count > 0 && (!r.Control<Control>("lstatus").Visible || r.Control<TextBox>("urltext").Text != ""),
					() =>
					{
						// A cut transfer leaves no link and writes nothing to the history.
						Assert.Equal("", r.Control<TextBox>("urltext").Text);
						Assert.Equal("", File.ReadAllText(ProgramRun.FilePath("history.txt")));
						// Returning true moves on at once to waiting for the second upload's link.
						r.Click("bupload");
						return true;
					},
					() => r.Control<TextBox>("urltext").Text == url,
				}), errorShown: true);
			// Only the first transfer fails, so exactly one message is shown, from the sub
			// _sendfile.
			Assert.StartsWith("An error occurred on sub _sendfile", Assert.Single(run.Messages));
			Assert.Equal(big, File.ReadAllBytes(Path.Combine(folder, "ftp", "upload", "a.txt")));
			Assert.Equal(new[] { url }, File.ReadAllLines(ProgramRun.FilePath("history.txt")));
		}

		[Fact]
		public void UploadZipsTwoFiles()
		{
			StartServers();
			string zip = Path.Combine(folder, "ftp", "upload", "1.zip");
			// Zip stays ticked, so a and b go into one archive, 1.zip. Waiting for the status to
			// hide as well as for the file keeps the archive from being read before it is
			// complete.
			ProgramRun.Start(r => Steps.After(
				() => OpenFolder(r),
				() => Choose(r, "a", "b"),
				() => r.Click("bupload")).Concat(new Func<bool>[]
				{
					() => r.Control<TextBox>("urltext").Text == "http://tester.narod.ru/upload/1.zip",
					() => File.Exists(zip) && !r.Control<Control>("lstatus").Visible,
				}));
			using (ZipArchive archive = ZipFile.OpenRead(zip))
			{
				Assert.Equal(new[] { "a.txt", "b.dat" }, archive.Entries.Select(e => e.Name).OrderBy(n => n));
				MemoryStream a = new MemoryStream();
				archive.Entries.Single(e => e.Name == "a.txt").Open().CopyTo(a);
				Assert.Equal(big, a.ToArray());
			}
		}

		[Fact]
		public void UploadStopsAtTheStageThatTheServerRefuses()
		{
			StartServers();
			// Overwrites the settings from the constructor with a wrong password.
			File.WriteAllLines(ProgramRun.FilePath("sett.dat"), new[] { "tester", "wrong" });
			ProgramRun run = ProgramRun.Start(r => Steps.After(
				() => OpenFolder(r),
				() => Choose(r, "a"),
				() => r.Click("bupload")).Concat(new Func<bool>[] { () => !r.Control<Control>("lstatus").Visible }));
			// The server refuses the PASS command with FTP reply 530, and the message names that
			// stage.
			Assert.StartsWith("PASS Error: 530", Assert.Single(run.Messages));
			// Nothing reaches the upload folder.
			Assert.Empty(Directory.GetFiles(Path.Combine(folder, "ftp", "upload")));
		}

		[Fact]
		public void UploadWithNoServerSaysItCouldNotConnect()
		{
			// No servers are started, so nothing listens on the FTP port and the connection fails.
			ProgramRun run = ProgramRun.Start(r => Steps.After(
				() => OpenFolder(r),
				() => Choose(r, "a"),
				() => r.Click("bupload"),
				() => Assert.False(r.Control<Control>("lstatus").Visible)));
			Assert.Equal(new[] { "Неудалось подключиться!" }, run.Messages);
		}
	}
}
