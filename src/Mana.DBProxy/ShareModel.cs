/*
 * Provides a generic pair of values and a DES wrapper for text. The wrapper encrypts the text
 * given at construction, or decrypts a Base64 ciphertext. KeyBase64 and IVBase64 must be set
 * before either call, because each call builds a fresh DES instance from them.
 */
using System;
using System.IO;
using System.Security.Cryptography;
using System.Text;

namespace Mana.ShareModel
{
    /// <summary>
    /// 两个参数的组合。
    /// </summary>
    public class TwoParameter<T1, T2>
    {
        public T1 mValue1;
        public T2 mValue2;

        public TwoParameter(T1 pValue1, T2 pValue2)
        {
            mValue1 = pValue1;
            mValue2 = pValue2;
        }
    }
}

namespace Mana.Encrypt
{
    /// <summary>
    /// 对称加密：文本以UTF-8加密，密文、密钥和IV均为Base64文本。
    /// </summary>
    public class MESymmetric
    {
        public enum MEEncryptionType
        {
            Des
        }

        private readonly string _Text;

        public string KeyBase64 { get; set; }
        public string IVBase64 { get; set; }

        /// <summary>
        /// Des is the only kind.
        /// </summary>
        public MESymmetric(MEEncryptionType pType)
        {
        }

        /// <summary>
        /// Both constructors ignore pType. The one-argument form leaves _Text null, which Encrypt
        /// treats as empty text.
        /// </summary>
        public MESymmetric(MEEncryptionType pType, string pText)
            : this(pType)
        {
            _Text = pText;
        }

        private SymmetricAlgorithm createAlgorithm()
        {
            SymmetricAlgorithm lAlgorithm = DES.Create();
            // DES needs an 8-byte key and an 8-byte IV; other lengths throw a
            // CryptographicException here. A null string throws in FromBase64String.
            lAlgorithm.Key = Convert.FromBase64String(KeyBase64);
            lAlgorithm.IV = Convert.FromBase64String(IVBase64);
            return lAlgorithm;
        }

        /// <summary>
        /// 加密构造时给出的文本。
        /// </summary>
        public string Encrypt()
        {
            using (SymmetricAlgorithm lAlgorithm = createAlgorithm())
            using (ICryptoTransform lTransform = lAlgorithm.CreateEncryptor())
            {
                // With .NET's default CBC mode and PKCS7 padding, output is rounded up to whole
                // 8-byte blocks. Example: 5 bytes of text give 8 bytes, or 12 Base64 characters,
                // and empty text gives one full padding block.
                byte[] lData = Encoding.UTF8.GetBytes(_Text ?? "");
                return Convert.ToBase64String(lTransform.TransformFinalBlock(lData, 0, lData.Length));
            }
        }

        /// <summary>
        /// 解密Base64密文；非Base64的密文、密钥或IV发生FormatException。
        /// </summary>
        public string Decrypt(string pText)
        {
            using (SymmetricAlgorithm lAlgorithm = createAlgorithm())
            using (ICryptoTransform lTransform = lAlgorithm.CreateDecryptor())
            {
                byte[] lData = Convert.FromBase64String(pText);
                // A key or IV different from the one used to encrypt usually fails the padding
                // check and throws a CryptographicException.
                return Encoding.UTF8.GetString(lTransform.TransformFinalBlock(lData, 0, lData.Length));
            }
        }
    }
}
