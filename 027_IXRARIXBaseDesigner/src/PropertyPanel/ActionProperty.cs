/*
 * Shows a command-valued property as a row of buttons: Done, Cancel and up to three buttons
 * defined by the command. RenderPropertyValue casts the property's value to BaseCommand and keeps
 * it in currentCommand. It then shows, labels and tags each optional button from CommandButton1 to
 * CommandButton3. Every click handler calls into currentCommand: Done calls Execute, Cancel calls
 * Cancel, and the three extra buttons pass the CommandButton stored in their Tag to
 * CommandButtonClicked. For that reason RenderPropertyValue has to run before any button is
 * clicked.
 */
using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using System.ComponentModel;
using IXRARIX.BaseDesigner.Commands;
using System.Drawing;

namespace IXRARIX.BaseDesigner.PropertyPanel
{
    public class ActionProperty : BaseProperty
    {

        /// <summary>
        /// Stays null until RenderPropertyValue assigns it; every click handler below reads it.
        /// </summary>
        protected BaseCommand currentCommand;

        private System.ComponentModel.IContainer components;
        private Panel panel1;
        private ButtonX btnCancel;
        private ButtonX btn2;
        private ButtonX btn1;
        private ButtonX btnConfirm;
        private ButtonX btn3;

        public ActionProperty()
            : base()
        {
            InitializeComponent();
        }

         public ActionProperty(BaseDesigner designer, System.ComponentModel.PropertyDescriptor propDesc, object obj)
            : base(designer, propDesc, obj)
         {
             this.InitializeComponent();

             // The label is hidden, and the button panel starts at x 0 and spans the whole
             // control.
             this.lblLabel.Visible = false;
             this.btn1.ForeColor = Color.White;
             this.btn2.ForeColor = Color.White;
             this.btn3.ForeColor = Color.White;

             // Enabled is copied once, at construction, so later changes to this control's Enabled
             // do not reach these buttons.
             this.btn1.Enabled = this.Enabled;
             this.btn2.Enabled = this.Enabled;
             this.btn3.Enabled = this.Enabled;
             this.btnCancel.Enabled = this.Enabled;
            // Marks this editor as a command editor for code that tests PropertyType.
            this.PropertyType = BaseProperty.PropertyTypes.Command;

         }

        public override void RenderPropertyValue(object value, bool allSelectionsTheSame)
         {
             
             // The command is read from MyProperty.Value; the value argument is not used.
             currentCommand = (BaseCommand)MyProperty.Value;

             // An extra button appears only when the command supplies a CommandButton for that
             // slot.
             this.btn1.Visible = (this.currentCommand.CommandButton1 !=null);
             this.btn2.Visible = (this.currentCommand.CommandButton2 !=null); 
             this.btn3.Visible = (this.currentCommand.CommandButton3 !=null);

             this.btnCancel.Visible = (this.currentCommand.Cancelbutton !=null);

             CommandButton Button;

             if (this.currentCommand.CommandButton1 != null)
             {
                 Button = this.currentCommand.CommandButton1;
                 // Text and Symbol are cleared first, so a label from an earlier rendering cannot
                 // remain next to the new one.
                 this.btn1.Text = "";
                 this.btn1.Symbol = "";
               

                 this.btn1.Tooltip = Button.Tooltip;
                 // The click handler reads this Tag to tell the command which of its buttons was
                 // pressed.
                 this.btn1.Tag = Button;
                 // Label precedence: an image wins; otherwise a Name longer than one character
                 // becomes the text (for example "Undo"); otherwise the Name is used as a symbol
                 // glyph.
                 if(Button.Image != null)
                 {
                     
                      this.btn1.Image = Button.Image;

                 } else if (Button.Name.Length > 1)
                 {
                      this.btn1.Text = Button.Name;
                 } else
                 {
                      this.btn1.Symbol = Button.Name;
                 }
             }


             if (this.currentCommand.CommandButton2 != null)
             {
                 Button = this.currentCommand.CommandButton2;
                 // Same labelling rules as the first button.
                 this.btn2.Text = "";
                 this.btn2.Symbol = "";
                 

                 this.btn2.Tooltip = Button.Tooltip;
                 this.btn2.Tag = Button;
                 if (Button.Image != null)
                 {

                     this.btn2.Image = Button.Image;

                 }
                 else if (Button.Name.Length > 1)
                 {
                     this.btn2.Text = Button.Name;
                 }
                 else
                 {
                     this.btn2.Symbol = Button.Name;
                 }
     
             }


             if (this.currentCommand.CommandButton3 != null)
             {
                 Button = this.currentCommand.CommandButton3;
                 // Same labelling rules as the first button.
                 this.btn3.Text = "";
                 this.btn3.Symbol = "";
                
                 this.btn3.Tooltip = Button.Tooltip;
                 this.btn3.Tag = Button;
                 if (Button.Image != null)
                 {

                     this.btn3.Image = Button.Image;

                 }
                 else if (Button.Name.Length > 1)
                 {
                     this.btn3.Text = Button.Name;
                 }
                 else
                 {
                     this.btn3.Symbol = Button.Name;
                 }
     
             }
            
        }

