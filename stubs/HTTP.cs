// Stand-in for the HTTP library: an HTTP GET and the response it brings.
namespace HTTP
{
	public class WebRequest
	{
		private readonly string url;

		public WebRequest(string url)
		{
			this.url = url;
		}

		// Milliseconds.
		public int TimeOut { get; set; }

		public System.Net.WebResponse GetResponse()
		{
			System.Net.WebRequest request = System.Net.WebRequest.Create(url);
			request.Timeout = TimeOut;
			return request.GetResponse();
		}
	}

	public class WebResponse
	{
		public System.Net.WebResponse Value { get; set; }

		public void Close()
		{
			Value.Close();
		}
	}
}
