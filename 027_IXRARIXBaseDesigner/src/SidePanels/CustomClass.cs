/*
 * Holds editable values for a property grid, and most setters raise PropertyChanged so a bound
 * grid can refresh. The attributes on the integer, double, slider and choice properties select the
 * DotNetBar grid editor and its limits for each value. Two static helpers convert between a
 * Vector3 and an X/Y/Z dictionary.
 */
using System.Collections.Generic;
using System.ComponentModel;
using DevComponents.DotNetBar;

namespace IXRARIX.BaseDesigner.SidePanels
{
    public class CustomClass : INotifyPropertyChanged
    {
        public System.Drawing.Image Img
        {
            get { return img; }
            set { img = value; }
        }
        /// <summary>
        /// Setting Kind or Location raises PropertyChanged with that property's name, so listeners
        /// can tell which value changed.
        /// </summary>
        public IXRARIX.BaseDesigner.Information.Product.ObjectType Kind
        {
            get { return kind; }
            set
            {
                kind = value;
                OnPropertyChanged(new PropertyChangedEventArgs("Kind"));
            }
        }

        public IXRARIX.BaseDesigner.Drawing.Vector3 Location
        {
            get { return location; }
            set
            {
                location = value;
                OnPropertyChanged(new PropertyChangedEventArgs("Location"));
            }
        }
        // Define a base integer property           
        private int _IntegerValue = 0;
        [PropertyIntegerEditor(0, 100), Description("Uses integer value editor with min and max values defined. Min=0, Max=100")]
        public int IntegerValue
        {
            get { return _IntegerValue; }
            set { _IntegerValue = value; }
        }

        private double _DoubleValue = 0;
        [PropertyDoubleEditor(0D, 100D), Description("Uses double value editor with min and max values defined. Min=0, Max=100")]
        public double DoubleValue
        {
            get
            {
                return _DoubleValue;
            }
            set
            {
                _DoubleValue = value;
                OnPropertyChanged(new PropertyChangedEventArgs("DoubleValue"));
            }
        }
        private int _SliderEditor;
        [PropertySliderEditor(-10, 20, true, 40), Description("Office style slider property editor. Min=-10, Max=20")]
        public int SliderEditor
        {
            get
            {
                return _SliderEditor;
            }
            set
            {
                _SliderEditor = value;
                OnPropertyChanged(new PropertyChangedEventArgs("SliderEditor"));
            }
        }

        /// <summary>
        /// The comma-separated string lists the choices the grid offers: Option 1, Option 2 and
        /// Option 3.
        /// </summary>
        [PropertyMultiChoiceEditor("Option 1,Option 2,Option 3")]
        public string MultiStringOption { get { return _MultiStringOption; } set { _MultiStringOption = value; OnPropertyChanged(new PropertyChangedEventArgs("MultiStringOption")); } }
        private string _MultiStringOption;

        /// <summary>
        /// Offers the same three choices as MultiStringOption, with the editor's extra argument set
        /// to true, and stores the chosen text as one string.
        /// </summary>
        [PropertyMultiChoiceEditor("Option 1,Option 2,Option 3", true)]
        public string MultiSelect { get { return _MultiSelect; } set { _MultiSelect = value; OnPropertyChanged(new PropertyChangedEventArgs("MultiSelect")); } }
        private string _MultiSelect;

        public event PropertyChangedEventHandler PropertyChanged;
        protected virtual void OnPropertyChanged(PropertyChangedEventArgs e)
        {
            // Copying the delegate to a local first means that a handler removed on another thread
            // between the null check and the call cannot cause a null reference.
            PropertyChangedEventHandler handler = PropertyChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// Builds a three-entry dictionary keyed X, Y and Z, so a vector (1, 2, 3) becomes X=1,
        /// Y=2, Z=3.
        /// </summary>
        protected static Dictionary<string, double> VectorToProp(IXRARIX.BaseDesigner.Drawing.Vector3 v)
        {
            return new Dictionary<string, double>() { { "X", v.X }, { "Y", v.Y }, { "Z", v.Z } };
        }
        /// <summary>
        /// Inverse of VectorToProp. The dictionary must hold all of X, Y and Z, or the indexer
        /// throws KeyNotFoundException.
        /// </summary>
        protected static IXRARIX.BaseDesigner.Drawing.Vector3 PropToVector(Dictionary<string, double> d)
        {
            return new IXRARIX.BaseDesigner.Drawing.Vector3(d["X"], d["Y"], d["Z"]);
        }

        private System.Drawing.Image img;

        private IXRARIX.BaseDesigner.Information.Product.ObjectType kind;

        private IXRARIX.BaseDesigner.Drawing.Vector3 location;
    }
}
