/*
 * Mutable pair of a target ID and message text, defaulting to zero and empty.
 */
namespace FacebookChat
{
    public class StatusUpdate
    {
        public long TargetID = 0;
        public string Message = string.Empty;
    }
}
