using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.IO.Compression;
using System.Xml;
using System.Security.Cryptography.Xml;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;

namespace SelviLin.Utilities.Cryptographic
{
    /// <summary>
    /// Holds no state other than the log writer, so one instance can serve several prepare and
    /// reverse calls in turn; every certificate argument is a Base64 string of the raw DER
    /// certificate, as produced by ListMyCertificates.
    /// </summary>
    public class CryptographicEngine
    {
        /// <summary>
        /// Created on first use by LOGGER and kept open for the life of the instance; LogException
        /// is its only user.
        /// </summary>
        private StreamWriter _sw;
        /// <summary>
        /// Opens the log file on first access, replacing any earlier file of that name, and turns
        /// on AutoFlush so each line reaches disk at once. If the file cannot be opened it returns
        /// null and leaves _sw unset, so the next access tries again.
        /// </summary>
        private StreamWriter LOGGER
        {
            get
            {
                try
                {
                    if (_sw == null)
                    {
                        _sw = new StreamWriter(@"c:\temp\selvilin.util.cryptoEngine.log");
                        _sw.AutoFlush = true;
                    }
                    return _sw;
                }
                catch
                {
                    return null;
                }
            }
        }


        #region PUBLIC MEMBERS

        /// <summary>
        /// Walks the current user's personal store and returns the matching certificates as Base64
        /// DER strings joined by ';', or an empty string when none match. Any certificate that
        /// throws while being inspected is skipped by the inner catch instead of aborting the whole
        /// listing.
        /// </summary>
        public string ListMyCertificates(bool requirePrivateKey, bool requireHardwareBased)
        {
            try
            {
                string r = string.Empty;

                X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                store.Open(OpenFlags.ReadOnly);
                foreach (X509Certificate2 cert in store.Certificates)
                {

                    try
                    {
                        bool hasPrivateKey = cert.HasPrivateKey;
                        if (requirePrivateKey && !hasPrivateKey) continue;

                        // Hardware backing is only looked up when asked for; a key that is not
                        // exposed as a CSP key counts as not hardware-based and is filtered out.
                        bool hardwareBased = requireHardwareBased && hasPrivateKey && ((cert.PrivateKey as ICspAsymmetricAlgorithm)?.CspKeyContainerInfo.HardwareDevice ?? false);
                        if (requireHardwareBased && !hardwareBased) continue;

                        string base64 = Convert.ToBase64String(cert.GetRawCertData());

                        // Each entry is written with a leading separator, so two certificates A
                        // and B build ";A;B", which the Substring below trims to "A;B".
                        r += string.Format(";{0}", base64);
                    }
                    catch { }
                }
                if (!string.IsNullOrEmpty(r)) r = r.Substring(1);
                store.Close();

                return r;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }

        }
        /// <summary>
        /// Signs content without compressing or encrypting it and returns the root element's XML,
        /// or an empty string after logging any error.
        /// </summary>
        public string SignContentAsXML(string content, string certificateBase64)
        {
            // SignAsXML never lets this label through: XML-friendly content is relabelled
            // "text/xml" and anything else becomes "text/utf8".
            string format = "n/a";

            try
            {
                XmlDocument xdr = SignAsXML(content, certificateBase64, format);
                return (xdr != null) ? xdr.DocumentElement.OuterXml : string.Empty;
            }
            catch (Exception ex)
            {
                LogException(ex);
                return string.Empty;
            }
        }
        /// <summary>
        /// Encrypts content for the recipient without any outer flags and returns the root
        /// element's XML, or an empty string after logging any error.
        /// </summary>
        public string EnvelopeContentAsXML(string content, string certificateBase64) 
        {
            try
            {
                XmlDocument xdr = EnvelopeAsXML(content, certificateBase64);
                return (xdr != null) ? xdr.DocumentElement.OuterXml : string.Empty;
            }
            catch (Exception ex)
            {
                LogException(ex);
                return string.Empty;
            }
        }

