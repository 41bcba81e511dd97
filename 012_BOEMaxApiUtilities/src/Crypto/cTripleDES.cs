using System;
using System.Security.Cryptography;
using System.Text;

namespace BOEMaxApiUtilities.Crypto
{
    public class cTripleDES
    {
        #region Variables privadas
        /// <summary>
        /// Variable privada para la clave de encriptación
        /// </summary>
        private byte[] EncryptionKey { get; set; }
        /// <summary>
        /// Variable privada para el vector de inicialización
        /// </summary>
        private byte[] IV { get; set; }
        #endregion

        #region Constructores
        /// <summary>
        /// Constructor que instancia la clase, además de asignar un valor para la clave de encriptación y el vector de inicialización
        /// </summary>
        public cTripleDES()
        {
            //Se asignan ambos valores
            this.EncryptionKey = Encoding.ASCII.GetBytes("REPLACE_WITH_24BYTE_KEY!");
            this.IV = Encoding.ASCII.GetBytes("IV8BYTES");
        }
        #endregion

        #region Métodos públicos
        /// <summary>
        /// Método que permite encriptar mediante la clase TripleDESCryptoServiceProvider
        /// </summary>
        /// <param name="textToEncrypt">Texto a encriptar</param>
        /// <returns>Texto encriptado</returns>
        public string Encrypt(string textToEncrypt)
        {
            //Se instancia un objeto para la encriptación TripleDESCryptoServiceProvider
            TripleDESCryptoServiceProvider encriptador = new TripleDESCryptoServiceProvider();

            //Se asigna la clave de encriptación al objeto
            encriptador.Key = this.EncryptionKey;

            //Se asigna el vector de inicialización al objeto
            encriptador.IV = this.IV;

            //Se pasa el texto a encriptar a un array de tipo byte, utilizando la codificación UTF-8
            byte[] TextoEncriptar = Encoding.UTF8.GetBytes(textToEncrypt);

            //Se retorna la función que encripta el texto del array de bytes, se regresa el valor como una cadena base a 64
            return Convert.ToBase64String(encriptador.CreateEncryptor().TransformFinalBlock(TextoEncriptar, 0, TextoEncriptar.Length));
        }

        /// <summary>
        /// Método que permite desencriptar mediante la clase TripleDESCryptoServiceProvider
        /// </summary>
        /// <param name="textToDecrypt">Texto a desencriptar</param>
        /// <returns>Texto desencriptado</returns>
        public string Decrypt(string textToDecrypt)
        {
            //Se pasa el texto a desencriptar, que viene en base a 64, a un array de bytes
            byte[] arraybyteTextoEncriptado = Convert.FromBase64String(textToDecrypt);

            //Se instancia un objeto para desencriptar TripleDESCryptoServiceProvider
            TripleDESCryptoServiceProvider desencriptador = new TripleDESCryptoServiceProvider();

            //Se asigna la clave de encriptación al objeto, para poder desencriptar
            desencriptador.Key = this.EncryptionKey;

            //Se asigna el vector de inicialización al objeto, para poder desencriptar
            desencriptador.IV = this.IV;

            //Se retorna la función que desencripta el texto del array de bytes
            return Encoding.UTF8.GetString(desencriptador.CreateDecryptor().TransformFinalBlock(arraybyteTextoEncriptado, 0, arraybyteTextoEncriptado.Length));
        }
        #endregion
    }
}
