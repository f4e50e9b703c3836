/*
 * Checks CryptographicEngine with the certificates that TestCertificates installs. It covers
 * listing store certificates, XML signing and XML encryption, and round trips that prepare a
 * binary file, an XML file or text as an XML package and then reverse it. Reversal returns a
 * ProcessingResult, whose CONTENT, METADATA, IS_CORRUPTED and REMARK the tests inspect. Failures
 * inside a well-formed package come back as a corrupted result, while input that is not a package
 * throws. Each preparation call takes three flags, which the tests treat as sign, compress and
 * encrypt, then the signer's and the recipient's Base64 certificates.
 */
using System;
using System.IO;
using System.Security.Cryptography.Xml;
using System.Text;
using System.Xml;
using SelviLin.Tests;
using Xunit;

namespace SelviLin.Utilities.Cryptographic.Tests
{
    public class CryptographicEngineTests
    {
        /// <summary>
        /// xUnit creates a new class instance for each test, so each test gets its own engine.
        /// </summary>
        private readonly CryptographicEngine engine = new CryptographicEngine();

        /// <summary>
        /// A unique folder per test keeps names like in.bin from colliding. The folders are left
        /// behind.
        /// </summary>
        private static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        private ProcessingResult Reverse(string package)
        {
            return engine.ReversePreparedBinary(Encoding.UTF8.GetBytes(package));
        }

        [Fact]
        public void ListsTheStoreCertificatesThatHaveAPrivateKey()
        {
            // Only the signer and the recipient were installed with keys, so with the first flag
            // set the list holds exactly those two, separated by semicolons. With the second flag
            // also set, the engine returns an empty string.
            string[] listed = engine.ListMyCertificates(true, false).Split(';');

            Assert.Equal(2, listed.Length);
            Assert.Contains(TestCertificates.Signer, listed);
            Assert.Contains(TestCertificates.Recipient, listed);
            Assert.Equal(string.Empty, engine.ListMyCertificates(true, true));
        }

        [Fact]
        public void SignContentAsXMLGivesAnEnvelopedSignatureWithTheSignerCertificate()
        {
            XmlDocument signed = new XmlDocument();
            signed.LoadXml(engine.SignContentAsXML("<a>hello</a>", TestCertificates.Signer));
            // Loads the Signature element back into the framework's SignedXml. This proves the
            // document verifies, that the original markup sits unchanged inside payload, and that
            // the embedded certificate is the signer's.
            SignedXml signedXml = new SignedXml(signed);
            signedXml.LoadXml((XmlElement)signed.GetElementsByTagName("Signature")[0]);

            Assert.True(signedXml.CheckSignature());
            Assert.Equal("<a>hello</a>", signed.SelectSingleNode("//payload").InnerXml);
            Assert.Equal(TestCertificates.Signer, signed.GetElementsByTagName("X509Certificate")[0].InnerText);
        }

        [Fact]
        public void EnvelopeContentAsXMLEncryptsWithAes256ForTheRecipient()
        {
            string enveloped = engine.EnvelopeContentAsXML("hello", TestCertificates.Recipient);
            XmlDocument document = new XmlDocument();
            document.LoadXml(enveloped);

            // The plaintext must appear nowhere in the output, and EncryptionMethod must name
            // AES-256-CBC by its XML Encryption URI.
            Assert.DoesNotContain("hello", enveloped);
            Assert.Equal("http://www.w3.org/2001/04/xmlenc#aes256-cbc", ((XmlElement)document.GetElementsByTagName("EncryptionMethod")[0]).GetAttribute("Algorithm"));
            Assert.Equal(TestCertificates.Recipient, document.GetElementsByTagName("X509Certificate")[0].InnerText);
        }

        [Fact]
        public void BinaryFilePreparedAsXMLFileComesBackToTheSameBytes()
        {
            string folder = NewFolder();
            byte[] original = new byte[] { 0, 1, 2, 255, 254, 10, 13 };
            File.WriteAllBytes(Path.Combine(folder, "in.bin"), original);
            // Puts a longer file at the output path first. If reversal only overwrote its start,
            // the stale trailing bytes would make the final comparison fail.
            File.WriteAllText(Path.Combine(folder, "out.bin"), "an earlier, longer output");

            Assert.Equal("success", engine.PrepareBinaryFileAsXMLFile(Path.Combine(folder, "in.bin"), Path.Combine(folder, "in.xml"), true, true, true, TestCertificates.Signer, TestCertificates.Recipient));
            // ReversePreparation reports success as 0, while PrepareBinaryFileAsXMLFile returns
            // the string success.
            Assert.Equal(0, engine.ReversePreparation(Path.Combine(folder, "in.xml"), Path.Combine(folder, "out.bin")));

            Assert.Equal(original, File.ReadAllBytes(Path.Combine(folder, "out.bin")));
        }

