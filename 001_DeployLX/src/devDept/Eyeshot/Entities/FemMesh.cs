using devDept.Graphics;
using devDept.Geometry;

namespace devDept.Eyeshot.Entities
{   
    public partial class FemMesh : Entity, IFace
    {
        /// <summary>
        /// Calculates intersections between this mesh and a plane.
        /// </summary>
        public ICurve[] Section(Plane pln, double tol)
        {
            // Sectioning uses BaseMesh, so the result follows its geometry, whatever the plot
            // shows.
            return BaseMesh.Section(pln, tol);
        }

        /// <summary>
        /// Computes the plot of the FEM mesh.
        /// </summary>
        /// <param name="viewportLayout"></param>
        /// <param name="theLegend">the legend object used to colour the mesh</param>
        /// <param name="postProcessingOnly">if true, the mesh is marked as showing post-processing results</param>
        public void ComputePlot(ViewportLayout viewportLayout, Legend theLegend, bool postProcessingOnly)
        {
            if (postProcessingOnly)
            {
                // The flag is only ever set here, never cleared, so a call with false leaves an
                // earlier true in place.
                PostProcessingApplied = true;
            }

            // Runs after the flag is set, whether postProcessingOnly is true or false.
            ComputePlot(viewportLayout, theLegend);
        }

    }
}
