/* Stand-in for an external VST 2 effect plug-in (a Windows DLL; none can load here): one small
 * effect with the VST 2 binary interface as the host code (VSTFx) uses it - the VSTPluginMain
 * entry point, the AEffect structure, the dispatcher opcodes the host sends, processReplacing,
 * one parameter and two programs. It is a stereo gain: output = input x 2 x parameter, so the
 * parameter's middle (0.5) is 0 dB. It has no editor of its own; the host builds one. */
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>

typedef struct AEffect AEffect;
typedef intptr_t (*audioMasterCallback)(AEffect *, int32_t, int32_t, intptr_t, void *, float);
struct AEffect {
    int32_t magic;
    intptr_t (*dispatcher)(AEffect *, int32_t, int32_t, intptr_t, void *, float);
    void (*process)(AEffect *, float **, float **, int32_t);
    void (*setParameter)(AEffect *, int32_t, float);
    float (*getParameter)(AEffect *, int32_t);
    int32_t numPrograms, numParams, numInputs, numOutputs, flags;
    intptr_t resvd1, resvd2;
    int32_t initialDelay, realQualities, offQualities;
    float ioRatio;
    void *object, *user;
    int32_t uniqueID, version;
    void (*processReplacing)(AEffect *, float **, float **, int32_t);
    void (*processDoubleReplacing)(AEffect *, double **, double **, int32_t);
    char future[56];
};

/* Values of the VST 2.4 interface. */
enum {
    effSetProgram = 2, effGetProgram = 3, effGetProgramName = 5,
    effGetParamLabel = 6, effGetParamDisplay = 7, effGetParamName = 8, effGetProgramNameIndexed = 29, effGetEffectName = 45,
    effGetVendorString = 47, effGetProductString = 48, effCanDo = 51,
    effGetTailSize = 52, effGetVstVersion = 58, effGetNumMidiInputChannels = 78
};
#define kEffectMagic 0x56737450 /* 'VstP' */
#define effFlagsCanReplacing 16
#define NPROGRAMS 2

typedef struct {
    AEffect e;
    float value[NPROGRAMS];
    int program;
} gain;

static const char *const program_names[NPROGRAMS] = {"Unity", "-6 dB"};

static float level(gain *g) { return 2.0f * g->value[g->program]; }

static void process_replacing(AEffect *e, float **in, float **out, int32_t n)
{
    float k = level((gain *)e);
    for (int c = 0; c < 2; c++)
        for (int32_t i = 0; i < n; i++) out[c][i] = in[c][i] * k;
}

/* The old accumulating call: adds to what the outputs hold. */
static void process_accumulating(AEffect *e, float **in, float **out, int32_t n)
{
    float k = level((gain *)e);
    for (int c = 0; c < 2; c++)
        for (int32_t i = 0; i < n; i++) out[c][i] += in[c][i] * k;
}

static void set_parameter(AEffect *e, int32_t index, float v)
{
    gain *g = (gain *)e;
    if (index == 0) g->value[g->program] = v < 0 ? 0 : v > 1 ? 1 : v;
}

static float get_parameter(AEffect *e, int32_t index)
{
    gain *g = (gain *)e;
    return index == 0 ? g->value[g->program] : 0;
}

static intptr_t dispatcher(AEffect *e, int32_t op, int32_t index, intptr_t value, void *ptr, float opt)
{
    gain *g = (gain *)e;
    char *s = ptr;
    (void)opt;
    switch (op) {
    case effSetProgram: if (value >= 0 && value < NPROGRAMS) g->program = (int)value; return 0;
    case effGetProgram: return g->program;
    case effGetProgramName: strcpy(s, program_names[g->program]); return 1;
    case effGetProgramNameIndexed:
        if (index < 0 || index >= NPROGRAMS) return 0;
        strcpy(s, program_names[index]);
        return 1;
    case effGetParamName: strcpy(s, index == 0 ? "Gain" : ""); return 1;
    case effGetParamLabel: strcpy(s, index == 0 ? "dB" : ""); return 1;
    case effGetParamDisplay:
        if (index != 0) { s[0] = 0; return 1; }
        if (level(g) <= 0) strcpy(s, "-inf");
        else snprintf(s, 8, "%.1f", 20 * log10f(level(g)));
        return 1;
    case effGetEffectName: strcpy(s, "Stand-in Gain"); return 1;
    case effGetVendorString: strcpy(s, "Stand-in"); return 1;
    case effGetProductString: strcpy(s, "Stand-in Gain"); return 1;
    case effCanDo: return -1; /* no MIDI, no other extras */
    case effGetTailSize: return 1; /* no tail */
    case effGetVstVersion: return 2400;
    case effGetNumMidiInputChannels: return 0;
    default: return 0; /* effOpen, sample rate, block size, effMainsChanged, start/stop process,
                          editor calls: a gain has nothing to do */
    }
}

__attribute__((visibility("default"))) AEffect *VSTPluginMain(audioMasterCallback host)
{
    gain *g = calloc(1, sizeof *g);
    g->value[0] = 0.5f;
    g->value[1] = 0.25f;
    AEffect *e = &g->e;
    e->magic = kEffectMagic;
    e->dispatcher = dispatcher;
    e->process = process_accumulating;
    e->setParameter = set_parameter;
    e->getParameter = get_parameter;
    e->processReplacing = process_replacing;
    e->numPrograms = NPROGRAMS;
    e->numParams = 1;
    e->numInputs = 2;
    e->numOutputs = 2;
    e->flags = effFlagsCanReplacing;
    e->uniqueID = 0x53744761; /* 'StGa' */
    e->version = 1000;
    e->object = g;
    return e;
}
