using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace VoiceInputLib
{
    partial class VoiceInputForm : Form
    {
        private System.ComponentModel.IContainer components;
        private System.Windows.Forms.CheckBox Mic;
        private System.Windows.Forms.TextBox Source;
        private System.Windows.Forms.TextBox State;
        private System.Windows.Forms.ToolStrip MyToolStrip;
        private System.Windows.Forms.ToolStripDropDownButton toolButtonLanguagePair;
        private System.Windows.Forms.ToolStripDropDownButton toolButtonStyle;
        private System.Windows.Forms.ToolStripMenuItem toolMenuStyleManager;
        private System.Windows.Forms.ToolStripSeparator toolStripSeparator1;
        private System.Windows.Forms.Button FormClose;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(VoiceInputForm));
            this.Source = new System.Windows.Forms.TextBox();
            this.Mic = new System.Windows.Forms.CheckBox();
            this.State = new System.Windows.Forms.TextBox();
            this.MyToolStrip = new System.Windows.Forms.ToolStrip();
            this.toolButtonLanguagePair = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolButtonStyle = new System.Windows.Forms.ToolStripDropDownButton();
            this.toolStripSeparator1 = new System.Windows.Forms.ToolStripSeparator();
            this.toolMenuStyleManager = new System.Windows.Forms.ToolStripMenuItem();
            this.FormClose = new System.Windows.Forms.Button();
            this.MyToolStrip.SuspendLayout();
            this.SuspendLayout();
            // 
            // Source
            // 
            this.Source.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
            | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right)));
            this.Source.Font = new System.Drawing.Font("MS UI Gothic", 14.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.Source.Location = new System.Drawing.Point(13, 99);
            this.Source.Multiline = true;
            this.Source.Name = "Source";
            this.Source.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.Source.Size = new System.Drawing.Size(409, 224);
            this.Source.TabIndex = 1;
            // 
            // Mic
            // 
            this.Mic.Appearance = System.Windows.Forms.Appearance.Button;
            this.Mic.AutoSize = true;
            this.Mic.Image = global::VoiceInputLib.Properties.Resources.microphone;
            this.Mic.Location = new System.Drawing.Point(12, 39);
            this.Mic.Name = "Mic";
            this.Mic.Size = new System.Drawing.Size(54, 54);
            this.Mic.TabIndex = 0;
            this.Mic.UseVisualStyleBackColor = true;
            this.Mic.CheckedChanged += new System.EventHandler(this.Mic_CheckedChanged);
            // 
            // State
            // 
            this.State.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right));
            this.State.Font = new System.Drawing.Font("MS UI Gothic", 11.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(128)));
            this.State.Location = new System.Drawing.Point(72, 39);
            this.State.Multiline = true;
            this.State.Name = "State";
            this.State.ReadOnly = true;
            this.State.Size = new System.Drawing.Size(349, 54);
            this.State.TabIndex = 3;
            // 
            // MyToolStrip
            // 
            this.MyToolStrip.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolButtonLanguagePair,
            this.toolButtonStyle});
            this.MyToolStrip.Location = new System.Drawing.Point(0, 0);
            this.MyToolStrip.Name = "MyToolStrip";
            this.MyToolStrip.Size = new System.Drawing.Size(434, 25);
            this.MyToolStrip.TabIndex = 4;
            this.MyToolStrip.Text = "toolStrip1";
            // 
            // toolButtonLanguagePair
            // 
            this.toolButtonLanguagePair.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
            this.toolButtonLanguagePair.Image = ((System.Drawing.Image)(resources.GetObject("toolButtonLanguagePair.Image")));
            this.toolButtonLanguagePair.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolButtonLanguagePair.Name = "toolButtonLanguagePair";
            this.toolButtonLanguagePair.Size = new System.Drawing.Size(29, 22);
            this.toolButtonLanguagePair.Text = "toolStripDropDownButton1";
            // 
            // toolButtonStyle
            // 
            this.toolButtonStyle.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text;
            this.toolButtonStyle.DropDownItems.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.toolStripSeparator1,
            this.toolMenuStyleManager});
            this.toolButtonStyle.Image = ((System.Drawing.Image)(resources.GetObject("toolButtonStyle.Image")));
            this.toolButtonStyle.ImageTransparentColor = System.Drawing.Color.Magenta;
            this.toolButtonStyle.Name = "toolButtonStyle";
            this.toolButtonStyle.Size = new System.Drawing.Size(45, 22);
            this.toolButtonStyle.Text = "Style";
            this.toolButtonStyle.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // toolStripSeparator1
            // 
            this.toolStripSeparator1.Name = "toolStripSeparator1";
            this.toolStripSeparator1.Size = new System.Drawing.Size(143, 6);
            // 
            // toolMenuStyleManager
            // 
            this.toolMenuStyleManager.Name = "toolMenuStyleManager";
            this.toolMenuStyleManager.Size = new System.Drawing.Size(146, 22);
            this.toolMenuStyleManager.Text = "StyleManager";
            this.toolMenuStyleManager.Click += new System.EventHandler(this.toolMenuStyleManager_Click);
            // 
            // FormClose
            // 
            this.FormClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.Right));
            this.FormClose.Location = new System.Drawing.Point(346, 329);
            this.FormClose.Name = "FormClose";
            this.FormClose.Size = new System.Drawing.Size(75, 23);
            this.FormClose.TabIndex = 5;
            this.FormClose.Text = "閉じる";
            this.FormClose.UseVisualStyleBackColor = true;
            this.FormClose.Click += new System.EventHandler(this.FormClose_Click);
            // 
            // VoiceInputForm
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 12F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(434, 361);
            this.ControlBox = false;
            this.Controls.Add(this.FormClose);
            this.Controls.Add(this.MyToolStrip);
            this.Controls.Add(this.State);
            this.Controls.Add(this.Source);
            this.Controls.Add(this.Mic);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Location = new System.Drawing.Point(100, 100);
            this.MaximizeBox = false;
            this.Name = "VoiceInputForm";
            this.Text = "音声入力";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.VoiceInputForm_FormClosing);
            this.Load += new System.EventHandler(this.VoiceInputForm_Load);
            this.MyToolStrip.ResumeLayout(false);
            this.MyToolStrip.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        
    }
}
