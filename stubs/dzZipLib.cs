// Stand-in for the dzZipLib library: writes a zip file holding each file under its own name.
using System.IO;
using System.IO.Compression;

namespace dzZipLib
{
	public class dzZipLib
	{
		public void ZipFiles(string[] files, string zipFile)
		{
			using (ZipArchive zip = new ZipArchive(File.Create(zipFile), ZipArchiveMode.Create))
				foreach (string file in files)
					using (Stream entry = zip.CreateEntry(file.Substring(file.LastIndexOfAny(new[] { '\\', '/' }) + 1)).Open())
					using (Stream source = File.OpenRead(file))
						source.CopyTo(entry);
		}
	}
}
