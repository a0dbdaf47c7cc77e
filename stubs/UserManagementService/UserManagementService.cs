/*
 * Stand-in for the bug database's UserManagement web service, which can't be had here. It listens
 * on http://localhost:8081/bugsdb/UserManagement, keeps the user that each AddUser call gives it,
 * prints it, and answers with an empty AddUserResponse.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Text;
using System.Xml;

class UserManagementService
{
	class User
	{
		public string Name, Email, Password;
	}

	static void Main()
	{
		List<User> users = new List<User>();
		HttpListener listener = new HttpListener();
		listener.Prefixes.Add("http://localhost:8081/bugsdb/UserManagement/");
		listener.Start();
		Console.WriteLine("UserManagement stand-in on http://localhost:8081/bugsdb/UserManagement");
		byte[] response = Encoding.UTF8.GetBytes("<?xml version=\"1.0\" encoding=\"utf-8\"?>" +
			"<soap:Envelope xmlns:soap=\"http://schemas.xmlsoap.org/soap/envelope/\"><soap:Body>" +
			"<AddUserResponse /></soap:Body></soap:Envelope>");
		while (true)
		{
			HttpListenerContext context = listener.GetContext();
			XmlDocument request = new XmlDocument();
			request.Load(context.Request.InputStream);
			XmlNode call = request.SelectSingleNode("//*[local-name()='AddUser']");
			User user = new User();
			user.Name = call["name"].InnerText;
			user.Email = call["email"].InnerText;
			user.Password = call["pwd"].InnerText;
			users.Add(user);
			Console.WriteLine("added user {0} ({1}), {2} in all", user.Name, user.Email, users.Count);

			context.Response.ContentType = "text/xml; charset=utf-8";
			context.Response.OutputStream.Write(response, 0, response.Length);
			context.Response.Close();
		}
	}
}
