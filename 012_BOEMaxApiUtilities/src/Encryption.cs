using BOEMaxApiUtilities.Crypto;

namespace BOEMaxApiUtilities
{
    public static class Encryption
    {
        /// <summary>
        /// Encripta un string utilizando TripleDes
        /// </summary>
        public static string Encrypt(string p_value)
        {
            cTripleDES l_triple = new cTripleDES();

            return l_triple.Encrypt(p_value);
        }

        /// <summary>
        /// Desencripta un string utilizando TripleDes
        /// </summary>
        public static string Decrypt(string p_value)
        {
            cTripleDES l_triple = new cTripleDES();

            return l_triple.Decrypt(p_value);
        }
    }
}
