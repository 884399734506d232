// The browser's part: it creates the Launcher (ProgId WelvaLia.Launcher) and asks it to start a
// download. Usage: LaunchExample <url> [cookies]
namespace LannoRo.Example
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            Launcher launcher = new Launcher();
            launcher.LaunchDownload(args[0], args.Length > 1 ? args[1] : "");
        }
    }
}
