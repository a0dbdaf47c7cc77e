/// <summary>
/// Reads switches of the form /z:zone or /u:url (a leading '-' also works) until the first argument
/// that starts with neither '/' nor '-'. That argument is the executable, and everything after it
/// is passed to it unchanged. The chosen zone and url become host evidence, and the program runs in
/// a new application domain. Any malformed command line prints usage instead.
/// </summary>
internal class App {
    public static void Main(string[] args) {
        try {
            System.Security.SecurityZone zone = System.Security.SecurityZone.Internet;
            string url = "http://www.storefront.example";
            string exe;
            string[] newArgs = null;
            // The loop has no bound, so running out of arguments, or an empty argument, throws
            // IndexOutOfRangeException, which shows usage.
            for (int i = 0; ; i++) {
                if (args[i][0] != '-' && args[i][0] != '/') {
                    exe = args[i];
                    newArgs = new string[args.Length - (i + 1)];
                    System.Array.Copy(args, i + 1, newArgs, 0,
                    newArgs.Length);
                    break;
                }
                // Skips three characters, e.g. "/z:Trusted" gives "Trusted". An argument shorter
                // than three characters throws ArgumentOutOfRangeException, an ArgumentException.
                string value = args[i].Substring(3);
                switch (args[i].ToUpper()[1]) {
                    case 'Z':
                        // The parse ignores case, and an unknown name throws ArgumentException.
                        zone =
                        (System.Security.SecurityZone)System.Enum.Parse(typeof(System.Security.SecurityZone),
                        value, true);
                        break;
                    case 'U':
                        url = value;
                        break;
                    default:
                        throw (new System.ApplicationException());
                }
            }
            StartApp(exe, newArgs, zone, url);
        } catch (System.ArgumentException) {
            Usage();
        } catch (System.IndexOutOfRangeException) {
            Usage();
        } catch (System.ApplicationException) {
            Usage();
        }
    }
    private static void Usage() {
        System.Console.WriteLine("Usage: zoner /u:[url] /z:[zone] [Executable File]");
        System.Console.WriteLine("[url]\tUrl indicating the source of this .exe");
        System.Console.WriteLine();
        System.Console.Write("[zone]");
        string[] names = System.Enum.GetNames(typeof(System.Security.SecurityZone));
        foreach (string name in names)
            System.Console.WriteLine("\t{0}", name);
        System.Console.WriteLine("\nDefault:  zoner /u:http://www.storefront.example /z:Internet");
    }
    private static void StartApp(string exe, string[] newArgs, System.Security.SecurityZone zone,
    string url) {
        System.Security.Policy.Evidence e = new System.Security.Policy.Evidence();
        e.AddHost(new System.Security.Policy.Zone(zone));
        e.AddHost(new System.Security.Policy.Url(url));
        // The domain's friendly name is the executable path, and the evidence passed below decides
        // what the assembly may do.
        System.AppDomain domain = System.AppDomain.CreateDomain(exe);
        domain.ExecuteAssembly(exe, e, newArgs);
    }
}
