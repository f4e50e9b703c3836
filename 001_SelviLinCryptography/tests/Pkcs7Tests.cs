/*
 * Exercises the Pkcs7 facade end to end with the certificates that TestCertificates installs. It
 * covers signing and verifying, enveloping and opening, and preparing a file and reversing it,
 * plus the errors for tampering, keys missing from the store and certificate strings that are not
 * Base64. Each helper wraps bytes in a MemoryStream and returns the output bytes, so a test can
 * inspect or alter a message between the two halves of a round trip.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Text;
using SelviLin.Tests;
using Xunit;

namespace SelviLin.Cryptography.Tests
{
    public class Pkcs7Tests
    {
        private static byte[] Sign(byte[] content)
        {
            MemoryStream signed = new MemoryStream();
            // The signer is named by its Base64 DER certificate. The Stranger test below shows
            // that a certificate without a key in the CurrentUser My store is refused.
            Pkcs7.SignLargeContent(new MemoryStream(content), signed, TestCertificates.Signer);
            return signed.ToArray();
        }

        private static byte[] Envelop(byte[] content, string recipient)
        {
            MemoryStream enveloped = new MemoryStream();
            Pkcs7.EnvelopLargeContent(new MemoryStream(content), enveloped, recipient);
            return enveloped.ToArray();
        }

        [Fact]
        public void SignThenVerifyGivesTheContentAndTheSigner()
        {
            MemoryStream content = new MemoryStream();
            string[] signers;

            Pkcs7.VerifyLargeContent(new MemoryStream(Sign(Encoding.UTF8.GetBytes("hello"))), content, out signers);

            Assert.Equal("hello", Encoding.UTF8.GetString(content.ToArray()));
            Assert.Equal(new[] { TestCertificates.Signer }, signers);
        }

        [Fact]
        public void AlteredSignedMessageFailsVerification()
        {
            byte[] signed = Sign(Encoding.UTF8.GetBytes("hello"));
            // Swaps the first byte equal to 'h' anywhere in the encoded message for 'j'. Wherever
            // that byte falls, verification is expected to throw a CryptographicException.
            signed[Array.IndexOf(signed, (byte)'h')] = (byte)'j';
            string[] signers;

            Assert.ThrowsAny<CryptographicException>(
                () => Pkcs7.VerifyLargeContent(new MemoryStream(signed), new MemoryStream(), out signers));
        }

        [Fact]
        public void EnvelopThenUnEnvelopGivesTheContentAndTheRecipient()
        {
            byte[] enveloped = Envelop(Encoding.UTF8.GetBytes("secret"), TestCertificates.Recipient);
            MemoryStream content = new MemoryStream();
            string[] recipients;

            // Decodes the envelope with the framework's own EnvelopedCms before Pkcs7 opens it, to
            // pin the content-encryption algorithm OID that the message declares.
            EnvelopedCms cms = new EnvelopedCms();
            cms.Decode(enveloped);
            Assert.Equal("2.16.840.1.101.3.4.1.42", cms.ContentEncryptionAlgorithm.Oid.Value);

            Pkcs7.UnEnvelopLargeContent(new MemoryStream(enveloped), content, out recipients);

            Assert.Equal("secret", Encoding.UTF8.GetString(content.ToArray()));
            Assert.Equal(new[] { TestCertificates.Recipient }, recipients);
        }

        [Fact]
        public void MessageForACertificateWhoseKeyIsNotInTheStoreCannotBeOpened()
        {
            // Stranger's certificate is readable, so the envelope can be built. Its key is in no
            // store, so opening must throw.
            byte[] enveloped = Envelop(Encoding.UTF8.GetBytes("secret"), TestCertificates.Stranger);
            string[] recipients;

            Assert.ThrowsAny<CryptographicException>(
                () => Pkcs7.UnEnvelopLargeContent(new MemoryStream(enveloped), new MemoryStream(), out recipients));
        }

        [Fact]
        public void PreparedFileComesBackByteForByteWithBothCertificateLists()
        {
            string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            byte[] original = new byte[] { 0, 1, 2, 255, 254, 10, 13 };
            File.WriteAllBytes(Path.Combine(folder, "in.bin"), original);
            string[] signers;
            string[] recipients;

            Pkcs7.PrepareData(Path.Combine(folder, "in.bin"), Path.Combine(folder, "in.bin.bot"), TestCertificates.Signer, TestCertificates.Recipient);
            byte[] prepared = File.ReadAllBytes(Path.Combine(folder, "in.bin.bot"));

            // Inside the envelope lies the gzip of the signed message.
            MemoryStream compressed = new MemoryStream();
            // Only the outer envelope is removed here, so the bytes checked are the compressed
            // stream, not the original file.
            Pkcs7.UnEnvelopLargeContent(new MemoryStream(prepared), compressed, out recipients);
            Assert.Equal(new byte[] { 0x1f, 0x8b }, new[] { compressed.ToArray()[0], compressed.ToArray()[1] });

            MemoryStream content = new MemoryStream();
            Pkcs7.ReverseData(new MemoryStream(prepared), content, out signers, out recipients);

            // The sample includes 0, 255, CR and LF, so any text conversion along the way would
            // break this byte comparison.
            Assert.Equal(original, content.ToArray());
            Assert.Equal(new[] { TestCertificates.Signer }, signers);
            Assert.Equal(new[] { TestCertificates.Recipient }, recipients);
        }

        [Fact]
        public void SignerThatIsNotInTheStoreIsNotFound()
        {
            // Assert.Throws demands exactly ApplicationException, not a subclass, and the message
            // is compared verbatim.
            ApplicationException error = Assert.Throws<ApplicationException>(
                () => Pkcs7.SignLargeContent(new MemoryStream(new byte[] { 1 }), new MemoryStream(), TestCertificates.Stranger));

            Assert.Equal("Target certificate not found.", error.Message);
        }

        [Fact]
        public void CertificateThatIsNotBase64IsRefused()
        {
            // A malformed certificate string surfaces as FormatException from both signing and
            // enveloping, distinct from the not-found error above.
            Assert.Throws<FormatException>(
                () => Pkcs7.SignLargeContent(new MemoryStream(new byte[] { 1 }), new MemoryStream(), "not base64!"));
            Assert.Throws<FormatException>(
                () => Pkcs7.EnvelopLargeContent(new MemoryStream(new byte[] { 1 }), new MemoryStream(), "not base64!"));
        }
    }
}
