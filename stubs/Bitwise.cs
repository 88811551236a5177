// Stand-in for the Bitwise library: turns bytes back into text, in BinaryFile's encoding (UTF-8).
using System.Text;

namespace Bitwise
{
	public class Bitwise
	{
		public string BytesToString(byte[] bytes, int start, int count)
		{
			return Encoding.UTF8.GetString(bytes, start, count);
		}
	}
}
