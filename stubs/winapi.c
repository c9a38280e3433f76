/*
 * Stand-in for the Windows API that the project imports (advapi32, netapi32, user32, kernel32),
 * for Mono on Linux. Built into libadvapi32.so, libnetapi32.so, libuser32.so and libkernel32.so.
 *
 * Accounts are this machine's passwd accounts; an account's SID is S-1-5-21-0-0-0-<uid> in
 * Windows' binary layout, and its domain is the host name. Account rights live in a text file,
 * one "SID right" pair a line, at $WINAPI_RIGHTS_FILE (default lsa-rights.txt in the current
 * folder); only root may open the LSA policy. ExitWindowsEx and LockWorkStation log nobody off:
 * each appends a line to $WINAPI_REQUEST_LOG (default winapi-requests.log in the current folder).
 * Strings of CharSet.Auto arrive from Mono as UTF-8; LSA_UNICODE_STRING and the account list
 * are UTF-16.
 */
#include <pwd.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <strings.h>
#include <unistd.h>

#define STATUS_SUCCESS 0
#define STATUS_NO_MORE_ENTRIES ((int)0x8000001A)
#define STATUS_ACCESS_DENIED ((int)0xC0000022)
#define STATUS_OBJECT_NAME_NOT_FOUND ((int)0xC0000034)
#define STATUS_NO_SUCH_PRIVILEGE ((int)0xC0000060)

#define SID_SIZE 28
#define MAX_ENTRIES 4096

typedef struct {
    uint16_t Length; /* bytes, without the terminating null */
    uint16_t MaximumLength;
    uint16_t *Buffer;
} LSA_UNICODE_STRING;

typedef struct {
    char sid[64];
    char right[128];
} RightEntry;

static RightEntry entries[MAX_ENTRIES];
static int entryCount;

/* ---- SIDs and accounts ---- */

static void make_sid(uint8_t *sid, uint32_t uid) {
    uint32_t sub[5] = {21, 0, 0, 0, uid};
    memset(sid, 0, 8);
    sid[0] = 1;   /* revision */
    sid[1] = 5;   /* sub-authority count */
    sid[7] = 5;   /* identifier authority, big-endian: NT authority */
    memcpy(sid + 8, sub, sizeof sub);
}

static int sid_uid(const uint8_t *sid, uint32_t *uid) {
    uint32_t sub[5];
    if (sid == NULL || sid[0] != 1 || sid[1] != 5 || sid[7] != 5) return 0;
    memcpy(sub, sid + 8, sizeof sub);
    if (sub[0] != 21 || sub[1] || sub[2] || sub[3]) return 0;
    *uid = sub[4];
    return 1;
}

static void sid_string(const uint8_t *sid, char *out) {
    uint32_t uid = 0;
    sid_uid(sid, &uid);
    sprintf(out, "S-1-5-21-0-0-0-%u", uid);
}

static void host_name(char *out, size_t size) {
    if (gethostname(out, size) != 0) strcpy(out, "localhost");
    out[size - 1] = 0;
}

/* Copies src into a caller's buffer of *cch characters, or says the size it needs. */
static int give_string(const char *src, char *dst, uint32_t *cch) {
    uint32_t need = (uint32_t)strlen(src) + 1;
    if (dst == NULL || *cch < need) {
        *cch = need;
        return 0;
    }
    memcpy(dst, src, need);
    *cch = need - 1;
    return 1;
}

int LookupAccountName(const char *system, const char *account, uint8_t *sid, uint32_t *cbSid,
                      char *domain, uint32_t *cchDomain, int *use) {
    char host[256];
    const char *name = account, *slash;
    struct passwd *pw;
    (void)system;
    host_name(host, sizeof host);
    if (account == NULL) return 0;
    slash = strchr(account, '\\');
    if (slash != NULL) {
        if ((size_t)(slash - account) != strlen(host) || strncasecmp(account, host, strlen(host)) != 0) return 0;
        name = slash + 1;
    }
    pw = getpwnam(name);
    if (pw == NULL) return 0;
    if (sid == NULL || *cbSid < SID_SIZE || domain == NULL || *cchDomain < strlen(host) + 1) {
        *cbSid = SID_SIZE;
        *cchDomain = (uint32_t)strlen(host) + 1;
        return 0;
    }
    make_sid(sid, pw->pw_uid);
    *cbSid = SID_SIZE;
    give_string(host, domain, cchDomain);
    *use = 1; /* SidTypeUser */
    return 1;
}

