/*
 * Holds an item's fixed id, text, page index and bounding box.
 */
using System.Drawing;

namespace BRAROZO.X4D.WebVerify.Core.Data
{
    public class ListItem
    {
        public int Id { get { return _id; } }
        private int _id;

        public string Text { get; set; }

        public Rectangle Box { get { return _box; } }
        private Rectangle _box;

        public int PageIndex { get; set; }

        public ListItem(int id)
        {
            _id = id;
        }

        public void SetBoxCoordinates(int l, int t, int r, int b)
        {
            // The edges 10, 20, 110, 70 give a 100-by-50 box at (10, 20).
            _box = new Rectangle(l, t, r-l, b-t);
        }
    }
}
