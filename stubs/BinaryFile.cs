// Stand-in for the BinaryFile library: reads and writes bytes, numbers, text and images on a stream
// (a file or a network connection).
using System.Drawing;
using System.IO;
using System.Text;

namespace BinaryFile
{
	public class BinaryFile
	{
		private readonly Stream stream;
		private readonly BinaryReader reader;

		// b4p.cs always passes false for the flag; text is UTF-8, as Bitwise.BytesToString reads it.
		public BinaryFile(Stream stream, bool flag)
		{
			this.stream = stream;
			reader = new BinaryReader(stream);
		}

		public int ReadBytes(byte[] buffer, int count)
		{
			return stream.Read(buffer, 0, count);
		}

		public void WriteBytes(byte[] buffer)
		{
			WriteBytes(buffer, 0, buffer.Length);
		}

		public void WriteBytes(byte[] buffer, int start, int count)
		{
			stream.Write(buffer, start, count);
			stream.Flush();
		}

		public byte[] StringToBytes(string text)
		{
			return Encoding.UTF8.GetBytes(text);
		}

		public int ReadInt32()
		{
			return reader.ReadInt32();
		}

		// An image is stored as an Int32 length and that many bytes of an image file.
		public Image RetrieveImage()
		{
			return Image.FromStream(new MemoryStream(reader.ReadBytes(reader.ReadInt32())));
		}
	}
}
