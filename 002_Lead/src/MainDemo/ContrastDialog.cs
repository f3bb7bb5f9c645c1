/*
 * Shows a modal contrast dialog with side-by-side before and after previews of a LEADTOOLS raster
 * image. The caller passes an image and sets Contrast. On Load the value is clamped and shown in
 * the spin box at one tenth of its size. Each change in the box scales the value back up by ten,
 * clones the untouched original and runs a contrast command on the clone through UpdateValues and
 * DoEffect. The two preview controls pan together through cross-wired events. OK copies the
 * working value back to Contrast, and only the dialog's own after-image is disposed with the form.
 */
using System;
using System.Windows.Forms;
using System.ComponentModel;
using System.Resources;
using Leadtools;
using Leadtools.ImageProcessing;
using Leadtools.ImageProcessing.Color;

namespace MainDemo
{
   /// <summary>
   /// Summary description for ContrastDialog.
   /// </summary>
   public class ContrastDialog : System.Windows.Forms.Form
   {
      #region Private Field Definations

      private System.Windows.Forms.GroupBox gbContrast;
      private System.Windows.Forms.NumericUpDown numValue;
      private System.Windows.Forms.Button btnCancel;
      private System.Windows.Forms.Button btnOk;
      private System.Windows.Forms.ToolStripButton tsbtnNormal;
      private System.Windows.Forms.ToolStripButton tsbtnFit;
      private System.Windows.Forms.ProgressBar pbProgress;
      private System.Windows.Forms.ToolStrip tsZoomLevel;
      private System.Windows.Forms.Label lblAfter;
      private System.Windows.Forms.Label lblBefore;
      /// <summary>
      /// The caller's image, held by reference and only read; it is the source of every fresh clone
      /// made for the preview.
      /// </summary>
      private Leadtools.RasterImage _originalImage;
      /// <summary>
      /// Clone owned by the dialog; it is replaced after each successful update and disposed both
      /// then and in Dispose.
      /// </summary>
      private Leadtools.RasterImage _afterImage;
      private System.Windows.Forms.Label lblseparator1;
      private System.Windows.Forms.Label lblseparator2;
      private System.Windows.Forms.Label lblBeforelabel;
      private System.Windows.Forms.Label lblAfterlabel;
      private ImagePreviewCtrl _beforeViewer;
      private ImagePreviewCtrl _afterViewer;
      /// <summary>
      /// Working contrast passed to the command, kept at ten times the spin box value: 5 in the box
      /// gives 50.
      /// </summary>
      private int _internalContrastValue;
      private int _Contrast;
      private System.Resources.ResourceManager _resourceManager;

      #endregion

      #region Properties
      /// <summary>
      /// Serves as both input and result: the caller sets it before showing, Load clamps it, and
      /// btnOk_Click writes the working value back; on Cancel it keeps whatever Load left in it.
      /// </summary>
      public int Contrast
      {
         get { return _Contrast; }
         set { _Contrast = value; }
      }

      #endregion 

      #region Constructors and Destructors
      /// <summary>
      /// Required designer variable.
      /// </summary>
      private System.ComponentModel.IContainer components = null;

