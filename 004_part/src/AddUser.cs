/// <summary>
/// Creates a user from three command-line arguments through UserManagement, or prints a usage line
/// otherwise.
/// </summary>
public class AddUser
{
    public static void Main(string[] args)
    {
	if (args.Length != 3)
	    System.Console.WriteLine("usage: AddUser name email pwd");
	else
	{
	    UserManagement userManagement = new UserManagement();
	    userManagement.Url = "http://localhost:8081/bugsdb/UserManagement";
	    // Arguments pass in order: name, e-mail, password.
	    userManagement.AddUser(args[0], args[1], args[2]);
	}
    }
}
