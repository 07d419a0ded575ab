/*
 * Holds one layer's settings. Assigning LayerName splits a "group|name" string into LayerGroupName
 * and LayerName, while FullLayerName keeps the whole string.
 */
using IXRARIX.Common;
using System;

namespace IXRARIX.CADImportExport
{
    public struct LayerStruct
    {
        private string _LayerName;
        private string _FullLayerName;
        public string LayerName
        {
            get { return _LayerName; }
            set
            {
                // Only a "|" after the first character splits the name: "A|B" gives group A and
                // name B, while "|B" keeps the name "|B" with no group.
                int index = value.IndexOf("|");
                _FullLayerName = value;
                if (index > 0)
                {
                    this.LayerGroupName = value.Substring(0, index);
                    this._LayerName = value.Substring(index + 1, value.Length - (index + 1));
                }
                else
                {
                    this.LayerGroupName = null;
                    this._LayerName = value;
                }
            }
        }

        public string FullLayerName
        {
            get { return _FullLayerName; }
        }

        public EntColorProperties EntColor;
        public int IsEditable;
        public int IsVisible;
        public int LayerID;
        public string LayerGroupName;

    }
}
