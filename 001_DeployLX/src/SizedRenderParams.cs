/*
 * Extends Eyeshot render parameters with a size that callers store through SetSize and read back
 * through GetSize.
 */
using devDept.Eyeshot;

internal sealed class SizedRenderParams : RenderParams
{
	/// <summary>
	/// Holds zero width and height until SetSize is called.
	/// </summary>
	private System.Drawing.Size size;

	public SizedRenderParams(ViewportLayout viewportLayout, Viewport viewport) : base(viewportLayout, viewport)
    {
	}

    public System.Drawing.Size GetSize()
    {
        return size;
    }

    public void SetSize(System.Drawing.Size value)
    {
        size = value;
    }
}
