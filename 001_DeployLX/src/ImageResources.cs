/*
 * Holds one static slot per image, plus a single icon slot, shared across the program through the
 * type. Instances can't be created outside the class.
 */
using System.Drawing;
using System.CodeDom.Compiler;
using System.Resources;
using System.Runtime.CompilerServices;


internal sealed partial class ImageResources {
    
    /// <summary>
    /// Static fields start as null until assigned, so readers of any slot must handle null.
    /// </summary>
    private static System.Drawing.Image defaultIcon;
    
    private static System.Drawing.Image infoIcon;
    
    private static System.Drawing.Image warningIcon;
    
    private static System.Drawing.Image errorIcon;
    
    private static System.Drawing.Image helpIcon;
    
    private static System.Drawing.Image pageIcon;
    
    private static System.Drawing.Image requiredIcon;
    
    private static System.Drawing.Image image8;
    
    private static System.Drawing.Image image9;
    
    private static System.Drawing.Image image10;
    
    private static System.Drawing.Image image11;
    
    private static System.Drawing.Image backIcon;
    
    private static System.Drawing.Image smallInfoIcon;
    
    private static System.Drawing.Image bulletIcon;
    
    private static System.Drawing.Image activateIcon;
    
    /// <summary>
    /// The only slot typed as Icon rather than Image, so it can't be used interchangeably with the
    /// others.
    /// </summary>
    private static System.Drawing.Icon formIcon;
    
    private static System.Drawing.Image image17;
    
    private static System.Drawing.Image image18;
    
    /// <summary>
    /// Private so no instances can be made from outside the class.
    /// </summary>
    private ImageResources() {
    }
}
