/*
 * Lists block cipher modes by name; ECB is zero and EAX is six.
 */
namespace RTE.Converters.CodeLib
{
    public enum BlockCipherMode
    {
        ECB,
        CBC,
        CFB,
        OFB,
        CTR,
        OCB,
        EAX
    }
}
