/*
 * Implements a table-driven DES block cipher, a key derivation and check helper that hashes
 * secrets and caches the results, a DES-CBC form of that helper, a fixed-state IAsyncResult, and a
 * base class that holds charset settings and line-break constants. The static constructor of
 * ipw61df loads all its tables once. k expands 8 key bytes into 32 subkey words, which c applies
 * in ascending order and b in descending order to a two-word block in place. ipw61el is set up by
 * e; its d and c then run two stages, g and then f, and each stage checks the per-hash cache in mv
 * before computing. ipw61bi supplies y, z and aa through HMAC and through DES-CBC keyed from the
 * derived bytes, and ipw61bp sends named settings through c9 to its ipw61b2.
 */
namespace nsoftware.core
{
using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Text;
using System.Threading;
using nsoftware.core.j2cs;

internal partial class ipw61df:DesCipher {
/// <summary>
/// Sixteen per-round flags: true makes k rotate both key halves by two bits, false by one.
/// </summary>
private static bool[] a;
/// <summary>
/// A 256-entry byte table; e passes each key byte through it before the schedule is built.
/// </summary>
private static byte[] mj;
/// <summary>
/// mk, ml, mm and f map 6-bit groups of the left 28-bit key half to bits of v in k; g, mn, mo and
/// mp do the same for the right half into w. Each has 64 entries, one for each possible 6-bit
/// index.
/// </summary>
private static uint[] mk;
private static uint[] ml;
private static uint[] mm;
private static uint[] f;
private static uint[] g;
private static uint[] mn;
private static uint[] mo;
/// <summary>
/// mq and l through r are the eight 64-entry round tables OR-ed together in c and b: mq, m, o and q
/// are indexed by slices of the block word mixed with the even subkey, and l, n, p and r by slices
/// of the word mixed with the odd subkey and rotated right by 4.
/// </summary>
private static uint[] mp;
private static uint[] mq;
private static uint[] l;
private static uint[] m;
private static uint[] n;
private static uint[] o;
private static uint[] p;
private static uint[] q;
private static uint[] r;
/// <summary>
/// Builds the schedule from the first 8 bytes of b. ks must hold at least 32 words, and b itself is
/// rewritten by e.
/// </summary>
internal static void j(byte[] b,  uint[] ks) {
k(b, 0, ks);
}
/// <summary>
/// Replaces the 8 bytes starting at o with their mj entries, so the caller's key array is changed
/// in place.
/// </summary>
private static void e( byte[] b,  int o) {
for (int i = 0; i < 8; ++i) {
b[i + o] = ipw61df.mj[((int)b[i + o] & 255)];
}
}
/// <summary>
/// Reads four bytes as a little-endian word; the bytes 01 02 03 04 at o give 0x04030201.
/// </summary>
private static uint d( byte[] b,  int o) {
return ((uint)b[o + 3] << 24 & 4278190080U) | ((uint)b[o + 2] << 16 & 16711680U) | ((uint)b[o + 1] << 8 & 65280U) | ((uint)b[o] & 255U);
}
/// <summary>
/// Writes 16 pairs of subkey words, one pair for each round, into ks[0..31]; i advances by two each
/// round.
/// </summary>
internal static void k( byte[] b,  int o,  uint[] ks) {
ipw61df.e(b, o);
int i = 0;
uint xorl;
uint left = ipw61df.d(b, o);
uint l2 = ipw61df.d(b, 4 + o);
// Each xorl step swaps the bits picked by the mask between the two words, or within one word for
// the 18-bit shifts, so the bits are permuted without a table.
xorl = ((l2 >> 4) ^ left) & 252645135U;
left ^= xorl;
l2 ^= xorl << 4;
xorl = ((left << 18) ^ left) & 0xcccc0000;
left = left ^ xorl ^ (xorl >> 18);
xorl = ((l2 << 18) ^ l2) & 0xcccc0000;
l2 = l2 ^ xorl ^ (xorl >> 18);
xorl = ((l2 >> 1) ^ left) & 1431655765U;
left ^= xorl;
l2 ^= xorl << 1;
xorl = ((left >> 8) ^ l2) & 16711935U;
l2 ^= xorl;
left ^= xorl << 8;
xorl = ((l2 >> 1) ^ left) & 1431655765U;
left ^= xorl;
l2 ^= xorl << 1;
// Sends byte 0 of l2 to byte 2 and byte 2 to byte 0, drops its top byte, and moves the top 4 bits
// of left into bits 24–27. The next line cuts left to 28 bits, so both halves are 28-bit values.
l2 = ((l2 & 255U) << 16) | (l2 & 65280U) | ((l2 & 16711680U) >> 16) | ((left & 4026531840U) >> 4);
left &= 268435455U;
for (int round = 0; round < 16; round++) {
if (ipw61df.a[round]) {
// A rotation within 28 bits: bits shifted out at the bottom come back through the left shift by 26
// or 27, and the masks below drop whatever was pushed above bit 27.
left = (left >> 2) | (left << 26);
l2 = (l2 >> 2) | (l2 << 26);
} else {
left = (left >> 1) | (left << 27);
l2 = (l2 >> 1) | (l2 << 27);
}
left &= 268435455U;
l2 &= 268435455U;
uint v = ipw61df.mk[left & 63U] | ipw61df.ml[((left >> 6) & 3U) | ((left >> 7) & 60U)] | ipw61df.mm[((left >> 13) & 15U) | ((left >> 14) & 48U)] | ipw61df.f[((left >> 20) & 1U) | ((left >> 21) & 6U) | ((left >> 22) & 56U)];
uint w = ipw61df.g[l2 & 63U] | ipw61df.mn[((l2 >> 7) & 3U) | ((l2 >> 8) & 60U)] | ipw61df.mo[(l2 >> 15) & 63U] | ipw61df.mp[((l2 >> 21) & 15U) | ((l2 >> 22) & 48U)];
// ks[2r] keeps the low 16 bits of v in its low half and the low 16 bits of w in its high half.
// ks[2r+1] takes both high halves and is rotated left by 4, which cancels the rotate right by 4
// that c and b apply after the XOR, so the tables see the rotated block bits XOR-ed with the plain
// v and w bits.
ks[(i++)] = (w << 16) | (v & 65535U);
v = (v >> 16) | (w & 4294901760U);
v = (v << 4) | (v >> 28);
ks[(i++)] = v;
}
}
public ipw61df():base() {
}
/// <summary>
/// Transforms the block in data[0] and data[1] in place with a schedule from k, running 16 rounds
/// through subkeys ks[0] to ks[31] in ascending order.
/// </summary>
internal static void c( uint[] data,  uint[] ks) {
uint right;
uint work = ((data[1] >> 4) ^ data[0]) & 252645135U;
data[0] ^= work;
data[1] ^= work << 4;
work = ((data[0] >> 16) ^ data[1]) & 65535U;
data[1] ^= work;
data[0] ^= work << 16;
work = ((data[1] >> 2) ^ data[0]) & 858993459U;
data[0] ^= work;
data[1] ^= work << 2;
work = ((data[0] >> 8) ^ data[1]) & 16711935U;
data[1] ^= work;
data[0] ^= work << 8;
work = ((data[1] >> 1) ^ data[0]) & 1431655765U;
data[0] ^= work;
data[1] ^= work << 1;
// Rotates each word left by 1 and swaps them, so left and data[1] are the two halves and data[0]
// is used only as scratch inside the loop.
uint left = (data[1] << 1) | ((data[1] >> 31) & 1U);
data[1] = (data[0] << 1) | ((data[0] >> 31) & 1U);
// round takes the values 0, 8, 16 and 24. Each pass runs four half-rounds that alternate between
// changing left and data[1], using ks[round] through ks[round+7].
for (int round = 0; round < 32; round += 8) {
data[0] = data[1] ^ ks[round];
right = data[1] ^ ks[round + 1];
// A rotate right by 4: in a 32-bit uint, (right & 255) << 28 keeps only the low 4 bits and drops
// the rest as overflow.
right = (right >> 4) | ((right & 255U) << 28);
left ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
data[0] = left ^ ks[round + 2];
right = left ^ ks[round + 2 + 1];
right = (right >> 4) | ((right & 255U) << 28);
data[1] ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
data[0] = data[1] ^ ks[round + 4];
right = data[1] ^ ks[round + 4 + 1];
right = (right >> 4) | ((right & 255U) << 28);
left ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
data[0] = left ^ ks[round + 6];
right = left ^ ks[round + 6 + 1];
right = (right >> 4) | ((right & 255U) << 28);
data[1] ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
}
// Undoes the left rotation by 1 from before the loop, then the swaps restore the bit order.
left = (left >> 1) | (left << 31);
left &= 4294967295U;
data[1] = (data[1] >> 1) | (data[1] << 31);
data[1] &= 4294967295U;
work = ((data[1] >> 1) ^ left) & 1431655765U;
left ^= work;
data[1] ^= work << 1;
work = ((left >> 8) ^ data[1]) & 16711935U;
data[1] ^= work;
left ^= work << 8;
work = ((data[1] >> 2) ^ left) & 858993459U;
left ^= work;
data[1] ^= work << 2;
work = ((left >> 16) ^ data[1]) & 65535U;
data[1] ^= work;
left ^= work << 16;
work = ((data[1] >> 4) ^ left) & 252645135U;
data[0] = left ^ work;
data[1] ^= work << 4;
}
/// <summary>
/// Same as c, but it takes the subkey pairs from ks[30] down to ks[0]. For this Feistel structure
/// with the same ks, that reverses c.
/// </summary>
internal static void b( uint[] data,  uint[] ks) {
uint right;
uint work = ((data[1] >> 4) ^ data[0]) & 252645135U;
data[0] ^= work;
data[1] ^= work << 4;
work = ((data[0] >> 16) ^ data[1]) & 65535U;
data[1] ^= work;
data[0] ^= work << 16;
work = ((data[1] >> 2) ^ data[0]) & 858993459U;
data[0] ^= work;
data[1] ^= work << 2;
work = ((data[0] >> 8) ^ data[1]) & 16711935U;
data[1] ^= work;
data[0] ^= work << 8;
work = ((data[1] >> 1) ^ data[0]) & 1431655765U;
data[0] ^= work;
data[1] ^= work << 1;
uint left = (data[1] << 1) | ((data[1] >> 31) & 1U);
data[1] = (data[0] << 1) | ((data[0] >> 31) & 1U);
// round takes the values 30, 22, 14 and 6. The last pass uses ks[6], ks[4], ks[2] and ks[0], each
// with its odd partner, and then round becomes -2, which ends the loop.
for (int round = 30; round > 0; round -= 8) {
data[0] = data[1] ^ ks[round];
right = data[1] ^ ks[round + 1];
right = (right >> 4) | ((right & 255U) << 28);
left ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
data[0] = left ^ ks[round - 2];
right = left ^ ks[round - 2 + 1];
right = (right >> 4) | ((right & 255U) << 28);
data[1] ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
data[0] = data[1] ^ ks[round - 4];
right = data[1] ^ ks[round - 4 + 1];
right = (right >> 4) | ((right & 255U) << 28);
left ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
data[0] = left ^ ks[round - 6];
right = left ^ ks[round - 6 + 1];
right = (right >> 4) | ((right & 255U) << 28);
data[1] ^= ipw61df.l[right & 63U] | ipw61df.n[(right >> 8) & 63U] | ipw61df.p[(right >> 16) & 63U] | ipw61df.r[(right >> 24) & 63U] | ipw61df.mq[data[0] & 63U] | ipw61df.m[(data[0] >> 8) & 63U] | ipw61df.o[(data[0] >> 16) & 63U] | ipw61df.q[(data[0] >> 24) & 63U];
}
left = (left >> 1) | (left << 31);
left &= 4294967295U;
data[1] = (data[1] >> 1) | (data[1] << 31);
data[1] &= 4294967295U;
work = ((data[1] >> 1) ^ left) & 1431655765U;
left ^= work;
data[1] ^= work << 1;
work = ((left >> 8) ^ data[1]) & 16711935U;
data[1] ^= work;
left ^= work << 8;
work = ((data[1] >> 2) ^ left) & 858993459U;
left ^= work;
data[1] ^= work << 2;
work = ((left >> 16) ^ data[1]) & 65535U;
data[1] ^= work;
left ^= work << 16;
work = ((data[1] >> 4) ^ left) & 252645135U;
data[0] = left ^ work;
data[1] ^= work << 4;
}
/// <summary>
/// Copies the data behind each named ipw61a field into a new array through InitializeArray, which
/// needs the array size to match that data. If a field is missing, GetField returns null and the
/// type initializer throws.
/// </summary>
static ipw61df() {
BindingFlags flags = BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.Static | BindingFlags.Instance;
bool[] shifts = new bool[16];
RuntimeHelpers.InitializeArray((Array)shifts, typeof(global::ipw61a).GetField("r", flags).FieldHandle);
ipw61df.a = shifts;
byte[] parity = new byte[256];
RuntimeHelpers.InitializeArray((Array)parity, typeof(global::ipw61a).GetField("s", flags).FieldHandle);
ipw61df.mj = parity;
uint[] mkTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mkTable, typeof(global::ipw61a).GetField("t", flags).FieldHandle);
ipw61df.mk = mkTable;
uint[] mlTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mlTable, typeof(global::ipw61a).GetField("u", flags).FieldHandle);
ipw61df.ml = mlTable;
uint[] mmTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mmTable, typeof(global::ipw61a).GetField("v", flags).FieldHandle);
ipw61df.mm = mmTable;
uint[] fTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)fTable, typeof(global::ipw61a).GetField("w", flags).FieldHandle);
ipw61df.f = fTable;
uint[] gTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)gTable, typeof(global::ipw61a).GetField("x", flags).FieldHandle);
ipw61df.g = gTable;
uint[] mnTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mnTable, typeof(global::ipw61a).GetField("y", flags).FieldHandle);
ipw61df.mn = mnTable;
uint[] moTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)moTable, typeof(global::ipw61a).GetField("z", flags).FieldHandle);
ipw61df.mo = moTable;
uint[] mpTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mpTable, typeof(global::ipw61a).GetField("aa", flags).FieldHandle);
ipw61df.mp = mpTable;
uint[] mqTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mqTable, typeof(global::ipw61a).GetField("ab", flags).FieldHandle);
ipw61df.mq = mqTable;
uint[] lTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)lTable, typeof(global::ipw61a).GetField("ac", flags).FieldHandle);
ipw61df.l = lTable;
uint[] mTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)mTable, typeof(global::ipw61a).GetField("ad", flags).FieldHandle);
ipw61df.m = mTable;
uint[] nTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)nTable, typeof(global::ipw61a).GetField("ae", flags).FieldHandle);
ipw61df.n = nTable;
uint[] oTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)oTable, typeof(global::ipw61a).GetField("af", flags).FieldHandle);
ipw61df.o = oTable;
uint[] pTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)pTable, typeof(global::ipw61a).GetField("ag", flags).FieldHandle);
ipw61df.p = pTable;
uint[] qTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)qTable, typeof(global::ipw61a).GetField("ah", flags).FieldHandle);
ipw61df.q = qTable;
uint[] rTable = new uint[64];
RuntimeHelpers.InitializeArray((Array)rTable, typeof(global::ipw61a).GetField("ai", flags).FieldHandle);
ipw61df.r = rTable;
}
}

