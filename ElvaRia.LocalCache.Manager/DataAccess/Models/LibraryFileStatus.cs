/*
 * Bit flags for a library file's status. Each nonzero member is a distinct power of two, so
 * statuses combine with bitwise OR.
 */
using System;

namespace ElvaRia.LocalCache.Manager.DataAccess.Models
{
    [Flags]
    public enum LibraryFileStatus
    {
        /// <summary>
        /// Zero sets no bit, so HasFlag(Unknown) is true for every value.
        /// </summary>
        Unknown = 0
        , BinaryDeleteRequired = 1
        , BinaryBackupExists = 2
        , BinaryExists = 4
        , BinaryDeleteFailed = 8
        , BinaryDeleted = 16
        , CacheExists = 256
        , CacheBinarySameContent = 4096
        , AzureExists = 65536
        , AzureBinarySameContent = 1048576 
        , AzureCacheSameContent = 16777216 
    }
}
