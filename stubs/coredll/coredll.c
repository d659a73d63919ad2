/* Stand-in for the device's OS library coredll.dll: the two memory calls that
   ModuleTrace.TraceMemory makes, answered from this machine's memory (sysinfo). */
#include <stdint.h>
#include <unistd.h>
#include <sys/sysinfo.h>

typedef struct {
    uint32_t dwLength, dwMemoryLoad, dwTotalPhys, dwAvailPhys,
             dwTotalPageFile, dwAvailPageFile, dwTotalVirtual, dwAvailVirtual;
} MEMORYSTATUS;

static uint32_t clip(unsigned long long value)
{
    return value > 0xFFFFFFFFull ? 0xFFFFFFFFu : (uint32_t)value;
}

void GlobalMemoryStatus(MEMORYSTATUS *ms)
{
    struct sysinfo info;
    unsigned long long unit, total, free;
    sysinfo(&info);
    unit = info.mem_unit;
    total = info.totalram * unit;
    free = info.freeram * unit;
    ms->dwLength = sizeof(MEMORYSTATUS);
    ms->dwMemoryLoad = total ? (uint32_t)(100 - free * 100 / total) : 0;
    ms->dwTotalPhys = clip(total);
    ms->dwAvailPhys = clip(free);
    ms->dwTotalPageFile = clip(info.totalswap * unit);
    ms->dwAvailPageFile = clip(info.freeswap * unit);
    ms->dwTotalVirtual = clip(total + info.totalswap * unit);
    ms->dwAvailVirtual = clip(free + info.freeswap * unit);
}

int GetSystemMemoryDivision(uint32_t *storePages, uint32_t *ramPages, uint32_t *pageSize)
{
    struct sysinfo info;
    long size = sysconf(_SC_PAGESIZE);
    sysinfo(&info);
    *pageSize = (uint32_t)size;
    *ramPages = clip(info.totalram * (unsigned long long)info.mem_unit / size);
    *storePages = 0;
    return 1;
}
