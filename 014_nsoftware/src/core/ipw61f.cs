/*
 * Sets up DES encryption and decryption over 8-byte blocks. DesCipher holds the mode and padding,
 * which default to CBC and None, and each CreateEncryptor or CreateDecryptor call builds a new
 * DesKeyInfo from them, with its own copy of the IV and a schedule array passed to ipw61df.j
 * together with the key. The transforms then hand whole-block runs to ipw61df.i or ipw61df.h,
 * while length checks and padding stay in the base classes' ad and f.
 */
using System.Security;

using nsoftware.core;

namespace nsoftware.core
{
	internal class DesCipher : SymmetricCipher
	{
		public DesCipher() 
		{
			keySizes = new CipherSizes[]{new CipherSizes(64,64,0)};
			blockSizes = new CipherSizes[]{new CipherSizes(64,64,0)};

			feedbackSize = 64;
			keySize = 64;
			blockSize = 64;
			// Mode and padding are copied into each DesKeyInfo when a transform is created, so a
			// later SetMode or SetPadding leaves transforms made earlier unchanged.
			cipherMode = CipherMode.CBC;
			paddingMode = PaddingMode.None;
		}

		public override ipw61b4 CreateDecryptor(byte[] key, byte[] iv)
		{
			DesKeyInfo desKey = new DesKeyInfo();
			desKey.Mode = cipherMode;
			desKey.Padding = paddingMode;
			// The IV is cloned so the transform keeps its own copy, apart from the caller's array;
			// a null iv throws here.
			desKey.IV = (byte[]) iv.Clone();
			ipw61df.j(key, desKey.Schedule);

			//create a transform based on its own type
			DesDecryptingTransform des = new DesDecryptingTransform(desKey);
			return des;
		}
		public override ipw61b4 CreateEncryptor(byte[] key, byte[] iv)
		{
			DesKeyInfo desKey = new DesKeyInfo();
			desKey.Mode = cipherMode;
			desKey.Padding = paddingMode;
			desKey.IV = (byte[]) iv.Clone();
			ipw61df.j(key, desKey.Schedule);

			//create a transform based on its own type
			DesEncryptingTransform des = new DesEncryptingTransform(desKey);
			return des;
		}
    }

    internal class DesKeyInfo
            : CipherKeyInfo
    {
        //the DES key schedule
        internal uint[] Schedule = new uint[32];
    }

    internal class DesEncryptingTransform
            : EncryptingTransform
    {
        private DesKeyInfo desKey;

        public DesEncryptingTransform(DesKeyInfo key)
            : base(key)
        {
            canTransformMultipleBlocks = true;
            canReuseTransform = true;
            // With 8-byte blocks, the base f rounds count down to whole blocks, so 20 bytes become
            // 16 before TransformBlocks runs.
            inputBlockSize = 8;
            outputBlockSize = 8;

            // The cast gives typed access to the Schedule of the DesKeyInfo passed in.
            desKey = (DesKeyInfo)keyInfo;
        }

        //encryption algorithm
        protected override void TransformBlocks(byte[] input, int inputOffset, int count, byte[] output, int outputOffset)
        {
            ipw61df.i(input, inputOffset, count, output, outputOffset, desKey);
        }
    }

    internal class DesDecryptingTransform
            : DecryptingTransform
    {
        private DesKeyInfo desKey;

        public DesDecryptingTransform(DesKeyInfo key)
            : base(key)
        {
            canTransformMultipleBlocks = true;
            canReuseTransform = true;
            // Decrypting ad throws on a length that is not a multiple of 8 instead of padding or
            // truncating it.
            inputBlockSize = 8;
            outputBlockSize = 8;

            desKey = (DesKeyInfo)keyInfo;
        }

        //decryption algorithm
        protected override void TransformBlocks(byte[] input, int inputOffset, int count, byte[] output, int outputOffset)
        {
            ipw61df.h(input, inputOffset, count, output, outputOffset, desKey);
        }
    }
}
