using System;
using System.Diagnostics;
using System.IO;

namespace SelviLin.Tests
{
    /// <summary>
    ///     The test certificates, as Base64 DER. The first use points Mono's CurrentUser stores at a
    ///     new temporary folder and puts the signer and the recipient there, each with its key; the
    ///     stranger's key is in no store.
    /// </summary>
    public static class TestCertificates
    {
        public static readonly string Folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "certificates");
        public static readonly string Signer;
        public static readonly string Recipient;
        public static readonly string Stranger;

        static TestCertificates()
        {
            string home = Path.Combine(Path.GetTempPath(), "security-tests-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(home);
            Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);

            Signer = Install("signer");
            Recipient = Install("recipient");
            Stranger = Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Folder, "stranger.cer")));
        }

        private static string Install(string name)
        {
            CertMgr("-importKey -c -p test My " + name + ".pfx");
            CertMgr("-add -c My " + name + ".cer");
            return Convert.ToBase64String(File.ReadAllBytes(Path.Combine(Folder, name + ".cer")));
        }

        private static void CertMgr(string arguments)
        {
            ProcessStartInfo start = new ProcessStartInfo("certmgr", arguments);
            start.WorkingDirectory = Folder;
            start.UseShellExecute = false;
            start.RedirectStandardOutput = true;
            using (Process process = Process.Start(start))
            {
                process.StandardOutput.ReadToEnd();
                process.WaitForExit();
                if (process.ExitCode != 0) throw new InvalidOperationException("certmgr " + arguments + " failed");
            }
        }
    }
}
