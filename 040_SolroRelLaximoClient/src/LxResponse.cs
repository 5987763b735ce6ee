/*
 * Carries a status, optional error text and an encrypted payload. ExtractData decrypts the payload
 * with a Guid, decompresses it, then reads the UTF-8 JSON as T.
 */
using System;
using System.Text;
using Newtonsoft.Json;

namespace SolroRel.Laximo.Client
{
	public class LxResponse
	{

		public string StatusCode { get; set; }
		public string StatusDescription { get; set; }

		/// <summary>
		/// Ignore drops these properties from serialized JSON while they are null.
		/// </summary>
		[JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string ErrorDescription { get; set; }

		[JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)]
		public string ErrorStackTrace { get; set; }

		public byte[] Data { get; set; }

		[JsonProperty(DefaultValueHandling = DefaultValueHandling.Ignore)]
		public object Result { get; set; }

		/// <summary>
		/// Decompress only accepts the decrypted bytes, so the Guid must be the one used to
		/// encrypt.
		/// </summary>
		public T ExtractData<T>(Guid key)
		{
			Encryptor enc = new Encryptor(key);

			byte[] decrdata = enc.Decrypt(Data);
			decrdata = Compressor.Decompress(decrdata);

			return JsonConvert.DeserializeObject<T>(Encoding.UTF8.GetString(decrdata));
		}
	}
}
