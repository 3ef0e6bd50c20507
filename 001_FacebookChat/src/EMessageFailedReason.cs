/*
 * Why a send failed: ContactOffline for server error 1356003, otherwise Unknown.
 */
namespace FacebookChat
{
    public enum EMessageFailedReason
    {
        Unknown,
        ContactOffline
    }
}