        private void panel1_SizeChanged(object sender, EventArgs e)
        {
            // With zero extra space the buttons sit edge to edge.
            int extraspace = 0;

            int iconsize = (panel1.Width - extraspace * 2) / 4;

            int top = 0;
            btnConfirm.Top = top;
            btnCancel.Top = top;
            btn1.Top = top;
            btn2.Top = top;
            btn3.Top = top;
            // The width computed from the panel is replaced, so the three extra buttons are always
            // 32 wide whatever the panel size.
            iconsize = 32;
            this.btn1.Width = iconsize;
            this.btn2.Width = iconsize;
            this.btn3.Width = iconsize;

            // Each button starts at the right edge of the one before it. At the design-time sizes,
            // Done spans 0 to 74, Cancel starts at 74, btn1 at 145, btn2 at 177 and btn3 at 209.
            // Hidden buttons still keep their slot.
            this.btnConfirm.Left = 0;
            this.btnCancel.Left = (this.btnConfirm.Left + this.btnConfirm.Width) + extraspace;
            this.btn1.Left = (this.btnCancel.Left + this.btnCancel.Width) + extraspace;
            this.btn2.Left = (this.btn1.Left + this.btn1.Width) + extraspace;
            this.btn3.Left = (this.btn2.Left + this.btn2.Width) + extraspace;
        }

        private void btnConfirm_Click(object sender, EventArgs e)
        {
            // Done runs the command itself; no button Tag is involved.
            this.currentCommand.Execute();
        }

        private void btn3_Click(object sender, EventArgs e)
        {
            ButtonX obj = (ButtonX)sender;

            // Tag holds the CommandButton that RenderPropertyValue assigned to this slot.
            this.currentCommand.CommandButtonClicked((CommandButton)obj.Tag);

        }

        private void btn1_Click(object sender, EventArgs e)
        {
            ButtonX obj = (ButtonX)sender;

            this.currentCommand.CommandButtonClicked((CommandButton)obj.Tag);
        }

        private void btn2_Click(object sender, EventArgs e)
        {
            ButtonX obj = (ButtonX)sender;

            this.currentCommand.CommandButtonClicked((CommandButton)obj.Tag);
        }

