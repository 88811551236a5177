// Stand-in for the Network library: a TCP client.
using System.Linq;
using System.Net;
using System.Net.Sockets;

namespace Network
{
	public class Client
	{
		private readonly TcpClient client = new TcpClient(AddressFamily.InterNetwork);

		// The host's IPv4 address as text, through the system's resolver.
		public string GetIP2(string hostName)
		{
			return Dns.GetHostAddresses(hostName).First(a => a.AddressFamily == AddressFamily.InterNetwork).ToString();
		}

		public void Connect(string ip, int port)
		{
			client.Connect(IPAddress.Parse(ip), port);
		}

		public NetworkStream GetStream()
		{
			return client.GetStream();
		}

		public bool DataAvailable()
		{
			return client.GetStream().DataAvailable;
		}

		public void Close()
		{
			client.Close();
		}
	}
}
