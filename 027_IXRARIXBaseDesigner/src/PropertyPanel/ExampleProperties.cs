/*
 * Plain class whose properties carry Browsable, DisplayName, Category and Editor attributes; each
 * Editor attribute pairs two free-form strings, such as "combo" with "products", rather than
 * editor type names.
 */
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.PropertyPanel
{ 
    class ExampleProperties
    {
        [Browsable(true), DisplayName("Image"), Category("Title Block"), Editor("file", "image")]
        public string ImageFile { get; set; }

        [Browsable(true), DisplayName("Title"), Category("Title Block")]
        public string title { get; set; }

        /// <summary>
        /// Product2D and Product3D share the display name "Label Offset" and differ only in their
        /// Editor strings.
        /// </summary>
        [Browsable(true), DisplayName("Label Offset"), Category("Product"), Editor("2d", "")]
        public int Product2D { get; set; }

        [Browsable(true), DisplayName("Label Offset"), Category("Product"), Editor("3d", "")]
        public int Product3D { get; set; }

        [Browsable(true), DisplayName("Product"), Category("Product"), Editor("combo", "products")]
        public int ProductID { get; set; }

        [Browsable(true), DisplayName("Fade"), Editor("numericupdown", "0,95,5")]
        public int FadePercent { get; set; }
    }
}
