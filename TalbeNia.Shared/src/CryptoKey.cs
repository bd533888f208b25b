/*
 * Holds a fixed key string as a public constant; the class has no state.
 */
namespace TalbeNia.Shared
{
    public class CryptoKey
    {
        public const string TalbeNiaKey = "CRYPTO_KEY_PLACEHOLDER";

        public CryptoKey()
        {
        }
    }
}
