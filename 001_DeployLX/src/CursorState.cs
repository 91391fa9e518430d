/// <summary>
/// Holds a mutable cursor position, scope and validity flag, starting at its source segment's start
/// position; the shared Unset instance has no source and position -1.
/// </summary>
internal sealed class CursorState
{
	public static readonly CursorState Unset;

	internal int Position;

	internal int Generation;

	internal Segment Source;

	internal Scope ActiveScope;

	internal bool IsValid;

	static CursorState()
	{
		Unset = new CursorState(null);
		// Set after construction because a null source leaves Position at its default of 0.
		Unset.Position = -1;
	}

	public CursorState(Segment source) : this(source, null)
	{
	}

	public CursorState(Segment source, Scope scope)
	{
		Source = source;
		ActiveScope = scope;
		IsValid = true;
		if (source != null)
		{
			Position = source.GetStartPosition();
		}
	}

	public int GetPosition()
	{
		return Position;
	}

	public void SetPosition(int value)
	{
		Position = value;
	}

	public Scope GetScope()
	{
		return ActiveScope;
	}

	public void SetScope(Scope value)
	{
		ActiveScope = value;
	}

	public bool GetIsValid()
	{
		return IsValid;
	}

	public void SetIsValid(bool value)
	{
		IsValid = value;
	}

	public override string ToString()
	{
		// Only Position is formatted; scope, validity and source are left out.
		return string.Format(rv.dux(101997332), Position);
	}
}
