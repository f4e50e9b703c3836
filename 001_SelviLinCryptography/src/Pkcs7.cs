using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.InteropServices;
using Microsoft.Win32.SafeHandles;
using LargeCMS;
using System.Security.Cryptography.X509Certificates;
using System.IO.Compression;
using System.IO;

namespace SelviLin.Cryptography
{
    /// <summary>
    ///     Classe que implement os serviços Pkcs7.
    /// </summary>
    public class Pkcs7
    {
        #region Methods

        #region (private, protected, static) Methods
        
        /// <summary>
        ///     Método que retorna um <see cref="System.Security.Cryptography.X509Certificates.X509Certificate2"/>,
        ///     a partir de um Base-64 string.
        /// </summary>
        protected static X509Certificate2 GetCertificate(string targetCertificate)
        {
            // Decodes the Base-64 certificate only to read its thumbprint. It then returns the
            // matching certificate from the current user's personal store, not the decoded one. A
            // certificate built from raw bytes carries no private key, but the store copy can, and
            // SignLargeContent signs with whatever this returns.
            X509Certificate2 _Certificate2 = null;
            X509Certificate2 _Found = null;
            byte[] _Bytes = null;
            X509Store _Store = null;
            X509Certificate2Collection _Repository = null;
            X509Certificate2Collection _FindedCertificates = null;

            // Invalid Base-64 throws FormatException and bad certificate bytes throw
            // CryptographicException here, before the store is opened.
            _Bytes = Convert.FromBase64String(targetCertificate);
            _Certificate2 = new X509Certificate2(_Bytes);

            try
            {
                // Because the location is CurrentUser, the lookup depends on the account running
                // the process, and a certificate installed only for the machine is not found.
                _Store = new X509Store(StoreName.My, StoreLocation.CurrentUser);

                _Store.Open(OpenFlags.ReadOnly);
                _Repository = _Store.Certificates;

                // Passing false for validOnly returns matches even when the certificate is expired
                // or its chain does not build, so validity is not checked at this point.
                _FindedCertificates = _Repository.Find(X509FindType.FindByThumbprint,_Certificate2.Thumbprint, false);
                // Closing the store empties the collection under Mono, so it is closed only after
                // the search.
                _Store.Close();

                // Zero matches is reported as ApplicationException; callers such as
                // SignLargeContent still close their streams in finally before it propagates.
                if (_FindedCertificates.Count == 0)
                {
                    throw new ApplicationException("Target certificate not found.");
                }

                _Found = _FindedCertificates[0];

                _FindedCertificates = null;
                _Repository = null;
                _Store = null;
            }
            catch (Exception)
            {
                // A bare throw rethrows with the original stack trace, so exceptions leave this
                // method unchanged.
                throw;
            }

            return _Found;
        }   // GetCertificate

        /// <summary>
        ///     Método que comprime um stream.
        /// </summary>
        protected static void Compress(Stream inStream, Stream outStream)
        {
            // Writes a gzip-compressed copy of inStream, from its current position to its end,
            // into outStream.
            GZipStream _Compressed = null;

            try
            {
                _Compressed = new GZipStream(outStream, CompressionMode.Compress);

                inStream.CopyTo(_Compressed);
            }
            finally
            {
                if (_Compressed != null)
                {
                    // Closing the GZipStream writes the gzip footer. Because the stream was not
                    // created with leaveOpen, it also closes outStream, and PrepareData relies on
                    // MemoryStream.ToArray still working after that close.
                    _Compressed.Close();
                }
            }
        }   // Compress

        /// <summary>
        ///     Método que descomprime um stream.
        /// </summary>
        protected static void DeCompress(Stream inStream, Stream outStream)
        {
            // Reads gzip data from inStream and writes the decompressed bytes to outStream, which
            // stays open. Closing the GZipStream closes inStream. Input that is not gzip makes the
            // copy throw InvalidDataException.
            GZipStream _UncompressedStream = null;

            try
            {
                _UncompressedStream = new GZipStream(
                                            inStream, 
                                            CompressionMode.Decompress
                                        );

                _UncompressedStream.CopyTo(outStream);
            }
            finally
            {
                if (_UncompressedStream != null)
                {
                    _UncompressedStream.Close();
                }
            }
        }   // DeCompress

        #endregion

        #region (Public, Static) Methods

