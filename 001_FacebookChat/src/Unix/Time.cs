/*
 * Turns a Unix timestamp in seconds into a UTC DateTime, or into local time when localTime is
 * true.
 */
using System;

namespace FacebookChat.Unix
{
    public static class Time
    {
        public static DateTime FromUnixTimestamp(long seconds, bool localTime)
        {
            DateTime time = new DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc).AddSeconds(seconds);
            return localTime ? time.ToLocalTime() : time;
        }
    }
}