int LookupAccountSid(const char *system, const uint8_t *sid, char *name, uint32_t *cchName,
                     char *domain, uint32_t *cchDomain, int *use) {
    char host[256];
    uint32_t uid;
    struct passwd *pw;
    int nameFits, domainFits;
    (void)system;
    if (!sid_uid(sid, &uid) || (pw = getpwuid(uid)) == NULL) return 0;
    host_name(host, sizeof host);
    nameFits = name != NULL && *cchName >= strlen(pw->pw_name) + 1;
    domainFits = domain != NULL && *cchDomain >= strlen(host) + 1;
    if (!nameFits || !domainFits) {
        *cchName = (uint32_t)strlen(pw->pw_name) + 1;
        *cchDomain = (uint32_t)strlen(host) + 1;
        return 0;
    }
    give_string(pw->pw_name, name, cchName);
    give_string(host, domain, cchDomain);
    *use = 1;
    return 1;
}

uint32_t GetLengthSid(const uint8_t *sid) {
    return 8 + 4 * (uint32_t)sid[1];
}

/* ---- The LSA policy and its rights file ---- */

static const char *setting(const char *name, const char *fallback) {
    const char *value = getenv(name);
    return value != NULL && *value ? value : fallback;
}

static void load_rights(void) {
    FILE *f = fopen(setting("WINAPI_RIGHTS_FILE", "lsa-rights.txt"), "r");
    entryCount = 0;
    if (f == NULL) return;
    while (entryCount < MAX_ENTRIES &&
           fscanf(f, "%63s %127s", entries[entryCount].sid, entries[entryCount].right) == 2)
        entryCount++;
    fclose(f);
}

static void save_rights(void) {
    FILE *f = fopen(setting("WINAPI_RIGHTS_FILE", "lsa-rights.txt"), "w");
    int i;
    if (f == NULL) return;
    for (i = 0; i < entryCount; i++) fprintf(f, "%s %s\n", entries[i].sid, entries[i].right);
    fclose(f);
}

static void narrow(const LSA_UNICODE_STRING *s, char *out, size_t size) {
    size_t i, n = s->Length / 2;
    if (n >= size) n = size - 1;
    for (i = 0; i < n; i++) out[i] = s->Buffer[i] < 128 ? (char)s->Buffer[i] : '?';
    out[n] = 0;
}

/* The privileges and logon rights that Windows knows; their names are matched without regard to case. */
static const char *const knownRights[] = {
    "SeAssignPrimaryTokenPrivilege", "SeAuditPrivilege", "SeBackupPrivilege", "SeChangeNotifyPrivilege",
    "SeCreateGlobalPrivilege", "SeCreatePagefilePrivilege", "SeCreatePermanentPrivilege",
    "SeCreateSymbolicLinkPrivilege", "SeCreateTokenPrivilege", "SeDebugPrivilege",
    "SeDelegateSessionUserImpersonatePrivilege", "SeEnableDelegationPrivilege", "SeImpersonatePrivilege",
    "SeIncreaseBasePriorityPrivilege", "SeIncreaseQuotaPrivilege", "SeIncreaseWorkingSetPrivilege",
    "SeLoadDriverPrivilege", "SeLockMemoryPrivilege", "SeMachineAccountPrivilege", "SeManageVolumePrivilege",
    "SeProfileSingleProcessPrivilege", "SeRelabelPrivilege", "SeRemoteShutdownPrivilege", "SeRestorePrivilege",
    "SeSecurityPrivilege", "SeShutdownPrivilege", "SeSyncAgentPrivilege", "SeSystemEnvironmentPrivilege",
    "SeSystemProfilePrivilege", "SeSystemtimePrivilege", "SeTakeOwnershipPrivilege", "SeTcbPrivilege",
    "SeTimeZonePrivilege", "SeTrustedCredManAccessPrivilege", "SeUndockPrivilege",
    "SeBatchLogonRight", "SeDenyBatchLogonRight", "SeDenyInteractiveLogonRight", "SeDenyNetworkLogonRight",
    "SeDenyRemoteInteractiveLogonRight", "SeDenyServiceLogonRight", "SeInteractiveLogonRight",
    "SeNetworkLogonRight", "SeRemoteInteractiveLogonRight", "SeServiceLogonRight"};

