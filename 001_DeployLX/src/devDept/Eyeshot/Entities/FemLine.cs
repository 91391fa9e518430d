/*
 * Pairs two vertex indices, handed to the base line, with a fixed element index that copies keep.
 */
namespace devDept.Eyeshot.Entities
{
    public class FemLine : devDept.Geometry.IndexLine
    {
        private readonly int elementIndex;

        public FemLine(int elementIndex, int v1, int v2)
            : base(v1, v2)
        {
            this.elementIndex = elementIndex;
        }

        /// <summary>
        /// The element index is read through the property and cannot change after construction.
        /// </summary>
        protected FemLine(FemLine another)
            : base(another)
        {
            this.elementIndex = another.ElementIndex;
        }

        public int ElementIndex => elementIndex;
    }
}
