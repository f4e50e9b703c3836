using System;
using System.IO;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;

namespace LargeCMS
{
    /// <summary>
    ///     Classe que assina e verifica mensagens CMS (PKCS#7) do tipo SignedData, com o
    ///     <see cref="System.Security.Cryptography.Pkcs.SignedCms"/> do framework.
    /// </summary>
    public class SignedLargeCMS : IDisposable
    {
        #region Fields

        private SignedCms _SignedCms = null;

        #endregion

        #region Properties

        /// <summary>
        ///     Certificados dos signatários da última mensagem assinada ou decodificada.
        /// </summary>
        public X509Certificate2Collection SignerCertificates
        {
            get
            {
                X509Certificate2Collection _Certificates = new X509Certificate2Collection();

                foreach (SignerInfo _SignerInfo in _SignedCms.SignerInfos)
                {
                    if (_SignerInfo.Certificate != null)
                    {
                        _Certificates.Add(_SignerInfo.Certificate);
                    }
                }

                return _Certificates;
            }
        }   // SignerCertificates

        #endregion

        #region Methods

        /// <summary>
        ///     Assina o conteúdo de inStream com o certificado (e sua chave privada) e grava a
        ///     mensagem codificada em outStream.
        /// </summary>
        public void EncodeAndSign(X509Certificate2 signerCertificate, bool detached, Stream inStream, Stream outStream)
        {
            CmsSigner _Signer = null;
            byte[] _Encoded = null;

            _SignedCms = new SignedCms(new ContentInfo(ReadAll(inStream)), detached);

            // Only the signer's own certificate goes into the message, as with a self-signed one.
            _Signer = new CmsSigner(SubjectIdentifierType.IssuerAndSerialNumber, signerCertificate);
            _Signer.IncludeOption = X509IncludeOption.EndCertOnly;

            _SignedCms.ComputeSignature(_Signer);

            _Encoded = _SignedCms.Encode();
            outStream.Write(_Encoded, 0, _Encoded.Length);
        }   // EncodeAndSign

        /// <summary>
        ///     Decodifica a mensagem de inStream e grava o conteúdo em outStream. A assinatura só é
        ///     verificada por <see cref="CheckSignature"/>.
        /// </summary>
        public void Decode(Stream detachedContent, Stream inStream, Stream outStream)
        {
            byte[] _Content = null;

            if (detachedContent != null)
            {
                _SignedCms = new SignedCms(new ContentInfo(ReadAll(detachedContent)), true);
            }
            else
            {
                _SignedCms = new SignedCms();
            }

            _SignedCms.Decode(ReadAll(inStream));

            _Content = _SignedCms.ContentInfo.Content;
            outStream.Write(_Content, 0, _Content.Length);
        }   // Decode

        /// <summary>
        ///     Verifica as assinaturas contra o conteúdo; lança CryptographicException se alguma não
        ///     confere. A cadeia do certificado não é validada.
        /// </summary>
        public void CheckSignature()
        {
            _SignedCms.CheckSignature(true);
        }   // CheckSignature

        public void Dispose()
        {
            _SignedCms = null;
        }   // Dispose

        internal static byte[] ReadAll(Stream inStream)
        {
            MemoryStream _Buffer = new MemoryStream();

            inStream.CopyTo(_Buffer);

            return _Buffer.ToArray();
        }   // ReadAll

        #endregion
    }   // SignedLargeCMS
}
