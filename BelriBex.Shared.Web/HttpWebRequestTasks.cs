using System.IO;
using System.Net;
using System.Text;

namespace BelriBex.Shared.Web
{
	/// <summary>
	/// Posts over HttpWebRequest.
	/// </summary>
	public static class HttpWebRequestTasks
	{
		/// <summary>
		/// Posts the initializer's Content to its Url with its login and returns the body of the
		/// reply. A reply with an error status throws the WebException.
		/// </summary>
		public static string Post(HttpWebRequestInitializer initializer)
		{
			HttpWebRequest request = (HttpWebRequest)WebRequest.Create(initializer.Url);
			request.Method = "POST";
			request.ContentType = "text/plain";
			if (!string.IsNullOrEmpty(initializer.LoginID))
				request.Credentials = new NetworkCredential(initializer.LoginID, initializer.Password, initializer.Domain);

			byte[] body = Encoding.ASCII.GetBytes(initializer.Content ?? string.Empty);
			request.ContentLength = body.Length;
			using (Stream stream = request.GetRequestStream())
				stream.Write(body, 0, body.Length);

			using (HttpWebResponse response = (HttpWebResponse)request.GetResponse())
			using (StreamReader reader = new StreamReader(response.GetResponseStream(), Encoding.ASCII))
				return reader.ReadToEnd();
		}
	}
}