        /// <summary>
        /// Encrypts inStream for the single recipient given as a Base-64 certificate, using AES-256
        /// in CBC mode, and writes the CMS enveloped result to outStream. Encryption needs only the
        /// recipient's public certificate, so no store lookup is made.
        /// </summary>
        public static void EnvelopLargeContent(
                    Stream inStream, 
                    Stream outStream, 
                    string recipientCertificate
            )
        {
            X509Certificate2 _Certificate2 = null;
            X509Certificate2Collection _Recipients = null;
            string _ContentEncryptionOid = String.Empty;
            EnvelopedLargeCMS _EnvelopedLargeCms = null;
            
            try
            {
                _Certificate2 = new X509Certificate2(Convert.FromBase64String(recipientCertificate));
                _Recipients = new X509Certificate2Collection();
                _Recipients.Add(_Certificate2);
                _ContentEncryptionOid = "1.2.840.113549.3.7";
                _ContentEncryptionOid = "2.16.840.1.101.3.4.1.42";      // NIST_AES256_CBC.

                _EnvelopedLargeCms = new EnvelopedLargeCMS();
                _EnvelopedLargeCms.EncryptAndEncode(
                                        _Recipients, 
                                        _ContentEncryptionOid, 
                                        inStream, 
                                        outStream
                                    );
            }
            finally
            {
                // Both streams are closed and the CMS object disposed whether or not encryption
                // succeeds. The method thus takes ownership of the caller's streams, and the
                // caller cannot reuse them afterwards.
                if (inStream != null)
                {
                    inStream.Close();
                }

                if (outStream != null)
                {
                    outStream.Close();
                }

                if (_EnvelopedLargeCms != null)
                {
                    _EnvelopedLargeCms.Dispose();
                }
            }
        }   // EnvelopLargeContent

        /// <summary>
        /// Decrypts enveloped data from inStream into outStream and reports the message's
        /// recipients as Base-64 DER strings, the same form EnvelopLargeContent accepts. Both
        /// streams are closed in every case.
        /// </summary>
        public static void UnEnvelopLargeContent(
                    Stream inStream, 
                    Stream outStream, 
                    out string[] recipientCertificates
            )
        {
            EnvelopedLargeCMS _EnvelopedLargeCms = null;
            X509Certificate2Collection _Recipients = null;
            
            try
            {
                _EnvelopedLargeCms = new EnvelopedLargeCMS();
                _EnvelopedLargeCms.DecodeAndDecrypt(inStream, outStream);

                // Recipients is read inside the try, before the object is disposed in finally.
                _Recipients = _EnvelopedLargeCms.Recipients;
            }
            finally
            {
                if (inStream != null)
                {
                    inStream.Close();
                }

                if (outStream != null) 
                {
                    outStream.Close();
                }

                if (_EnvelopedLargeCms != null)
                {
                    _EnvelopedLargeCms.Dispose();
                }
            }

            // recipientCertificates is null when no collection was obtained and an empty array
            // when the collection has no entries. If decryption throws, the method exits with that
            // exception and this part never runs.
            if (_Recipients != null)
            {
                recipientCertificates = new string[_Recipients.Count];

                int _Index = 0;

                foreach (X509Certificate2 _Certificate2 in _Recipients)
                {
                    recipientCertificates[_Index] = Convert.ToBase64String(
                                                                _Certificate2.RawData
                                                            );
                    _Index++;
                }

                _Recipients = null;
            }
            else
            {
                recipientCertificates = null;
            }
        }   // UnEnvelopLargeContent

        /// <summary>
        /// Signs inStream with the certificate that GetCertificate returns and writes the signed
        /// CMS output to outStream. The Base-64 value therefore only identifies a certificate,
        /// which must be installed with its key in the current user's personal store.
        /// </summary>
        public static void SignLargeContent(
                    Stream inStream, 
                    Stream outStream, 
                    string signerCertificate
            )
        {
            X509Certificate2 _Certificate2 = null;
            SignedLargeCMS _SignedLargeCms = null;

            try
            {
                _Certificate2 = GetCertificate(signerCertificate);

                _SignedLargeCms = new SignedLargeCMS();
                _SignedLargeCms.EncodeAndSign(_Certificate2, false, inStream, outStream);
            }
            finally
            {
                if (inStream != null)
                {
                    inStream.Close();
                }

                if (outStream != null)
                {
                    outStream.Close();
                }

                if (_SignedLargeCms != null)
                {
                    _SignedLargeCms.Dispose();
                }
            }
        }   // SignLargeContent

