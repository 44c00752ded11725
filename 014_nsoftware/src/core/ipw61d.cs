using System;
using System.Security;


using nsoftware.core;

namespace nsoftware.core {
internal class CipherSizes {
    private int blockSize = 0;
    private int feedbackSize = 0;
    private int keySize = 0;

    public CipherSizes(int blockSizeInBits, int feedbackSizeInBits, int keySizeInBits) {
        blockSize = blockSizeInBits;
        feedbackSize = feedbackSizeInBits;
        keySize = keySizeInBits;
    }
}

internal abstract class SymmetricCipher: IDisposable
{
	//specifies the block, feedback, and key size in bits
	protected int blockSize;
	protected int feedbackSize;
	protected int keySize;

	//vectors indicating possible block, feedback, and key sizes (in bits) for this algorithm
	protected CipherSizes[] blockSizes;
	protected CipherSizes[] keySizes;

	//IV and key
	protected byte[] iv=null;
	protected byte[] key=null;

	//encryption mode used in this symmetric algorithm
	protected CipherMode cipherMode;

	//padding mode used in this symmetric algorithm
	protected PaddingMode paddingMode;

	public abstract ipw61b4 CreateEncryptor(byte[] key, byte[] iv);
	public abstract ipw61b4 CreateDecryptor(byte[] key, byte[] iv);

	//specifies cipher mode of operation for symmetric cipher
	public virtual void SetMode(CipherMode mode) { cipherMode=mode; }

	//specifies cipher padding mode for symmetric cipher
	public virtual void SetPadding(PaddingMode padding) { paddingMode=padding; }

	//disposable pattern
	private bool disposed=false;
	protected virtual void Dispose(bool disposing) {
		if (!disposed) {
			disposed=true;
		}
	}
	~SymmetricCipher() { Dispose(false); }
	public void Dispose() {
		Dispose(true);
	}
}

internal class CipherKeyInfo {
internal CipherMode Mode;
internal PaddingMode Padding;
internal byte[] IV;
}

    internal abstract class CryptoTransformBase
        : ipw61b4, IDisposable
    {
        protected bool canTransformMultipleBlocks = false;
        protected bool canReuseTransform = false;
        protected int inputBlockSize = 0;
        protected int outputBlockSize = 0;
        protected CipherKeyInfo keyInfo = null;

        public abstract byte[] ad(byte[] input, int offset, int count);
        protected abstract void TransformBlocks(byte[] input, int inputOffset, int count, byte[] output, int outputOffset);

        protected CryptoTransformBase(CipherKeyInfo key)
        {
            keyInfo = key;
        }

        public virtual int GetInputBlockSize() { return inputBlockSize; }
        public virtual int GetOutputBlockSize() { return outputBlockSize; }

        #region ICryptoTransform Members

        public virtual int d() { return GetInputBlockSize(); }

        public virtual int e() { return GetOutputBlockSize(); }

        #endregion

        //disposable pattern
        private bool disposed = false;
        protected virtual void Dispose(bool disposing) {
            if (!disposed) {
                disposed = true;
            }
        }

        ~CryptoTransformBase() { Dispose(false); }

        public void Dispose() {
            Dispose(true);
        }

        //this is the public interface exposed

        public int f(byte[] input, int inputOffset, int count, byte[] output, int outputOffset)
        {
            // Only the upper bound is checked; negative offsets or counts are left to the array
            // access.
            if (inputOffset + count > input.Length)
                throw new Exception("Input offset and length combination goes beyond bounds of array.");

            if (outputOffset + count > output.Length)
                throw new Exception("Output offset and length combination goes beyond bounds of array.");


            // Drops any trailing partial block, so only whole blocks reach TransformBlocks; the
            // return value tells the caller how many bytes were actually processed, e.g. count 20
            // with block size 8 gives 16.
            count = count / inputBlockSize * inputBlockSize;

            TransformBlocks(input, inputOffset, count, output, outputOffset);

            return count;
        }
    }

