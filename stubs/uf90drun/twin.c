/* Stand-in for the server process of uf90drun.exe as other programs see it. Mono names every
   mono-run program "mono-sgen" in another process's list, so while the managed stand-in
   (uf90drun.exe) serves it starts this native twin, proc/uf90drun.exe, with its own arguments:
   the list then shows "uf90drun" and that command line. The twin lives as long as its parent;
   the parent ends when the twin is killed. */
#include <signal.h>
#include <sys/prctl.h>
#include <unistd.h>

int main(void)
{
    prctl(PR_SET_PDEATHSIG, SIGKILL);
    if (getppid() == 1) return 0;
    for (;;) pause();
}
