/* STAND-IN (Platzhalter) für InternetGetConnectedState aus wininet.dll (Windows-DLL).
   Meldet eine Verbindung über ein Netzwerk (LAN), wenn eine Schnittstelle außer Loopback
   aktiv ist, sonst 0. Per <dllmap> in App.config eingebunden. */
#include <ifaddrs.h>
#include <net/if.h>

#define INTERNET_CONNECTION_LAN 0x02

int InternetGetConnectedState(int *lpdwFlags, int dwReserved)
{
    struct ifaddrs *ifa, *p;
    int intOK = 0;

    if (getifaddrs(&ifa) == 0) {
        for (p = ifa; p != 0; p = p->ifa_next)
            if ((p->ifa_flags & IFF_UP) && (p->ifa_flags & IFF_RUNNING) && !(p->ifa_flags & IFF_LOOPBACK))
                intOK = 1;
        freeifaddrs(ifa);
    }
    if (lpdwFlags != 0)
        *lpdwFlags = intOK ? INTERNET_CONNECTION_LAN : 0;
    return intOK;
}