/// <summary>
/// Its state is set once by a constructor and never changes afterwards.
/// </summary>
class ipw61ev:IAsyncResult {
internal object a;
internal bool b;
internal bool c;
internal ipw61ev( object state) {
this.a = state;
}
internal ipw61ev( object state,  bool sync):this(state) {
this.b = sync;
}
internal ipw61ev( object state,  bool sync,  bool completed):this(state, sync) {
this.c = completed;
}
public object AsyncState {
get {
object result = this.a;
return result;
}
}
public bool CompletedSynchronously {
get {
bool result = this.b;
return result;
}
}
public bool IsCompleted {
get {
bool result = this.c;
return result;
}
}
/// <summary>
/// Returns null, so there is no handle to wait on and callers have to read IsCompleted instead.
/// </summary>
public WaitHandle AsyncWaitHandle {
get {
WaitHandle result = default(WaitHandle);
return result;
}
}
}
/// <summary>
/// Derives keys with the hash chosen by mu (1 or 2) and caches them in mv[mu]. Subclasses supply y,
/// z and aa.
/// </summary>
internal abstract class ipw61el {
/// <summary>
/// Slot 0 of mv and of mw stays null; slots 1 and 2 pair one cache with one hash, so mu must be 1
/// or 2 before any derivation.
/// </summary>
protected internal ipw61dm[] mv;
protected internal HashFunction[] mw;
private byte[] ms;
private byte[] mt;
/// <summary>
/// Holds the shared empty array mr until e replaces it.
/// </summary>
private byte[] b = mr;
protected internal int mu;
/// <summary>
/// Used by g on every path where it runs: on a cache miss, and on every call while my is true.
/// </summary>
internal ipw61dg mx = null;
internal bool my = false;
private static byte[] mr = new byte[0];
internal ipw61el() {
this.mv = new ipw61dm[]{null, 
new ipw61dm(), 
new ipw61dm()};
this.mw = new HashFunction[3];
// A hash that cannot be created leaves its slot null, and a later call to a then throws ipw61bn.
try {
this.mw[1] = HashFunction.Create("MD5");
}
catch (Exception e) {
}
try {
this.mw[2] = HashFunction.Create("SHA1");
}
catch (Exception e) {
}
}
/// <summary>
/// Stores the four inputs and selects the hash and cache index; it returns this so calls can be
/// chained.
/// </summary>
internal nsoftware.core.ipw61el e( byte[] session,  int recordType,  byte[] clientRandom,  byte[] serverRandom) {
this.b = session;
this.mu = recordType;
this.ms = clientRandom;
this.mt = serverRandom;
return this;
}
private static byte[] a( HashFunction d,  byte[] first) {
if (d == null) {
throw new ipw61bn(nsoftware.core.j2cs.ipw61s.e("Could not find the hash algorithm."));
}
nsoftware.core.ipw61j stream = new nsoftware.core.ipw61j().r(first);
int copied;
// copied starts at the input length and doubles while twice its value is at most 4096. With a
// 10-byte input the body runs 9 times, for copied values from 10 up to 2560.
for (copied = first.Length; copied * 2 <= 4096; copied *= 2) {
stream.e(stream.aa(), 0, stream.x());
}
byte[] that = stream.ab();
byte[] result = d.ComputeHash(new System.IO.MemoryStream(that));
return result;
}
/// <summary>
/// Hashes crandom, srandom and crandom again, and always returns a result of 64 bytes.
/// </summary>
private static byte[] l( HashFunction d,  byte[] crandom,  byte[] srandom) {
byte[] first = new nsoftware.core.ipw61j().v(crandom).v(srandom).v(crandom).ab();
byte[] result = d.ComputeHash(first);
if (result.Length > 64) {
result = d.ComputeHash(result);
}
// Shorter digests fill the front of a new 64-byte array whose tail stays zero; a 20-byte digest
// leaves bytes 20–63 at zero.
if (result.Length < 64) {
first = result;
result = new byte[64];
nsoftware.core.j2cs.ipw61v.b(first, 0, result, 0, first.Length);
}
return result;
}
/// <summary>
/// Looks up premaster in mv[mu] first. When my is true, the result, computed if it is missing, is
/// always sent to mx.jy as text through ipw61b2.ak(8, …).
/// </summary>
private byte[] g( byte[] premaster) {
byte[] result = this.mv[this.mu].b(premaster);
if (this.my) {
if (result == null) {
result = ipw61el.a(this.mw[this.mu], premaster);
this.mv[this.mu].e(premaster, result);
}
this.mx.jy(new nsoftware.core.j2cs.ipw61s(premaster), this.mu, new nsoftware.core.j2cs.ipw61s[]{new nsoftware.core.j2cs.ipw61s(nsoftware.core.ipw61b2.ak(8, result))});
}
// On a miss, the one-element entry array serves as an out slot for mx.jy. If mx.jy fills it with a
// non-empty value, that value is decoded with ipw61b2.al; otherwise the hash is computed and
// handed back to mx.jy. In both cases the result is then stored in the cache.
if (result == null) {
nsoftware.core.j2cs.ipw61s[] entry = new nsoftware.core.j2cs.ipw61s[]{nsoftware.core.j2cs.ipw61s.e("")};
this.mx.jy(new nsoftware.core.j2cs.ipw61s(premaster), this.mu, entry);
if (entry[0].s() != 0) {
result = nsoftware.core.ipw61b2.al(8, entry[0].u());
}
else {
result = ipw61el.a(this.mw[this.mu], premaster);
this.mx.jy(new nsoftware.core.j2cs.ipw61s(premaster), this.mu, new nsoftware.core.j2cs.ipw61s[]{new nsoftware.core.j2cs.ipw61s(nsoftware.core.ipw61b2.ak(8, result))});
}
this.mv[this.mu].e(premaster, result);
}
return result;
}
/// <summary>
/// The cache key is masterSecret followed by b, and b is also passed to l as the second random.
/// </summary>
private byte[] f( byte[] masterSecret) {
byte[] temp = new nsoftware.core.ipw61j().v(masterSecret).v(this.b).ab();
byte[] result = this.mv[this.mu].c(temp);
if (result == null) {
result = ipw61el.l(this.mw[this.mu], masterSecret, this.b);
this.mv[this.mu].d(temp, result);
}
return result;
}
/// <summary>
/// d runs both stages on ms, and c runs them on mt.
/// </summary>
internal byte[] d() {
byte[] result = this.f(this.g(this.ms));
return result;
}
internal byte[] c() {
byte[] result = this.f(this.g(this.mt));
return result;
}
/// <summary>
/// Returns the first 12 bytes of y's output.
/// </summary>
internal byte[] h( byte[] masterSecret) {
byte[] result = new byte[12];
byte[] firstHash = this.y(masterSecret);
nsoftware.core.j2cs.ipw61v.b(firstHash, 0, result, 0, result.Length);
return result;
}
internal abstract byte[] y( byte[] masterSecret);
/// <summary>
/// Tries hash index 2 and then 1, comparing the first 12 bytes of y(verify) with computed. mu stays
/// at the index that matched, so later calls use that hash; if neither matches, mu ends at 0.
/// </summary>
internal bool j( byte[] verify,  byte[] computed) {
this.mu = 2;
while (this.mu > 0) {
try {
if (nsoftware.core.ipw61j.i(this.h(verify), computed)) {
return true;
}
}
catch (ipw61bn e) {
}
this.mu--;
}
return false;
}
/// <summary>
/// i and k both use the bytes from c() as the key material for the subclass transform.
/// </summary>
internal byte[] i( byte[] source,  byte[] result) {
byte[] computed = this.z(source, result, this.c());
return computed;
}
internal abstract byte[] z( byte[] source,  byte[] result,  byte[] key);
internal byte[] k( byte[] input,  byte[] seed) {
byte[] data = this.aa(input, seed, this.c());
return data;
}
internal abstract byte[] aa( byte[] input,  byte[] seed,  byte[] key);
}
/// <summary>
/// Keeps one DES instance set to CBC with no padding, so b must fill out any partial final block
/// itself.
/// </summary>
internal class ipw61bi:ipw61el {
private DesCipher a;
internal ipw61bi() {
this.a = new ipw61df();
this.a.SetMode(CipherMode.CBC);
this.a.SetPadding(PaddingMode.None);
}
internal override byte[] y( byte[] masterSecret) {
byte[] data = Hmac.Compute(this.mw[this.mu], this.d(), masterSecret);
return data;
}
internal override byte[] z( byte[] source,  byte[] result,  byte[] key) {
byte[] data = this.b(source, result, key, true);
return data;
}
internal override byte[] aa( byte[] input,  byte[] seed,  byte[] key) {
byte[] data = this.b(input, seed, key, false);
return data;
}
/// <summary>
/// The DES key is key[0..7] and the IV is key[8..15] XOR seed[0..7], so key needs at least 16 bytes
/// and seed at least 8. Any failure is rethrown wrapped in ipw61bn.
/// </summary>
private byte[] b( byte[] arg,  byte[] seed,  byte[] key,  bool enc) {
try {
byte[] ks = new byte[8];
Array.Copy(key, 0, ks, 0, ks.Length);
byte[] ivec = new byte[8];
for (int i = 0; i < 8; i++) {
ivec[i] = (byte)(key[8 + i] ^ seed[i]);
}
ipw61b4 t = enc ? this.a.CreateEncryptor(ks, ivec) : this.a.CreateDecryptor(ks, ivec);
int blocksize = t.d();
// j is the size of the last block, from 1 to blocksize, and m is the number of blocks before it.
// For 20 bytes with an 8-byte block, j = 4 and m = 2: two blocks go through f, and the last 4
// bytes are zero-filled to 8 and passed to ad.
int j = (arg.Length - 1) % blocksize + 1;
int m = (arg.Length - 1) / blocksize;
int begin = 0;
int position = 0;
byte[] estimate = new byte[(m + 1) * t.e()];
while (m > 0) {
position += t.f(arg, begin, blocksize, estimate, position);
begin += blocksize;
m--;
}
// The short last block is copied into a fresh zeroed buffer, so the caller's array is not changed.
// An empty input gives j = 0 and m = 0, so one all-zero block is processed.
if (j < blocksize) {
byte[] bytes = arg;
arg = new byte[blocksize];
Array.Copy(bytes, begin, arg, 0, j);
begin = 0;
}
byte[] tail = t.ad(arg, begin, blocksize);
Array.Copy(tail, 0, estimate, position, tail.Length);
return estimate;
}
catch (Exception e) {
throw new ipw61bn(e);
}
}
}
internal class ipw61bp:IDisposable {
public static byte[] b;
public bool a;
protected internal ipw61b2 q;
private bool r;
protected internal object s;
/// <summary>
/// Sets up shared constants: the byte arrays hold CR (13) and LF (10) in single, paired and doubled
/// forms.
/// </summary>
static ipw61bp() {
ipw61bp.b = new byte[0];
ipw61bp.mz = new char[0];
ipw61bp.d = nsoftware.core.j2cs.ipw61s.e("");
ipw61bp.e = nsoftware.core.j2cs.ipw61s.e("\r");
ipw61bp.f = nsoftware.core.j2cs.ipw61s.e("\n");
ipw61bp.g = nsoftware.core.j2cs.ipw61s.l(ipw61bp.e, ipw61bp.f);
ipw61bp.h = nsoftware.core.j2cs.ipw61s.e(":");
ipw61bp.i = new byte[1];
ipw61bp.j = new byte[1];
ipw61bp.k = new byte[2];
ipw61bp.l = new byte[4];
ipw61bp.m = "\r\n";
ipw61bp.n = new byte[2];
ipw61bp.o = "\\";
ipw61bp.p = nsoftware.core.j2cs.ipw61s.e("");
ipw61bp.i[0] = 13;
ipw61bp.j[0] = 10;
ipw61bp.k[0] = 13;
ipw61bp.k[1] = 10;
ipw61bp.l[0] = 13;
ipw61bp.l[1] = 10;
ipw61bp.l[2] = 13;
ipw61bp.l[3] = 10;
ipw61bp.n[0] = 13;
ipw61bp.n[1] = 10;
}
internal ipw61bp( object instance) {
this.a = false;
this.q = new ipw61b2(false);
this.r = true;
this.s = instance;
// Uses charset mode 1 when the system default is code page 932, the Japanese Shift-JIS page, and
// mode 0 otherwise.
if (Encoding.Default.CodePage == 932) {
this.c(1);
}
else {
this.c(0);
}
}
/// <summary>
/// Both the finalizer and Dispose go through ae, which does nothing here; subclasses override it to
/// release resources.
/// </summary>
~ipw61bp() {
this.ae(false);
}
public void Dispose() {
this.ae(true);
}
internal virtual void ae( bool disposing) {
}
public virtual void af( bool sticky) {
}
public virtual void c( int charsetMode) {
this.q.q(charsetMode);
}
public virtual int hg() {
int result = this.q.ag();
return result;
}
public virtual void bs( nsoftware.core.j2cs.ipw61s charset) {
this.q.ac(charset);
}
public virtual nsoftware.core.j2cs.ipw61s hi() {
nsoftware.core.j2cs.ipw61s result = this.q.ah();
return result;
}
public void cs( bool sticky) {
this.r = sticky;
}
public bool hh() {
bool result = this.r;
return result;
}
/// <summary>
/// When aspect.b() is false, the charset, the charset mode or the sticky flag is applied and the
/// empty string is returned. Otherwise the current value comes back, with numbers and booleans
/// turned into text by concatenation with the empty string.
/// </summary>
protected internal virtual nsoftware.core.j2cs.ipw61s c9( nsoftware.core.ipw61en aspect) {
nsoftware.core.j2cs.ipw61s result;
if (aspect.a(nsoftware.core.j2cs.ipw61s.e("charset")) || aspect.a(nsoftware.core.j2cs.ipw61s.e("encoding"))) {
if (!aspect.b()) {
this.bs(aspect.g());
result = ipw61bp.d;
}
else {
result = this.hi();
}
}
else if (aspect.a(nsoftware.core.j2cs.ipw61s.e("charsetmode"))) {
if (!aspect.b()) {
this.c(aspect.c());
result = ipw61bp.d;
}
else {
result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.hg());
}
}
else {
// Any name other than the ones above is rejected with ipw61bn(202) unless aspect.a matches the
// empty string, which selects the sticky flag.
if (!aspect.a(nsoftware.core.j2cs.ipw61s.e(""))) {
throw new ipw61bn(202);
}
if (!aspect.b()) {
this.cs(aspect.e());
result = ipw61bp.d;
}
else {
result = nsoftware.core.j2cs.ipw61s.e(nsoftware.core.j2cs.ipw61s.c(ipw61bp.d) + this.hh());
}
}
return result;
}
/// <summary>
/// Parses the setting text into an ipw61en and dispatches it through c9.
/// </summary>
public nsoftware.core.j2cs.ipw61s bt( nsoftware.core.j2cs.ipw61s setting) {
nsoftware.core.j2cs.ipw61s result = this.c9(new nsoftware.core.ipw61en(setting));
return result;
}
public static char[] mz;
public static nsoftware.core.j2cs.ipw61s d;
public static nsoftware.core.j2cs.ipw61s e;
public static nsoftware.core.j2cs.ipw61s f;
public static nsoftware.core.j2cs.ipw61s g;
public static nsoftware.core.j2cs.ipw61s h;
public static nsoftware.core.j2cs.ipw61s p;
public static byte[] i;
public static byte[] j;
public static byte[] k;
public static byte[] l;
public static byte[] n;
public static string m;
public static string o;
}
}