static int right_known(const char *name) {
    size_t k;
    for (k = 0; k < sizeof knownRights / sizeof knownRights[0]; k++)
        if (strcasecmp(name, knownRights[k]) == 0) return 1;
    return 0;
}

static int all_rights_known(const LSA_UNICODE_STRING *rights, int count) {
    char name[128];
    int i;
    for (i = 0; i < count; i++) {
        narrow(&rights[i], name, sizeof name);
        if (!right_known(name)) return 0;
    }
    return 1;
}

static int find_entry(const char *sid, const char *right) {
    int i;
    for (i = 0; i < entryCount; i++)
        if (strcmp(entries[i].sid, sid) == 0 && (right == NULL || strcmp(entries[i].right, right) == 0)) return i;
    return -1;
}

int LsaOpenPolicy(const LSA_UNICODE_STRING *system, const void *attributes, int access, void **handle) {
    (void)system; (void)attributes; (void)access;
    if (geteuid() != 0) return STATUS_ACCESS_DENIED;
    *handle = malloc(1);
    return STATUS_SUCCESS;
}

long LsaClose(void *handle) {
    free(handle);
    return STATUS_SUCCESS;
}

uint32_t LsaFreeMemory(void *buffer) {
    free(buffer);
    return STATUS_SUCCESS;
}

int LsaNtStatusToWinError(int status) {
    switch (status) {
    case STATUS_SUCCESS: return 0;
    case STATUS_OBJECT_NAME_NOT_FOUND: return 2;    /* ERROR_FILE_NOT_FOUND */
    case STATUS_ACCESS_DENIED: return 5;            /* ERROR_ACCESS_DENIED */
    case STATUS_NO_MORE_ENTRIES: return 259;        /* ERROR_NO_MORE_ITEMS */
    case STATUS_NO_SUCH_PRIVILEGE: return 1313;     /* ERROR_NO_SUCH_PRIVILEGE */
    default: return 317;                            /* ERROR_MR_MID_NOT_FOUND */
    }
}

int LsaAddAccountRights(void *handle, const uint8_t *sid, const LSA_UNICODE_STRING *rights, int count) {
    char sidText[64];
    int i;
    (void)handle;
    if (!all_rights_known(rights, count)) return STATUS_NO_SUCH_PRIVILEGE;
    sid_string(sid, sidText);
    load_rights();
    for (i = 0; i < count && entryCount < MAX_ENTRIES; i++) {
        narrow(&rights[i], entries[entryCount].right, sizeof entries[entryCount].right);
        if (find_entry(sidText, entries[entryCount].right) >= 0) continue;
        strcpy(entries[entryCount].sid, sidText);
        entryCount++;
    }
    save_rights();
    return STATUS_SUCCESS;
}

int LsaRemoveAccountRights(void *handle, const uint8_t *sid, int allRights,
                           const LSA_UNICODE_STRING *rights, int count) {
    char sidText[64], name[128];
    int i, at;
    (void)handle;
    if (!allRights && !all_rights_known(rights, count)) return STATUS_NO_SUCH_PRIVILEGE;
    sid_string(sid, sidText);
    load_rights();
    if (find_entry(sidText, NULL) < 0) return STATUS_OBJECT_NAME_NOT_FOUND;
    for (i = 0; i < (allRights ? 1 : count); i++) {
        if (!allRights) narrow(&rights[i], name, sizeof name);
        while ((at = find_entry(sidText, allRights ? NULL : name)) >= 0) entries[at] = entries[--entryCount];
    }
    save_rights();
    return STATUS_SUCCESS;
}

/* One buffer: the LSA_UNICODE_STRING array, then the UTF-16 text of each. */
int LsaEnumerateAccountRights(void *handle, const uint8_t *sid, LSA_UNICODE_STRING **rights, int *count) {
    char sidText[64];
    int i, n = 0;
    size_t textBytes = 0;
    uint16_t *text;
    (void)handle;
    sid_string(sid, sidText);
    load_rights();
    *rights = NULL;
    *count = 0;
    for (i = 0; i < entryCount; i++)
        if (strcmp(entries[i].sid, sidText) == 0) { n++; textBytes += 2 * (strlen(entries[i].right) + 1); }
    if (n == 0) return STATUS_OBJECT_NAME_NOT_FOUND;
    *rights = malloc(n * sizeof(LSA_UNICODE_STRING) + textBytes);
    text = (uint16_t *)(*rights + n);
    for (i = 0; i < entryCount; i++) {
        size_t k, len = strlen(entries[i].right);
        if (strcmp(entries[i].sid, sidText) != 0) continue;
        for (k = 0; k <= len; k++) text[k] = (uint8_t)entries[i].right[k];
        (*rights)[*count].Length = (uint16_t)(2 * len);
        (*rights)[*count].MaximumLength = (uint16_t)(2 * (len + 1));
        (*rights)[*count].Buffer = text;
        text += len + 1;
        (*count)++;
    }
    return STATUS_SUCCESS;
}