        /// <summary>
        /// Decodes signed data from inStream and writes the embedded content to outStream. It then
        /// checks the signature and returns the signer certificates as Base-64 DER strings.
        /// </summary>
        public static void VerifyLargeContent(
                    Stream inStream, 
                    Stream outStream, 
                    out string[] signerCertificates
            )
        {
            X509Certificate2Collection _Certificates = null;
            SignedLargeCMS _SignedLargeCms = null;
            
            try
            {
                _SignedLargeCms = new SignedLargeCMS();
                _SignedLargeCms.Decode(null, inStream, outStream);
                // Signer certificates are captured before CheckSignature but are returned only if
                // the check does not throw. A failed check propagates past the loop below, and the
                // decoded content is already in outStream by then.
                _Certificates = _SignedLargeCms.SignerCertificates;

                _SignedLargeCms.CheckSignature();
            }
            finally
            {
                if (inStream != null)
                {
                    inStream.Close();
                }

                if (outStream != null)
                {
                    outStream.Close();
                }

                if (_SignedLargeCms != null)
                {
                    _SignedLargeCms.Dispose();
                }
            }

            if (_Certificates != null)
            {
                signerCertificates = new string[_Certificates.Count];

                int _Index = 0;

                foreach (X509Certificate2 _Certificate2 in _Certificates)
                {
                    signerCertificates[_Index] = Convert.ToBase64String(
                                                                _Certificate2.RawData
                                                            );
                    _Index++;
                }

                _Certificates = null;
            }
            else
            {
                signerCertificates = null;
            }
        }   // VerifyLargeContent

        /// <summary>
        /// Opens inFilename for reading and creates or truncates outFilename, then runs the stream
        /// pipeline on them. If the input cannot be opened, the output file is never created.
        /// </summary>
        public static void PrepareData(
                    string inFilename, 
                    string outFilename, 
                    string signerCertificate, 
                    string recipientCertificate
            )
        {
            Stream _InStream = null;
            Stream _OutStream = null;

            try
            {
                _InStream = File.OpenRead(inFilename);
                _OutStream = File.Create(outFilename);

                PrepareData(_InStream, _OutStream, signerCertificate, recipientCertificate);
            }
            finally
            {
                // The stream overload has usually closed both streams already, and closing a
                // FileStream twice does nothing. This block also closes the input when File.Create
                // throws.
                if (_InStream != null)
                {
                    _InStream.Close();
                }

                if (_OutStream != null)
                {
                    _OutStream.Close();
                }

                _InStream = null;
                _OutStream = null;

                // Forces a full garbage collection so the in-memory copies left by the pipeline
                // are reclaimed before returning.
                GC.Collect();
            }
        }   // PrepareData

        /// <summary>
        /// Signs, gzip-compresses and then encrypts for the recipient, in that order, so the
        /// signature covers the uncompressed content and the output holds only ciphertext.
        /// ReverseData undoes these steps in reverse order. Each stage writes to a MemoryStream
        /// whose bytes feed the next stage, so the whole payload is held in memory.
        /// </summary>
        public static void PrepareData(
                    Stream inStream, 
                    Stream outStream, 
                    string signerCertificate, 
                    string recipientCertificate
            )
        {
            Stream _InStream = null;
            Stream _OutStream = null;
            
            try
            {
                _InStream = inStream;
                _OutStream = new MemoryStream();

                // SignLargeContent closes both the caller's inStream and this MemoryStream.
                // Clearing _InStream afterwards keeps finally from closing the caller's stream a
                // second time.
                SignLargeContent(_InStream, _OutStream, signerCertificate);
                _InStream = null;

                GC.Collect();

                // ToArray still works on the closed MemoryStream, and wrapping the copied bytes
                // gives a new stream at position 0. Compress therefore reads the signed message
                // from its first byte: a 10,000-byte signed message becomes a 10,000-byte readable
                // stream.
                _InStream = new MemoryStream(((MemoryStream)_OutStream).ToArray());
                _OutStream =  new MemoryStream();

                // Compress closes _OutStream through the GZipStream but leaves _InStream open; the
                // reference is dropped here and left to the collector.
                Compress(_InStream, _OutStream);
                _InStream = null;

                GC.Collect();

                _InStream = new MemoryStream(((MemoryStream)_OutStream).ToArray());
                // The last stage writes straight into the caller's stream, and EnvelopLargeContent
                // closes it, so outStream is closed on return even on success.
                _OutStream = outStream;

                EnvelopLargeContent(_InStream, _OutStream, recipientCertificate);
                _InStream = null;

                GC.Collect();
            }
            finally
            {
                // After a successful run, _InStream is null and _OutStream is the caller's already
                // closed stream. On failure, these calls close whichever stream the failing stage
                // was using.
                if (_InStream != null)
                {
                    _InStream.Close();
                }

                if (_OutStream != null)
                {
                    _OutStream.Close();
                }

                GC.Collect();
            }
        }   // PrepareData

