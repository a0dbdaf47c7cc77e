/*
 * Client of the bug database's UserManagement web service: AddUser posts a SOAP request to Url.
 */
using System.Web.Services.Protocols;

[System.Web.Services.WebServiceBinding]
public class UserManagement : SoapHttpClientProtocol
{
	[SoapDocumentMethod]
	public void AddUser(string name, string email, string pwd)
	{
		Invoke("AddUser", new object[] { name, email, pwd });
	}
}
