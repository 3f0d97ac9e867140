/*
 * Stand-in for the Windows user32.dll, which Mono cannot load on this machine: only GetSystemMetrics,
 * the one export the code calls (008 Toolkit.FCitrixOrTerminalServices and 006 SessionHelper.IsRemoteSession,
 * both with SM_REMOTESESSION). Built by build.sh into libuser32.so, which Mono loads for "user32.dll".
 */
#include <stdlib.h>

#define SM_REMOTESESSION 0x1000

int GetSystemMetrics(int nIndex)
{
    /* A session reached over ssh is the remote session of this machine; other metrics are not kept. */
    if (nIndex == SM_REMOTESESSION)
        return getenv("SSH_CONNECTION") != NULL ? 1 : 0;
    return 0;
}
