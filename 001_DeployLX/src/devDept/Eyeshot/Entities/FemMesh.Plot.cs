namespace devDept.Eyeshot.Entities
{
    /// <summary>
    /// The rest of FemMesh: the triangle mesh it is built on and its plot state.
    /// </summary>
    public partial class FemMesh
    {
        public FemMesh(Mesh baseMesh)
        {
            BaseMesh = baseMesh;
        }

        /// <summary>
        /// The mesh geometry; sections and plots are taken from it.
        /// </summary>
        public Mesh BaseMesh { get; }

        /// <summary>
        /// True once the plot shows post-processing results.
        /// </summary>
        public bool PostProcessingApplied { get; private set; }

        /// <summary>
        /// Asks the viewport to redraw; the legend is not read. The overload with postProcessingOnly
        /// marks the mesh post-processed, then calls this one.
        /// </summary>
        public void ComputePlot(ViewportLayout viewportLayout, Legend theLegend)
        {
            viewportLayout.Invalidate();
        }
    }
}
