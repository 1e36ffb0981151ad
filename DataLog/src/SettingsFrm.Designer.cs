namespace DataLog
{
    partial class SettingsFrm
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SettingsFrm));
            this.Panel1 = new System.Windows.Forms.Panel();
            this.radioButtonCalendarTime = new System.Windows.Forms.RadioButton();
            this.RadioButtonHHMMSS = new System.Windows.Forms.RadioButton();
            this.RadioButtonDecimalHrs = new System.Windows.Forms.RadioButton();
            this.LabelTimeDisplayFormat = new System.Windows.Forms.Label();
            this.buttonOK = new System.Windows.Forms.Button();
            this.labelStartTime = new System.Windows.Forms.Label();
            this.labelEndTime = new System.Windows.Forms.Label();
            this.textBoxStartTime = new System.Windows.Forms.TextBox();
            this.textBoxEndTime = new System.Windows.Forms.TextBox();
            this.buttonSelectLoops = new System.Windows.Forms.Button();
            this.Panel1.SuspendLayout();
            this.SuspendLayout();
            // 
            // Panel1
            // 
            this.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.Panel1.Controls.Add(this.radioButtonCalendarTime);
            this.Panel1.Controls.Add(this.RadioButtonHHMMSS);
            this.Panel1.Controls.Add(this.RadioButtonDecimalHrs);
            this.Panel1.Location = new System.Drawing.Point(149, 23);
            this.Panel1.Name = "Panel1";
            this.Panel1.Size = new System.Drawing.Size(206, 89);
            this.Panel1.TabIndex = 11;
            // 
            // radioButtonCalendarTime
            // 
            this.radioButtonCalendarTime.AutoSize = true;
            this.radioButtonCalendarTime.Location = new System.Drawing.Point(43, 65);
            this.radioButtonCalendarTime.Name = "radioButtonCalendarTime";
            this.radioButtonCalendarTime.Size = new System.Drawing.Size(93, 17);
            this.radioButtonCalendarTime.TabIndex = 9;
            this.radioButtonCalendarTime.TabStop = true;
            this.radioButtonCalendarTime.Text = "Calendar Time";
            this.radioButtonCalendarTime.UseVisualStyleBackColor = true;
            this.radioButtonCalendarTime.CheckedChanged += new System.EventHandler(this.radioButtonCalendarTime_CheckedChanged);
            // 
            // RadioButtonHHMMSS
            // 
            this.RadioButtonHHMMSS.AutoSize = true;
            this.RadioButtonHHMMSS.BackColor = System.Drawing.SystemColors.Control;
            this.RadioButtonHHMMSS.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.RadioButtonHHMMSS.Location = new System.Drawing.Point(43, 17);
            this.RadioButtonHHMMSS.Name = "RadioButtonHHMMSS";
            this.RadioButtonHHMMSS.Size = new System.Drawing.Size(79, 17);
            this.RadioButtonHHMMSS.TabIndex = 7;
            this.RadioButtonHHMMSS.Text = "HH:MM:SS";
            this.RadioButtonHHMMSS.UseVisualStyleBackColor = false;
            this.RadioButtonHHMMSS.CheckedChanged += new System.EventHandler(this.RadioButtonHHMMSS_CheckedChanged);
            // 
            // RadioButtonDecimalHrs
            // 
            this.RadioButtonDecimalHrs.AutoSize = true;
            this.RadioButtonDecimalHrs.BackColor = System.Drawing.SystemColors.Control;
            this.RadioButtonDecimalHrs.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.RadioButtonDecimalHrs.Location = new System.Drawing.Point(43, 42);
            this.RadioButtonDecimalHrs.Name = "RadioButtonDecimalHrs";
            this.RadioButtonDecimalHrs.Size = new System.Drawing.Size(94, 17);
            this.RadioButtonDecimalHrs.TabIndex = 8;
            this.RadioButtonDecimalHrs.TabStop = true;
            this.RadioButtonDecimalHrs.Text = "Decimal Hours";
            this.RadioButtonDecimalHrs.UseVisualStyleBackColor = false;
            this.RadioButtonDecimalHrs.CheckedChanged += new System.EventHandler(this.RadioButtonDecimalHrs_CheckedChanged);
            // 
            // LabelTimeDisplayFormat
            // 
            this.LabelTimeDisplayFormat.AutoSize = true;
            this.LabelTimeDisplayFormat.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F);
            this.LabelTimeDisplayFormat.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.LabelTimeDisplayFormat.Location = new System.Drawing.Point(30, 67);
            this.LabelTimeDisplayFormat.Name = "LabelTimeDisplayFormat";
            this.LabelTimeDisplayFormat.Size = new System.Drawing.Size(102, 13);
            this.LabelTimeDisplayFormat.TabIndex = 10;
            this.LabelTimeDisplayFormat.Text = "Time Display Format";
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(135, 292);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 12;
            this.buttonOK.Text = "OK";
            this.buttonOK.UseVisualStyleBackColor = true;
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // labelStartTime
            // 
            this.labelStartTime.AutoSize = true;
            this.labelStartTime.Location = new System.Drawing.Point(30, 145);
            this.labelStartTime.Name = "labelStartTime";
            this.labelStartTime.Size = new System.Drawing.Size(55, 13);
            this.labelStartTime.TabIndex = 14;
            this.labelStartTime.Text = "Start Time";
            // 
            // labelEndTime
            // 
            this.labelEndTime.AutoSize = true;
            this.labelEndTime.Location = new System.Drawing.Point(30, 188);
            this.labelEndTime.Name = "labelEndTime";
            this.labelEndTime.Size = new System.Drawing.Size(52, 13);
            this.labelEndTime.TabIndex = 15;
            this.labelEndTime.Text = "End Time";
            // 
            // textBoxStartTime
            // 
            this.textBoxStartTime.Location = new System.Drawing.Point(149, 142);
            this.textBoxStartTime.Name = "textBoxStartTime";
            this.textBoxStartTime.Size = new System.Drawing.Size(206, 20);
            this.textBoxStartTime.TabIndex = 16;
            this.textBoxStartTime.Leave += new System.EventHandler(this.textBoxStartTime_Leave);
            // 
            // textBoxEndTime
            // 
            this.textBoxEndTime.Location = new System.Drawing.Point(149, 185);
            this.textBoxEndTime.Name = "textBoxEndTime";
            this.textBoxEndTime.Size = new System.Drawing.Size(206, 20);
            this.textBoxEndTime.TabIndex = 17;
            this.textBoxEndTime.Leave += new System.EventHandler(this.textBoxEndTime_Leave);
            // 
            // buttonSelectLoops
            // 
            this.buttonSelectLoops.Location = new System.Drawing.Point(88, 227);
            this.buttonSelectLoops.Name = "buttonSelectLoops";
            this.buttonSelectLoops.Size = new System.Drawing.Size(167, 44);
            this.buttonSelectLoops.TabIndex = 18;
            this.buttonSelectLoops.Text = "Select Loops";
            this.buttonSelectLoops.UseVisualStyleBackColor = true;
            this.buttonSelectLoops.Click += new System.EventHandler(this.buttonSelectLoops_Click);
            // 
            // SettingsFrm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(367, 327);
            this.Controls.Add(this.buttonSelectLoops);
            this.Controls.Add(this.textBoxEndTime);
            this.Controls.Add(this.textBoxStartTime);
            this.Controls.Add(this.labelEndTime);
            this.Controls.Add(this.labelStartTime);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.Panel1);
            this.Controls.Add(this.LabelTimeDisplayFormat);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "SettingsFrm";
            this.Text = "Settings";
            this.Load += new System.EventHandler(this.SettingsFrm_Load);
            this.Panel1.ResumeLayout(false);
            this.Panel1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        internal System.Windows.Forms.Panel Panel1;
        internal System.Windows.Forms.RadioButton RadioButtonHHMMSS;
        internal System.Windows.Forms.RadioButton RadioButtonDecimalHrs;
        internal System.Windows.Forms.Label LabelTimeDisplayFormat;
        private System.Windows.Forms.RadioButton radioButtonCalendarTime;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Label labelStartTime;
        private System.Windows.Forms.Label labelEndTime;
        private System.Windows.Forms.TextBox textBoxStartTime;
        private System.Windows.Forms.TextBox textBoxEndTime;
        private System.Windows.Forms.Button buttonSelectLoops;
    }
}
