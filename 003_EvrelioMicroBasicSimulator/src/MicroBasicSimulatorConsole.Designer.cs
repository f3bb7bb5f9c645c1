using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Evrelio.MicroBasic.Simulator
{
    partial class MicroBasicSimulatorConsole : Form
    {
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private IContainer components = null;
        private RichTextBox rtfConsole;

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
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(MicroBasicSimulatorConsole));
            this.rtfConsole = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // rtfConsole
            // 
            this.rtfConsole.BackColor = System.Drawing.SystemColors.Window;
            this.rtfConsole.Dock = System.Windows.Forms.DockStyle.Fill;
            this.rtfConsole.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rtfConsole.Location = new System.Drawing.Point(0, 0);
            this.rtfConsole.Name = "rtfConsole";
            this.rtfConsole.ReadOnly = true;
            this.rtfConsole.Size = new System.Drawing.Size(590, 440);
            this.rtfConsole.TabIndex = 0;
            this.rtfConsole.Text = "";
            // 
            // MicroBasicSimulatorConsole
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(590, 440);
            this.Controls.Add(this.rtfConsole);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "MicroBasicSimulatorConsole";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Console";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.MicroBasicSimulatorConsole_FormClosing);
            this.ResumeLayout(false);

        }

        #endregion
    }

}