    internal abstract class EncryptingTransform
        : CryptoTransformBase
    {
        protected EncryptingTransform(CipherKeyInfo key)
            : base(key)
        {
        }

        public override byte[] ad(byte[] input, int offset, int count)
        {
            if (offset + count > input.Length)
                throw new Exception("Offset and length combination goes beyond bounds of array.");

            byte[] output;


            // PKCS7 always pads; otherwise only a length that is not a whole number of blocks is
            // padded, and with Padding None such input is rejected instead.
            if (count % inputBlockSize != 0 || keyInfo.Padding == PaddingMode.PKCS7)
            {
                if (keyInfo.Padding == PaddingMode.None)
                    throw new Exception("Length is not a multiple of InputBlockSize and Padding is set to None.");

                // Pads up to the next block boundary; with PKCS7, input already a multiple of the
                // block size gets a whole block of padding. With block size 8 and count 13,
                // padLength is 3 and the output is 16 bytes.
                int padLength = inputBlockSize - count % inputBlockSize;
                output = new byte[count + padLength];

                System.Array.Copy(input, offset, output, 0, count);

                switch (keyInfo.Padding)
                {
                    case PaddingMode.PKCS7:
                        {
                            for (int i = count; i < count + padLength; i++)
                                output[i] = (byte)padLength;
                            break;
                        }

                    case PaddingMode.Zeros:
                        {
                            for (int i = count; i < count + padLength; i++)
                                output[i] = 0;
                            break;
                        }
                }

                count += padLength;

                // The padded copy is transformed in place, with the same array as both input and
                // output.
                f(output, 0, count, output, 0);
            }
            else
            {
                output = new byte[count];

                f(input, offset, count, output, 0);
            }


            return output;
        }
    }

internal abstract class DecryptingTransform
    : CryptoTransformBase
    {
        protected DecryptingTransform(CipherKeyInfo key)
            : base(key) {
        }

        public override byte[] ad(byte[] input, int offset, int count) {
            if (offset + count > input.Length)
                throw new Exception("Offset and length combination goes beyond bounds of array.");

            // Decryption accepts only whole blocks, so a ciphertext whose length is not a multiple
            // of the block size is rejected here rather than truncated.
            if (count % ((uint)inputBlockSize) != 0)
                throw new Exception("Length must be a multiple of InputBlockSize.");


            byte[] output = new byte[count];

            f(input, offset, count, output, 0);

            return output;
        }
    }

internal abstract class HashFunction: ipw61b4, IDisposable
{

	//the size, in bits, of the resulting hash
	protected int hashSize=0;

	//the last computed hash value
	protected byte[] hashValue=new byte[0];

	//the number of bytes already hashed in the input buffer
	protected int hashedCount=0;

	public abstract void Initialize();
	protected abstract void HashCore(byte[] data, int offset, int count);
	protected abstract byte[] HashFinal();

	public virtual int GetInputBlockSize() { return 0; }
	public virtual int GetOutputBlockSize() { return 0; }

	public virtual int d() { return GetInputBlockSize(); }

	public virtual int e() { return GetOutputBlockSize(); }

	//these are provided to emulate ICryptoTransform interface

	public virtual int f(byte[] input, int inputOffset, int count, byte[] output, int outputOffset)
	{
		// Hashes the range and copies the input through unchanged; no digest is produced until ad
		// or HashFinal.
		HashCore(input, inputOffset, count);
		System.Array.Copy(input, inputOffset, output, outputOffset, count);

		return count;
	}

	public virtual byte[] ad(byte[] input, int offset, int count) {
		HashCore(input, offset, count);

		// Stores the digest in hashValue, while the returned array is a copy of the input range.
		hashValue = HashFinal();

		byte[] value=new byte[count];
		System.Array.Copy(input, offset, value, 0, count);

		return value;
	}

	//hash the whole array
	public byte[] ComputeHash(byte[] data)
	{
		byte[] value = ComputeHash(data, 0, data.Length);

		return value;
	}

