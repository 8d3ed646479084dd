using System;
using System.Runtime.InteropServices;

namespace ElvaRia.Components.Net
{
    public static class ElvaRiaWebBrowserHelper
    {
        private const int ERROR_INSUFFICIENT_BUFFER = 122;

        [DllImport("wininet.dll", SetLastError = true, CharSet = CharSet.Ansi)]
        private static extern IntPtr FindFirstUrlCacheEntry(string lpszUrlSearchPattern, IntPtr lpFirstCacheEntryInfo, ref int lpdwFirstCacheEntryInfoBufferSize);

        [DllImport("wininet.dll", SetLastError = true, CharSet = CharSet.Ansi)]
        private static extern bool FindNextUrlCacheEntry(IntPtr hFind, IntPtr lpNextCacheEntryInfo, ref int lpdwNextCacheEntryInfoBufferSize);

        [DllImport("wininet.dll", SetLastError = true, CharSet = CharSet.Ansi)]
        private static extern bool DeleteUrlCacheEntry(IntPtr lpszUrlName);

        [DllImport("wininet.dll", SetLastError = true)]
        private static extern bool FindCloseUrlCache(IntPtr hEnumHandle);

        /// <summary>
        /// Deletes every entry of the WinINet cache the browser shares with the process. The
        /// entry's URL pointer is the second field of INTERNET_CACHE_ENTRY_INFO, aligned to pointer size.
        /// </summary>
        public static void ClearCache()
        {
            int size = 0;
            FindFirstUrlCacheEntry(null, IntPtr.Zero, ref size);
            if (Marshal.GetLastWin32Error() != ERROR_INSUFFICIENT_BUFFER)
            {
                return;
            }

            int capacity = size;
            IntPtr entry = Marshal.AllocHGlobal(capacity);
            IntPtr hFind = FindFirstUrlCacheEntry(null, entry, ref size);
            try
            {
                bool more = hFind != IntPtr.Zero;
                while (more)
                {
                    DeleteUrlCacheEntry(Marshal.ReadIntPtr(entry, IntPtr.Size));

                    size = capacity;
                    more = FindNextUrlCacheEntry(hFind, entry, ref size);
                    if (!more && Marshal.GetLastWin32Error() == ERROR_INSUFFICIENT_BUFFER)
                    {
                        capacity = size;
                        entry = Marshal.ReAllocHGlobal(entry, (IntPtr)capacity);
                        more = FindNextUrlCacheEntry(hFind, entry, ref size);
                    }
                }
            }
            finally
            {
                if (hFind != IntPtr.Zero)
                {
                    FindCloseUrlCache(hFind);
                }
                Marshal.FreeHGlobal(entry);
            }
        }
    }
}
