/*
 * What a poll tells its caller: failed, get a new channel, or keep polling.
 */
namespace FacebookChat
{
    internal enum MessageReturn
    {
        CheckFailed,
        FindNewChannel,
        KeepChecking
    }
}