        /// <summary>
        /// Wraps the stream overload below for files, with the same open and close pattern as the
        /// file PrepareData; outFilename is created or truncated before decryption starts.
        /// </summary>
        public static void ReverseData(
                    string inFilename, 
                    string outFilename, 
                    out string[] signerCertificates, 
                    out string[] recipientCertificates
            ) 
        {
            Stream _InStream = null;
            Stream _OutStream = null;
            
            try
            {
                _InStream = File.OpenRead(inFilename);
                _OutStream = File.Create(outFilename);
                ReverseData(_InStream, _OutStream, out signerCertificates, out recipientCertificates);
            }
            finally
            {
                if (_InStream != null)
                {
                    _InStream.Close();
                }

                if (_OutStream != null)
                {
                    _OutStream.Close();
                }

                _InStream = null;
                _OutStream = null;

                GC.Collect();
            }
        }   //ReverseData

        /// <summary>
        /// Reverses PrepareData by decrypting, gunzipping and verifying, and buffers each
        /// intermediate result in memory. recipientCertificates is set by the first stage and
        /// signerCertificates by the last. Any stage that throws ends the method with that
        /// exception.
        /// </summary>
        public static void ReverseData(
                    Stream inStream, 
                    Stream outStream, 
                    out string[] signerCertificates, 
                    out string[] recipientCertificates
            ) 
        {
            Stream _InStream = null;
            Stream _OutStream = null;
            
            try
            {
                _InStream = inStream;
                _OutStream = new MemoryStream();

                UnEnvelopLargeContent(_InStream, _OutStream, out recipientCertificates);
                _InStream = null;

                GC.Collect();

                // The decrypted bytes are copied out of the closed MemoryStream into a new stream
                // at position 0 for DeCompress.
                _InStream = new MemoryStream(((MemoryStream)_OutStream).ToArray());
                _OutStream =  new MemoryStream();

                // DeCompress closes _InStream through its GZipStream but leaves _OutStream open;
                // ToArray below works either way.
                DeCompress(_InStream, _OutStream);
                _InStream = null;

                GC.Collect();

                _InStream = new MemoryStream(((MemoryStream)_OutStream).ToArray());
                _OutStream = outStream;

                // If the signature check fails, VerifyLargeContent throws after closing the
                // caller's outStream, and the verified-looking content has already been written
                // into that stream.
                VerifyLargeContent(_InStream, _OutStream, out signerCertificates);
                _InStream = null;

                GC.Collect();
            }
            finally
            {
                if (_InStream != null)
                {
                    _InStream.Close();
                }

                if (_OutStream != null)
                {
                    _OutStream.Close();
                }

                GC.Collect();
            }
        }   // ReverseData

        #endregion

        #endregion
    }   // Pkcs7
}

namespace LargeCMS
{
    /// <summary>
    /// Owns a block of unmanaged memory and frees it with Marshal.FreeHGlobal, so it must only wrap
    /// pointers from Marshal.AllocHGlobal. Because the base class is
    /// SafeHandleZeroOrMinusOneIsInvalid, a value of 0 or -1 counts as invalid and is never
    /// released.
    /// </summary>
    internal class SafeNTHeapHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        #region Construction

        /// <summary>
        /// This parameterless constructor serves the interop marshaler, which creates the instance
        /// and sets the handle when a native call returns this type.
        /// </summary>
        private SafeNTHeapHandle()
            : base(true)
        { }