/* One buffer: an array of SID pointers, then the SIDs. */
int LsaEnumerateAccountsWithUserRight(void *handle, const LSA_UNICODE_STRING *right, void ***buffer, int *count) {
    char name[128];
    uint8_t *sids;
    uint32_t uid;
    int i, n = 0;
    (void)handle;
    *buffer = NULL;
    *count = 0;
    if (!all_rights_known(right, 1)) return STATUS_NO_SUCH_PRIVILEGE;
    narrow(right, name, sizeof name);
    load_rights();
    for (i = 0; i < entryCount; i++) n += strcmp(entries[i].right, name) == 0;
    if (n == 0) return STATUS_NO_MORE_ENTRIES;
    *buffer = malloc(n * (sizeof(void *) + SID_SIZE));
    sids = (uint8_t *)(*buffer + n);
    for (i = 0; i < entryCount; i++) {
        if (strcmp(entries[i].right, name) != 0 || sscanf(entries[i].sid, "S-1-5-21-0-0-0-%u", &uid) != 1) continue;
        make_sid(sids, uid);
        (*buffer)[(*count)++] = sids;
        sids += SID_SIZE;
    }
    return STATUS_SUCCESS;
}

/* ---- netapi32: the local accounts, at level 0 (an array of name pointers) ---- */

int NetUserEnum(const uint16_t *server, int level, int filter, void **buffer, int preferredMaximum,
                int *entriesRead, int *totalEntries, int *resumeHandle) {
    struct passwd *pw;
    size_t textBytes = 0;
    int n = 0;
    uint16_t **names, *text;
    (void)server; (void)level; (void)filter; (void)preferredMaximum;
    setpwent();
    while ((pw = getpwent()) != NULL) { n++; textBytes += 2 * (strlen(pw->pw_name) + 1); }
    names = malloc(n * sizeof(uint16_t *) + textBytes + 1);
    text = (uint16_t *)(names + n);
    setpwent();
    for (*entriesRead = 0; *entriesRead < n && (pw = getpwent()) != NULL; (*entriesRead)++) {
        size_t k, len = strlen(pw->pw_name);
        for (k = 0; k <= len; k++) text[k] = (uint8_t)pw->pw_name[k];
        names[*entriesRead] = text;
        text += len + 1;
    }
    endpwent();
    *totalEntries = *entriesRead;
    *resumeHandle = 0;
    *buffer = names;
    return 0; /* NERR_Success */
}

int NetApiBufferFree(void *buffer) {
    free(buffer);
    return 0;
}

/* ---- user32, kernel32 and the token calls: requests are logged, nothing shuts down ---- */

static int log_request(const char *call, int flags) {
    FILE *f = fopen(setting("WINAPI_REQUEST_LOG", "winapi-requests.log"), "a");
    if (f == NULL) return 0;
    fprintf(f, "%s %d\n", call, flags);
    fclose(f);
    return 1;
}

int ExitWindowsEx(int flags, int reason) {
    (void)reason;
    return log_request("ExitWindowsEx", flags);
}

int LockWorkStation(void) {
    return log_request("LockWorkStation", 0);
}

void *GetCurrentProcess(void) {
    return (void *)(intptr_t)-1;
}

int OpenProcessToken(void *process, int access, void **token) {
    (void)process; (void)access;
    *token = (void *)(intptr_t)4;
    return 1;
}

int CloseHandle(void *handle) {
    return handle != NULL;
}

int LookupPrivilegeValue(const char *host, const char *name, int64_t *luid) {
    (void)host; (void)name;
    *luid = 19; /* SeShutdownPrivilege */
    return 1;
}

int AdjustTokenPrivileges(void *token, int disableAll, void *newState, int length, void *previous, void *returnLength) {
    (void)token; (void)disableAll; (void)newState; (void)length; (void)previous; (void)returnLength;
    return 1;
}
