using System;
using System.IO;
using System.Security.Cryptography;
using System.Security.Cryptography.Pkcs;
using System.Security.Cryptography.X509Certificates;
using System.Security.Cryptography.Xml;

namespace LargeCMS
{
    /// <summary>
    ///     Classe que cifra e decifra mensagens CMS (PKCS#7) do tipo EnvelopedData, com o
    ///     <see cref="System.Security.Cryptography.Pkcs.EnvelopedCms"/> do framework.
    /// </summary>
    public class EnvelopedLargeCMS : IDisposable
    {
        #region Fields

        private X509Certificate2Collection _Recipients = null;

        #endregion

        #region Properties

        /// <summary>
        ///     Certificados do repositório "My" do usuário que abriram a última mensagem.
        /// </summary>
        public X509Certificate2Collection Recipients
        {
            get
            {
                return _Recipients;
            }
        }   // Recipients

        #endregion

        #region Methods

        /// <summary>
        ///     Cifra o conteúdo de inStream para os destinatários, com o algoritmo do OID dado, e
        ///     grava a mensagem codificada em outStream.
        /// </summary>
        public void EncryptAndEncode(X509Certificate2Collection recipients, string contentEncryptionOid, Stream inStream, Stream outStream)
        {
            EnvelopedCms _EnvelopedCms = null;
            byte[] _Encoded = null;

            _EnvelopedCms = new EnvelopedCms(
                                    new ContentInfo(SignedLargeCMS.ReadAll(inStream)),
                                    new AlgorithmIdentifier(new Oid(contentEncryptionOid))
                                );
            _EnvelopedCms.Encrypt(new CmsRecipientCollection(SubjectIdentifierType.IssuerAndSerialNumber, recipients));

            _Encoded = _EnvelopedCms.Encode();
            outStream.Write(_Encoded, 0, _Encoded.Length);
        }   // EncryptAndEncode

        /// <summary>
        ///     Decodifica a mensagem de inStream, decifra-a com a chave privada de um destinatário
        ///     que esteja no repositório "My" do usuário e grava o conteúdo em outStream.
        /// </summary>
        public void DecodeAndDecrypt(Stream inStream, Stream outStream)
        {
            EnvelopedCms _EnvelopedCms = new EnvelopedCms();
            X509Store _Store = null;
            byte[] _Content = null;

            _EnvelopedCms.Decode(SignedLargeCMS.ReadAll(inStream));

            _Recipients = new X509Certificate2Collection();
            _Store = new X509Store(StoreName.My, StoreLocation.CurrentUser);
            _Store.Open(OpenFlags.ReadOnly);

            try
            {
                foreach (RecipientInfo _RecipientInfo in _EnvelopedCms.RecipientInfos)
                {
                    X509IssuerSerial _IssuerSerial = (X509IssuerSerial)_RecipientInfo.RecipientIdentifier.Value;

                    foreach (X509Certificate2 _Certificate2 in _Store.Certificates)
                    {
                        if (_Certificate2.HasPrivateKey
                            && _Certificate2.SerialNumber == _IssuerSerial.SerialNumber
                            && _Certificate2.IssuerName.Name == _IssuerSerial.IssuerName)
                        {
                            _Recipients.Add(_Certificate2);
                        }
                    }
                }
            }
            finally
            {
                _Store.Close();
            }

            if (_Recipients.Count == 0)
            {
                throw new CryptographicException("The recipient's certificate with its private key was not found in the store.");
            }

            // Decrypt() with no argument does not find the key under Mono; the store certificate
            // that holds it does.
            _EnvelopedCms.Decrypt(_Recipients);

            _Content = _EnvelopedCms.ContentInfo.Content;
            outStream.Write(_Content, 0, _Content.Length);
        }   // DecodeAndDecrypt

        public void Dispose()
        {
            _Recipients = null;
        }   // Dispose

        #endregion
    }   // EnvelopedLargeCMS
}
