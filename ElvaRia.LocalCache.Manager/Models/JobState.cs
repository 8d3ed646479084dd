/*
 * Job states as combinable bit flags: None is zero, and every other member is a distinct power of
 * two.
 */
using System;

namespace ElvaRia.LocalCache.Manager.Models
{
    [Flags]
    public enum JobState
    {
        None = 0
        , Queued = 1
        , Starting = 2
        , InProgress = 4
        , Aborted = 8
        , Completed = 16
        , Cancelling = 32
        , Cancelled = 64 
    }
}
