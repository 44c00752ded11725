/* Stand-in for NativeHelpers.dll: the voice licence verifier and the sound recorder helpers.
 * - LHVerifyLicense always refuses (returns 0): no voice licence is ever valid here.
 * - The SR* recorder calls find no audio device: they fail (0 / FALSE, -1 for counts).
 * Built by build.sh (every stubs/NAME/native folder) and by ProntoDevice.csproj. */
int LHVerifyLicense(const char *productID, const char *licFile) { return 0; }

int SRGetChannels(int deviceID) { return -1; }
int SRAudioSetGain(int gain, int divider, int deviceID) { return 0; }
int SRAudioGetGain(int deviceID) { return -1; }
int SRCheckRecord(int device) { return 0; }
int SRChangeDevice(int inputDevice, int outputDevice) { return 0; }
int SRInitialize(int hwnd) { return 0; }
int SRInitializeEx2(int inputDevice, int outputDevice, int hwnd) { return 0; }
int SRTerminate(void) { return 0; }
int SRRecord(short format, short stereo, short bps, int sampleRate, int bitRate, char **fileName, int maxTime, char **encoding) { return 0; }
int SRPlayback(char **fileName) { return 0; }
int SRStop(void) { return 0; }
int SRPausePlayback(void) { return 0; }
int SRResumePlayback(void) { return 0; }
int SRSetPlaybackRate(double *percent) { return 0; }
int SRSetPlaybackVolume(double *percent) { return 0; }