        private void btnCancel_Click(object sender, EventArgs e)
        {
            // Cancel has its own command method rather than going through CommandButtonClicked.
            this.currentCommand.Cancel();
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// The positions set here are replaced by panel1_SizeChanged whenever the panel is resized;
        /// the handler is attached below.
        /// </summary>
        private void InitializeComponent()
        {
            this.panel1 = new Panel();
            this.btn3 = new ButtonX();
            this.btnConfirm = new ButtonX();
            this.btnCancel = new ButtonX();
            this.btn2 = new ButtonX();
            this.btn1 = new ButtonX();
            this.panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.panel1.BackColor = Color.Transparent;
            this.panel1.Controls.Add(this.btn3);
            this.panel1.Controls.Add(this.btnConfirm);
            this.panel1.Controls.Add(this.btnCancel);
            this.panel1.Controls.Add(this.btn2);
            this.panel1.Controls.Add(this.btn1);
            this.panel1.Location = new Point(0, 0);
            this.panel1.Name = "panel1";
            this.panel1.Size = new Size(363, 33);
            this.panel1.TabIndex = 9;
            this.panel1.SizeChanged += new EventHandler(this.panel1_SizeChanged);
            // 
            // btn3
            // 
            this.btn3.AccessibleRole = AccessibleRole.PushButton;
            this.btn3.Location = new Point(309, 4);
            this.btn3.Name = "btn3";
            this.btn3.Size = new Size(57, 30);
            this.btn3.Style = eDotNetBarStyle.StyleManagerControlled;
            this.btn3.SymbolColor = Color.White;
            this.btn3.SymbolSize = 12F;
            this.btn3.TabIndex = 3;
            this.btn3.Text = "btn3";
            this.btn3.Click += new EventHandler(this.btn3_Click);
            // 
            // btnConfirm
            // 
            this.btnConfirm.AccessibleRole = AccessibleRole.PushButton;
            this.btnConfirm.Location = new Point(29, 10);
            this.btnConfirm.Name = "btnConfirm";
            this.btnConfirm.Size = new Size(74, 30);
            this.btnConfirm.Style = eDotNetBarStyle.StyleManagerControlled;
            this.btnConfirm.Symbol = "\uF00C";
            this.btnConfirm.SymbolColor = Color.White;
            this.btnConfirm.SymbolSize = 12F;
            this.btnConfirm.TabIndex = 10;
            this.btnConfirm.Text = "Done";
            this.btnConfirm.Tooltip = "Complete Command";
            this.btnConfirm.Click += new EventHandler(this.btnConfirm_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.AccessibleRole = AccessibleRole.PushButton;
            this.btnCancel.Location = new Point(164, 3);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new Size(71, 30);
            this.btnCancel.Style = eDotNetBarStyle.StyleManagerControlled;
            this.btnCancel.Symbol = "\uF00D";
            this.btnCancel.SymbolColor = Color.White;
            this.btnCancel.SymbolSize = 12F;
            this.btnCancel.TabIndex = 2;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.Tooltip = "Cancel command";
            this.btnCancel.Click += new EventHandler(this.btnCancel_Click);
            // 
            // btn2
            // 
            this.btn2.AccessibleRole = AccessibleRole.PushButton;
            this.btn2.Location = new Point(257, 1);
            this.btn2.Name = "btn2";
            this.btn2.Size = new Size(35, 30);
            this.btn2.Style = eDotNetBarStyle.StyleManagerControlled;
            this.btn2.SymbolColor = Color.White;
            this.btn2.SymbolSize = 12F;
            this.btn2.TabIndex = 1;
            this.btn2.Text = "btn2";
            this.btn2.Click += new EventHandler(this.btn2_Click);
            // 
            // btn1
            // 
            this.btn1.AccessibleRole = AccessibleRole.PushButton;
            this.btn1.Location = new Point(238, 10);
            this.btn1.Name = "btn1";
            this.btn1.Size = new Size(54, 30);
            this.btn1.Style = eDotNetBarStyle.StyleManagerControlled;
            this.btn1.Symbol = "\uF0E2";
            this.btn1.SymbolColor = Color.White;
            this.btn1.SymbolSize = 12F;
            this.btn1.TabIndex = 0;
            this.btn1.Text = "btn1";
            this.btn1.Click += new EventHandler(this.btn1_Click);
            // 
            // ActionProperty
            // 
            this.AutoScaleDimensions = new SizeF(96F, 96F);
            this.AutoScaleMode = AutoScaleMode.Dpi;
            this.BackColor = Color.FromArgb(45, 45, 45);
            this.Controls.Add(this.panel1);
            this.Name = "ActionProperty";
            this.Size = new Size(366, 33);
            this.Controls.SetChildIndex(this.panel1, 0);
            this.Controls.SetChildIndex(this.lblLabel, 0);
            this.panel1.ResumeLayout(false);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
       
    }
}
