/* Stands in for advapi32.dll's GetTokenInformation on Linux: the current process's token groups are
   Everyone and the logon SID S-1-5-5-0-<n> of its Unix session (the audit login session, else the
   process session), so obrenix.lib.LogonSessionSID.Current finds it. Other classes are refused. */
#include <errno.h>
#include <stdint.h>
#include <stdio.h>
#include <string.h>
#include <unistd.h>

#define TokenGroups 2
#define ERROR_INVALID_PARAMETER 87
#define ERROR_INSUFFICIENT_BUFFER 122
#define SE_GROUP_MANDATORY_ENABLED 7u          /* mandatory, enabled by default, enabled */
#define SE_GROUP_LOGON_ID 0xC0000000u

typedef struct { void *Sid; uint32_t Attributes; } SID_AND_ATTRIBUTES;
typedef struct { uint32_t GroupCount; SID_AND_ATTRIBUTES Groups[2]; } TOKEN_GROUPS;
typedef struct { uint8_t Revision, SubAuthorityCount, IdentifierAuthority[6]; uint32_t SubAuthority[3]; } SID;

static uint32_t unix_session(void)
{
    unsigned long id = 0xFFFFFFFFul;
    FILE *f = fopen("/proc/self/sessionid", "r");
    if (f) {
        if (fscanf(f, "%lu", &id) != 1) id = 0xFFFFFFFFul;
        fclose(f);
    }
    return id != 0xFFFFFFFFul ? (uint32_t)id : (uint32_t)getsid(0);
}

/* The groups, then the two SIDs they point at, all in the caller's buffer. */
typedef struct { TOKEN_GROUPS groups; SID everyone, logon; } TOKEN_GROUPS_AND_SIDS;

int GetTokenInformation(void *token, int infoClass, void *info, uint32_t length, uint32_t *returnLength)
{
    TOKEN_GROUPS_AND_SIDS *t = info;
    if (infoClass != TokenGroups) { errno = ERROR_INVALID_PARAMETER; return 0; }
    *returnLength = sizeof *t;
    if (!info || length < sizeof *t) { errno = ERROR_INSUFFICIENT_BUFFER; return 0; }
    memset(t, 0, sizeof *t);
    t->everyone = (SID){1, 1, {0, 0, 0, 0, 0, 1}, {0}};                      /* S-1-1-0 */
    t->logon = (SID){1, 3, {0, 0, 0, 0, 0, 5}, {5, 0, unix_session()}};      /* S-1-5-5-0-n */
    t->groups.GroupCount = 2;
    t->groups.Groups[0] = (SID_AND_ATTRIBUTES){&t->everyone, SE_GROUP_MANDATORY_ENABLED};
    t->groups.Groups[1] = (SID_AND_ATTRIBUTES){&t->logon, SE_GROUP_MANDATORY_ENABLED | SE_GROUP_LOGON_ID};
    return 1;
}
