/*
 * Handles the payload pipeline: Compressor wraps byte arrays in GZip and unwraps them, and
 * Encryptor runs Rijndael with a key and IV derived entirely from one Guid. Both work on whole
 * in-memory arrays, so the full input and output are held at once.
 */
using System;
using System.IO;
using System.IO.Compression;
using System.Security.Cryptography;

namespace SolroRel.Laximo.Client
{
	public class Compressor
	{
		public static byte[] Compress(byte[] data)
		{
			using (var memStream = new MemoryStream())
			{
				using (var gzipStream = new GZipStream(memStream, CompressionMode.Compress))
				{
					gzipStream.Write(data, 0, data.Length);
					// Closing the GZip stream first writes its last compressed block and footer;
					// reading memStream before that would give a truncated result. ToArray still
					// works on the closed MemoryStream.
					gzipStream.Close();

					return memStream.ToArray();
				}
			}
		}

		public static byte[] Decompress(byte[] data)
		{
			using (var memStream = new MemoryStream(data))
			{
				using (var gzipStream = new GZipStream(memStream, CompressionMode.Decompress))
				{
					using (var resultStream = new MemoryStream())
					{
						gzipStream.CopyTo(resultStream);

						return resultStream.ToArray();
					}
				}
			}
		}
	}

	public class Encryptor
	{
		private static MD5CryptoServiceProvider md5 = new MD5CryptoServiceProvider();

		private byte[] key;
		private byte[] vector;
		private ICryptoTransform encryptor;
		private ICryptoTransform decryptor;
		private System.Text.UTF8Encoding encoder;

		private Guid _seed = Guid.Empty;

		/// <summary>
		/// The Guid gives 16 bytes and MD5 of them gives 16 more, so the key is 32 bytes (256
		/// bits). The IV is MD5 of that hash, 16 bytes, which matches Rijndael's default 128-bit
		/// block. The same Guid always yields the same key and IV, which lets Decrypt undo Encrypt.
		/// </summary>
		public Encryptor(Guid seed)
		{
			_seed = seed;
			var seedArray = _seed.ToByteArray();

			var hashArray = md5.ComputeHash(seedArray);
			var hashKeyVector = md5.ComputeHash(hashArray);

			var fullKey = new System.Collections.Generic.List<byte>();
			fullKey.AddRange(seedArray);
			fullKey.AddRange(hashArray);
			key = fullKey.ToArray();
			vector = hashKeyVector;

			RijndaelManaged RMCrypto = new RijndaelManaged();

			encryptor = RMCrypto.CreateEncryptor(key, vector);
			decryptor = RMCrypto.CreateDecryptor(key, vector);
			encoder = new System.Text.UTF8Encoding();
		}

		public string Encrypt(string unencrypted)

		{
			return Convert.ToBase64String(Encrypt(encoder.GetBytes(unencrypted)));
		}

		public string Decrypt(string encrypted)
		{
			return encoder.GetString(Decrypt(Convert.FromBase64String(encrypted)));
		}

		public byte[] Encrypt(byte[] buffer)
		{
			return Transform(buffer, encryptor);
		}

		public byte[] Decrypt(byte[] buffer)
		{
			return Transform(buffer, decryptor);
		}

		protected byte[] Transform(byte[] buffer, ICryptoTransform transform)
		{
			MemoryStream stream = new MemoryStream();
			// Disposing the CryptoStream flushes the final padded block into stream, so ToArray
			// must come after the using block.
			using (CryptoStream cs = new CryptoStream(stream, transform, CryptoStreamMode.Write))
			{
				cs.Write(buffer, 0, buffer.Length);
			}
			return stream.ToArray();
		}
	}
}
