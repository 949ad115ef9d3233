/* Stand-in for the RF001 SDK library (rf001sdk.dll) that SaCont's RF001Sdk class declares:
 * one simulated RF001 receiver. Mono finds it as librf001sdk.so beside SaCont.dll (built by
 * rf001sdk.csproj into bin/WM9500/plugins/).
 *
 * The receiver sees one carrier, RF001_SIGNAL ("frequency_Hz,level_dBm", default 150e6,-30), over
 * its noise floor (-174 dBm/Hz + 10 dB noise figure + the RBW + the attenuator); each sweep point
 * is the carrier seen through the RBW filter plus the floor, computed from what the sweep asks for.
 */
#include <math.h>
#include <stdint.h>
#include <stdio.h>
#include <stdlib.h>
#include <string.h>
#include <unistd.h>

enum { SUCCESS = 0, ALREADY_OPEN = -1, NOT_FOUND = -2, INVALID_HANDLE = -100, INVALID_ARGUMENT = -101,
       OUT_OF_RANGE = -102 };

typedef struct {
    double max_frequency, min_frequency, frequency_resolution;
    double max_step, min_step, step_resolution;
    double max_attenuator, min_attenuator, attenuator_resolution;
    int max_points;
} rf001_limits;

static const char SERIAL[] = "RF001SIM0001";
static const rf001_limits LIMITS = {1e9, 0, 2500, 1e9, 2500, 2500, 30, 0, 10, 400001};
static const double RBW_HZ[] = {10e3, 100e3, 1e6};
static int opened;

#define HANDLE ((void *)SERIAL)

int rf001_get_library_version(uint8_t *major, uint8_t *minor) { *major = 1; *minor = 0; return SUCCESS; }

int rf001_get_device_count(int *count) { *count = 1; return SUCCESS; }

int rf001_get_serial_numbers(char **buffer, int count, int *actual)
{
    if (count < 0)
        return INVALID_ARGUMENT;
    *actual = count > 0;
    if (*actual)
        strcpy(buffer[0], SERIAL);
    return SUCCESS;
}

int rf001_open(const char *serial, void **handle)
{
    if (!serial || strcmp(serial, SERIAL) != 0)
        return NOT_FOUND;
    if (opened)
        return ALREADY_OPEN;
    opened = 1;
    *handle = HANDLE;
    return SUCCESS;
}

int rf001_close(void *handle)
{
    if (handle != HANDLE || !opened)
        return INVALID_HANDLE;
    opened = 0;
    return SUCCESS;
}

int rf001_get_firmware_version(void *handle, uint8_t *major, uint8_t *minor)
{
    if (handle != HANDLE || !opened) return INVALID_HANDLE;
    *major = 1; *minor = 0;
    return SUCCESS;
}

int rf001_get_alarm(void *handle, int *alarm)
{
    if (handle != HANDLE || !opened) return INVALID_HANDLE;
    *alarm = 0;
    return SUCCESS;
}

int rf001_get_limits(void *handle, rf001_limits *limits)
{
    if (handle != HANDLE || !opened) return INVALID_HANDLE;
    *limits = LIMITS;
    return SUCCESS;
}

int rf001_sweep(void *handle, double attenuator, int rbw, double start, double step, int points, double *data)
{
    double f0 = 150e6, level = -30;
    const char *sig = getenv("RF001_SIGNAL");
    if (handle != HANDLE || !opened) return INVALID_HANDLE;
    if (rbw < 0 || rbw > 2 || points < 1 || !data) return INVALID_ARGUMENT;
    if (points > LIMITS.max_points || attenuator < LIMITS.min_attenuator || attenuator > LIMITS.max_attenuator ||
        start < LIMITS.min_frequency || start + step * (points - 1) > LIMITS.max_frequency)
        return OUT_OF_RANGE;
    if (sig) sscanf(sig, "%lf,%lf", &f0, &level);
    double bw = RBW_HZ[rbw], floor_mw = pow(10, (-164 + 10 * log10(bw) + attenuator) / 10);
    for (int i = 0; i < points; i++) {
        double d = (start + step * i - f0) / bw;   /* the carrier through a Gaussian RBW filter */
        data[i] = 10 * log10(pow(10, level / 10) * exp(-2.77 * d * d) + floor_mw);
    }
    usleep(20000 + points * 10);                   /* the sweep takes its time */
    return SUCCESS;
}
