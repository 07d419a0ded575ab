/*
 * Plain holder that pairs a display text with a name. Both properties only read and write their
 * backing fields, and the parameterless constructor leaves both null.
 */
namespace IXRARIX.BaseDesigner.SidePanels
{
    public class ItmPnl
    {
        private string _Text;
        public string Text
        {
            get
            {
                return _Text;
            }
            set
            {
                _Text = value;
            }
        }
        private string _Name;
        public string Name
        {
            get
            {
                return _Name;
            }
            set
            {
                _Name = value;
            }

        }

        public ItmPnl() {}
        /// <summary>
        /// Stores text and name exactly as given, with no checks.
        /// </summary>
        public ItmPnl(string text, string name)
        {
            _Text = text;
            _Name = name;
        }
    }
}
