using System.Collections.Generic;
using System.Drawing;

namespace BRAROZO.X4D.CAT
{
    /// <summary>
    /// Structural information for text, for example paragraphs, lines, etc. This class
    /// represents one single structural item i.e. a list item that contains a list of indices.
    /// A TextStructure consists of multiple TextItems! This is similar to
    /// a two dimensional structure, i.e. multiple paragraphs with indices to text.
    /// </summary>
    public class TextItems
    {
        public TextItems()
        {
            Indices = new List<int>();
        }

        /// <summary>
        /// Region covered by this item; not used when resolving indices.
        /// </summary>
        public Rectangle BoundingBox { get; set; }

        /// <summary>
        /// Indices point to text items or, for non-target structures, to items of the same
        /// structure.
        /// </summary>
        public List<int> Indices { get; set; }
    }
}
