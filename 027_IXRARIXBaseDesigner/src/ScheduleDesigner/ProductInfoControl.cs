/*
 * A UserControl holding a label and two buttons. Its Text, Font and ForeColor overrides also push
 * each value to labelX1, so the label always shows what the control holds.
 */
using System.Windows.Forms;

namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
	public partial class ProductInfoControl : UserControl
	{
		public ProductInfoControl()
		{
			InitializeComponent();
		}

		/// <summary>
		/// The label is set before the base, so both end up with the same value.
		/// </summary>
		public override string Text
		{
			get
			{
				return base.Text;
			}
			set
			{
				this.labelX1.Text = value;
				base.Text = value;
			}
		}

		public override System.Drawing.Font Font
		{
			get
			{
				return base.Font;
			}
			set
			{
				this.labelX1.Font = value;
				base.Font = value;
			}
		}

		public override System.Drawing.Color ForeColor
		{
			get
			{
				return base.ForeColor;
			}
			set
			{
				this.labelX1.ForeColor = value;
				base.ForeColor = value;
			}
		}

	}
}
