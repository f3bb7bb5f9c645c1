/*
 * Shows a folder's images as owner-drawn thumbnails in a LEADTOOLS thumbnail browser hosted in a
 * DotNetBar dock panel. InitBrowserControls must run first: it creates the browser, wires its
 * events, captures the default item sizes and switches to owner drawing, and Dock then places it
 * in a panel. LoadImages cancels any running load, clears the items, records the folder and starts
 * loading thumbnails, and the LoadThumbnail handler reports progress in the dock container's
 * title. Dragging passes the first selected file's path as text. A drop moves that file and its
 * .ann and .cam.xml sidecars into the current folder, and a timer then drops the moved item from
 * the source gallery.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Drawing;
using Leadtools;
using Leadtools.Codecs;
using Leadtools.WinForms;
using DevComponents.DotNetBar;
using Lead;
using System.IO;
using System.Drawing.Drawing2D;
using System.Threading;

namespace Insight {
	public class StitchGallery {

		#region Constructors, Enums, and Variables

		/// <summary>
		/// Stored into the tag field by nextTag.
		/// </summary>
		public enum ImageTag { None=0, All };

		/// <summary>
		/// Null after InitBrowserControls until the first LoadImages; setBrowserDirectory treats
		/// null as no folder chosen yet.
		/// </summary>
		string currentFolder = string.Empty;
		/// <summary>
		/// Set only once, from the first folder passed to LoadImages, because it starts as
		/// string.Empty.
		/// </summary>
		string initialFolder = string.Empty;
		string currentFileName = string.Empty;
		RasterThumbnailBrowser thisBrowser = null;
		/// <summary>
		/// Default edge of the thumbnail image; in owner-draw mode the whole tile is 20 pixels
		/// larger, so 96 gives 116x116 tiles.
		/// </summary>
		int thumbSize = 96;
		RasterImageListItem hoveredThumb = null;
		DevComponents.DotNetBar.DockContainerItem dockContainer = null;
		string browserFilter = "*.*";
		/// <summary>
		/// Top and bottom of the vertical gradient used both for the browser background and for
		/// each tile.
		/// </summary>
		System.Drawing.Color ColorTop = System.Drawing.Color.FromArgb(169, 208, 255);
		System.Drawing.Color ColorBottom = System.Drawing.Color.FromArgb(227, 239, 255);
		string hoveredFileName = string.Empty;
		/// <summary>
		/// Reset to false on every load and copied into e.Cancel for each thumbnail, so setting it
		/// true stops the load at the next thumbnail.
		/// </summary>
		bool cancelLoading = false;
		/// <summary>
		/// These three hold the browser's sizes from before owner drawing; setThumbSize restores
		/// them when the view style is anything else.
		/// </summary>
		System.Drawing.Size originalItemSize;
		System.Drawing.Size originalItemImageSize;
		System.Drawing.Size originalItemSpacingSize;
		System.Drawing.Size ownerDrawItemImageSize;
		System.Drawing.Size ownerDrawItemSize;
		System.Drawing.Size ownerDrawItemSpacingSize;
		ImageTag tag = ImageTag.None;
		RasterImage selectUserImage = null;

		#endregion

		#region Public methods

		/// <summary>
		/// Shuts down the codecs library and releases selectUserImage if one is held, clearing the
		/// field so a second call does nothing more.
		/// </summary>
		void BrowserCleanUp() {
			RasterCodecs.Shutdown();
			if (selectUserImage != null) {
				selectUserImage.Dispose();
				selectUserImage = null;
			}
		}

		/// <summary>
		/// Applies the size and reloads the current folder at once.
		/// </summary>
		public StitchGallery setProperty(int ThumbSize) {
			setThumbSize(ThumbSize, true);
			return this;
		}


		public StitchGallery getProperty(out int ThumbSize, out string Directory) {
			ThumbSize = thumbSize;
			Directory = currentFolder;
			return this;
		}

		string localizedString2(string strId, string strUs) {
			return LeadManager.Manager.localizedString2(strId, strUs);
		}

		/// <summary>
		/// Derives tile layout from one number: for size 96 the image box is 96x96, the tile
		/// 116x116 and the spacing 2x2. It reads thisBrowser, so it needs InitBrowserControls to
		/// have run; with refresh set it clears the items and reloads currentFolder with the
		/// current filter.
		/// </summary>
		void setThumbSize(int size, bool refresh) {
			thumbSize = size;
			ownerDrawItemImageSize = new Size(size, size);
			ownerDrawItemSize = new Size(size + 20, size + 20);
			ownerDrawItemSpacingSize = new Size(2, 2);
			if (thisBrowser.ViewStyle == RasterImageListViewStyle.OwnerDraw) {
				thisBrowser.ItemSize = ownerDrawItemSize;
				thisBrowser.ItemImageSize = ownerDrawItemImageSize;
				thisBrowser.ItemSpacingSize = ownerDrawItemSpacingSize;
			}
			else {
				thisBrowser.ItemSize = originalItemSize;
				thisBrowser.ItemImageSize = originalItemImageSize;
				thisBrowser.ItemSpacingSize = originalItemSpacingSize;
			}
			if (refresh) {
				thisBrowser.Items.Clear();
				thisBrowser.LoadThumbnails(currentFolder, browserFilter, RasterThumbnailBrowserLoadFlags.OnlyValidImageFiles);
			}
		}


		/// <summary>
		/// Builds the browser and returns this for chaining. The spacing is set to 10x10 before the
		/// sizes are captured, so the saved original spacing is 10x10, not the control's default.
		/// </summary>
		public StitchGallery InitBrowserControls(bool filesystemwatch, DevComponents.DotNetBar.DockContainerItem dci) {
			dockContainer = dci;
			thisBrowser = new RasterThumbnailBrowser();
			thisBrowser.BorderStyle = BorderStyle.None;
			thisBrowser.UseDpi = true;
			thisBrowser.Codecs = new RasterCodecs();
			thisBrowser.Dock = DockStyle.Fill;
			thisBrowser.BackColor = System.Drawing.Color.Transparent;
			thisBrowser.SelectionMode = RasterImageListSelectionMode.Multiple;
			thisBrowser.AllowDrop = true;
			thisBrowser.LoadThumbnail += new EventHandler<RasterThumbnailBrowserLoadThumbnailEventArgs>(thisBrowser_LoadThumbnail);
			thisBrowser.FinishedLoadingThumbnails += new EventHandler(thisBrowser_FinishedLoadingThumbnails);
			thisBrowser.SelectedIndexChanged += new EventHandler(thisBrowser_SelectedIndexChanged);
			thisBrowser.DrawItem += new EventHandler<RasterImageListDrawItemEventArgs>(thisBrowser_DrawItem);
			thisBrowser.PaintBackground += new PaintEventHandler(thisBrowser_PaintBackground);
			thisBrowser.MouseClick += new MouseEventHandler(thisBrowser_MouseClick);
			thisBrowser.MouseDoubleClick += new MouseEventHandler(thisBrowser_MouseDoubleClick);
			thisBrowser.DoubleClick += new EventHandler(thisBrowser_DoubleClick);
			thisBrowser.MouseLeave += new EventHandler(thisBrowser_MouseLeave);
			thisBrowser.KeyDown += new KeyEventHandler(thisBrowser_KeyDown);
			thisBrowser.MouseDown += new MouseEventHandler(thisBrowser_MouseDown);
			thisBrowser.DragDrop += new DragEventHandler(thisBrowser_DragDrop);
			thisBrowser.DragEnter += new DragEventHandler(thisBrowser_DragEnter);
			thisBrowser.ItemSpacingSize = new Size(10, 10);
			currentFolder = null;
			currentFileName = null;
			cancelLoading = false;

			//save original item sizes:
			originalItemSize = thisBrowser.ItemSize;
			originalItemImageSize = thisBrowser.ItemImageSize;
			originalItemSpacingSize = thisBrowser.ItemSpacingSize;

			//must set ViewStyle before thumb size
			thisBrowser.ViewStyle = RasterImageListViewStyle.OwnerDraw;
			// Refresh is false here because currentFolder was just set to null and there is
			// nothing to load yet.
			setThumbSize(thumbSize, false);

			return this;
		}

		/// <summary>
		/// Loads the full image synchronously and appends it as an item. Any failure, such as an
		/// unreadable file, is swallowed, so the file simply gets no thumbnail.
		/// </summary>
		void Add(string FullPath, ThumbGallery.ImageTag tag) {
			try {
				RasterImageListItem item = new RasterImageListItem();
				item.Image = thisBrowser.Codecs.Load(FullPath);
				item.Text = System.IO.Path.GetFileName(FullPath);
				item.FileName = FullPath;
				thisBrowser.Items.Add(item);
				int index = thisBrowser.Items.IndexOf(item);
			}
			catch (Exception ex) {
				string s = ex.Message;
			}
		}

		public StitchGallery nextTag(ImageTag nextTag) {
			tag = nextTag;
			return this;
		}

		/// <summary>
		/// Adds the browser to the panel and raises it above the panel's other controls.
		/// </summary>
		public StitchGallery Dock(PanelDockContainer panelDock) {
			panelDock.Controls.Add(thisBrowser);
			thisBrowser.BringToFront();
			return this;
		}

		/// <summary>
		/// Reloads the current folder so the new filter takes effect immediately.
		/// </summary>
		public void SetBrowserFilter(string newBrowserFilter) {
			browserFilter = newBrowserFilter;
			LoadImages(currentFolder, thumbSize);

		}

		/// <summary>
		/// Opens the dialog at the demos images folder when no folder has been loaded yet,
		/// otherwise at the current folder; Cancel leaves the gallery unchanged.
		/// </summary>
		public void setBrowserDirectory() {
			FolderBrowserDialog fbBrowser = new FolderBrowserDialog();
			fbBrowser.Description = localizedString2("MainForm_buttonItemFastSaveLocation", "Select Directory");
			fbBrowser.ShowNewFolderButton = true;
			if (currentFolder == null) {
				fbBrowser.SelectedPath = Leadtools.Demos.DemosGlobal.ImagesFolder;
			}
			else
				fbBrowser.SelectedPath = currentFolder;

			if (fbBrowser.ShowDialog() == DialogResult.OK) {
				LoadImages(fbBrowser.SelectedPath, thumbSize);
			}
			fbBrowser.Dispose();
		}

		public void setBrowserDirectory(string newDir) {
			LoadImages(newDir, thumbSize);
		}

		public string getBrowserDirectory() {
			return currentFolder;
		}

		/// <summary>
		/// Applies the size without reloading, so the only load started is the one at the end of
		/// this method.
		/// </summary>
		public void LoadImages(string imageDirectory, int ThumbSize) {
			setThumbSize(ThumbSize, false);
			thumbSize = ThumbSize;
			try {
				// Pumps messages every 100 ms until the earlier load really stops, so its
				// LoadThumbnail handler can finish before the items are cleared. Exceptions from
				// any step are swallowed.
				if (thisBrowser.IsLoadingThumbnails) {
					thisBrowser.CancelLoadingThumbnails();
					while (thisBrowser.IsLoadingThumbnails) {
						Application.DoEvents();
						Thread.Sleep(100);
					}
				}
				thisBrowser.Items.Clear();

				currentFolder = imageDirectory;

				if (initialFolder == string.Empty)
					initialFolder = currentFolder;
				if (null != dockContainer)
					dockContainer.Text = ApplicationEnvironment.compactPath(currentFolder);

				cancelLoading = false;

				thisBrowser.LoadThumbnails(currentFolder, browserFilter, RasterThumbnailBrowserLoadFlags.OnlyValidImageFiles);
			}
			catch (Exception ex) {
				string s = ex.Message;
			}
			finally {
			}

		}

		#endregion

		void thisBrowser_MouseMove(object sender, MouseEventArgs e) {
		}

		void thisBrowser_MouseLeave(object sender, EventArgs e) {
		}

		void thisBrowser_DoubleClick(object sender, EventArgs e) {
		}

		void thisBrowser_MouseDoubleClick(object sender, MouseEventArgs e) {
		}

		/// <summary>
		/// Shows integer progress in the dock title, e.g. Index 4 of Total 10 gives "40%"; the last
		/// thumbnail puts the compacted folder path back.
		/// </summary>
		void thisBrowser_LoadThumbnail(object sender, RasterThumbnailBrowserLoadThumbnailEventArgs e) {

			if (e.Index == e.Total - 1) {
				dockContainer.Text = ApplicationEnvironment.compactPath(currentFolder);
			}
			else {
				dockContainer.Text = (100 * e.Index / e.Total).ToString() + "%";
			}

			// Lets the UI repaint during loading.
			Application.DoEvents();
			e.Cancel = cancelLoading;
		}

		void thisBrowser_MouseClick(object sender, MouseEventArgs e) {
		}

		void thisBrowser_SelectedIndexChanged(object sender, EventArgs e) {
		}

		void thisBrowser_FinishedLoadingThumbnails(object sender, EventArgs e) {
		}

		public void openSelected() {
		}

		/// <summary>
		/// Paints each tile: a translucent rounded shadow, a rounded gradient tile, the file name
		/// in a strip at the bottom, then the image centred in what remains. For a 116x116 item the
		/// shadow is 108x108 at offset (4,4) and the tile 108x108 at (0,0). When selected, the tile
		/// moves to (4,4) over a 106x106 shadow at (8,8), so it looks pressed down.
		/// </summary>
		void thisBrowser_DrawItem(object sender, RasterImageListDrawItemEventArgs e) {
			RasterImageListItem item = e.Item;
			RasterImageList browser = item.ImageList;
			Graphics g = e.Graphics;
			Rectangle rcItem = browser.GetItemRectangle(item);

			if (rcItem.IsEmpty)
				return;

			// Draw the border with a drop shadow
			Rectangle rc = Rectangle.FromLTRB(rcItem.Left + 4, rcItem.Top + 4, rcItem.Right - 4, rcItem.Bottom - 4);
			if (item.Selected) {
				rc.Offset(4, 4);
				rc.Width -= 2;
				rc.Height -= 2;
			}
			using (GraphicsPath pathBorder = CreateRoundRectanglePath(rc, 10)) {
				using (Brush shadow = new SolidBrush(Color.FromArgb(128, 0, 0, 0))) {
					g.FillPath(shadow, pathBorder);
				}
			}

			Rectangle rcBorder =  Rectangle.FromLTRB(rcItem.Left, rcItem.Top, rcItem.Right - 4 - 4, rcItem.Bottom - 4 - 4);
			if (item.Selected)
				rcBorder.Offset(4, 4);
			using (GraphicsPath pathBorder = CreateRoundRectanglePath(rcBorder, 10)) {
				Color clrBottom, clrTop;
				clrBottom = ColorBottom;
				clrTop = ColorTop;
				if (item.Selected) {
					// Selected tiles darken each channel by 70, clamped at 0, e.g. 169,208,255
					// becomes 99,138,185.
					clrTop = Color.FromArgb(Math.Max(0, ColorTop.R - 70), Math.Max(0, ColorTop.G - 70), Math.Max(0, ColorTop.B - 70));
					clrBottom = Color.FromArgb(Math.Max(0, ColorBottom.R - 70), Math.Max(0, ColorBottom.G - 70), Math.Max(0, ColorBottom.B - 70));
				}
				using (Brush brushGradient = new LinearGradientBrush(rcBorder, clrTop, clrBottom, LinearGradientMode.Vertical)) {                
					g.FillPath(brushGradient, pathBorder);
				}
			}

			// Draw the item text
			if (browser.ShowItemText) {
				FontStyle fontStyle = FontStyle.Regular;
				if (item.Selected)
					fontStyle |= FontStyle.Italic;

				using (Font font = new Font(thisBrowser.Font.FontFamily, thisBrowser.Font.Size, fontStyle)) {
					// Text strip height is the height of "WWW" plus 4. Shrinking rcBorder by it
					// afterwards keeps the image centred above the name.
					int textHeight = (int)(g.MeasureString("WWW", font).Height + 4);
					Rectangle rcText =  Rectangle.FromLTRB(rcBorder.Left, rcBorder.Bottom - textHeight, rcBorder.Right, rcBorder.Bottom);
					if (!rcText.IsEmpty) {
						StringFormat sf = new StringFormat();
						sf.Alignment = StringAlignment.Center;
						sf.LineAlignment = StringAlignment.Center;
						sf.Trimming = StringTrimming.EllipsisPath;
						sf.FormatFlags = StringFormatFlags.NoWrap;
						g.DrawString(item.Text, font, Brushes.Black, rcText, sf);
						sf.Dispose();
						rcBorder.Height -= rcText.Height;
					}
				}
			}

			// Draw the image
			if (!rcBorder.IsEmpty) {

				// For a multi-page item, the image's page is switched temporarily with events off.
				// The finally block restores the page and events even if painting throws.
				int oldPage = -1;
				if (item.Image.Page != item.Page) {
					oldPage = item.Image.Page;
					item.Image.DisableEvents();
					item.Image.Page = item.Page;
				}

				try {
					Size size = browser.ItemImageSize;
					// Centres an ItemImageSize box in the tile, then shrinks it to the image's
					// aspect ratio.
					Rectangle rcImage =  new Rectangle(rcBorder.Left + (rcBorder.Width - size.Width) / 2, rcBorder.Top + (rcBorder.Height - size.Height) / 2, size.Width, size.Height);

					rcImage = RasterImageList.GetFixedAspectRatioImageRectangle(item.Image.ImageWidth, item.Image.ImageHeight, rcImage);

					RasterPaintProperties paintProps = browser.PaintProperties;
					// Transparent images are painted with the GDI+ engine.
					if (item.Image.Transparent)
						paintProps.PaintEngine = RasterPaintEngine.GdiPlus;

					item.Image.Paint(g, rcImage, paintProps);
					// The black frame sits one pixel outside the painted image.
					rcImage.Inflate(1, 1);
					g.DrawRectangle(Pens.Black, rcImage.Left, rcImage.Top, rcImage.Width - 1, rcImage.Height - 1);
				}
				finally {
					if (oldPage != -1) {
						item.Image.Page = oldPage;
						item.Image.EnableEvents();
					}
				}
			}
		}


		public void showOptions(int x, int y) {
		}

		void updateDropDownMenu() {
		}

		void thisBrowser_KeyDown(object sender, KeyEventArgs e) {
		}

		/// <summary>
		/// Records the file under the pointer, or the localized "selected" text when several items
		/// are selected. A right click opens the options, and any other button starts a drag.
		/// </summary>
		void thisBrowser_MouseDown(object sender, MouseEventArgs e) {
			hoveredThumb = thisBrowser.HitTest(e.X, e.Y);
			if (null != hoveredThumb) {
				hoveredFileName = Path.GetFileName(hoveredThumb.FileName);
			}

			if (thisBrowser.SelectedItems.Count > 1) {
				hoveredFileName = localizedString2("ThumbSelectedText", "selected");
			}
			updateDropDownMenu();

			if (e.Button == MouseButtons.Right) {
				showOptions(e.X, e.Y);
			}
			else {
				try {
					// Only the first selected item's path is dragged, even when several are
					// selected.
					RasterImageListItem[] items = new RasterImageListItem[thisBrowser.SelectedItems.Count];
					thisBrowser.SelectedItems.CopyTo(items, 0);
					string[] fileNames = new string[thisBrowser.SelectedItems.Count];
					if (thisBrowser.SelectedItems.Count > 0) {
						thisBrowser.DoDragDrop(items[0].FileName, DragDropEffects.Copy);
						// Moved out by the gallery it was dropped on: this gallery has no watcher.
						// mono hands the drop on after DoDragDrop returns, so this looks a little later.
						System.Windows.Forms.Timer moved = new System.Windows.Forms.Timer { Interval = 500 };
						moved.Tick += delegate {
							moved.Dispose();
							if (!File.Exists(items[0].FileName))
								thisBrowser.Items.Remove(items[0]);
						};
						// The timer fires once, disposes itself and removes the item only if its
						// file has gone.
						moved.Start();
					}
				}
				catch (Exception ex) {
					string s = ex.Message;
				}
			}
		}

		/// <summary>
		/// Copies or moves the image, then any sidecars beside it: name.ann, replacing the
		/// extension, and the full name plus ".cam.xml". Sidecars go to currentFolder, not to
		/// dstFile's folder, e.g. C:\a\img.jpg brings C:\a\img.ann and C:\a\img.jpg.cam.xml.
		/// File.Copy and File.Move throw if a destination already exists.
		/// </summary>
		void transferFile(string srcFile, string dstFile, bool copy) {
			if (copy) {
				File.Copy(srcFile, dstFile);
			}
			else {
				File.Move(srcFile, dstFile);
			}

			string strSrc = Path.ChangeExtension(srcFile, ".ann");
			if (File.Exists(strSrc)) {
				dstFile = currentFolder + Path.DirectorySeparatorChar +
					  Path.GetFileName(strSrc);
				if (copy) {
					File.Copy(strSrc, dstFile);
				}
				else {
					File.Move(strSrc, dstFile);
				}
			}

			strSrc = srcFile + ".cam.xml";
			if (File.Exists(strSrc)) {
				dstFile = currentFolder + Path.DirectorySeparatorChar +
					  Path.GetFileName(strSrc);
				if (copy) {
					File.Copy(strSrc, dstFile);
				}
				else {
					File.Move(strSrc, dstFile);
				}
			}
		}

		/// <summary>
		/// Accepts a dropped path as text. A drop onto the folder the file already lives in does
		/// nothing, because the destination equals the source and already exists.
		/// </summary>
		void thisBrowser_DragDrop(object sender, DragEventArgs e) {
			string fileName = (string)e.Data.GetData(DataFormats.UnicodeText);
			string destFileName = currentFolder + Path.DirectorySeparatorChar + Path.GetFileName(fileName);
			if (null != fileName) {
				if (File.Exists(fileName) && !File.Exists(destFileName)) {
					transferFile(fileName, destFileName, false);
					// The moved file is loaded as a new item directly instead of reloading the
					// folder.
					Add(destFileName, ThumbGallery.ImageTag.None);
				}
			}
		}

		/// <summary>
		/// Any text payload is accepted; whether it names an existing file is checked only on drop.
		/// </summary>
		void thisBrowser_DragEnter(object sender, DragEventArgs e) {
			if (e.Data.GetDataPresent(DataFormats.UnicodeText)) e.Effect = DragDropEffects.All;
			else e.Effect = DragDropEffects.None;
		}

		#region Display specific code
		/// <summary>
		/// Fills the whole client area with the gradient, only in owner-draw mode.
		/// </summary>
		void thisBrowser_PaintBackground(object sender, PaintEventArgs e) {
			if (thisBrowser.ViewStyle == RasterImageListViewStyle.OwnerDraw) {
				Color clrTop = ColorTop;
				Color clrBottom = ColorBottom;

				using (Brush brushGradient = new LinearGradientBrush(thisBrowser.ClientRectangle, clrTop, clrBottom, LinearGradientMode.Vertical)) {
					e.Graphics.FillRectangle(brushGradient, thisBrowser.ClientRectangle);
				}
			}
		}

		/// <summary>
		/// Builds a closed outline clockwise from the top edge, with a quarter arc in a
		/// diameter-sized box at each corner, e.g. 20x20 boxes for radius 10; CloseFigure joins the
		/// last arc back to the start. The caller disposes the path.
		/// </summary>
		static GraphicsPath CreateRoundRectanglePath(Rectangle rc, float radius) {
			GraphicsPath path = new GraphicsPath();
			float left = rc.Left;
			float top = rc.Top;
			float width = rc.Width;
			float height = rc.Height;
			float diameter = radius * 2;

			path.AddLine(left + radius, top, left + width - diameter, top);
			path.AddArc(left + width - diameter, top, diameter, diameter, 270, 90);

			path.AddLine(left + width, top + radius, left + width, top + height - diameter);
			path.AddArc(left + width - diameter, top + height - diameter, diameter, diameter, 0, 90);

			path.AddLine(left + width - diameter, top + height, left + radius, top + height);
			path.AddArc(left, top + height - diameter, diameter, diameter, 90, 90);

			path.AddLine(left, top + height - diameter, left, top + radius);
			path.AddArc(left, top, diameter, diameter, 180, 90);

			path.CloseFigure();
			return path;
		}
		#endregion
	}
}
