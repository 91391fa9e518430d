using System.Drawing;
using System.CodeDom.Compiler;
using System.Resources;
using System.Runtime.CompilerServices;


internal sealed partial class ImageResources {
    
    /// <summary>
    /// Each field starts null and is filled only on first use, then shared by every caller.
    /// </summary>
    private static System.Drawing.Image image1;
    
    private static System.Drawing.Image image2;
    
    private static System.Drawing.Image image3;
    
    private static System.Drawing.Image image4;
    
    private static System.Drawing.Image image5;
    
    private static System.Drawing.Image image6;
    
    private static System.Drawing.Image image7;
    
    private static System.Drawing.Image image8;
    
    private static System.Drawing.Image image9;
    
    private static System.Drawing.Image image10;
    
    private static System.Drawing.Image image11;
    
    private static System.Drawing.Image image12;
    
    private static System.Drawing.Image image13;
    
    private static System.Drawing.Image image14;
    
    private static System.Drawing.Image image15;
    
    /// <summary>
    /// Only this entry is an Icon rather than an Image.
    /// </summary>
    private static System.Drawing.Icon icon16;
    
    private static System.Drawing.Image image17;
    
    private static System.Drawing.Image image18;
    
    /// <summary>
    /// Private constructor: the class only holds shared static images, so no instance is ever
    /// created; being partial, its members live in other parts of the class.
    /// </summary>
    private ImageResources() {
    }
}
