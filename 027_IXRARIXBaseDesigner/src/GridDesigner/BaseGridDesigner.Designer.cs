using System.Drawing;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using IXRARIX.BaseDesigner.Drawing;
using DevComponents.DotNetBar.SuperGrid;
using DevComponents.Editors;
using System.Drawing.Imaging;
using IXRARIX.BaseDesigner.Products;
using IXRARIX.BaseDesigner.EntityManager;

using IXRARIX.Common;
using System.Linq.Expressions;
using DevComponents.DotNetBar.Layout;

namespace IXRARIX.BaseDesigner.GridDesigner
{
    partial class BaseGridDesigner
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code

        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.SuspendLayout();
            // 
            // BaseGridDesigner
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(1212, 769);
            this.Name = "BaseGridDesigner";

            this.Text = "BaseGridDesigner";
            this.ResumeLayout(false);

        }

        #endregion

     
    }
}