	//with range
	public byte[] ComputeHash(byte[] data, int offset, int count)
	{
		//initialize the hash
		Initialize();

		//update the hash
		HashCore(data, offset, count);

		//retrieve the hash
		byte[] value = HashFinal();

		return value;
	}

	//this one actually takes a stream
	public byte[] ComputeHash(System.IO.Stream stream)
	{
		//initialize the hash
		Initialize();

		//update the hash 32K at a time
		int bytesRead;
		byte[] chunk = new byte[32768];
		// Reads until Read returns 0; short reads are hashed at their actual length.
		while ((bytesRead = stream.Read(chunk, 0, chunk.Length)) > 0)
			HashCore(chunk, 0, bytesRead);

		//retrieve the hash
		byte[] value = HashFinal();

		return value;
	}

	/// <summary>
	/// Names must match exactly and are case-sensitive; any other name throws.
	/// </summary>
	public static HashFunction Create(string name)
	{
		//special constructor to construct based on alg-name
		if (name.Equals("SHA1"))
			return new Sha1HashFunction();
		else if (name.Equals("MD5"))
			return new Md5HashFunction();

		throw new Exception("Hash algorithm " + name + " is not supported.");
	}

	//disposable pattern
	private bool disposed=false;
	/// <summary>
	/// Dispose() passes false and the finalizer passes true, the reverse of the pattern used in the
	/// other classes here.
	/// </summary>
	public void Dispose() { Dispose(false); }
	~HashFunction() { Dispose(true); }
	protected virtual void Dispose(bool disposing)
	{
		disposed=true;
	}
}

    internal partial class Sha1HashFunction
        : HashFunction
    {
        private uint[] state = new uint[20];
	private int bufferLength=0;

	//64-byte message block buffer
	private byte[] buffer=new byte[64];
	//message length in bits, high and low words
	private uint lengthHigh=0;
	private uint lengthLow=0;
	private bool finalized=false;

	//set when the message length counter overflows
	private bool overflow=false;

	public Sha1HashFunction()
	{
		hashSize = 160;

		//we must pad and initialize
		try { Initialize(); }
		catch (System.Exception) { }
	}

	public override void Initialize()
	{
		//all our SHA-1 variables
		lengthLow = 0;
		lengthHigh = 0;
		bufferLength = 0;
		state[0] = 0x67452301;
		state[1] = 0xEFCDAB89;
		state[2] = 0x98BADCFE;
		state[3] = 0x10325476;
		state[4] = 0xC3D2E1F0;

		finalized = false;
		overflow = false;
	}

	protected override byte[] HashFinal()
	{
		// Repeated calls without Initialize return the same digest, because padding is applied
		// only once.
		if (!finalized) {
			//finalize the hash and pad it
			PadMessage();

			//clear the buffer
			for (int i0 = 0; i0 < 64; i0++)
				buffer[i0] = (byte)0;

			lengthLow = 0;
			lengthHigh = 0;
			finalized = true;
		}

		//convert to a byte array
		byte[] value = new byte[20];
		for (int i = 0; i < 20; i++)
			value[i] = (byte)(state[i >> 2] >> 8 * (3 - (i & 0x03)));

		return value;
	}

	private void PadMessage()
	{
		// With at most 55 bytes buffered, the 0x80 byte and the 8-byte length both fit in this
		// block; otherwise an extra block of padding is compressed first.
		if (bufferLength <= 55) {
			buffer[bufferLength++] = (byte)0x80;

			while (bufferLength < 56)
				buffer[bufferLength++] = (byte)0;
		} else {
			buffer[bufferLength++] = (byte)0x80;

			while (bufferLength < 64)
				buffer[bufferLength++] = (byte)0;

			// Compresses the full padded block; the next loop then fills the following block with
			// zeros up to the length field.
			c();

			while (bufferLength < 56)
				buffer[bufferLength++] = (byte)0;
		}

		//message length in bits, big-endian
		buffer[56] = (byte)((lengthHigh >> 24) & 0xff);
		buffer[57] = (byte)((lengthHigh >> 16) & 0xff);
		buffer[58] = (byte)((lengthHigh >> 8) & 0xff);
		buffer[59] = (byte)(lengthHigh & 0xff);
		buffer[60] = (byte)((lengthLow >> 24) & 0xff);
		buffer[61] = (byte)((lengthLow >> 16) & 0xff);
		buffer[62] = (byte)((lengthLow >>  8) & 0xff);
		buffer[63] = (byte)(lengthLow & 0xff);

		c();
	}

	protected override void HashCore(byte[] data, int offset, int count)
	{
		//check operation validity
		if (data == null)
			throw new ArgumentNullException("data");

		// Stops consuming input once the 64-bit bit counter has wrapped, so bytes past that point
		// are silently ignored.
		while (count > 0 && !overflow) {
			//copy the data into the block buffer, one byte at a time
			count--;
			buffer[bufferLength++] = data[offset++];
			lengthLow += 8;

			// Each byte adds 8 to the low word, so the low word returns to exactly 0 when it
			// wraps, and the carry goes into the high word.
			if (lengthLow == 0) {
				lengthHigh++;

				if (lengthHigh == 0)
					overflow = true;
			}

			if (bufferLength == 64)
				c();
		}
	}

	private static uint[] roundConstants = new uint[4] {
		0x5A827999, 0x6ED9EBA1, 0x8F1BBCDC, 0xCA62C1D6
	};
    }

