using System;
using System.Runtime.InteropServices;
using System.Reflection;
using Microsoft.Win32;
using System.Diagnostics;
using System.Windows.Forms;
using System.Text;
using System.IO;
using System.Text.RegularExpressions;

namespace LannoRo
{
	[ClassInterface(ClassInterfaceType.AutoDual)]
    [ProgId("WelvaLia.Launcher")]
    public class Launcher
    {
        private static string executableName = "WelnoRix.exe";
        private static string executablePath = @"WelnoRix";

        // Launches the download window
        public void LaunchDownload(string url, string cookies)
        {
            Launch("-d " + Quote(url) + " -c " + Quote(cookies));
        }

        // Quotes one argument so that it reaches the program whole: a quote is escaped, and the backslashes before it or the closing quote are doubled
        private static string Quote(string argument)
        {
            return "\"" + Regex.Replace(Regex.Replace(argument ?? "", @"(\\*)""", @"$1$1\"""), @"(\\+)$", "$1$1") + "\"";
        }

        // Launches App
        public void Launch(string arguments)
        {
			try
			{
                string path = getPath();
                if (path != null)
                {
                    string exe = Path.Combine(path, executableName);
                    Process.Start(exe, arguments);
                }
                else
                {
                    MessageBox.Show("WelnoRix Turbo cannot be located. Please update or reinstall the program.");
                }
			}
			catch(Exception e)
			{
                // we can't launch the app
                MessageBox.Show("WelnoRix Turbo cannot be started. Please update or reinstall the program.\n\n" + e.Message);
            }
        }

        // Finds the executable
        private string getPath()
        {
            // check user defined location from the registry
            string path = getPathFromRegistry();
            if ((path != null) && isPathValid(path)) return path;

            // Check DLL location
            path = getPathfromDLL();
            if ((path != null) && isPathValid(path)) return path;

            // try from a default path
            path = getPathFromDefaults();
            if ((path != null) && isPathValid(path)) return path;

            return null;
        }

        private string getPathFromRegistry()
        {
            RegistryKey key = Registry.CurrentUser.OpenSubKey(@"Software\WelnoRix Turbo");
            if (key != null)
            {
                object p = key.GetValue("Application Path");
                key.Close();
                if (p != null)
                {
                    return (string)p;
                }
            }
            return null;
        }

        private string getPathfromDLL()
        {
            Assembly a = Assembly.GetExecutingAssembly();
            if (a != null)
            {
                string dllPath = a.Location;
                DirectoryInfo path = new DirectoryInfo(dllPath);
                while (!isPathValid(path.FullName))
                {
                    if (path.Parent != null)
                    {
                        path = path.Parent;
                    }
                    else
                    {
                        return null;
                    }
                }
                return path.FullName;
            }
            return null;
        }

        private string getPathFromDefaults()
        {
            string defaultPath = Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
            if (defaultPath != null)
            {
                return Path.Combine(defaultPath, executablePath);
            }
           
            return null;
        }

        private bool isPathValid(string path)
        {
            if (path == null) return false;

            FileInfo file = new FileInfo(Path.Combine(path, executableName));
            return file.Exists;
        }

        /// <summary>
        /// Called when this DLL is registered by the regasm.exe. Mark assembly as COM Visible 
        /// and Specify this method as ComRegisterFunction. regasm calls this method, once 
        /// register is completed.
        /// </summary>
        /// <param name="key">Registry Key</param>
        [ComVisible(true), ComRegisterFunction]
        public static void RegisterClass(string key)
        {
            // Strip off HKEY_CLASSES_ROOT\ from the passed key
            StringBuilder sb = new StringBuilder(key);
            sb.Replace(@"HKEY_CLASSES_ROOT\", "");

            // Open the CLSID\{guid} key for write access
            RegistryKey regKey = Registry.ClassesRoot.OpenSubKey(sb.ToString(), true);

            // And create the 'Control' key - this allows it to show up in
            // the ActiveX control container 
            RegistryKey ctrl = regKey.CreateSubKey("Control");
            ctrl.Close();

            // Next create the CodeBase entry - needed if not strong named and GACced.
            RegistryKey inprocServer32 = regKey.OpenSubKey("InprocServer32", true);
            inprocServer32.SetValue("CodeBase", Assembly.GetExecutingAssembly().CodeBase);
            inprocServer32.Close();

            // Finally close the main key
            regKey.Close();
        }

        /// <summary>
        /// Called when this DLL is being unregistered by the regasm.exe
        /// </summary>
        /// <param name="key">Registry key.</param>
        [ComVisible(true), ComUnregisterFunction]
        public static void UnregisterClass(string key)
        {
            // Strip off HKEY_CLASSES_ROOT\ from the passed key
            StringBuilder sb = new StringBuilder(key);
            sb.Replace(@"HKEY_CLASSES_ROOT\", "");

            // Open the CLSID\{guid} key for write access
            RegistryKey regKey = Registry.ClassesRoot.OpenSubKey(sb.ToString(), true);

            // Delete the 'Control' key, but don't throw an exception if it does not exist
            regKey.DeleteSubKey("Control", false);

            // Next open up InprocServer32
            RegistryKey inprocServer32 = regKey.OpenSubKey("InprocServer32", true);

            // And delete the CodeBase value, again not throwing if missing
            inprocServer32.DeleteValue("CodeBase", false);
            inprocServer32.Close();

            // Finally close the main key
            regKey.Close();
        }

		public void Wait()
		{
			System.Threading.Thread.Sleep(100);
		}
    }
}
