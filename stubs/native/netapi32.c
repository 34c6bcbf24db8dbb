/* Stand-in for Windows' Netapi32.dll, loaded by Mono: the domain controller locator and its
 * buffer release. The controller of the domain named by USERDOMAIN is the host named by
 * LOGONSERVER; any other domain is not found. */
#include <stdlib.h>
#include <string.h>
#include <strings.h>

#define ERROR_SUCCESS 0
#define ERROR_NO_SUCH_DOMAIN 1355

typedef struct {
    unsigned int data1;
    unsigned short data2, data3;
    unsigned char data4[8];
} GUID_;

/* Laid out as UtilsDomain.DOMAIN_CONTROLLER_INFO reads it. */
typedef struct {
    char *DomainControllerName;
    char *DomainControllerAddress;
    unsigned int DomainControllerAddressType;
    GUID_ DomainGuid;
    char *DomainName;
    char *DnsForestName;
    unsigned int Flags;
    char *DcSiteName;
    char *ClientSiteName;
} DOMAIN_CONTROLLER_INFOA;

int DsGetDcNameA(const char *computerName, const char *domainName, void *domainGuid,
                 const char *siteName, unsigned int flags, DOMAIN_CONTROLLER_INFOA **info)
{
    const char *userDomain = getenv("USERDOMAIN");
    const char *logonServer = getenv("LOGONSERVER");
    *info = NULL;
    if (domainName == NULL || userDomain == NULL || logonServer == NULL || strcasecmp(domainName, userDomain) != 0)
        return ERROR_NO_SUCH_DOMAIN;
    DOMAIN_CONTROLLER_INFOA *dc = calloc(1, sizeof(DOMAIN_CONTROLLER_INFOA));
    dc->DomainControllerName = strdup(logonServer);
    dc->DomainName = strdup(userDomain);
    *info = dc;
    return ERROR_SUCCESS;
}

int NetApiBufferFree(void *buffer)
{
    DOMAIN_CONTROLLER_INFOA *dc = buffer;
    if (dc != NULL) {
        free(dc->DomainControllerName);
        free(dc->DomainName);
        free(dc);
    }
    return ERROR_SUCCESS;
}
