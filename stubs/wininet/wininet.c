/* Stand-in for the Windows wininet call InternetGetConnectedState, which mono does not have.
 * Built as libwininet.so by wininet.targets with the machine's cc and found by mono through a
 * <dllmap> (or by name). Like Windows, it reports whether the machine has a network connection
 * configured (here: a network interface other than loopback that is up and has an address); it
 * does not contact any host. Description gets INTERNET_CONNECTION_LAN (2) when connected. */
#include <ifaddrs.h>
#include <net/if.h>
#include <stddef.h>

int InternetGetConnectedState(int *description, int reserved)
{
    struct ifaddrs *list, *i;
    int connected = 0;
    (void)reserved;
    if (getifaddrs(&list) == 0) {
        for (i = list; i; i = i->ifa_next)
            if (i->ifa_addr && (i->ifa_flags & IFF_UP) && (i->ifa_flags & IFF_RUNNING) && !(i->ifa_flags & IFF_LOOPBACK))
                connected = 1;
        freeifaddrs(list);
    }
    if (description) *description = connected ? 2 : 0;
    return connected;
}
