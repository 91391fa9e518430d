// Stand-in for the obfuscator's encoded string table (rv.dux), which cannot be had here: its texts
// are stored encoded and are not to be decoded. It returns the entry's id as text, so a caller
// shows which entry it asked for, never the entry's text.
internal static class rv
{
	public static string dux(int id)
	{
		return id.ToString(System.Globalization.CultureInfo.InvariantCulture);
	}
}