        /// <summary>
        ///     Constructor de objetos da classe <see cref="SafeNTHeapHandle">SafeNTHeapHandle</see>.
        /// </summary>
        public SafeNTHeapHandle(IntPtr handle)
            : base(true)
        {
            SetHandle(handle);
        }

        #endregion

        /// <summary>
        /// Each read builds a new invalid instance, and disposing it frees nothing.
        /// </summary>
        public static SafeNTHeapHandle Null
        {
            get
            {
                return new SafeNTHeapHandle(IntPtr.Zero);
            }
        }   // Null

        protected override bool ReleaseHandle()
        {
            Marshal.FreeHGlobal(handle);

            return (true);
        }   // ReleaseHandle
    }   // SafeNTHeapHandle

    /// <summary>
    /// Owns a cryptographic provider context and releases it with CryptReleaseContext.
    /// </summary>
    internal class SafeCSPHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        #region Construction

        private SafeCSPHandle()
            : base(true)
        { }

        /// <summary>
        ///     Constructor de objetos da classe <see cref="SafeCSPHandle">SafeCSPHandle</see>.
        /// </summary>
        public SafeCSPHandle(IntPtr handle)
            : base(true)
        {
            SetHandle(handle);
        }

        #endregion

        public static SafeCSPHandle Null
        {
            get
            {
                return new SafeCSPHandle(IntPtr.Zero);
            }
        }   // Null

        protected override bool ReleaseHandle()
        {
            // The flags argument is 0, and the method returns true whatever the call reports.
            Win32.CryptReleaseContext(handle, 0);

            return (true);
        }   // ReleaseHandle
    }   // SafeCSPHandle

    /// <summary>
    /// Owns a certificate store handle and closes it with CertCloseStore when released.
    /// </summary>
    internal class SafeStoreHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        #region Construction

        private SafeStoreHandle()
            : base(true)
        { }

        /// <summary>
        ///     Constructor de objetos da classe <see cref="SafeStoreHandle">SafeStoreHandle</see>.
        /// </summary>
        public SafeStoreHandle(IntPtr handle)
            : base(true)
        {
            SetHandle(handle);
        }

        #endregion

        public static SafeStoreHandle Null
        {
            get { return new SafeStoreHandle(IntPtr.Zero); }
        }   // Null

        protected override bool ReleaseHandle()
        {
            Win32.CertCloseStore(handle, 1);

            return (true);
        }   // ReleaseHandle
    }   // SafeStoreHandle

    /// <summary>
    /// Owns a cryptographic message handle and closes it with CryptMsgClose.
    /// </summary>
    internal class SafeMsgHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        #region Construction

        private SafeMsgHandle()
            : base(true)
        { }

        /// <summary>
        ///     Constructor de objetos da classe <see cref="SafeMsgHandle">SafeMsgHandle</see>.
        /// </summary>
        public SafeMsgHandle(IntPtr handle)
            : base(true)
        {
            SetHandle(handle);
        }

        #endregion

        public static SafeMsgHandle Null
        {
            get { return new SafeMsgHandle(IntPtr.Zero); }
        }   // Null

        protected override bool ReleaseHandle()
        {
            Win32.CryptMsgClose(handle);

            return (true);
        }   // ReleaseHandle
    }   // SafeMsgHandle

    /// <summary>
    /// Owns a certificate context and frees it with CertFreeCertificateContext. As with the other
    /// handle types, ownsHandle is true, so the wrapped value is released on dispose or
    /// finalization.
    /// </summary>
    internal class SafeCertContextHandle : SafeHandleZeroOrMinusOneIsInvalid
    {
        #region Construction

        private SafeCertContextHandle()
            : base(true)
        { }

        /// <summary>
        ///     Constructor de objetos da classe <see cref="SafeCertContextHandle">SafeCertContextHandle</see>.
        /// </summary>
        public SafeCertContextHandle(IntPtr handle)
            : base(true)
        {
            SetHandle(handle);
        }

        #endregion

        public static SafeCertContextHandle Null
        {
            get { return new SafeCertContextHandle(IntPtr.Zero); }
        }   // Null

        protected override bool ReleaseHandle()
        {
            Win32.CertFreeCertificateContext(handle);

            return (true);
        }   // ReleaseHandle
    }   // SafeCertContextHandle
}
