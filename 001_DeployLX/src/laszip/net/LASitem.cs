/*
 * Describes one point-record item by its kind, its size and its version number.
 */
using System;

namespace laszip.net
{
	internal class LASitem
	{
		public LASitem.Type Kind;

		public ushort Size;

		public ushort Version;

		public enum Type
		{
			BYTE,
			SHORT,
			INT,
			LONG,
			FLOAT,
			DOUBLE,
			POINT10,
			GPSTIME11,
			RGB12,
			WAVEPACKET13,
			POINT14,
			/// <summary>
			/// The explicit 11 matches the next value after POINT14, which is 10.
			/// </summary>
			RGBNIR14 = 11
		}
	}
}
