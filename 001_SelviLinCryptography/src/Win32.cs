using System;
using System.Runtime.InteropServices;

namespace LargeCMS
{
    /// <summary>
    ///     Declarações das funções da CryptoAPI que as classes SafeHandle liberam (Windows apenas).
    /// </summary>
    internal static class Win32
    {
        [DllImport("advapi32.dll", SetLastError = true)]
        internal static extern bool CryptReleaseContext(IntPtr hProv, int dwFlags);

        [DllImport("crypt32.dll", SetLastError = true)]
        internal static extern bool CertCloseStore(IntPtr hCertStore, int dwFlags);

        [DllImport("crypt32.dll", SetLastError = true)]
        internal static extern bool CryptMsgClose(IntPtr hCryptMsg);

        [DllImport("crypt32.dll", SetLastError = true)]
        internal static extern bool CertFreeCertificateContext(IntPtr pCertContext);
    }   // Win32
}
