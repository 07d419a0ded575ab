/*
 * Rectangle shape that also carries an image, a file name and a page number, with no behavior of
 * its own.
 */
using System.Drawing;

namespace IXRARIX.BaseDesigner.Drawing
{
    public class PDF : Rectangle
    {
        public PDF(int id) : base(id) { }
        private PDF() { }
        
        public Image File { get; set; }
        public string Filename { get; set; }
        public int PageNumber { get; set; }
    }
}
