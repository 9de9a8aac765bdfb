/*
 * Picks the URL kind: 0 for server URLs, 1 for client store.
 */
namespace CDO
{
    public enum cdoURLSourceValues
    {
        cdoExchangeServerURL = 0,
        cdoClientStoreURL = 1
    }
}