    internal class Md5HashFunction
        : HashFunction
    {
        //the state (buffer) of the MD5 object, 4 * 32 bits
	private uint[] state = new uint[4];

	//number of bits hashed, least significant word first
	private uint[] bitCount = new uint[2];

	//64-byte buffer for the transform method
	private byte[] buffer = new byte[64];

	public Md5HashFunction()
	{
		hashSize = 128;

		//we must pad and initialize
		try { Initialize(); }
		catch (System.Exception) { }
	}

	public override void Initialize()
	{
		//reset the counters
		bitCount[0] = bitCount[1] = 0;

		//our MD5 buffer magic numbers
		state[0] = 0x67452301;
		state[1] = 0xEFCDAB89;
		state[2] = 0x98BADCFE;
		state[3] = 0x10325476;
	}

	protected override void HashCore(byte[] data, int offset, int count)
	{
		//compute the number of bytes mod 64 that we already have in buffer
		int index = (int)((bitCount[0] >> 3) & (64 - 1));

		//update the number of bits
		bitCount[0] += (uint)(count << 3);
		// An unsigned sum smaller than what was added means the low word wrapped, so one is
		// carried into the high word.
		if (bitCount[0] < (uint)(count << 3))
			bitCount[1]++;  // overflow to msb

		// Adds the bits of count << 3 that do not fit in the low 32 bits.
		bitCount[1] += (uint)(count >> 29);

		//transform as many times as possible
		int partLength = 64 - index;
		int done;
		if (count >= partLength) {
			//fill the 64-byte buffer with as many bytes from the input as we can and pass it to transform
			System.Array.Copy(data, offset, buffer, index, partLength);
			Transform(buffer);

			//transform each following full 64-byte block
			byte[] block = new byte[64];
			// Runs only while a full 64-byte block remains after done; the leftover tail is
			// buffered below.
			for (done = partLength; done + (64 - 1) < count; done += 64)
			{
				System.Array.Copy(data, offset + done, block, 0, block.Length);
				Transform(block);
			}

			//start back at the beginning of the 64-byte buffer
			index = 0;
		} else {
			done = 0;
		}

		//keep the remaining input in the 64-byte buffer starting at index
		System.Array.Copy(data, offset + done, buffer, index, count - done);
	}

        protected override byte[] HashFinal()
	{
		//the byte-array representation of the bit-number
		byte[] lengthBytes = Encode(bitCount);

		//the number of bytes mod 64
		uint index = ((bitCount[0] >> 3) & (64 - 1));

		//pad up to 56 bytes mod 64
		uint padLength;
		// Pads to 56 bytes modulo 64 so that the 8-byte length ends a block; from index 56 or
		// above, padding runs into the next block, e.g. index 60 needs 60 bytes.
		if (index < 56) {
			padLength = 56 - index;
		} else {
			padLength = 120 - index;
		}

		//the first byte of padding is 0x80: one 1-bit, then zeros
		byte[] padding = new byte[padLength];
		padding[0] = (byte)0x80;

		//fill the rest of the padding with 0's
		for (int i = 1; i < padLength; i++)
			padding[i] = 0;

		//hash the padding and then the byte-array representation of the bit number
		HashCore(padding, 0, padding.Length);
		// Feeding exactly 8 length bytes completes the final block, which triggers the last
		// Transform.
		HashCore(lengthBytes, 0, lengthBytes.Length);
        return Encode(state);
		}

        //convert the int array to a byte array, least significant byte first
        byte[] Encode (uint[] words)
        {
            uint length = (uint)(words.Length * 4);
            byte[] bytes = new byte[length];

            uint word = 0, pos = 0;
            while (pos < length)
            {
                //store LSB first
                bytes[pos++] = (byte)words[word];

                bytes[pos++] = (byte)((words[word] >> 8));

                bytes[pos++] = (byte)((words[word] >> 16));

                bytes[pos++] = (byte)((words[word] >> 24));

                word++;
            }

            return bytes;
        }

	private void Transform(byte[] block)
    {
	// Every step writes the working copy; the state words change only at the end of the block.
	uint h0 = state[0], h1 = state[1], h2 = state[2], h3 = state[3];
        uint[] x = Decode(block);

	//first round
	h0 = h1 + RotateLeft(h0 + ((h1 & h2) | (~h1 & h3)) + x[ 0] + 0xd76aa478, 7);
	h3 = h0 + RotateLeft(h3 + ((h0 & h1) | (~h0 & h2)) + x[ 1] + 0xe8c7b756, 12);
	h2 = h3 + RotateLeft(h2 + ((h3 & h0) | (~h3 & h1)) + x[ 2] + 0x242070db, 17);
	h1 = h2 + RotateLeft(h1 + ((h2 & h3) | (~h2 & h0)) + x[ 3] + 0xc1bdceee, 22);
	h0 = h1 + RotateLeft(h0 + ((h1 & h2) | (~h1 & h3)) + x[ 4] + 0xf57c0faf, 7);
	h3 = h0 + RotateLeft(h3 + ((h0 & h1) | (~h0 & h2)) + x[ 5] + 0x4787c62a, 12);
	h2 = h3 + RotateLeft(h2 + ((h3 & h0) | (~h3 & h1)) + x[ 6] + 0xa8304613, 17);
	h1 = h2 + RotateLeft(h1 + ((h2 & h3) | (~h2 & h0)) + x[ 7] + 0xfd469501, 22);
	h0 = h1 + RotateLeft(h0 + ((h1 & h2) | (~h1 & h3)) + x[ 8] + 0x698098d8, 7);
	h3 = h0 + RotateLeft(h3 + ((h0 & h1) | (~h0 & h2)) + x[ 9] + 0x8b44f7af, 12);
	h2 = h3 + RotateLeft(h2 + ((h3 & h0) | (~h3 & h1)) + x[10] + 0xffff5bb1, 17);
	h1 = h2 + RotateLeft(h1 + ((h2 & h3) | (~h2 & h0)) + x[11] + 0x895cd7be, 22);
	h0 = h1 + RotateLeft(h0 + ((h1 & h2) | (~h1 & h3)) + x[12] + 0x6b901122, 7);
	h3 = h0 + RotateLeft(h3 + ((h0 & h1) | (~h0 & h2)) + x[13] + 0xfd987193, 12);
	h2 = h3 + RotateLeft(h2 + ((h3 & h0) | (~h3 & h1)) + x[14] + 0xa679438e, 17);
	h1 = h2 + RotateLeft(h1 + ((h2 & h3) | (~h2 & h0)) + x[15] + 0x49b40821, 22);

	//second round
	h0 = h1 + RotateLeft(h0 + ((h1 & h3) | (h2 & ~h3)) + x[ 1] + 0xf61e2562, 5);
	h3 = h0 + RotateLeft(h3 + ((h0 & h2) | (h1 & ~h2)) + x[ 6] + 0xc040b340, 9);
	h2 = h3 + RotateLeft(h2 + ((h3 & h1) | (h0 & ~h1)) + x[11] + 0x265e5a51, 14);
	h1 = h2 + RotateLeft(h1 + ((h2 & h0) | (h3 & ~h0)) + x[ 0] + 0xe9b6c7aa, 20);
	h0 = h1 + RotateLeft(h0 + ((h1 & h3) | (h2 & ~h3)) + x[ 5] + 0xd62f105d, 5);
	h3 = h0 + RotateLeft(h3 + ((h0 & h2) | (h1 & ~h2)) + x[10] + 0x02441453, 9);
	h2 = h3 + RotateLeft(h2 + ((h3 & h1) | (h0 & ~h1)) + x[15] + 0xd8a1e681, 14);
	h1 = h2 + RotateLeft(h1 + ((h2 & h0) | (h3 & ~h0)) + x[ 4] + 0xe7d3fbc8, 20);
	h0 = h1 + RotateLeft(h0 + ((h1 & h3) | (h2 & ~h3)) + x[ 9] + 0x21e1cde6, 5);
	h3 = h0 + RotateLeft(h3 + ((h0 & h2) | (h1 & ~h2)) + x[14] + 0xc33707d6, 9);
	h2 = h3 + RotateLeft(h2 + ((h3 & h1) | (h0 & ~h1)) + x[ 3] + 0xf4d50d87, 14);
	h1 = h2 + RotateLeft(h1 + ((h2 & h0) | (h3 & ~h0)) + x[ 8] + 0x455a14ed, 20);
	h0 = h1 + RotateLeft(h0 + ((h1 & h3) | (h2 & ~h3)) + x[13] + 0xa9e3e905, 5);
	h3 = h0 + RotateLeft(h3 + ((h0 & h2) | (h1 & ~h2)) + x[ 2] + 0xfcefa3f8, 9);
	h2 = h3 + RotateLeft(h2 + ((h3 & h1) | (h0 & ~h1)) + x[ 7] + 0x676f02d9, 14);
	h1 = h2 + RotateLeft(h1 + ((h2 & h0) | (h3 & ~h0)) + x[12] + 0x8d2a4c8a, 20);

	//third round
	h0 = h1 + RotateLeft(h0 + (h1 ^ h2 ^ h3) + x[ 5] + 0xfffa3942, 4);
	h3 = h0 + RotateLeft(h3 + (h0 ^ h1 ^ h2) + x[ 8] + 0x8771f681, 11);
	h2 = h3 + RotateLeft(h2 + (h3 ^ h0 ^ h1) + x[11] + 0x6d9d6122, 16);
	h1 = h2 + RotateLeft(h1 + (h2 ^ h3 ^ h0) + x[14] + 0xfde5380c, 23);
	h0 = h1 + RotateLeft(h0 + (h1 ^ h2 ^ h3) + x[ 1] + 0xa4beea44, 4);
	h3 = h0 + RotateLeft(h3 + (h0 ^ h1 ^ h2) + x[ 4] + 0x4bdecfa9, 11);
	h2 = h3 + RotateLeft(h2 + (h3 ^ h0 ^ h1) + x[ 7] + 0xf6bb4b60, 16);
	h1 = h2 + RotateLeft(h1 + (h2 ^ h3 ^ h0) + x[10] + 0xbebfbc70, 23);
	h0 = h1 + RotateLeft(h0 + (h1 ^ h2 ^ h3) + x[13] + 0x289b7ec6, 4);
	h3 = h0 + RotateLeft(h3 + (h0 ^ h1 ^ h2) + x[ 0] + 0xeaa127fa, 11);
	h2 = h3 + RotateLeft(h2 + (h3 ^ h0 ^ h1) + x[ 3] + 0xd4ef3085, 16);
	h1 = h2 + RotateLeft(h1 + (h2 ^ h3 ^ h0) + x[ 6] + 0x04881d05, 23);
	h0 = h1 + RotateLeft(h0 + (h1 ^ h2 ^ h3) + x[ 9] + 0xd9d4d039, 4);
	h3 = h0 + RotateLeft(h3 + (h0 ^ h1 ^ h2) + x[12] + 0xe6db99e5, 11);
	h2 = h3 + RotateLeft(h2 + (h3 ^ h0 ^ h1) + x[15] + 0x1fa27cf8, 16);
	h1 = h2 + RotateLeft(h1 + (h2 ^ h3 ^ h0) + x[ 2] + 0xc4ac5665, 23);

	//fourth round
	h0 = h1 + RotateLeft(h0 + (h2 ^ (h1 | ~h3)) + x[ 0] + 0xf4292244, 6);
	h3 = h0 + RotateLeft(h3 + (h1 ^ (h0 | ~h2)) + x[ 7] + 0x432aff97, 10);
	h2 = h3 + RotateLeft(h2 + (h0 ^ (h3 | ~h1)) + x[14] + 0xab9423a7, 15);
	h1 = h2 + RotateLeft(h1 + (h3 ^ (h2 | ~h0)) + x[ 5] + 0xfc93a039, 21);
	h0 = h1 + RotateLeft(h0 + (h2 ^ (h1 | ~h3)) + x[12] + 0x655b59c3, 6);
	h3 = h0 + RotateLeft(h3 + (h1 ^ (h0 | ~h2)) + x[ 3] + 0x8f0ccc92, 10);
	h2 = h3 + RotateLeft(h2 + (h0 ^ (h3 | ~h1)) + x[10] + 0xffeff47d, 15);
	h1 = h2 + RotateLeft(h1 + (h3 ^ (h2 | ~h0)) + x[ 1] + 0x85845dd1, 21);
	h0 = h1 + RotateLeft(h0 + (h2 ^ (h1 | ~h3)) + x[ 8] + 0x6fa87e4f, 6);
	h3 = h0 + RotateLeft(h3 + (h1 ^ (h0 | ~h2)) + x[15] + 0xfe2ce6e0, 10);
	h2 = h3 + RotateLeft(h2 + (h0 ^ (h3 | ~h1)) + x[ 6] + 0xa3014314, 15);
	h1 = h2 + RotateLeft(h1 + (h3 ^ (h2 | ~h0)) + x[13] + 0x4e0811a1, 21);
	h0 = h1 + RotateLeft(h0 + (h2 ^ (h1 | ~h3)) + x[ 4] + 0xf7537e82, 6);
	h3 = h0 + RotateLeft(h3 + (h1 ^ (h0 | ~h2)) + x[11] + 0xbd3af235, 10);
	h2 = h3 + RotateLeft(h2 + (h0 ^ (h3 | ~h1)) + x[ 2] + 0x2ad7d2bb, 15);
	h1 = h2 + RotateLeft(h1 + (h3 ^ (h2 | ~h0)) + x[ 9] + 0xeb86d391, 21);

	//add the result of this block to the current state
	state[0] += h0;
	state[1] += h1;
	state[2] += h2;
	state[3] += h3;
	}

	private static uint RotateLeft(uint value, int bits)
	{
		// Shift counts used here are between 4 and 23, so neither shift is 0 or 32.
		return (value << bits) | (value >> (32 - bits));
	}

	uint[] Decode(byte[] block)
        {
        int wordCount = block.Length / 4;
        uint[] words = new uint[wordCount];

		int pos = 0;
		for (int i = 0; i < wordCount; i++)
		{
            //convert byte array into int array, least significant byte first
			words[i] = ((uint)block[pos++]) | (((uint)block[pos++]) << 8) | (((uint)block[pos++]) << 16) | (((uint)block[pos++]) << 24);
		}

		return words;
	}
    }

}
