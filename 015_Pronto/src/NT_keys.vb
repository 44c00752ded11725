' Key bit masks are held in a 64-bit Long and combined with Or. Dots 4, 5, 6 and 8 take bits 0 to
' 3, dots 1, 2, 3 and 7 take bits 4 to 7, and each CR_n is bit 32+n.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Friend Enum NT_keys As Long
	None = 0
	''' <summary>
	''' 255 is dot1 through dot8 together, and braille (1023) adds L and R to that.
	''' </summary>
	fingers = 255
	braille = 1023
	dot1 = 16
	dot2 = 32
	dot3 = 64
	dot4 = 1
	dot5 = 2
	dot6 = 4
	dot7 = 128
	dot8 = 8
	dots1to6 = 119
	LR = 768
	L = 512
	R = 256
	FNa = 1024
	FNb = 2048
	FNc = 4096
	FNd = 8192
	FN = 15360
	Rec = 16384
	D1 = 1048576
	D2 = 2097152
	D3 = 4194304
	D4 = 65536
	D5 = 131072
	D6 = 262144
	D_all = 7798784
	''' <summary>
	''' D_all plus braille, which leaves Rec out.
	''' </summary>
	AllBraille = 7799807
	joy_push = 268435456
	joy_left = 134217728
	joy_right = 67108864
	joy_up = 33554432
	joy_down = 16777216
	joy_all = 520093696
	CR_0 = 4294967296L
	CR_1 = 8589934592L
	CR_2 = 17179869184L
	CR_3 = 34359738368L
	CR_4 = 68719476736L
	CR_5 = 137438953472L
	CR_6 = 274877906944L
	CR_7 = 549755813888L
	CR_8 = 1099511627776L
	CR_9 = 2199023255552L
	CR_10 = 4398046511104L
	CR_11 = 8796093022208L
	CR_12 = 17592186044416L
	CR_13 = 35184372088832L
	CR_14 = 70368744177664L
	CR_15 = 140737488355328L
	CR_16 = 281474976710656L
	CR_17 = 562949953421312L
	CR_18 = 1125899906842624L
	CR_19 = 2251799813685248L
	CR_20 = 4503599627370496L
	CR_21 = 9007199254740992L
	CR_22 = 18014398509481984L
	CR_23 = 36028797018963968L
	CR_24 = 72057594037927936L
	CR_25 = 144115188075855872L
	CR_26 = 288230376151711744L
	CR_27 = 576460752303423488L
	CR_28 = 1152921504606846976L
	CR_Extended = 2305843009213693952L
	''' <summary>
	''' Bits 32 through 49, which are CR_0 to CR_17, while CR_all sets bits 32 through 61, which are
	''' CR_0 to CR_Extended.
	''' </summary>
	CR_Pronto = 1125895611875328L
	CR_all = 4611686014132420608L
	CR_max = 2305843009213693952L
End Enum
