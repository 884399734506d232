using System;
using System.IO;
using System.Threading;
using Microsoft.Win32;
using Xunit;

namespace LannoRo.Tests
{
    public class LauncherTests
    {
        // Stands in for WelnoRix.exe: a script that writes the arguments it was started with.
        private static string FakeProgram(out string argsFile)
        {
            string folder = Path.Combine(Path.GetTempPath(), "lannoro-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            argsFile = Path.Combine(folder, "args.txt");
            string exe = Path.Combine(folder, "WelnoRix.exe");
            // The script writes each argument on its own line, so ReadAllLines gives back the
            // argument list one entry per argument.
            File.WriteAllText(exe, "#!/bin/sh\nfor a in \"$@\"; do echo \"$a\"; done > \"" + argsFile + "\"\n");
            System.Diagnostics.Process.Start("chmod", "+x \"" + exe + "\"").WaitForExit();
            return folder;
        }

        [Fact]
        public void LaunchDownloadStartsTheRegisteredProgramWithTheRequest()
        {
            string argsFile;
            string folder = FakeProgram(out argsFile);
            RegistryKey key = Registry.CurrentUser.CreateSubKey(@"Software\WelnoRix Turbo");
            object previous = key.GetValue("Application Path");
            key.SetValue("Application Path", folder);
            try
            {
                // The second cookie string holds quotes and a space, so it passes only if it
                // arrives as one argument.
                foreach (string cookies in new[] { "sid=1; lang=en", "sid=1; theme=\"dark blue\"" })
                {
                    File.Delete(argsFile);
                    new Launcher().LaunchDownload("http://files.example/a b.zip", cookies);
                    // This waits up to 100 × 50 ms = 5 s for the file to appear. The extra 200 ms
                    // lets the script finish writing.
                    for (int i = 0; i < 100 && !File.Exists(argsFile); i++) Thread.Sleep(50);
                    Thread.Sleep(200);
                    Assert.Equal(new[] { "-d", "http://files.example/a b.zip", "-c", cookies }, File.ReadAllLines(argsFile));
                }
            }
            finally
            {
                // This puts back any earlier value, so the user's real setting survives the test.
                if (previous == null) key.DeleteValue("Application Path", false); else key.SetValue("Application Path", previous);
                key.Close();
            }
        }

        [Fact]
        public void RegisterAndUnregisterWriteAndRemoveTheControlKeyAndCodeBase()
        {
            // The CLSID is random, so no existing class key is touched.
            string classKey = @"CLSID\{" + Guid.NewGuid().ToString().ToUpper() + "}";
            Registry.ClassesRoot.CreateSubKey(classKey + @"\InprocServer32").Close();
            try
            {
                Launcher.RegisterClass(@"HKEY_CLASSES_ROOT\" + classKey);
                using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(classKey))
                {
                    Assert.NotNull(key.OpenSubKey("Control"));
                    Assert.Equal(typeof(Launcher).Assembly.CodeBase, key.OpenSubKey("InprocServer32").GetValue("CodeBase"));
                }

                Launcher.UnregisterClass(@"HKEY_CLASSES_ROOT\" + classKey);
                using (RegistryKey key = Registry.ClassesRoot.OpenSubKey(classKey))
                {
                    Assert.Null(key.OpenSubKey("Control"));
                    Assert.Null(key.OpenSubKey("InprocServer32").GetValue("CodeBase"));
                }
            }
            finally
            {
                Registry.ClassesRoot.DeleteSubKeyTree(classKey, false);
            }
        }
    }
}
