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
	    UserManagement foo = new UserManagement();
	    foo.Url = "http://localhost:8081/bugsdb/UserManagement";
	    // Arguments pass in order: name, e-mail, password.
	    foo.AddUser(args[0], args[1], args[2]);
	}
    }
}
