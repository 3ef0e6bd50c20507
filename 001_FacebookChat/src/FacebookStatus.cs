/*
 * Contact presence: Offline is zero, the default, and Online is the same value as Available.
 */
namespace FacebookChat
{
    public enum FacebookStatus
    {
        Offline = 0,
        Available,
        Away,
        Online = Available
    }
}
