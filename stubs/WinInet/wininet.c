/* Stand-in for the Windows WinINet and URL moniker libraries (wininet.dll, urlmon.dll) for the
   browser control's calls: there is no Internet Explorer engine here, so the session options
   are only kept, and the URL cache is always empty. */
#include <errno.h>
#include <string.h>

#define URLMON_OPTION_USERAGENT 0x10000001

static char user_agent[1024] = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 6.1)";

int InternetSetOption(void *internet, int option, void *buffer, int length)
{
    return 1;
}

int UrlMkSetSessionOption(int option, const char *buffer, int length, int reserved)
{
    if (option != URLMON_OPTION_USERAGENT || length < 0 || length >= (int)sizeof(user_agent))
        return 0x80070057; /* E_INVALIDARG */
    memcpy(user_agent, buffer, length);
    user_agent[length] = 0;
    return 0;
}

/* The user agent is cut off to fit the caller's buffer. */
int UrlMkGetSessionOption(int option, char *buffer, int length, int *written, int reserved)
{
    int count = (int)strlen(user_agent);
    if (option != URLMON_OPTION_USERAGENT || length <= 0)
        return 0x80070057;
    if (count > length - 1)
        count = length - 1;
    memcpy(buffer, user_agent, count);
    buffer[count] = 0;
    *written = count + 1;
    return 0;
}

void *FindFirstUrlCacheEntry(const char *pattern, void *entry, int *size)
{
    errno = ENOENT;
    return 0;
}
