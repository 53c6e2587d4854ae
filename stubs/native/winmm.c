/* Stand-in for the mixer functions of winmm.dll: one mixer device, no sound hardware.
   It holds the speakers destination and its source lines, each with one volume control
   (0..65535) whose value it keeps. The structures are laid out as ZenviMex.IxneVo's Declares marshal them
   (ANSI strings, natural packing; MIXERLINE's wMid and wPid are 4 bytes there). The handle of
   the device is its ID, 0. */
#include <string.h>

typedef struct { short wMid, wPid; int vDriverVersion; char szPname[32]; int fdwSupport, cDestinations; } MIXERCAPS;
typedef struct {
    int cbStruct, dwDestination, dwSource, dwLineID, fdwLine, dwUser, dwComponentType, cChannels, cConnections, cControls;
    char szShortName[16], szName[64];
    int dwType, dwDeviceID, wMid, wPid, vDriverVersion;
    char szPname[32];
} MIXERLINE;
typedef struct {
    int cbStruct, dwControlID, dwControlType, fdwControl, cMultipleItems;
    char szShortName[16], szName[64];
    int lMinimum, lMaximum, reserved;
} MIXERCONTROL;
typedef struct { int cbStruct, dwLineID, dwControl, cControls, cbmxctrl; MIXERCONTROL *pamxctrl; } MIXERLINECONTROLS;
typedef struct { int cbStruct, dwControlID, cChannels, item, cbDetails; unsigned *paDetails; } MIXERCONTROLDETAILS;

enum { NOERROR = 0, BADDEVICEID = 2, INVALHANDLE = 5, NOTSUPPORTED = 8, INVALPARAM = 11,
       INVALLINE = 1024, INVALCONTROL = 1025, VOLUME = 0x50030001 };
static const char DEVICE[] = "Stand-in Mixer";
/* line 0 is the destination, the others its sources; the control ID is the line ID */
static struct { int type; const char *shortName, *name; unsigned volume; } lines[] = {
    { 4, "Speakers", "Speakers", 49152 },
    { 0x1008, "Wave", "Wave", 49152 },
    { 0x1003, "Mic", "Microphone", 32768 },
    { 0x1005, "CD", "CD Audio", 32768 },
    { 0x1002, "Line", "Line In", 32768 },
    { 0x1004, "Synth", "SW Synth", 32768 },
};
#define NLINES (int)(sizeof lines / sizeof lines[0])

int mixerGetNumDevs(void) { return 1; }

int mixerOpen(int *phmx, int id, int callback, int instance, int flags)
{
    if (id != 0) return BADDEVICEID;
    *phmx = 0;
    return NOERROR;
}

int mixerClose(int h) { return h == 0 ? NOERROR : INVALHANDLE; }

int mixerGetDevCapsA(int id, MIXERCAPS *caps, int size)
{
    MIXERCAPS c = { 0, 0, 0x100, "", 0, 1 };
    if (id != 0) return BADDEVICEID;
    strcpy(c.szPname, DEVICE);
    memcpy(caps, &c, size < (int)sizeof c ? size : (int)sizeof c);
    return NOERROR;
}

int mixerGetLineInfoA(int h, MIXERLINE *ml, int flags)
{
    int i;
    if (h != 0) return INVALHANDLE;
    if ((flags & 0xF) != 3) return NOTSUPPORTED; /* only MIXER_GETLINEINFOF_COMPONENTTYPE */
    if (ml->cbStruct < (int)sizeof *ml) return INVALPARAM;
    for (i = 0; i < NLINES && lines[i].type != ml->dwComponentType; i++) ;
    if (i == NLINES) return INVALLINE;
    memset(ml, 0, sizeof *ml);
    ml->cbStruct = sizeof *ml;
    ml->dwSource = i ? i - 1 : 0;
    ml->dwLineID = i;
    ml->fdwLine = i ? 0x80000001 : 1; /* ACTIVE, and SOURCE for the sources */
    ml->dwComponentType = lines[i].type;
    ml->cChannels = 2;
    ml->cConnections = i ? 0 : NLINES - 1;
    ml->cControls = 1;
    strcpy(ml->szShortName, lines[i].shortName);
    strcpy(ml->szName, lines[i].name);
    strcpy(ml->szPname, DEVICE);
    return NOERROR;
}

int mixerGetLineControlsA(int h, MIXERLINECONTROLS *mlc, int flags)
{
    MIXERCONTROL *c = mlc->pamxctrl;
    int i = mlc->dwLineID;
    if (h != 0) return INVALHANDLE;
    if ((flags & 0xF) != 2) return NOTSUPPORTED; /* only MIXER_GETLINECONTROLSF_ONEBYTYPE */
    if (i < 0 || i >= NLINES) return INVALLINE;
    if (mlc->dwControl != VOLUME) return INVALCONTROL;
    if (mlc->cbmxctrl < (int)sizeof *c) return INVALPARAM;
    memset(c, 0, sizeof *c);
    c->cbStruct = sizeof *c;
    c->dwControlID = i;
    c->dwControlType = VOLUME;
    c->fdwControl = 1; /* UNIFORM */
    strcpy(c->szShortName, "Volume");
    strcpy(c->szName, "Volume");
    c->lMaximum = 65535;
    return NOERROR;
}

static int details(int h, MIXERCONTROLDETAILS *d, int set)
{
    int ch;
    if (h != 0) return INVALHANDLE;
    if (d->dwControlID < 0 || d->dwControlID >= NLINES) return INVALCONTROL;
    if (d->cbDetails != sizeof(unsigned) || d->cChannels < 1) return INVALPARAM;
    if (set) lines[d->dwControlID].volume = d->paDetails[0];
    else for (ch = 0; ch < d->cChannels; ch++) d->paDetails[ch] = lines[d->dwControlID].volume;
    return NOERROR;
}

int mixerGetControlDetailsA(int h, MIXERCONTROLDETAILS *d, int flags) { return details(h, d, 0); }
int mixerSetControlDetails(int h, MIXERCONTROLDETAILS *d, int flags) { return details(h, d, 1); }