      public ContrastDialog(Leadtools.RasterImage image, ResourceManager resourceManager)
      {
         try
         {
            _resourceManager = resourceManager;
            InitializeComponent();

         if (image != null)
            {               
               // Make a clone of the image
               Leadtools.ImageProcessing.CloneCommand cloneCommand = new Leadtools.ImageProcessing.CloneCommand();
               cloneCommand.Run(image);
               // The original is stored as given, not copied, while the clone starts the after
               // preview unchanged until the first update.
               _originalImage = image;
               _afterImage = cloneCommand.DestinationImage;               
               // The hidden placeholder labels only supply position and size; the preview controls
               // are brought to front over them.
               _beforeViewer = new ImagePreviewCtrl(_originalImage, lblBefore.Location, lblBefore.Size);
               _afterViewer = new ImagePreviewCtrl(_afterImage, lblAfter.Location, lblAfter.Size);
               this.Controls.Add(_beforeViewer);
               this.Controls.Add(_afterViewer);
               _beforeViewer.BringToFront();
               _afterViewer.BringToFront();

               // Keep both viewers scrolled to the same position
               _beforeViewer.PanImage += new EventHandler<PanImageEvent>(beforeViewer_PanImage);
               _afterViewer.PanImage += new EventHandler<PanImageEvent>(afterViewer_PanImage);
            }
            else
            {
               // Without an image no viewers exist, so hiding the zoom buttons keeps their click
               // handlers from reaching a null viewer.
               tsZoomLevel.Visible = false;
            }            
            _internalContrastValue = 0;
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// A pan in either viewer is copied to the other so both show the same region;
      /// afterViewer_PanImage does the reverse.
      /// </summary>
      private void beforeViewer_PanImage(object sender, PanImageEvent e)
      {
         _afterViewer.OffsetImage(e.Offset);
      }

      private void afterViewer_PanImage(object sender, PanImageEvent e)
      {
         _beforeViewer.OffsetImage(e.Offset);
      }
      #endregion

      #region Class Methods

      /// <summary>
      /// This method updates the After Image with Effect.
      /// It does a clone operation on the original image
      /// and performs effect on the clone, keeping the original
      /// image intact.
      /// </summary>
      protected void UpdateValues()
      {
         try
         {
            // Without an image there is no preview to update.
            if (_originalImage == null)
               return;
            Leadtools.RasterImage dummyImage;
            Leadtools.ImageProcessing.CloneCommand cloneCommand = new Leadtools.ImageProcessing.CloneCommand();
            // Make a clone of the image
            cloneCommand.Run(_originalImage);

            // Each update starts from a fresh clone of the original, so effects do not pile up:
            // moving from 50 to 60 applies 60 to the original, not 10 on top of 50.
            dummyImage = cloneCommand.DestinationImage;
            if (DoEffect(ref dummyImage))
            {
               // The old after image is dropped only once the new one succeeded, so a failed run
               // leaves the previous preview on screen.
               if (_afterImage != null)
               {
                  _afterImage.Dispose();
                  _afterImage = null;
               }
               _afterImage = dummyImage;
               _afterViewer.Image = _afterImage;
               // The replacement image takes the before viewer's offset so swapping it does not
               // jump the scroll position.
               _afterViewer.OffsetImage(_beforeViewer.Offset);
               _afterViewer.Invalidate();
            }      
            else
               dummyImage.Dispose();
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This method does the actual effect that the dialog intend to do.
      /// It also updates the progress bar control.
      /// It is called by UpdateValues on a cloned image,
      /// so on clicking Cancel, the original image remains intact.
      /// </summary>
      /// <param name="effectedImage">The clone of the image to be effected</param>
      /// <returns>Returns true if the effect succeeds. Otherwise returns false.</returns>
      protected virtual bool DoEffect(ref Leadtools.RasterImage effectedImage)
      {
         try
         {
            ChangeContrastCommand command = new ChangeContrastCommand(_internalContrastValue);
            command.Progress += new EventHandler<RasterCommandProgressEventArgs>(command_Progress);
            // Run reports what changed; None means the clone was untouched, so false tells
            // UpdateValues to discard it and keep the old preview.
            if (RasterImageChangedFlags.None == command.Run(effectedImage))
            {
               return false;               
            }
            // Progress events move the bar during Run; it is put back to empty once the effect
            // succeeds.
            pbProgress.Value = 0;
            return true;
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This method updates the progress control as progress of the effect happens
      /// </summary>
      /// <param name="sender">Not used</param>
      /// <param name="e">Contains the progress bar percent update value</param>
      private void command_Progress(object sender, RasterCommandProgressEventArgs e)
      {
         // The percent maps straight onto the bar, whose default range is 0 to 100.
         pbProgress.Value = e.Percent;
      }

      /// <summary>
      /// This method puts the image view in Normal mode
      /// </summary>
      /// <param name="sender">Not Used</param>
      /// <param name="e">Not Used</param>
      private void tsbtnNormal_Click(object sender, System.EventArgs e)
      {
         try
         {
            if (_beforeViewer.Image != null)
            {
               tsbtnFit.Checked = false;
               tsbtnNormal.Checked = true;
               _beforeViewer.FitView = false;
               _afterViewer.FitView = false;
            }
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This method puts the image view in Fit mode
      /// </summary>
      /// <param name="sender">Not Used</param>
      /// <param name="e">Not Used</param>
      private void tsbtnFit_Click(object sender, System.EventArgs e)
      {
         try
         {
            if (_beforeViewer.Image != null)
            {
               tsbtnFit.Checked = true;
               tsbtnNormal.Checked = false;
               _beforeViewer.FitView = true;
               _afterViewer.FitView = true;               
            }
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This method is a form load event handler 
      /// that loads the globalized strings 
      /// from the globalized resource files.
      /// </summary>
      /// <param name="sender">Not Used</param>
      /// <param name="e">Not Used</param>
      private void ContrastDialog_Load(object sender, System.EventArgs e)
      {
         try
         {
            // Globalize the resource strings
            this.Text = _resourceManager.GetString("ContrastDialog");
            lblBeforelabel.Text = _resourceManager.GetString("ContrastDialog_lblBeforelabel");
            lblAfterlabel.Text = _resourceManager.GetString("ContrastDialog_lblAfterlabel");            
            gbContrast.Text = _resourceManager.GetString("ContrastDialog_gbContrast");
            btnOk.Text = _resourceManager.GetString("ContrastDialog_btnOk");
            btnCancel.Text = _resourceManager.GetString("ContrastDialog_btnCancel");

            // Without an image no viewers were made.
            if (_beforeViewer != null && _beforeViewer.Image != null)
            {
               // Normal is the starting zoom state; only the button checks are set here, the
               // viewers keep their own default.
               tsbtnFit.Checked = false;
               tsbtnNormal.Checked = true;               
            }
            _internalContrastValue = Contrast;
            // Setting numValue.Value outside Minimum..Maximum throws, so the tenth is clamped
            // first; if Maximum were 100, a Contrast of 1500 gives 150 and both values become
            // 1000. Integer division truncates, so 1005 gives 100 and is not clamped.
            if (_internalContrastValue / 10 < numValue.Minimum)
            {
               this._internalContrastValue = this.Contrast = (int)numValue.Minimum * 10; 
            }
            if (_internalContrastValue / 10 > numValue.Maximum)
            {
               this._internalContrastValue = this.Contrast = (int)numValue.Maximum * 10; 
            }
            // If this changes the box, ValueChanged recomputes the working value as box times ten
            // and builds the first preview; if the box already holds it, such as 0 at start, no
            // event fires and the after image stays the plain clone.
            numValue.Value = _internalContrastValue / 10;
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This handles the leave event of the num control,
      /// and updates the image accordingly.
      /// </summary>
      /// <param name="sender">Not Used</param>
      /// <param name="e">Not Used</param>
      private void num_Leave(object sender, System.EventArgs e)
      {
         try
         {
            // The box is read-only for typing, so this clamp is only a guard before scaling; every
            // focus leave reruns the effect even when the value did not change.
            if (numValue.Value < numValue.Minimum)
            {
               numValue.Value = numValue.Minimum;
            }
            else if (numValue.Value > numValue.Maximum)
            {
               numValue.Value = numValue.Maximum;
            }
            _internalContrastValue = (int)numValue.Value * 10;
            UpdateValues();
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This handles the value changed event of the num control,
      /// and updates the image accordingly.
      /// </summary>
      /// <param name="sender">Not Used</param>
      /// <param name="e">Not Used</param>
      private void numValue_ValueChanged(object sender, System.EventArgs e)
      {
         try
         {
            // The box value is scaled up for the command, so 7 becomes 70, then the preview is
            // rebuilt from the original.
            _internalContrastValue = (int)numValue.Value * 10;
            UpdateValues();
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }

      /// <summary>
      /// This handles the ok button event and updates the 
      /// user selected value property
      /// </summary>
      /// <param name="sender">Not Used</param>
      /// <param name="e">Not Used</param>
      private void btnOk_Click(object sender, System.EventArgs e)
      {
         try
         {
            // This runs before the form closes, since the button's DialogResult is OK; Cancel
            // skips it and the caller's value is left as Load set it.
            Contrast = _internalContrastValue;
         }
         catch (Exception ex)
         {
            throw ex;
         }
      }
      #endregion

      #region Windows Defaults      

      /// <summary>
      /// Clean up any resources being used.
      /// </summary>
      protected override void Dispose( bool disposing )
      {
         // Managed resources, including the after clone, are released only on explicit disposal,
         // never from the finalizer path.
         if( disposing )
         {
            if(components != null)
            {
               components.Dispose();
            }
            // The after image is the dialog's own clone; the original belongs to the caller.
            if (_afterImage != null)
            {
               _afterImage.Dispose();
            }
         }
         base.Dispose(disposing);
      }

      /// <summary>
      /// Required method for Designer support - do not modify
      /// the contents of this method with the code editor.
      /// </summary>
      private void InitializeComponent()
      {
         System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(ContrastDialog));
         this.gbContrast = new System.Windows.Forms.GroupBox();
         this.numValue = new System.Windows.Forms.NumericUpDown();
         this.btnCancel = new System.Windows.Forms.Button();
         this.btnOk = new System.Windows.Forms.Button();
         this.tsbtnNormal = new System.Windows.Forms.ToolStripButton();
         this.tsbtnFit = new System.Windows.Forms.ToolStripButton();
         this.pbProgress = new System.Windows.Forms.ProgressBar();
         this.tsZoomLevel = new System.Windows.Forms.ToolStrip();
         this.lblAfter = new System.Windows.Forms.Label();
         this.lblBefore = new System.Windows.Forms.Label();
         this.lblseparator1 = new System.Windows.Forms.Label();
         this.lblseparator2 = new System.Windows.Forms.Label();
         this.lblBeforelabel = new System.Windows.Forms.Label();
         this.lblAfterlabel = new System.Windows.Forms.Label();
         this.gbContrast.SuspendLayout();
         ((System.ComponentModel.ISupportInitialize)(this.numValue)).BeginInit();
         this.tsZoomLevel.SuspendLayout();
         this.SuspendLayout();
         // 
         // gbContrast
         // 
         this.gbContrast.Controls.Add(this.numValue);
         this.gbContrast.FlatStyle = System.Windows.Forms.FlatStyle.System;
         this.gbContrast.Location = new System.Drawing.Point(6, 256);
         this.gbContrast.Margin = new System.Windows.Forms.Padding(2);
         this.gbContrast.Name = "gbContrast";
         this.gbContrast.Padding = new System.Windows.Forms.Padding(2);
         this.gbContrast.Size = new System.Drawing.Size(144, 60);
         this.gbContrast.TabIndex = 4;
         this.gbContrast.TabStop = false;
         this.gbContrast.Text = "Contrast";
         // 
         // numValue
         // 
         this.numValue.BackColor = System.Drawing.SystemColors.Window;
         this.numValue.Location = new System.Drawing.Point(14, 30);
         this.numValue.Margin = new System.Windows.Forms.Padding(2);
         this.numValue.Minimum = new decimal(new int[] {
            100,
            0,
            0,
            -2147483648});
         this.numValue.Name = "numValue";
         this.numValue.ReadOnly = true;
         this.numValue.Size = new System.Drawing.Size(116, 20);
         this.numValue.TabIndex = 0;
         this.numValue.ValueChanged += new System.EventHandler(this.numValue_ValueChanged);
         this.numValue.Leave += new System.EventHandler(this.num_Leave);
         // 
         // btnCancel
         // 
         this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
         this.btnCancel.FlatStyle = System.Windows.Forms.FlatStyle.System;
         this.btnCancel.Location = new System.Drawing.Point(307, 292);
         this.btnCancel.Margin = new System.Windows.Forms.Padding(2);
         this.btnCancel.Name = "btnCancel";
         this.btnCancel.Size = new System.Drawing.Size(68, 22);
         this.btnCancel.TabIndex = 6;
         this.btnCancel.Text = "Cancel";
         this.btnCancel.UseVisualStyleBackColor = true;
         // 
         // btnOk
         // 
         this.btnOk.DialogResult = System.Windows.Forms.DialogResult.OK;
         this.btnOk.FlatStyle = System.Windows.Forms.FlatStyle.System;
         this.btnOk.Location = new System.Drawing.Point(307, 262);
         this.btnOk.Margin = new System.Windows.Forms.Padding(2);
         this.btnOk.Name = "btnOk";
         this.btnOk.Size = new System.Drawing.Size(68, 22);
         this.btnOk.TabIndex = 5;
         this.btnOk.Text = "OK";
         this.btnOk.UseVisualStyleBackColor = true;
         this.btnOk.Click += new System.EventHandler(this.btnOk_Click);
         // 
         // tsbtnNormal
         // 
         this.tsbtnNormal.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
         this.tsbtnNormal.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnNormal.Image")));
         this.tsbtnNormal.ImageTransparentColor = System.Drawing.Color.Silver;
         this.tsbtnNormal.Name = "tsbtnNormal";
         this.tsbtnNormal.Size = new System.Drawing.Size(23, 22);
         this.tsbtnNormal.Text = "Normal";
         this.tsbtnNormal.Click += new System.EventHandler(this.tsbtnNormal_Click);
         // 
         // tsbtnFit
         // 
         this.tsbtnFit.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image;
         this.tsbtnFit.Image = ((System.Drawing.Image)(resources.GetObject("tsbtnFit.Image")));
         this.tsbtnFit.ImageTransparentColor = System.Drawing.Color.Silver;
         this.tsbtnFit.Name = "tsbtnFit";
         this.tsbtnFit.Size = new System.Drawing.Size(23, 22);
         this.tsbtnFit.Text = "Fit";
         this.tsbtnFit.Click += new System.EventHandler(this.tsbtnFit_Click);
         // 
         // pbProgress
         // 
         this.pbProgress.Location = new System.Drawing.Point(1, 336);
         this.pbProgress.Name = "pbProgress";
         this.pbProgress.Size = new System.Drawing.Size(381, 19);
         this.pbProgress.TabIndex = 8;
         // 
         // tsZoomLevel
         // 
         this.tsZoomLevel.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.tsbtnNormal,
            this.tsbtnFit});
         this.tsZoomLevel.Location = new System.Drawing.Point(0, 0);
         this.tsZoomLevel.Name = "tsZoomLevel";
         this.tsZoomLevel.RenderMode = System.Windows.Forms.ToolStripRenderMode.System;
         this.tsZoomLevel.Size = new System.Drawing.Size(384, 25);
         this.tsZoomLevel.TabIndex = 0;
         this.tsZoomLevel.Text = "Zoom Level";
         // 
         // lblAfter
         // 
         this.lblAfter.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
         this.lblAfter.Location = new System.Drawing.Point(196, 33);
         this.lblAfter.Name = "lblAfter";
         this.lblAfter.Size = new System.Drawing.Size(183, 177);
         this.lblAfter.TabIndex = 2;
         this.lblAfter.Visible = false;
         // 
         // lblBefore
         // 
         this.lblBefore.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
         this.lblBefore.Location = new System.Drawing.Point(5, 33);
         this.lblBefore.Name = "lblBefore";
         this.lblBefore.Size = new System.Drawing.Size(183, 177);
         this.lblBefore.TabIndex = 1;
         this.lblBefore.Visible = false;
         // 
         // lblseparator1
         // 
         this.lblseparator1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
         this.lblseparator1.Location = new System.Drawing.Point(3, 240);
         this.lblseparator1.Name = "lblseparator1";
         this.lblseparator1.Size = new System.Drawing.Size(379, 3);
         this.lblseparator1.TabIndex = 3;
         // 
         // lblseparator2
         // 
         this.lblseparator2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
         this.lblseparator2.Location = new System.Drawing.Point(3, 330);
         this.lblseparator2.Name = "lblseparator2";
         this.lblseparator2.Size = new System.Drawing.Size(379, 3);
         this.lblseparator2.TabIndex = 7;
         // 
         // lblBeforelabel
         // 
         this.lblBeforelabel.Location = new System.Drawing.Point(5, 212);
         this.lblBeforelabel.Name = "lblBeforelabel";
         this.lblBeforelabel.Size = new System.Drawing.Size(183, 24);
         this.lblBeforelabel.TabIndex = 9;
         this.lblBeforelabel.Text = "Before";
         this.lblBeforelabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
         // 
         // lblAfterlabel
         // 
         this.lblAfterlabel.Location = new System.Drawing.Point(196, 212);
         this.lblAfterlabel.Name = "lblAfterlabel";
         this.lblAfterlabel.Size = new System.Drawing.Size(183, 24);
         this.lblAfterlabel.TabIndex = 9;
         this.lblAfterlabel.Text = "After";
         this.lblAfterlabel.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
         // 
         // ContrastDialog
         // 
         this.ClientSize = new System.Drawing.Size(384, 358);
         this.Controls.Add(this.lblAfterlabel);
         this.Controls.Add(this.lblBeforelabel);
         this.Controls.Add(this.lblseparator2);
         this.Controls.Add(this.lblseparator1);
         this.Controls.Add(this.pbProgress);
         this.Controls.Add(this.tsZoomLevel);
         this.Controls.Add(this.lblAfter);
         this.Controls.Add(this.lblBefore);
         this.Controls.Add(this.btnCancel);
         this.Controls.Add(this.btnOk);
         this.Controls.Add(this.gbContrast);
         this.MaximizeBox = false;
         this.MinimizeBox = false;
         this.Name = "ContrastDialog";
         this.ShowIcon = false;
         this.ShowInTaskbar = false;
         this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
         this.Text = "Contrast";
         this.Load += new System.EventHandler(this.ContrastDialog_Load);
         this.gbContrast.ResumeLayout(false);
         ((System.ComponentModel.ISupportInitialize)(this.numValue)).EndInit();
         this.tsZoomLevel.ResumeLayout(false);
         this.tsZoomLevel.PerformLayout();
         this.ResumeLayout(false);
         this.PerformLayout();

      }
      #endregion 
   }
}
