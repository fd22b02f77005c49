using System;
using System.IO;
using System.Net;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;

namespace ElsaFen.Tests
{
	/// <summary>
	/// The control's page (Upload.aspx, in the example page's frame) driven as a browser would: get it,
	/// choose a file, press the control's button (a multipart post back with the page's hidden fields, __VIEWSTATE …).
	/// </summary>
	public class UploadTests
	{
		static readonly string Url = Environment.GetEnvironmentVariable("ELSAFEN_URL") ?? "http://127.0.0.1:8080/ElsaFen/";

		static string Send(string path, string contentType = null, byte[] body = null)
		{
			var request = (HttpWebRequest)WebRequest.Create(Url + path);
			request.UserAgent = "Mozilla/5.0 (X11; Linux x86_64)";
			if (body != null)
			{
				request.Method = "POST";
				request.ContentType = contentType;
				using (var stream = request.GetRequestStream()) stream.Write(body, 0, body.Length);
			}
			WebResponse response;
			try { response = request.GetResponse(); }
			catch (WebException e) when (e.Response != null) { response = e.Response; }
			using (response)
			using (var reader = new StreamReader(response.GetResponseStream(), Encoding.UTF8))
				return reader.ReadToEnd();
		}

		/// <summary>Gets the upload page Upload.aspx, posts its form back with the file; returns the page that answers.</summary>
		static string Upload(string fileName, byte[] content)
		{
			string page = Send("Upload.aspx"), boundary = "----ElsaFen" + Guid.NewGuid().ToString("N");
			var body = new MemoryStream();
			Action<string> write = s => { byte[] b = Encoding.UTF8.GetBytes(s); body.Write(b, 0, b.Length); };
			foreach (Match m in Regex.Matches(page, "<input type=\"hidden\" name=\"([^\"]*)\"[^>]*value=\"([^\"]*)\""))
				write($"--{boundary}\r\nContent-Disposition: form-data; name=\"{m.Groups[1].Value}\"\r\n\r\n{WebUtility.HtmlDecode(m.Groups[2].Value)}\r\n");
			string file = Regex.Match(page, "name=\"([^\"]*)\" type=\"file\"").Groups[1].Value;
			write($"--{boundary}\r\nContent-Disposition: form-data; name=\"{file}\"; filename=\"{fileName}\"\r\nContent-Type: application/octet-stream\r\n\r\n");
			body.Write(content, 0, content.Length);
			Match button = Regex.Match(page, "type=\"submit\" name=\"([^\"]*)\" value=\"([^\"]*)\"");
			write($"\r\n--{boundary}\r\nContent-Disposition: form-data; name=\"{button.Groups[1].Value}\"\r\n\r\n{button.Groups[2].Value}\r\n--{boundary}--\r\n");
			return Send("Upload.aspx", "multipart/form-data; boundary=" + boundary, body.ToArray());
		}

		[Fact]
		public void AnAllowedFileIsSavedUnderTheControlsName()
		{
			string content = "ElsaFen " + Guid.NewGuid();
			DateTime before = DateTime.Now;
			string page = Upload("notes.txt", Encoding.UTF8.GetBytes(content));
			DateTime after = DateTime.Now;
			Assert.DoesNotContain("重新上传", page);
			Assert.Contains("请选择你要上传的文件。", page);
			// Named year, month, day, hour, minute, second (unpadded) of the request, under UpLoadFile/.
			bool saved = false;
			for (DateTime t = before.AddTicks(-(before.Ticks % TimeSpan.TicksPerSecond)); t <= after; t = t.AddSeconds(1))
				saved |= Send($"UpLoadFile/{t.Year}{t.Month}{t.Day}{t.Hour}{t.Minute}{t.Second}.txt") == content;
			Assert.True(saved);
		}

		[Fact]
		public void NoFileTooBigOrAnExtensionNotAllowedIsRefused()
		{
			Assert.Contains("请选择你要上传的文件，[", Upload("", new byte[0]));
			Assert.Contains("上传的文件大小超过了限制", Upload("big.txt", new byte[100 * 1024 + 1]));
			Assert.DoesNotContain("重新上传", Upload("limit.gif", new byte[100 * 1024]));
			Assert.DoesNotContain("重新上传", Upload("PHOTO.JPG", new byte[] { 1 }));
			foreach (string name in new[] { "a.exe", "a.asp", "noext" })
				Assert.Contains("该版面限制了不能上传此类型的文件", Upload(name, new byte[] { 1 }));
		}

		[Fact]
		public void AFileNameThatExistsIsRefused()
		{
			// Two uploads within one second get the same name; tried again if a second passes between them.
			string page = "";
			for (int i = 0; i < 5 && !page.Contains("已经存在同名文件"); i++)
			{
				Upload("first.zip", new byte[] { 1 });
				page = Upload("second.zip", new byte[] { 2 });
			}
			Assert.Contains("已经存在同名文件，请重新指定文件名", page);
		}
	}
}
