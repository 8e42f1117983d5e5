/* Stand-in for Windows' netapi32, built into libnetapi32.so for Zalrilia.SystemInfo.Network.
 * Only NetServerEnum (level 100) and NetApiBufferFree, as Network.vb declares them. The only
 * computer it can see is this machine, listed by its host name. */
#include <stdint.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

#define NERR_Success 0
#define ERROR_INVALID_LEVEL 124
#define ERROR_NOT_ENOUGH_MEMORY 8
#define PLATFORM_ID_NT 500

/* SERVER_INFO_100 as the VB structure marshals it: an Integer, then a UTF-16 string pointer. */
typedef struct {
    int32_t sv100_platform_id;
    uint16_t *sv100_name;
} SERVER_INFO_100;

int32_t NetServerEnum(void *servername, int32_t level, void **bufptr, int32_t prefmaxlen,
                      int32_t *entriesread, int32_t *totalentries, int32_t servertype,
                      void *domain, void *resume_handle)
{
    char host[256] = "";
    size_t length, i;
    SERVER_INFO_100 *entry;
    uint16_t *name;

    (void)servername; (void)prefmaxlen; (void)servertype; (void)domain; (void)resume_handle;
    *bufptr = NULL;
    *entriesread = 0;
    *totalentries = 0;
    if (level != 100)
        return ERROR_INVALID_LEVEL;

    gethostname(host, sizeof host - 1);
    length = strlen(host);

    /* One block: the entry, then its name, so that NetApiBufferFree releases both. */
    entry = malloc(sizeof(SERVER_INFO_100) + (length + 1) * sizeof(uint16_t));
    if (entry == NULL)
        return ERROR_NOT_ENOUGH_MEMORY;
    name = (uint16_t *)(entry + 1);
    for (i = 0; i < length; i++)
        name[i] = (unsigned char)host[i];
    name[length] = 0;
    entry->sv100_platform_id = PLATFORM_ID_NT;
    entry->sv100_name = name;

    *bufptr = entry;
    *entriesread = 1;
    *totalentries = 1;
    return NERR_Success;
}

/* Receives the buffer that NetServerEnum handed out. */
int64_t NetApiBufferFree(void *buffer)
{
    free(buffer);
    return NERR_Success;
}
