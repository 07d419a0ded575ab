/*
 * Shows four panel load texts in the property grid. Each text is stored in a hidden block
 * attribute on the product insert, so the values are kept on the drawing entity. The constructor
 * binds each field once, and the properties then read and write that attribute's Value directly.
 */
using IXRARIX.BaseDesigner.Drawing;
using System.ComponentModel;

namespace IXRARIX.BaseDesigner.Information
{
    public class PanelInstanceInfo : InstanceInfo
    {
        /// <summary>
        /// Each field is set in the constructor and is never null afterwards, so the property
        /// getters need no null check.
        /// </summary>
        private BlockAttribute load1;
        private BlockAttribute load2;
        private BlockAttribute load3;
        private BlockAttribute load4;

        public PanelInstanceInfo(ProductInsert ent, int uid) : base(ent, uid)
        {
            this.load1 = AssociateAttWithProperty(ent, "PanelLoad1");
            this.load2 = AssociateAttWithProperty(ent, "PanelLoad2");
            this.load3 = AssociateAttWithProperty(ent, "PanelLoad3");
            this.load4 = AssociateAttWithProperty(ent, "PanelLoad4");
        }

        [Browsable(true)]
        [DisplayName("Load 1")]
        [CategoryAttribute("Panel")]
        public string Load1
        {
            get { return this.load1.Value; }
            set { this.load1.Value = value; }
        }

        [Browsable(true)]
        [DisplayName("Load 2")]
        [CategoryAttribute("Panel")]
        public string Load2
        {
            get { return this.load2.Value; }
            set { this.load2.Value = value; }
        }

        [Browsable(true)]
        [DisplayName("Load 3")]
        [CategoryAttribute("Panel")]
        public string Load3
        {
            get { return this.load3.Value; }
            set { this.load3.Value = value; }
        }

        [Browsable(true)]
        [DisplayName("Load 4")]
        [CategoryAttribute("Panel")]
        public string Load4
        {
            get { return this.load4.Value; }
            set { this.load4.Value = value; }
        }

        /// <summary>
        /// Reuses the insert's attribute of that name when it exists; otherwise it adds one with an
        /// empty value. Either way the attribute is hidden, so the load text is not drawn with the
        /// block.
        /// </summary>
        BlockAttribute AssociateAttWithProperty(ProductInsert ent, string AttName)
        {
            if (ent.Attributes.ContainsKey(AttName))
            {
                var a = ent.Attributes[AttName];
                a.Visible = false;
                return a;
            }
            else
            {
                var a = ent.AddAttribute(AttName, "");
                a.Visible = false;
                return a;
            }
        }
    }
}
