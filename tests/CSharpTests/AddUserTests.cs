/*
 * Checks the AddUser command-line client from outside: one test serves a single request itself and
 * inspects the raw SOAP body it receives, the other captures Console.Out to read the usage
 * message.
 */
using System;
using System.IO;
using System.Net;
using System.Text;
using System.Threading;
using Xunit;

public class AddUserTests
{
	[Fact]
	public void TheUserReachesTheServiceWithTheThreeValuesInOrder()
	{
		HttpListener listener = new HttpListener();
		listener.Prefixes.Add("http://localhost:8081/bugsdb/UserManagement/");
		listener.Start();
		string request = null;
		// Answers exactly one request with an empty AddUserResponse and then ends; request is read
		// only after Join.
		Thread service = new Thread(() =>
		{
			HttpListenerContext context = listener.GetContext();
			request = new StreamReader(context.Request.InputStream).ReadToEnd();
			byte[] answer = Encoding.UTF8.GetBytes("<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\">" +
				"<soap:Body><AddUserResponse /></soap:Body></soap:Envelope>");
			context.Response.ContentType = "text/xml; charset=utf-8";
			context.Response.OutputStream.Write(answer, 0, answer.Length);
			context.Response.Close();
		});
		service.Start();
		try
		{
			AddUser.Main(new string[] { "alice", "alice@example.com", "secret" });
		}
		finally
		{
			// Waits at most ten seconds, so a client that never connects cannot hang the test.
			service.Join(10000);
			listener.Close();
		}
		Assert.Contains("<AddUser><name>alice</name><email>alice@example.com</email><pwd>secret</pwd></AddUser>", request);
	}

	[Fact]
	public void TooFewArgumentsPrintTheUsage()
	{
		TextWriter console = Console.Out;
		StringWriter output = new StringWriter();
		Console.SetOut(output);
		try
		{
			AddUser.Main(new string[] { "alice" });
		}
		finally
		{
			// Restored in finally, so a throwing Main still leaves later tests printing to the
			// real console.
			Console.SetOut(console);
		}
		Assert.Equal("usage: AddUser name email pwd" + Environment.NewLine, output.ToString());
	}
}
