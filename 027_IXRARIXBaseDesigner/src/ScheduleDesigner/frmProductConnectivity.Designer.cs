namespace IXRARIX.BaseDesigner.ScheduleDesigner
{
    partial class frmProductConnectivity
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
            this.btnOK = new System.Windows.Forms.Button();
            this.btnCancel = new System.Windows.Forms.Button();
            this.chkIsNLight = new System.Windows.Forms.CheckBox();
            this.chkIsNLightAir = new System.Windows.Forms.CheckBox();
            this.chkIsNetwork = new System.Windows.Forms.CheckBox();
            this.label1 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.ruleLine = new IXRARIX.BaseDesigner.ScheduleDesigner.WireRules();
            this.ruleLV = new IXRARIX.BaseDesigner.ScheduleDesigner.WireRules();
            this.ruleDMX = new IXRARIX.BaseDesigner.ScheduleDesigner.WireRules();
            this.ruleA4 = new IXRARIX.BaseDesigner.ScheduleDesigner.WireRules();
            this.ruleCAT5 = new IXRARIX.BaseDesigner.ScheduleDesigner.WireRules();
            this.chkIsPanel = new System.Windows.Forms.CheckBox();
            this.ruleUSB = new IXRARIX.BaseDesigner.ScheduleDesigner.WireRules();
            this.SuspendLayout();
            // 
            // btnOK
            // 
            this.btnOK.Location = new System.Drawing.Point(331, 454);
            this.btnOK.Name = "btnOK";
            this.btnOK.Size = new System.Drawing.Size(75, 38);
            this.btnOK.TabIndex = 5;
            this.btnOK.Text = "Apply";
            this.btnOK.UseVisualStyleBackColor = true;
            this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
            // 
            // btnCancel
            // 
            this.btnCancel.Location = new System.Drawing.Point(247, 454);
            this.btnCancel.Name = "btnCancel";
            this.btnCancel.Size = new System.Drawing.Size(75, 38);
            this.btnCancel.TabIndex = 6;
            this.btnCancel.Text = "Cancel";
            this.btnCancel.UseVisualStyleBackColor = true;
            this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
            // 
            // chkIsNLight
            // 
            this.chkIsNLight.AutoSize = true;
            this.chkIsNLight.Location = new System.Drawing.Point(19, 61);
            this.chkIsNLight.Name = "chkIsNLight";
            this.chkIsNLight.Size = new System.Drawing.Size(142, 24);
            this.chkIsNLight.TabIndex = 7;
            this.chkIsNLight.Text = "nLight Enabled";
            this.chkIsNLight.UseVisualStyleBackColor = true;
            // 
            // chkIsNLightAir
            // 
            this.chkIsNLightAir.AutoSize = true;
            this.chkIsNLightAir.Location = new System.Drawing.Point(235, 61);
            this.chkIsNLightAir.Name = "chkIsNLightAir";
            this.chkIsNLightAir.Size = new System.Drawing.Size(102, 24);
            this.chkIsNLightAir.TabIndex = 8;
            this.chkIsNLightAir.Text = "nLight Air";
            this.chkIsNLightAir.UseVisualStyleBackColor = true;
            // 
            // chkIsNetwork
            // 
            this.chkIsNetwork.AutoSize = true;
            this.chkIsNetwork.Location = new System.Drawing.Point(235, 91);
            this.chkIsNetwork.Name = "chkIsNetwork";
            this.chkIsNetwork.Size = new System.Drawing.Size(134, 24);
            this.chkIsNetwork.TabIndex = 9;
            this.chkIsNetwork.Text = "Network Level";
            this.chkIsNetwork.UseVisualStyleBackColor = true;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.ForeColor = System.Drawing.Color.Red;
            this.label1.Location = new System.Drawing.Point(18, 14);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(393, 20);
            this.label1.TabIndex = 10;
            this.label1.Text = "Typically you shouldn\'t have to make any changes here";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(18, 130);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(88, 20);
            this.label2.TabIndex = 11;
            this.label2.Text = "Wire Type";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(188, 130);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(221, 20);
            this.label3.TabIndex = 12;
            this.label3.Text = "Allowed Child Connections";
            this.label3.TextAlign = System.Drawing.ContentAlignment.TopRight;
            // 
            // ruleLine
            // 
            this.ruleLine.Location = new System.Drawing.Point(19, 324);
            this.ruleLine.Name = "ruleLine";
            this.ruleLine.Size = new System.Drawing.Size(390, 42);
            this.ruleLine.TabIndex = 4;
            this.ruleLine.WireIsEnabled = false;
            // 
            // ruleLV
            // 
            this.ruleLV.Location = new System.Drawing.Point(19, 282);
            this.ruleLV.Name = "ruleLV";
            this.ruleLV.Size = new System.Drawing.Size(390, 42);
            this.ruleLV.TabIndex = 3;
            this.ruleLV.WireIsEnabled = false;
            // 
            // ruleDMX
            // 
            this.ruleDMX.Location = new System.Drawing.Point(19, 240);
            this.ruleDMX.Name = "ruleDMX";
            this.ruleDMX.Size = new System.Drawing.Size(390, 42);
            this.ruleDMX.TabIndex = 2;
            this.ruleDMX.WireIsEnabled = false;
            // 
            // ruleA4
            // 
            this.ruleA4.Location = new System.Drawing.Point(19, 198);
            this.ruleA4.Name = "ruleA4";
            this.ruleA4.Size = new System.Drawing.Size(390, 42);
            this.ruleA4.TabIndex = 1;
            this.ruleA4.WireIsEnabled = false;
            // 
            // ruleCAT5
            // 
            this.ruleCAT5.Location = new System.Drawing.Point(19, 156);
            this.ruleCAT5.Name = "ruleCAT5";
            this.ruleCAT5.Size = new System.Drawing.Size(390, 42);
            this.ruleCAT5.TabIndex = 0;
            this.ruleCAT5.WireIsEnabled = false;
            // 
            // chkIsPanel
            // 
            this.chkIsPanel.AutoSize = true;
            this.chkIsPanel.Location = new System.Drawing.Point(19, 91);
            this.chkIsPanel.Name = "chkIsPanel";
            this.chkIsPanel.Size = new System.Drawing.Size(134, 24);
            this.chkIsPanel.TabIndex = 13;
            this.chkIsPanel.Text = "Panel Product";
            this.chkIsPanel.UseVisualStyleBackColor = true;
            // 
            // ruleUSB
            // 
            this.ruleUSB.Location = new System.Drawing.Point(19, 366);
            this.ruleUSB.Name = "ruleUSB";
            this.ruleUSB.Size = new System.Drawing.Size(390, 42);
            this.ruleUSB.TabIndex = 14;
            this.ruleUSB.WireIsEnabled = false;
            // 
            // frmProductConnectivity
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(9F, 20F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(418, 504);
            this.Controls.Add(this.ruleUSB);
            this.Controls.Add(this.chkIsPanel);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.chkIsNetwork);
            this.Controls.Add(this.chkIsNLightAir);
            this.Controls.Add(this.chkIsNLight);
            this.Controls.Add(this.btnCancel);
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.ruleLine);
            this.Controls.Add(this.ruleLV);
            this.Controls.Add(this.ruleDMX);
            this.Controls.Add(this.ruleA4);
            this.Controls.Add(this.ruleCAT5);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D;
            this.Name = "frmProductConnectivity";
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.Text = "Connection Rules";
            this.TopMost = true;
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private WireRules ruleCAT5;
        private WireRules ruleA4;
        private WireRules ruleDMX;
        private WireRules ruleLV;
        private WireRules ruleLine;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnCancel;
        private System.Windows.Forms.CheckBox chkIsNLight;
        private System.Windows.Forms.CheckBox chkIsNLightAir;
        private System.Windows.Forms.CheckBox chkIsNetwork;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox chkIsPanel;
        private WireRules ruleUSB;
    }
}