        /// <summary>
        /// Runs the full prepare pipeline on a string and returns the whole output document as
        /// text; errors are logged and rethrown, not swallowed.
        /// </summary>
        public string PrepareTextAsXMLString(
                            string content,
                            bool sign, bool compress, bool encrypt,
                            string signerCertificate, string recipientCertificate)
        {
            string r = string.Empty;

            string format_ = "text";

            try
            {
                XmlDocument xdr = PrepareAsXML(content, sign, signerCertificate, compress, encrypt, recipientCertificate, format_);
                if (xdr != null) r = xdr.OuterXml;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
            return r;
        }
        /// <summary>
        /// Reads the whole file as text and prepares it under the "xml" label, which the extractor
        /// turns back into UTF-8 bytes of the payload.
        /// </summary>
        public string PrepareXMLFileAsXMLString(
                            string filenameInput,
                            bool sign, bool compress, bool encrypt,
                            string signerCertificate, string recipientCertificate)
        {
            string r = string.Empty;

            string format_ = "xml";

            try
            {
                StreamReader sr = new StreamReader(filenameInput);
                string xml = sr.ReadToEnd();
                sr.Close();

                XmlDocument xdr = PrepareAsXML(xml, sign, signerCertificate, compress, encrypt, recipientCertificate, format_);
                if (xdr != null) r = xdr.OuterXml;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
            return r;
        }
        /// <summary>
        /// Base64-encodes the file bytes so arbitrary binary content can sit inside the XML
        /// payload; the "binary" label tells fnExtractContent to decode it back to bytes.
        /// </summary>
        public string PrepareBinaryFileAsXMLString(
                            string filenameInput,
                            bool sign, bool compress, bool encrypt,
                            string signerCertificate, string recipientCertificate)
        {
            string r = string.Empty;

            string format_ = "binary";

            try
            {
                Stream s = File.OpenRead(filenameInput);
                byte[] content = new byte[s.Length];
                s.Read(content, 0, (int)s.Length);
                s.Close();

                XmlDocument xdr = PrepareAsXML(
                                        Convert.ToBase64String(content),
                                        sign, signerCertificate, compress, encrypt, recipientCertificate, format_);
                if (xdr != null) r = xdr.OuterXml;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
            return r;
        }
        /// <summary>
        /// Same as PrepareBinaryFileAsXMLString but saves the document to filenameOutput and
        /// returns "success" once a document was produced.
        /// </summary>
        public string PrepareBinaryFileAsXMLFile(
                            string filenameInput, string filenameOutput,
                            bool sign, bool compress, bool encrypt,
                            string signerCertificate, string recipientCertificate)
        {
            string r = string.Empty;

            string format_ = "binary";

            try
            {
                Stream s = File.OpenRead(filenameInput);
                byte[] content = new byte[s.Length];
                s.Read(content, 0, (int)s.Length);
                s.Close();

                XmlDocument xdr = PrepareAsXML(
                                        Convert.ToBase64String(content),
                                        sign, signerCertificate, compress, encrypt, recipientCertificate, format_);

                if (xdr != null) xdr.Save(filenameOutput);
                if (xdr != null) r = "success";
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
            return r;
        }

        /// <summary>
        /// Chooses the payload encoding from the FileFormat value; any value other than XML, TEXT
        /// or BINARY, including UNDEFINED, is stored as Base64 under "n/a".
        /// </summary>
        protected string PrepareFileAsXmlFile(
                            string filenameInput, FileFormat format, string filenameOutput,
                            bool sign, bool compress, bool encrypt,
                            string signerCertificate, string recipientCertificate)
        {
            string r = string.Empty;

            try
            {
                Stream s = File.OpenRead(filenameInput);
                byte[] content = new byte[s.Length];
                s.Read(content, 0, (int)s.Length);
                s.Close();

                string payload = string.Empty;
                string formatLabel = string.Empty;
                // XML and TEXT are decoded as UTF-8 text; if that text is not XML-friendly,
                // PrepareAsXML or SignAsXML later re-encodes it as Base64 under "text/utf8".
                switch (format)
                {
                    case FileFormat.XML:
                        payload = Encoding.UTF8.GetString(content);
                        formatLabel = "xml";
                        break;
                    case FileFormat.TEXT:
                        payload = Encoding.UTF8.GetString(content);
                        formatLabel = "text";
                        break;
                    case FileFormat.BINARY:
                        payload = Convert.ToBase64String(content);
                        formatLabel = "binary";
                        break;
                    // The extractor's default branch Base64-decodes, so "n/a" payloads come back
                    // as the original bytes.
                    default:
                        payload = Convert.ToBase64String(content);
                        formatLabel = "n/a";
                        break;
                }

                XmlDocument xdr = PrepareAsXML(
                                           payload,
                                           sign, signerCertificate, compress, encrypt, recipientCertificate, formatLabel);

                if (xdr != null) xdr.Save(filenameOutput);
                if (xdr != null) r = "success";
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
            return r;
        }
        /// <summary>
        /// Returns 0 after writing the recovered bytes to filenameOutput. A result marked corrupted
        /// is turned into an ApplicationException carrying the remark and the inner exception, so
        /// no output file is created in that case.
        /// </summary>
        public int ReversePreparation(string filenameInput, string filenameOutput)
        {
            FileStream f = null;

            try
            {
                ProcessingResult pr = ReversePreparedFile(filenameInput);
                // REMARK is the message of the exception fnExtractContent caught, for example "The
                // signature could not be verified." when a signature check returns false.
                if (pr.IS_CORRUPTED) throw new ApplicationException(string.Format("Processing the input : FAIL. (Reason = {0}).", pr.REMARK), pr.INNER_EXCEPTION);

                byte[] content = pr.CONTENT;

                f = File.Create(filenameOutput);
                f.Write(content, 0, content.Length);
                f.Close();

                return 0;
            }
            catch (Exception ex)
            {
                if (f != null) f.Close();
                throw ex;
            }
        }
        /// <summary>
        /// Reads the whole file into memory and hands the bytes to ReversePreparedBinary; read
        /// errors propagate to the caller.
        /// </summary>
        public ProcessingResult ReversePreparedFile(string filenameInput)
        {
            try
            {
                FileStream f = File.OpenRead(filenameInput);
                byte[] content = new byte[f.Length];
                f.Read(content, 0, (int)f.Length);
                f.Close();

                return ReversePreparedBinary(content);
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Decodes the bytes as UTF-8 and parses them as XML, throwing on malformed input, then
        /// lets fnExtractContent undo the layers; later-stage failures come back inside the result
        /// instead of as exceptions.
        /// </summary>
        public ProcessingResult ReversePreparedBinary(byte[] content)
        {
            ProcessingResult r = null;

            string xml = string.Empty;

            XmlDocument xdInput;

            try
            {
                xml = Encoding.UTF8.GetString(content);
                xdInput = new XmlDocument();
                // With no resolver set, DTDs and external entities in the input are not fetched
                // while parsing.
                xdInput.XmlResolver = null;
                xdInput.LoadXml(xml);
            }
            catch
            {
                throw;
            }

            try
            {
                // Only the root element's XML is passed on, so a declaration or other nodes
                // outside the root are dropped before extraction.
                r = fnExtractContent(xdInput.DocumentElement.OuterXml);
            }
            catch
            {
                throw;
            }

            return r;
        }
        #endregion

        #region SERVICE
        /// <summary>
        /// Checks the first element named Signature anywhere in the document against the public key
        /// carried in its own KeyInfo, since CheckSignature is called without a key. Returns false
        /// on a digest or signature mismatch and throws if the document has no Signature element.
        /// </summary>
        protected bool VerifySignatureXML(string content)
        {
            try
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(content);

                SignedXml signedXml = new SignedXml(doc);
                XmlElement nodeSignature = (doc.GetElementsByTagName("Signature")[0] as XmlElement);

                signedXml.LoadXml(nodeSignature);

                return signedXml.CheckSignature();
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Returns the inner text of the first X509Certificate element, which SignXML fills with
        /// the signer's Base64 DER certificate, or an empty string when there is none. Malformed
        /// XML throws, because the first LoadXml sits outside the try.
        /// </summary>
        protected string fnGetSignerCertificateAsBase64(string content)
        {
            string r = string.Empty;

            XmlDocument xdc = new XmlDocument();
            xdc.LoadXml(content);

            try
            {
                xdc.LoadXml(content);

                r = xdc.GetElementsByTagName("X509Certificate")[0].InnerXml;

            }
            catch { }

            return r;
        }
        /// <summary>
        /// Wraps the content in a container element, signs the whole document with the
        /// certificate's private key and appends the Signature as the container's last child.
        /// contentXMLFriendly is inserted verbatim, so it must parse as a fragment inside an
        /// element; callers check this with a wrapper element first.
        /// </summary>
        protected XmlDocument SignXML(string contentXMLFriendly, string signerCertificate, string format)
        {
            string format_ = string.Empty;

            format_ = (!string.IsNullOrEmpty(format)) ? format : "n/a";

            XmlDocument xd = new XmlDocument();
            string content = string.Empty;
            try
            {
                // Produces for example <container sign='true'
                // format='binary'><payload>...</payload></container>, the inner container shape
                // that fnExtractContent reads back.
                content = string.Format(@"<container sign='true' format='{1}'><payload>{0}</payload></container>", contentXMLFriendly, format_);
                xd.LoadXml(content);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
            try
            {
                SignedXml signedXml = new SignedXml(xd);

                Reference reference = new Reference();
                // An empty URI references the whole document, so the payload and the container's
                // attributes are covered by the digest.
                reference.Uri = string.Empty;

                // The enveloped transform leaves the Signature element out of the digest, which is
                // why appending it to the signed container afterwards keeps the signature valid.
                XmlDsigEnvelopedSignatureTransform env = new XmlDsigEnvelopedSignatureTransform();
                reference.AddTransform(env);
                signedXml.AddReference(reference);

                // The store copy is looked up by thumbprint because it is the one that carries the
                // private key. When the certificate is not in the store the lookup returns null
                // and the next line throws, which is logged and rethrown.
                X509Certificate2 certificate = SelectFromStoreByBase64(signerCertificate);
                AsymmetricAlgorithm key = certificate.PrivateKey;


                signedXml.SigningKey = key;

                KeyInfo keyInfo = new KeyInfo();
                // Embedding the raw certificate lets VerifySignatureXML check the signature and
                // fnGetSignerCertificateAsBase64 report the signer without any other input.
                KeyInfoX509Data keyData = new KeyInfoX509Data(certificate.RawData);
                keyInfo.AddClause(keyData);

                signedXml.KeyInfo = keyInfo;



                signedXml.ComputeSignature();

                XmlElement xdr = signedXml.GetXml();
                xd.DocumentElement.AppendChild(xd.ImportNode(xdr, true));

                if (xd.FirstChild is XmlDeclaration) xd.RemoveChild(xd.FirstChild);

                return xd;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Base64-encodes the bytes so any binary content is XML-friendly, labelling it "binary"
        /// unless the caller gives another format.
        /// </summary>
        protected XmlDocument SignAsXML(byte[] content, string signerCertificate, string format)
        {
            string format_ = string.Empty;

            format_ = (!string.IsNullOrEmpty(format)) ? format : "binary";

            try
            {
                return SignXML(Convert.ToBase64String(content), signerCertificate, format_);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Picks the encoding by testing whether the content parses inside a wrapper element. Plain
        /// text such as "hello" parses, so it is signed as is under "text/xml"; text such as
        /// "a&lt;b" or "x &amp; y" fails and is signed as Base64 of its UTF-8 bytes under
        /// "text/utf8".
        /// </summary>
        protected XmlDocument SignAsXML(string content, string signerCertificate, string format)
        {
            bool isXML = false;

            string format_ = string.Empty;

            format_ = (!string.IsNullOrEmpty(format)) ? format : "text";

            try
            {
                // A parse failure here only decides the branch; a leading XML declaration also
                // fails this test, because a declaration may not appear inside an element.
                try
                {
                    XmlDocument xd1 = new XmlDocument();
                    xd1.LoadXml(string.Format("<c>{0}</c>", content));
                    isXML = true;
                }
                catch { }

                XmlDocument r;
                if (!isXML)
                {
                    r = SignAsXML(Encoding.UTF8.GetBytes(content), signerCertificate, "text/utf8");
                }
                else
                {
                    // Only the "xml" and "binary" labels survive, so a caller's "text" or "n/a"
                    // becomes "text/xml"; fnExtractContent treats all three as UTF-8 text.
                    if (format_ != "xml" && format_ != "binary") format_ = "text/xml";
                    r = SignXML(content, signerCertificate, format_);
                }

                return r;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Removes the caller's XML declaration, which changes the passed-in document, because the
        /// declaration cannot sit inside the payload element.
        /// </summary>
        protected XmlDocument SignAsXML(XmlDocument xdContent, string signerCertificate, string format)
        {
            string format_ = (!string.IsNullOrEmpty(format)) ? format : "xml";

            if (xdContent == null) throw new ApplicationException("Could not sign an empty XML.");

            try
            {
                if (xdContent.FirstChild is XmlDeclaration) xdContent.RemoveChild(xdContent.FirstChild);
                return SignXML(xdContent.OuterXml, signerCertificate, format_);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gzips the whole array in memory and returns the compressed bytes.
        /// </summary>
        protected byte[] Compress(byte[] content)
        {
            try
            {
                Stream s = new MemoryStream(content);
                MemoryStream r = new MemoryStream();

                GZipStream gzs = new GZipStream(r, CompressionMode.Compress);
                s.CopyTo(gzs);
                // Closing the gzip stream writes the final block and trailer into r; ToArray still
                // works on the closed MemoryStream.
                gzs.Close();

                return r.ToArray();
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Inflates a gzip byte array read to its end and throws when the input is not valid gzip
        /// data.
        /// </summary>
        protected byte[] DeCompress(byte[] content)
        {
            try
            {
                Stream s = new MemoryStream(content);
                MemoryStream r = new MemoryStream();
                GZipStream gzs = new GZipStream(s, CompressionMode.Decompress);
                gzs.CopyTo(r);

                return r.ToArray();
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Decrypts every EncryptedData element in place, so the original payload element, which
        /// EnvelopeXML encrypted whole, reappears in the returned document. If the recipient
        /// certificate is not in the store or has no private key, no key-name mapping is added and
        /// DecryptDocument throws.
        /// </summary>
        protected XmlDocument UnEnvelopeXML(string content)
        {
            try
            {
                XmlDocument xmlDoc = new XmlDocument();
                xmlDoc.LoadXml(content);

                EncryptedXml encXml = new EncryptedXml(xmlDoc);
                // Under Mono, EncryptedXml's own search of the "My" store reads the certificates
                // after closing the store and finds none. The recipient's key is taken from the
                // store here instead, under a key name put ahead of the package's certificate.
                X509Certificate2 recipient = SelectFromStoreByBase64(fnGetRecipientCertificateAsBase64(content));
                // The first X509Data sits in the EncryptedKey's KeyInfo, so the KeyName is added
                // next to the certificate that names the recipient.
                xmlDoc.GetElementsByTagName("X509Data")[0].ParentNode.PrependChild(xmlDoc.CreateElement("KeyName", SignedXml.XmlDsigNamespaceUrl)).InnerText = "recipient";
                if (recipient != null && recipient.HasPrivateKey) encXml.AddKeyNameMapping("recipient", recipient.PrivateKey);
                // Mono's CryptoConfig does not know the XML-Enc name of AES-256-CBC.
                CryptoConfig.AddAlgorithm(typeof(RijndaelManaged), EncryptedXml.XmlEncAES256Url);
                // The algorithm registration above is process-wide and is repeated on every call.
                encXml.DecryptDocument();

                return xmlDoc;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Returns the first X509Certificate text in the document, which in an envelope is the
        /// recipient certificate EnvelopeXML put in the EncryptedKey, or an empty string on any
        /// error.
        /// </summary>
        protected string fnGetRecipientCertificateAsBase64(string content)
        {
            string r = string.Empty;

            XmlDocument xdc = new XmlDocument();

            try
            {
                xdc.LoadXml(content);

                // Only the first match is taken; an envelope has no signature at this level,
                // because the signed container sits inside the encrypted payload.
                r = xdc.GetElementsByTagName("X509Certificate")[0].InnerXml;

            }
            catch { }

            return r;
        }
        /// <summary>
        /// Hybrid encryption: the payload element is encrypted with a fresh AES-256 session key,
        /// the session key is encrypted with the recipient's RSA public key, and the result
        /// replaces the payload inside &lt;container encrypt='true'&gt;. Only the public
        /// certificate is needed here, so the recipient need not be in the local store.
        /// </summary>
        protected XmlDocument EnvelopeXML(string contentXMLFriendly, string recipientCertificate)
        {
            string EncryptedDataXMLType = "http://www.w3.org/2001/04/xmlenc#Element";
            string EncryptedDataMethod = "http://www.w3.org/2001/04/xmlenc#aes256-cbc"; // AES-256 CBC
            string EncryptedKeyMethod = "http://www.w3.org/2001/04/xmlenc#rsa-1_5"; // RSA Encryption Version 1.5
            string EncryptedXMLIdType = "encrypted-data";

            byte[] x509CertificateRaw;
            X509Certificate2 x509Certificate;

            try
            {
                x509CertificateRaw = Convert.FromBase64String(recipientCertificate);
                x509Certificate = new X509Certificate2(x509CertificateRaw);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }

            try
            {
                RSACryptoServiceProvider publicKey = (x509Certificate.PublicKey.Key as RSACryptoServiceProvider);
                XmlDocument xd = new XmlDocument();
                //Create the XML File
                string content = string.Format(@"<container encrypt='true'><payload>{0}</payload></container>", contentXMLFriendly);
                // Keeping whitespace means the payload text is encrypted exactly as written.
                xd.PreserveWhitespace = true;
                xd.LoadXml(content);

                XmlElement element = (xd.GetElementsByTagName("payload")[0] as XmlElement);
                if (element == null) throw new ApplicationException("Invalid structure. Element 'payload' was missing.");

                //Encrypt the "Payload" element with a randomly generated AES-256 Key which i'll encrypt afterwards...

                SymmetricAlgorithm sessionKey = new RijndaelManaged();
                // Setting the size drops any existing key, and a random 256-bit key is generated
                // when Key is first read; the default CBC mode matches the method declared below.
                sessionKey.KeySize = 256;

                //Encrypt the AES-256 Key with a public RSA Key
                byte[] encryptedSessionKeyBag = EncryptedXml.EncryptKey(sessionKey.Key, publicKey, false);

                // Just encrypt the "Payload" element
                byte[] encryptedContentBag = new EncryptedXml().EncryptData(element, sessionKey, false);

                //Create a new EncryptedData object
                EncryptedData encData = new EncryptedData();
                encData.Type = EncryptedDataXMLType;
                encData.Id = EncryptedXMLIdType;

                //Set the encryption method that was used to encrypt CipherData. In this case, that is AES-256 CBC.
                encData.EncryptionMethod = new EncryptionMethod(EncryptedDataMethod);

                //Create a new EncryptedKey that will contain the random session key  
                EncryptedKey encKey = new EncryptedKey();

                //Set the encrypted session key
                encKey.CipherData = new CipherData(encryptedSessionKeyBag);

                //Set the encryption method used
                encKey.EncryptionMethod = new EncryptionMethod(EncryptedKeyMethod);

                //Create a data reference pointing to the Id of the EncryptedData object to which this EncryptedKey relates
                //set through the Uri property
                DataReference dataReference = new DataReference();
                dataReference.Uri = "#" + EncryptedXMLIdType;

                //Add the DataReference to our EncryptedKey
                encKey.AddReference(dataReference);

                //Create a KeyInfo using the recipient's certificate
                KeyInfoX509Data keyInfoX509Data = new KeyInfoX509Data(x509CertificateRaw);

                //and add it to the KeyInfo of the EncryptedKey                
                encKey.KeyInfo.AddClause(keyInfoX509Data);

                //Create a KeyInfoEncrypted to add it to the KeyInfo of the EncryptedData Element
                KeyInfoEncryptedKey keyInfo_EncryptedKey = new KeyInfoEncryptedKey(encKey);  //containing the EncryptedKey we previously created

                //Add the EncryptedKey to the EncryptedData KeyInfo                
                encData.KeyInfo.AddClause(keyInfo_EncryptedKey);

                // The ciphertext comes from encrypting the whole payload element rather than its
                // content, which is why decryption restores a <payload> element that fnGetPayload
                // can find.
                encData.CipherData.CipherValue = encryptedContentBag;


                //Replace the Payload element with the EncryptedData element that contains the Encrypted Payload content
                EncryptedXml.ReplaceElement(element, encData, false);

                return xd;

            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Base64-encodes the bytes before enveloping; PrepareAsXML always comes through here, so
        /// an outer payload is always Base64 text.
        /// </summary>
        protected XmlDocument EnvelopeAsXML(byte[] content, string recipientCertificate)
        {
            try
            {
                return EnvelopeXML(Convert.ToBase64String(content), recipientCertificate);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// XML-friendly content is enveloped verbatim, anything else as Base64 of its UTF-8 bytes,
        /// using the same wrapper-element test as SignAsXML; unlike SignAsXML, no format label
        /// records which path was taken.
        /// </summary>
        protected XmlDocument EnvelopeAsXML(string content, string recipientCertificate)
        {
            bool isXML = false;

            try
            {
                try
                {
                    XmlDocument xd1 = new XmlDocument();
                    xd1.LoadXml(string.Format("<c>{0}</c>", content));
                    isXML = true;
                }
                catch { }

                // A content of "a<b" fails the test and is sent as the Base64 text "YTxi".
                return (isXML) ? EnvelopeXML(content, recipientCertificate) : EnvelopeAsXML(Encoding.UTF8.GetBytes(content), recipientCertificate);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Strips the declaration from the caller's document, changing it, so its XML can be placed
        /// inside the payload element.
        /// </summary>
        protected XmlDocument EnvelopeAsXML(XmlDocument xdContent, string recipientCertificate)
        {
            if (xdContent == null) throw new ApplicationException("Could not envelope an empty XML.");

            try
            {
                if (xdContent.FirstChild is XmlDeclaration) xdContent.RemoveChild(xdContent.FirstChild);
                return EnvelopeXML(xdContent.OuterXml, recipientCertificate);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Parses the Base64 certificate only to learn its thumbprint, then returns the store's own
        /// copy, which can carry a private key. Returns null for an empty argument or when no store
        /// certificate matches; invalid Base64 or certificate data throws after logging.
        /// </summary>
        protected X509Certificate2 SelectFromStoreByBase64(string certificateBase64)
        {
            X509Certificate2 certificate = null;

            if (string.IsNullOrEmpty(certificateBase64)) return certificate;

            try
            {
                X509Certificate2 c = new X509Certificate2(Convert.FromBase64String(certificateBase64));

                return SelectFromStoreByThumbprint(c.Thumbprint);
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Returns the first certificate in the current user's personal store whose thumbprint
        /// string equals the argument, or null.
        /// </summary>
        protected X509Certificate2 SelectFromStoreByThumbprint(string thumbprint)
        {
            X509Certificate2 certificate = null;
            X509Certificate2 r = null;

            if (string.IsNullOrEmpty(thumbprint)) return certificate;
            try
            {
                X509Store store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
                store.Open(OpenFlags.ReadOnly);
                foreach (X509Certificate2 i in store.Certificates)
                {
                    // Ordinal, case-sensitive comparison, so the thumbprint must be in the same
                    // uppercase hex form that X509Certificate2.Thumbprint produces.
                    if (i.Thumbprint == thumbprint)
                    {
                        r = i;
                        break;
                    }
                }
                return r;
            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }
        }
        #endregion
        #region INTERNAL SERVICE
        /// <summary>
        /// Writes a UTC timestamp and message line, then the full exception text with every line
        /// tab-indented between two rule lines. All logging failures, including a null LOGGER, are
        /// swallowed so they never hide the exception being handled.
        /// </summary>
        private void LogException(Exception ex)
        {
            try
            {
                if (ex != null)
                {
                    LOGGER.WriteLine("{0:yyyy/MM/dd HH:mm:ss.fff} (UTC) - {1}", DateTime.UtcNow, ex.Message);
                    LOGGER.WriteLine(@"================================     DETAIL     ================================");
                    LOGGER.WriteLine("\t{0}", ex.ToString().Replace(Environment.NewLine, Environment.NewLine + "\t"));
                    LOGGER.WriteLine(@"================================================================================");
                }
                LOGGER.Flush();
            }
            catch { }
        }

        /// <summary>
        /// Builds the complete output document in three layers: an inner container (signed or
        /// plain), an optional gzip of its UTF-8 bytes, and an outer container (encrypted or
        /// Base64). The outer root ends up with encrypt, compress and sign attributes;
        /// fnExtractContent requires all three. Signing with signerCertificate, or encrypting with
        /// recipientCertificate, fails when the certificate is missing or unusable.
        /// </summary>
        protected XmlDocument PrepareAsXML(
                                   string content,
                                   bool sign, string signerCertificate,
                                   bool compress,
                                   bool encrypt, string recipientCertificate,
                                   string format)
        {
            string content_ = string.Empty;
            string format_ = string.Empty;

            content_ = content;
            format_ = (!string.IsNullOrEmpty(format)) ? format : "n/a";

            try
            {
                // Unsigned content that is not XML-friendly goes in as UTF-8 Base64, as SignAsXML does.
                if (!sign)
                {
                    // Mirrors SignAsXML's test so unsigned text like "a<b" is stored as Base64
                    // "YTxi" under "text/utf8", which fnExtractContent decodes through its default
                    // branch.
                    try
                    {
                        new XmlDocument().LoadXml(string.Format("<c>{0}</c>", content_));
                    }
                    catch
                    {
                        content_ = Convert.ToBase64String(Encoding.UTF8.GetBytes(content_));
                        format_ = "text/utf8";
                    }
                }

                // Either path yields one inner container string, for example <container
                // sign='false' format='text/utf8'><payload>YTxi</payload></container>, and its
                // UTF-8 bytes become the input to compression.
                byte[] uncompressedContent = System.Text.Encoding.UTF8.GetBytes((!sign)
                                                        ? string.Format(@"<container sign='false' format='{1}'><payload>{0}</payload></container>", content_, format_)
                                                        : SignAsXML(content_, signerCertificate, format_).OuterXml);

                // Compression works on the inner container's bytes, so the signature is checked
                // only after decompression on the way back.
                byte[] finalBinaryContent = (!compress) ? uncompressedContent : Compress(uncompressedContent);
                XmlDocument xd = null;
                if (encrypt)
                {
                    xd = EnvelopeAsXML(finalBinaryContent, recipientCertificate);
                }
                else
                {


                    string containerXml = string.Empty;
                    XmlDocument xnotenc = new XmlDocument();
                    // Without encryption the inner container bytes, gzipped or not, are carried as
                    // Base64 text, so the outer document is always well-formed regardless of what
                    // the inner layer holds.
                    containerXml = string.Format(@"<container encrypt='false'><payload>{0}</payload></container>", Convert.ToBase64String(finalBinaryContent));
                    xnotenc.LoadXml(containerXml);

                    xd = xnotenc;
                }


                // Neither outer form carries compress or sign yet, so both are normally appended
                // here; the update branches only matter if an outer root already has them.
                XmlElement xde = xd.DocumentElement;

                string compressName = "compress";
                string compressValue = compress.ToString().ToLower();

                if (xde.Attributes[compressName] != null)
                {
                    xde.Attributes[compressName].Value = compressValue;
                }
                else
                {
                    XmlAttribute xa = xd.CreateAttribute(compressName);
                    xa.Value = compressValue;
                    xde.Attributes.Append(xa);
                }

                string signName = "sign";
                string signValue = sign.ToString().ToLower();

                if (xde.Attributes[signName] != null)
                {
                    xde.Attributes[signName].Value = signValue;
                }
                else
                {
                    XmlAttribute xa = xd.CreateAttribute(signName);
                    xa.Value = signValue;
                    xde.Attributes.Append(xa);
                }


                return xd;

            }
            catch (Exception ex)
            {
                LogException(ex);
                throw;
            }


        }
        /// <summary>
        /// Undoes PrepareAsXML: decrypt when encrypt is true, Base64-decode the outer payload,
        /// gunzip when compress is true, parse the inner container, verify its signature when sign
        /// is true, and decode the inner payload by its format label. Missing or unparsable outer
        /// flags throw ArgumentException; any later failure is returned as a corrupted result with
        /// the exception attached.
        /// </summary>
        protected ProcessingResult fnExtractContent(string content)
        {
            XmlDocument xdRaw;
            bool isEnveloped = false;
            bool isCompressed = false;
            bool isSigned = false;
            try
            {
                xdRaw = new XmlDocument();
                xdRaw.XmlResolver = null;
                xdRaw.LoadXml(content);
                // bool.Parse accepts "true" and "false" in any letter case; a missing attribute
                // throws a NullReferenceException, which becomes the ArgumentException below.
                isEnveloped = bool.Parse(xdRaw.DocumentElement.Attributes["encrypt"].Value);
                isCompressed = bool.Parse(xdRaw.DocumentElement.Attributes["compress"].Value);
                isSigned = bool.Parse(xdRaw.DocumentElement.Attributes["sign"].Value);
            }
            catch (Exception ex)
            {
                throw new ArgumentException("Invalid Content", "content", ex);
            }

            // Metadata starts all false, so a result shows only the layers that were actually
            // undone before any failure.
            ProcessingResult rst = new ProcessingResult();
            rst.IS_CORRUPTED = false;
            rst.REMARK = string.Empty;


            ProcessingMetadata md = new ProcessingMetadata();
            md.IS_ENVELOPED = false;
            md.IS_COMPRESSED = false;
            md.IS_SIGNED = false;

            rst.METADATA = md;

            try
            {
                XmlDocument xd;
                // The recipient certificate is read from the encrypted form, because decryption
                // removes the EncryptedKey that carries it.
                if (isEnveloped)
                {
                    string subContent = xdRaw.DocumentElement.OuterXml;
                    xd = UnEnvelopeXML(subContent);
                    md.RECIPIENT_CERTIFICATE = fnGetRecipientCertificateAsBase64(subContent);
                    md.IS_ENVELOPED = true;
                }
                else xd = xdRaw;

                // Reads the first payload element in document order; an absent payload yields an
                // empty string and so an empty byte array.
                byte[] contentRaw = System.Convert.FromBase64String(fnGetPayload(xd));

                byte[] decompressedContentRaw;
                if (isCompressed)
                {
                    decompressedContentRaw = DeCompress(contentRaw);
                    md.IS_COMPRESSED = true;
                }
                else decompressedContentRaw = contentRaw;


                string xml = System.Text.Encoding.UTF8.GetString(decompressedContentRaw);
                string subXML = string.Empty;
                XmlDocument xdContainer = new XmlDocument();
                xdContainer.XmlResolver = null;
                xdContainer.LoadXml(xml);
                bool xsigned = bool.Parse(xdContainer.DocumentElement.Attributes["sign"].Value);
                string format = xdContainer.DocumentElement.Attributes["format"].Value;

                md.FILE_FORMAT = format;

                // The outer sign flag, not the inner container's own sign attribute, decides
                // whether verification runs; a false check throws and marks the result corrupted.
                if (isSigned)
                {
                    subXML = xdContainer.DocumentElement.OuterXml;
                    if (!VerifySignatureXML(subXML)) throw new ApplicationException("The signature could not be verified.");
                    md.SIGNER_CERTIFICATE = fnGetSignerCertificateAsBase64(subXML);
                    md.IS_SIGNED = true;
                }

                string payload = fnGetPayload(xdContainer);

                byte[] contentFinal;
                // "binary" and any unlisted label such as "text/utf8" or "n/a" are Base64-decoded;
                // "text", "text/xml" and "xml" return the UTF-8 bytes of the payload's inner XML.
                switch (format)
                {
                    case "binary":
                        contentFinal = System.Convert.FromBase64String(payload);
                        break;
                    case "text":
                        contentFinal = System.Text.Encoding.UTF8.GetBytes(payload);
                        break;
                    case "text/xml":
                        contentFinal = System.Text.Encoding.UTF8.GetBytes(payload);
                        break;
                    case "xml":
                        contentFinal = System.Text.Encoding.UTF8.GetBytes(payload);
                        break;


                    default:
                        contentFinal = System.Convert.FromBase64String(payload);
                        break;
                }

                rst.CONTENT = contentFinal;
            }
            catch (Exception ex)
            {
                rst.IS_CORRUPTED = true;
                rst.REMARK = ex.Message;
                rst.INNER_EXCEPTION = ex;
            }

            return rst;
        }

        /// <summary>
        /// Input kinds for PrepareFileAsXmlFile; the values are powers of two but carry no flags
        /// attribute, and any combination falls to the Base64 "n/a" branch there.
        /// </summary>
        public enum FileFormat
        {
            UNDEFINED = 0, XML = 1, TEXT = 2, BINARY = 4
        }

        /// <summary>
        /// Returns the inner XML of the first payload element anywhere in the document, or an empty
        /// string when there is none.
        /// </summary>
        protected string fnGetPayload(XmlDocument xd)
        {
            try
            {
                return xd.SelectSingleNode("//payload").InnerXml;
            }
            catch
            {
                return string.Empty;
            }
        }


        #endregion








    }

    /// <summary>
    /// Describes which layers fnExtractContent removed and the certificates and format label it
    /// found on the way.
    /// </summary>
    public class ProcessingMetadata
    {
        /// <summary>
        /// Base64 DER certificate from the signature's KeyInfo; set only when the signature was
        /// checked successfully.
        /// </summary>
        public string SIGNER_CERTIFICATE;
        /// <summary>
        /// Base64 DER certificate from the envelope's EncryptedKey; set only after decryption
        /// succeeded.
        /// </summary>
        public string RECIPIENT_CERTIFICATE;
        public bool IS_ENVELOPED;
        public bool IS_COMPRESSED;
        public bool IS_SIGNED;

        /// <summary>
        /// Format label of the inner container, such as "binary", "xml" or "text/utf8".
        /// </summary>
        public string FILE_FORMAT;

        public ProcessingMetadata()
        {

        }

        /// <summary>
        /// Field-by-field copy of another metadata object; source must not be null.
        /// </summary>
        public ProcessingMetadata(ProcessingMetadata source)
        {
            this.SIGNER_CERTIFICATE = source.SIGNER_CERTIFICATE;
            this.RECIPIENT_CERTIFICATE = source.RECIPIENT_CERTIFICATE;
            this.IS_ENVELOPED = source.IS_ENVELOPED;
            this.IS_COMPRESSED = source.IS_COMPRESSED;
            this.IS_SIGNED = source.IS_SIGNED;
            this.FILE_FORMAT = source.FILE_FORMAT;
        }

    }

    /// <summary>
    /// Outcome of extraction: the recovered bytes plus metadata, or a corrupted flag with the
    /// reason.
    /// </summary>
    public class ProcessingResult
    {
        public ProcessingMetadata METADATA;
        /// <summary>
        /// Assigned as the last step of extraction, so it stays null whenever IS_CORRUPTED is true.
        /// </summary>
        public byte[] CONTENT;
        /// <summary>
        /// True when decryption, decoding, decompression, parsing or signature checking failed
        /// after the outer flags were read.
        /// </summary>
        public bool IS_CORRUPTED;
        public string REMARK;
        public Exception INNER_EXCEPTION;

        public ProcessingResult()
        {

        }

        /// <summary>
        /// Copies references, so the copy shares METADATA and the CONTENT array with source; source
        /// must not be null.
        /// </summary>
        public ProcessingResult(ProcessingResult source)
        {
            this.METADATA = source.METADATA;
            this.CONTENT = source.CONTENT;
            this.IS_CORRUPTED = source.IS_CORRUPTED;
            this.REMARK = source.REMARK;
            this.INNER_EXCEPTION = source.INNER_EXCEPTION;
        }
    }
}