        [Fact]
        public void BinaryFilePreparedAsXMLStringComesBackWithItsMetadata()
        {
            string folder = NewFolder();
            byte[] original = new byte[] { 7, 0, 7 };
            File.WriteAllBytes(Path.Combine(folder, "in.bin"), original);
            File.WriteAllText(Path.Combine(folder, "in.xml"), engine.PrepareBinaryFileAsXMLString(Path.Combine(folder, "in.bin"), true, true, true, TestCertificates.Signer, TestCertificates.Recipient));

            ProcessingResult result = engine.ReversePreparedFile(Path.Combine(folder, "in.xml"));

            Assert.False(result.IS_CORRUPTED);
            Assert.Equal(original, result.CONTENT);
            Assert.Equal(TestCertificates.Signer, result.METADATA.SIGNER_CERTIFICATE);
            Assert.Equal(TestCertificates.Recipient, result.METADATA.RECIPIENT_CERTIFICATE);
            // With all three flags on, the metadata records each step and both certificates, and a
            // binary source reports its format as binary.
            Assert.True(result.METADATA.IS_SIGNED && result.METADATA.IS_COMPRESSED && result.METADATA.IS_ENVELOPED);
            Assert.Equal("binary", result.METADATA.FILE_FORMAT);
        }

        [Fact]
        public void XMLFileAndTextComeBackWithTheirFormat()
        {
            string folder = NewFolder();
            File.WriteAllText(Path.Combine(folder, "in.xml"), "<doc><a>1</a></doc>");

            ProcessingResult xml = Reverse(engine.PrepareXMLFileAsXMLString(Path.Combine(folder, "in.xml"), true, true, true, TestCertificates.Signer, TestCertificates.Recipient));
            ProcessingResult text = Reverse(engine.PrepareTextAsXMLString("plain text", true, true, true, TestCertificates.Signer, TestCertificates.Recipient));

            Assert.Equal("<doc><a>1</a></doc>", Encoding.UTF8.GetString(xml.CONTENT));
            Assert.Equal("xml", xml.METADATA.FILE_FORMAT);
            Assert.Equal("plain text", Encoding.UTF8.GetString(text.CONTENT));
            // Text prepared with all flags on reports text/xml, whereas the same call with all
            // flags off reports text.
            Assert.Equal("text/xml", text.METADATA.FILE_FORMAT);
        }

        [Fact]
        public void PackageWithSignCompressAndEncryptOffComesBackUnmarked()
        {
            string package = engine.PrepareTextAsXMLString("plain text", false, false, false, TestCertificates.Signer, TestCertificates.Recipient);

            ProcessingResult result = Reverse(package);
            // The ampersand and less-than check that unprocessed text is carried through the
            // package and restored intact.
            ProcessingResult markup = Reverse(engine.PrepareTextAsXMLString("Tom & Jerry < 3", false, false, false, TestCertificates.Signer, TestCertificates.Recipient));

            // With encryption off, no EncryptedData element is written. The signer certificate is
            // absent from the metadata even though one was passed.
            Assert.DoesNotContain("EncryptedData", package);
            Assert.Equal("plain text", Encoding.UTF8.GetString(result.CONTENT));
            Assert.Equal("Tom & Jerry < 3", Encoding.UTF8.GetString(markup.CONTENT));
            Assert.False(result.METADATA.IS_SIGNED || result.METADATA.IS_COMPRESSED || result.METADATA.IS_ENVELOPED);
            Assert.Null(result.METADATA.SIGNER_CERTIFICATE);
            Assert.Equal("text", result.METADATA.FILE_FORMAT);
        }

        [Fact]
        public void PackageWhoseSignedContentWasAlteredIsCorrupted()
        {
            XmlDocument package = new XmlDocument();
            package.LoadXml(engine.PrepareTextAsXMLString("<a>hello</a>", true, false, false, TestCertificates.Signer, TestCertificates.Recipient));
            XmlNode payload = package.SelectSingleNode("//payload");
            // The payload holds the signed document as Base64. Decoding it, changing hello to
            // jello and re-encoding keeps the package well-formed while the signature no longer
            // matches.
            string signed = Encoding.UTF8.GetString(Convert.FromBase64String(payload.InnerText));
            payload.InnerText = Convert.ToBase64String(Encoding.UTF8.GetBytes(signed.Replace("hello", "jello")));

            ProcessingResult result = Reverse(package.OuterXml);

            // A signature failure is reported through IS_CORRUPTED and REMARK rather than thrown.
            Assert.True(result.IS_CORRUPTED);
            Assert.Equal("The signature could not be verified.", result.REMARK);
        }

        [Fact]
        public void PackageForARecipientWhoseKeyIsNotInTheStoreIsCorrupted()
        {
            // Packaging for Stranger succeeds, since encryption needs only the public certificate,
            // but reversal finds no private key.
            ProcessingResult result = Reverse(engine.PrepareTextAsXMLString("hello", true, true, true, TestCertificates.Signer, TestCertificates.Stranger));

            Assert.True(result.IS_CORRUPTED);
            Assert.Equal("Unable to retrieve the decryption key.", result.REMARK);
        }

        [Fact]
        public void InputThatIsNotAPackageIsRefused()
        {
            // Well-formed XML without the package structure gives ArgumentException, and text that
            // is not XML gives XmlException from parsing.
            Assert.Throws<ArgumentException>(() => Reverse("<container><payload>x</payload></container>"));
            Assert.Throws<XmlException>(() => Reverse("not xml"));
        }
    }
}
