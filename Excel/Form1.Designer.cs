namespace Excel
{
    partial class Form1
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
            this.button1 = new System.Windows.Forms.Button();
            this.dfAsOnDate = new System.Windows.Forms.MaskedTextBox();
            this.label1 = new System.Windows.Forms.Label();
            this.df3 = new System.Windows.Forms.TextBox();
            this.label2 = new System.Windows.Forms.Label();
            this.df4 = new System.Windows.Forms.TextBox();
            this.df5 = new System.Windows.Forms.TextBox();
            this.df6 = new System.Windows.Forms.TextBox();
            this.dfMinDebit = new System.Windows.Forms.MaskedTextBox();
            this.cbClientAcOnly = new System.Windows.Forms.CheckBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.rb4 = new System.Windows.Forms.RadioButton();
            this.rb3 = new System.Windows.Forms.RadioButton();
            this.rb2 = new System.Windows.Forms.RadioButton();
            this.rb1 = new System.Windows.Forms.RadioButton();
            this.label3 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.cb1 = new System.Windows.Forms.CheckBox();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // button1
            // 
            this.button1.Location = new System.Drawing.Point(318, 211);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(75, 23);
            this.button1.TabIndex = 0;
            this.button1.Text = "Export";
            this.button1.UseVisualStyleBackColor = true;
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // dfAsOnDate
            // 
            this.dfAsOnDate.Location = new System.Drawing.Point(115, 25);
            this.dfAsOnDate.Mask = "00-00-0000";
            this.dfAsOnDate.Name = "dfAsOnDate";
            this.dfAsOnDate.Size = new System.Drawing.Size(96, 20);
            this.dfAsOnDate.TabIndex = 1;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new System.Drawing.Point(59, 27);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(42, 13);
            this.label1.TabIndex = 0;
            this.label1.Text = "As On :";
            // 
            // df3
            // 
            this.df3.Location = new System.Drawing.Point(115, 55);
            this.df3.Name = "df3";
            this.df3.Size = new System.Drawing.Size(96, 20);
            this.df3.TabIndex = 3;
            this.df3.Validating += new System.ComponentModel.CancelEventHandler(this.df3_Validating);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(54, 58);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(50, 13);
            this.label2.TabIndex = 2;
            this.label2.Text = "Client id :";
            // 
            // df4
            // 
            this.df4.Enabled = false;
            this.df4.Location = new System.Drawing.Point(243, 55);
            this.df4.Name = "df4";
            this.df4.Size = new System.Drawing.Size(239, 20);
            this.df4.TabIndex = 5;
            // 
            // df5
            // 
            this.df5.Location = new System.Drawing.Point(115, 81);
            this.df5.Name = "df5";
            this.df5.Size = new System.Drawing.Size(96, 20);
            this.df5.TabIndex = 5;
            this.df5.Validating += new System.ComponentModel.CancelEventHandler(this.df5_Validating);
            // 
            // df6
            // 
            this.df6.Location = new System.Drawing.Point(243, 81);
            this.df6.Name = "df6";
            this.df6.Size = new System.Drawing.Size(239, 20);
            this.df6.TabIndex = 7;
            // 
            // dfMinDebit
            // 
            this.dfMinDebit.Location = new System.Drawing.Point(115, 106);
            this.dfMinDebit.Mask = "999999999999.99";
            this.dfMinDebit.Name = "dfMinDebit";
            this.dfMinDebit.Size = new System.Drawing.Size(96, 20);
            this.dfMinDebit.TabIndex = 8;
            // 
            // cbClientAcOnly
            // 
            this.cbClientAcOnly.AutoSize = true;
            this.cbClientAcOnly.Location = new System.Drawing.Point(245, 108);
            this.cbClientAcOnly.Name = "cbClientAcOnly";
            this.cbClientAcOnly.Size = new System.Drawing.Size(124, 17);
            this.cbClientAcOnly.TabIndex = 7;
            this.cbClientAcOnly.Text = "Client Accounts Only";
            this.cbClientAcOnly.UseVisualStyleBackColor = true;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.rb4);
            this.groupBox1.Controls.Add(this.rb3);
            this.groupBox1.Controls.Add(this.rb2);
            this.groupBox1.Controls.Add(this.rb1);
            this.groupBox1.Location = new System.Drawing.Point(107, 140);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(375, 57);
            this.groupBox1.TabIndex = 10;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Data Order";
            // 
            // rb4
            // 
            this.rb4.AutoSize = true;
            this.rb4.Location = new System.Drawing.Point(276, 21);
            this.rb4.Name = "rb4";
            this.rb4.Size = new System.Drawing.Size(89, 17);
            this.rb4.TabIndex = 11;
            this.rb4.TabStop = true;
            this.rb4.Text = "Debit Amount";
            this.rb4.UseVisualStyleBackColor = true;
            // 
            // rb3
            // 
            this.rb3.AutoSize = true;
            this.rb3.Location = new System.Drawing.Point(211, 21);
            this.rb3.Name = "rb3";
            this.rb3.Size = new System.Drawing.Size(59, 17);
            this.rb3.TabIndex = 10;
            this.rb3.TabStop = true;
            this.rb3.Text = "Branch";
            this.rb3.UseVisualStyleBackColor = true;
            // 
            // rb2
            // 
            this.rb2.AutoSize = true;
            this.rb2.Location = new System.Drawing.Point(110, 21);
            this.rb2.Name = "rb2";
            this.rb2.Size = new System.Drawing.Size(82, 17);
            this.rb2.TabIndex = 9;
            this.rb2.TabStop = true;
            this.rb2.Text = "Client Name";
            this.rb2.UseVisualStyleBackColor = true;
            // 
            // rb1
            // 
            this.rb1.AutoSize = true;
            this.rb1.Location = new System.Drawing.Point(15, 21);
            this.rb1.Name = "rb1";
            this.rb1.Size = new System.Drawing.Size(79, 17);
            this.rb1.TabIndex = 8;
            this.rb1.TabStop = true;
            this.rb1.Text = "Client Code";
            this.rb1.UseVisualStyleBackColor = true;
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(35, 83);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(69, 13);
            this.label3.TabIndex = 4;
            this.label3.Text = "Agent Code :";
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(27, 108);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(75, 13);
            this.label4.TabIndex = 6;
            this.label4.Text = "Min. Balance :";
            // 
            // cb1
            // 
            this.cb1.AutoSize = true;
            this.cb1.Location = new System.Drawing.Point(109, 211);
            this.cb1.Name = "cb1";
            this.cb1.Size = new System.Drawing.Size(117, 17);
            this.cb1.TabIndex = 12;
            this.cb1.Text = "Ignore Closed A/cs";
            this.cb1.UseVisualStyleBackColor = true;
            // 
            // Form1
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(494, 283);
            this.Controls.Add(this.cb1);
            this.Controls.Add(this.label4);
            this.Controls.Add(this.label3);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.cbClientAcOnly);
            this.Controls.Add(this.dfMinDebit);
            this.Controls.Add(this.df6);
            this.Controls.Add(this.df5);
            this.Controls.Add(this.df4);
            this.Controls.Add(this.label2);
            this.Controls.Add(this.df3);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.dfAsOnDate);
            this.Controls.Add(this.button1);
            this.Name = "Form1";
            this.Text = "Aging Report FIFO Method (BillWise)";
            this.Load += new System.EventHandler(this.Form1_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }

        #endregion

        private System.Windows.Forms.Button button1;
        private System.Windows.Forms.MaskedTextBox dfAsOnDate;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox df3;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox df4;
        private System.Windows.Forms.TextBox df5;
        private System.Windows.Forms.TextBox df6;
        private System.Windows.Forms.MaskedTextBox dfMinDebit;
        private System.Windows.Forms.CheckBox cbClientAcOnly;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.RadioButton rb4;
        private System.Windows.Forms.RadioButton rb3;
        private System.Windows.Forms.RadioButton rb2;
        private System.Windows.Forms.RadioButton rb1;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.CheckBox cb1;
    }
}
