/* Stand-in for wininet.dll (InternetGetConnectedState): online when an interface other than
   loopback is up and running with an IPv4/IPv6 address; such a connection is reported as LAN. */
#include <ifaddrs.h>
#include <net/if.h>
#include <sys/socket.h>

int InternetGetConnectedState(int *flags, int reserved)
{
    struct ifaddrs *all, *a;
    int online = 0;
    if (getifaddrs(&all) == 0) {
        for (a = all; a; a = a->ifa_next)
            if (a->ifa_addr && (a->ifa_addr->sa_family == AF_INET || a->ifa_addr->sa_family == AF_INET6)
                && (a->ifa_flags & IFF_UP) && (a->ifa_flags & IFF_RUNNING) && !(a->ifa_flags & IFF_LOOPBACK))
                online = 1;
        freeifaddrs(all);
    }
    *flags = online ? 2 /* INTERNET_CONNECTION_LAN */ : 0;
    return online;
}
