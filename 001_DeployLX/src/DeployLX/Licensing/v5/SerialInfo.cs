using System;
using System.Security.Cryptography;
using System.Text;

namespace DeployLX.Licensing.v5
{
	/// <summary>
	/// How a licence's codes are written, and its serial-number rule: its seed, when it has one. A
	/// serial is written in the 32 characters of method_12, with separators such as '-' between
	/// them; read as 5 bits a character, it makes bytes that end with a 4-byte number and a 4-byte
	/// check. The check must be
	/// the start of the SHA-256 hash of the seed and of the bytes before the check. The seed is the
	/// licence's own, written in the licence file, which is plain XML without a signature: the rule
	/// holds against the program's user, not against whoever edits the licence file. This library
	/// only checks serials; it issues none.
	/// </summary>
	internal sealed class SerialInfo
	{
		/// <summary>
		/// The 32 characters of the codes, a digit of 5 bits each: the letters without I and O and
		/// the digits without 0 and 1, so none is taken for another.
		/// </summary>
		internal const string Characters = "ABCDEFGHJKLMNPQRSTUVWXYZ23456789";

		private readonly int? seed;

		public SerialInfo(int? seed)
		{
			this.seed = seed;
		}

		public int? Seed { get { return this.seed; } }

		/// <summary>
		/// The characters serials are written in.
		/// </summary>
		public string method_12() { return Characters; }

		/// <summary>
		/// Whether serial passes the rule of seed; number and data (the bytes before the number) of a
		/// serial that passes. Letters count in either case; a character that is neither of the code
		/// nor a separator ('-' or ' ') fails it.
		/// </summary>
		public static bool Check(string serial, int seed, out int number, out byte[] data)
		{
			number = 0;
			data = null;
			byte[] bytes = Decode(serial);
			if (bytes == null || bytes.Length < 8) return false;
			byte[] signed = new byte[bytes.Length];
			signed[0] = (byte)(seed >> 24);
			signed[1] = (byte)(seed >> 16);
			signed[2] = (byte)(seed >> 8);
			signed[3] = (byte)seed;
			Array.Copy(bytes, 0, signed, 4, bytes.Length - 4);
			byte[] hash;
			using (SHA256 sha = SHA256.Create()) hash = sha.ComputeHash(signed);
			for (int i = 0; i < 4; i++)
			{
				if (hash[i] != bytes[bytes.Length - 4 + i]) return false;
			}
			number = bytes[bytes.Length - 8] << 24 | bytes[bytes.Length - 7] << 16 | bytes[bytes.Length - 6] << 8 | bytes[bytes.Length - 5];
			data = new byte[bytes.Length - 8];
			Array.Copy(bytes, data, data.Length);
			return true;
		}

		/// <summary>
		/// The bytes the characters of serial make, 5 bits each, first bit first, spare bits at the
		/// end dropped; null for null or for a character that is neither of the code nor a separator.
		/// </summary>
		private static byte[] Decode(string serial)
		{
			if (serial == null) return null;
			int bits = 0, count = 0;
			byte[] bytes = new byte[serial.Length * 5 / 8];
			int length = 0;
			foreach (char c in serial.ToUpperInvariant())
			{
				if (c == '-' || c == ' ') continue;
				int value = Characters.IndexOf(c);
				if (value < 0) return null;
				bits = (bits << 5 | value) & 0xFFF;
				count += 5;
				if (count < 8) continue;
				count -= 8;
				bytes[length++] = (byte)(bits >> count);
			}
			Array.Resize(ref bytes, length);
			return bytes;
		}

		/// <summary>
		/// The serial as reports show it: its first five characters of the code, the others as '*',
		/// the separators as they are. Null stays null.
		/// </summary>
		public static string Mask(string serial)
		{
			if (serial == null) return null;
			StringBuilder masked = new StringBuilder(serial);
			int shown = 0;
			for (int i = 0; i < masked.Length; i++)
			{
				if (masked[i] == '-' || masked[i] == ' ') continue;
				if (++shown > 5) masked[i] = '*';
			}
			return masked.ToString();
		}
	}
}
