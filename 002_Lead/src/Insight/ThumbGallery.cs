/*
 * Shows the images of one folder as owner-drawn thumbnails in a LEADTOOLS RasterThumbnailBrowser,
 * with a hover balloon, a right-click popup menu and drag and drop between galleries.
 * InitBrowserControls must run first, because it creates the browser, the menu items, the balloon
 * and the optional FileSystemWatcher that every other member uses; the public setters return this
 * so calls can be chained. LoadImages and setThumbSize fill the browser asynchronously, and
 * thisBrowser_LoadThumbnail reports progress in the dock caption. Mouse handlers record the item
 * under the pointer in hoveredThumb and hoveredFileName, and updateDropDownMenu shows or hides
 * menu entries from them. Opening, saving, extended focus, sending and camera settings are handed
 * to Manager; file watcher events are marshalled back to the browser's thread through Invoke.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.IO;
using Leadtools;
using Leadtools.Codecs;
using Leadtools.ImageProcessing;
using Leadtools.WinForms;
using DevComponents.DotNetBar;
using DevComponents.DotNetBar.Rendering;
using static Lead.LeadManager;
using DevComponents.DotNetBar.Controls;
using Leadtools.Demos;

namespace Insight
{
   public class ThumbGallery
   {
      /// <summary>
      /// Tooltip-style balloon over the browser: its caption holds the folder or the hovered file's
      /// path, its text the camera details read from that file.
      /// </summary>
      private BalloonXY balloonInfo;
      private ButtonX buttonGalleryRightClick;
      private ItemContainer itemContainer1;
      private LabelItem labelItemSaveFormat;
      private CheckBoxItem checkBoxItemjpg;
      private CheckBoxItem checkBoxItemBmp;
      private CheckBoxItem checkBoxItemTif;
      private CheckBoxItem checkBoxItemj2k;
      private ButtonItem buttonItemChangeDirectory;
      private ButtonItem buttonItemMakeThisFolderDefaultFolder;
      private ButtonItem buttonItemDelete;
      private ButtonItem buttonItemOpenImage;
      private ButtonItem buttonItemSend;
      private ItemContainer itemContainer2;
      private ButtonItem buttonItemSave;
      private LabelItem labelItemSave;
      private TextBoxItem textBoxItemSaveFileName;
      private ButtonItem buttonItemCopySettingsToCamera;
      private ButtonItem buttonItemSendAsEmail;
      private ButtonItem buttonItemSaveImageToThisGallery;
      private RatingItem ratingItemSaveQuality;
      private ButtonItem buttonItemExtendedFocus;
      private ButtonItem buttonItemExtendedExposure;
      private ButtonItem buttonItemThumbSize;
      private ButtonItem buttonItemThumbSizeSmall;
      private ButtonItem buttonItemThumbSizeMedium;
      private ButtonItem buttonItemThumbSizeLarge;

      /// <summary>
      /// Selects which thumbnails Delete(ImageTag) removes: items with no Tag count as None, and
      /// All matches every item whatever its tag.
      /// </summary>
      public enum ImageTag
      { 
         None,
         All,
      };

      public ThumbGallery setIcon(Bitmap iconImage)
      {
         return this;
      }

      /// <summary>
      /// Only stores the flag; updateDropDownMenu reads it each time the menu opens to decide
      /// whether the Extended Focus entry may appear.
      /// </summary>
      public ThumbGallery setAllowExtendedFocus(bool allow)
      {
         allowExtendedFocus = allow;

         return this;
      }

      public ThumbGallery setAllowExtendedExposure(bool allow)
      {
         allowExtendedExposure = allow;

         return this;
      }

      /// <summary>
      /// Changes the thumbnail size and reloads the current folder at once, so it needs
      /// InitBrowserControls to have run and a folder to be set.
      /// </summary>
      public ThumbGallery setProperty(int ThumbSize)
      {
         setThumbSize(ThumbSize, true);
         return this;
      }

      /// <summary>
      /// Disables the "Save image in this gallery" entry; updateDropDownMenu still controls whether
      /// it is visible, but it can no longer be clicked.
      /// </summary>
      public ThumbGallery setProtection()
      {
         buttonItemSaveImageToThisGallery.Enabled = false;
         return this;
      }

      /// <summary>
      /// Directory is null until a folder has been loaded, because InitBrowserControls clears
      /// currentFolder.
      /// </summary>
      public ThumbGallery getProperty(out int ThumbSize, out string Directory)
      {
         ThumbSize = thumbSize;
         Directory = currentFolder;
         return this;
      }

      /// <summary>
      /// Item under the pointer at the last mouse press, set only by thisBrowser_MouseDown; the
      /// menu handlers read it and it can be null.
      /// </summary>
      private Leadtools.WinForms.RasterImageListItem hoveredThumb = null;
      /// <summary>
      /// Item under the pointer at the previous mouse move, so the balloon is rebuilt only when the
      /// pointer reaches a different thumbnail.
      /// </summary>
      private Leadtools.WinForms.RasterImageListItem LastHoveredThumb = null;
      private string currentFolder = string.Empty;
      /// <summary>
      /// First folder ever loaded; the send dialog opens here and later starts in the folder the
      /// user last sent to.
      /// </summary>
      private string initialFolder = string.Empty;
      private string currentFileName = string.Empty;
      private bool allowExtendedFocus = true;
      private bool allowExtendedExposure = true;
      /// <summary>
      /// Edge length in pixels of the thumbnail image; 96 is also the Medium menu choice.
      /// </summary>
      private int thumbSize = 96;
      
      /// <summary>
      /// Dock tab whose Text shows the compacted folder path, or the load percentage while
      /// thumbnails are loading; null means no caption is kept.
      /// </summary>
      private DockContainerItem dockContainer = null;
      /// <summary>
      /// Wildcard used both for loading thumbnails and for the watcher's Filter; SetBrowserFilter
      /// keeps the two equal.
      /// </summary>
      private string browserFilter = "*.*";
      /// <summary>
      /// Plain file name (no folder) of the thumbnail last pressed, or the localized word
      /// "selected" when several are selected; the menu entries append it to their captions.
      /// </summary>
      private string hoveredFileName = string.Empty;
      private ImageTag tag = ImageTag.None;

      /// <summary>
      /// Looks up a localized string by id through Manager, passing the English text as the
      /// fallback.
      /// </summary>
      private string localizedString2(string strId, string strUs)
      {
         return Manager.localizedString2(strId, strUs);
      }

      private Image getImage(string desc)
      {
         return Manager.getImage(desc);
      }

      /// <summary>
      /// The delegate types match Add, FileDeleted, Manager.SaveAsEx and the delete methods, so
      /// those can be passed to Control.Invoke and run on the browser's thread.
      /// </summary>
      delegate void delegateAdd(string newFileName);
      delegate void delegateDelete(string newFileName);
      delegate void delegateUpdate(string newFileName);
      delegate bool delegateSaveAsEx(String fileName, RasterImageFormat format, int starRatingFactor, bool closeImage, bool saveAnnotations, bool saveExtraInfo);
      delegate void delegateDeleteSelected();
      delegate void delegateDeleteTag(ImageTag tag);

      /// <summary>
      /// Shuts the LEADTOOLS codecs down and releases selectUserImage, nulling the field so a
      /// second call does not dispose it again.
      /// </summary>
      private void BrowserCleanUp()
      {
         // Cleanup
         RasterCodecs.Shutdown();
         if (selectUserImage != null)
         {
            selectUserImage.Dispose();
            selectUserImage = null;
         }
      }

      /// <summary>
      /// Records the size and, in OwnerDraw view, gives the browser a cell 20 pixels larger than
      /// the image; other view styles get back the sizes captured at start-up. With refresh it
      /// reloads the whole folder and keeps the size menu disabled until FinishedLoadingThumbnails
      /// enables it again.
      /// </summary>
      private void setThumbSize(int size, bool refresh)
      {
         thumbSize = size;
         ownerDrawItemImageSize = new Size(size, size);
         // For example size 96 gives a 116 x 116 cell around a 96 x 96 image, leaving room for the
         // shadow and the file name drawn by thisBrowser_DrawItem.
         ownerDrawItemSize = new Size(size + 20, size + 20);
         ownerDrawItemSpacingSize = new Size(2, 2);
         if (thisBrowser.ViewStyle == RasterImageListViewStyle.OwnerDraw)
         {
            thisBrowser.ItemSize = ownerDrawItemSize;
            thisBrowser.ItemImageSize = ownerDrawItemImageSize;
            thisBrowser.ItemSpacingSize = ownerDrawItemSpacingSize;
         }
         else
         {
            thisBrowser.ItemSize = originalItemSize;
            thisBrowser.ItemImageSize = originalItemImageSize;
            thisBrowser.ItemSpacingSize = originalItemSpacingSize;
         }
         if (refresh)
         {
            // remove all of the existing thumbs before loading new ones
            buttonItemThumbSize.Enabled = false;
            thisBrowser.Items.Clear();
            thisBrowser.LoadThumbnails(currentFolder, browserFilter, RasterThumbnailBrowserLoadFlags.OnlyValidImages);
         }
      }

      /// <summary>
      /// Builds the browser, its event wiring, the popup menu, the hover balloon and, when
      /// filesystemwatch is true, a FileSystemWatcher, then sets localized menu texts. It loads no
      /// folder; LoadImages or setBrowserDirectory must follow. dci may be null, in which case no
      /// caption is updated.
      /// </summary>
      public ThumbGallery InitBrowserControls(bool filesystemwatch, DockContainerItem dci)
      {
         dockContainer = dci;
         this.thisBrowser = new RasterThumbnailBrowser();
         this.thisBrowser.BorderStyle = BorderStyle.None;
         this.thisBrowser.UseDpi = true;
         this.thisBrowser.Codecs = new RasterCodecs();
         this.thisBrowser.Dock = DockStyle.Fill;
         this.thisBrowser.BackColor = Color.Transparent;
         this.thisBrowser.SelectionMode = RasterImageListSelectionMode.Multi;
         this.thisBrowser.AllowDrop = true;
         this.thisBrowser.LoadThumbnail += new EventHandler<RasterThumbnailBrowserLoadThumbnailEventArgs>(thisBrowser_LoadThumbnail);
         this.thisBrowser.FinishedLoadingThumbnails += new EventHandler(thisBrowser_FinishedLoadingThumbnails);
         this.thisBrowser.SelectedIndexChanged += new EventHandler(thisBrowser_SelectedIndexChanged);
         this.thisBrowser.DrawItem += new EventHandler<RasterImageListDrawItemEventArgs>(thisBrowser_DrawItem);
         this.thisBrowser.PaintBackground += new PaintEventHandler(thisBrowser_PaintBackground);
         this.thisBrowser.MouseClick += new MouseEventHandler(thisBrowser_MouseClick);
         this.thisBrowser.MouseDoubleClick += new MouseEventHandler(thisBrowser_MouseDoubleClick);
         this.thisBrowser.DoubleClick += new EventHandler(thisBrowser_DoubleClick);
         
         this.thisBrowser.MouseLeave += new EventHandler(thisBrowser_MouseLeave);
         this.thisBrowser.MouseMove += new MouseEventHandler(thisBrowser_MouseMove);
         this.thisBrowser.KeyDown += new KeyEventHandler(thisBrowser_KeyDown);
         this.thisBrowser.MouseDown += new MouseEventHandler(thisBrowser_MouseDown);
         this.thisBrowser.DragDrop += new DragEventHandler(thisBrowser_DragDrop);
         this.thisBrowser.DragEnter += new DragEventHandler(thisBrowser_DragEnter);
         this.thisBrowser.ItemSpacingSize = new Size(10, 10);

         // Null rather than empty marks "no folder yet"; setBrowserDirectory tests for null to
         // start the dialog in the demo images folder.
         currentFolder = null;
         currentFileName = null;
         cancelLoading = false;

         // The default sizes are captured before the view style switches to OwnerDraw so
         // setThumbSize can restore them for any other view style.
         originalItemSize = thisBrowser.ItemSize;
         originalItemImageSize = thisBrowser.ItemImageSize;
         originalItemSpacingSize = thisBrowser.ItemSpacingSize;
         thisBrowser.ViewStyle = RasterImageListViewStyle.OwnerDraw;
         // No refresh here because there is no folder to load yet.
         setThumbSize(thumbSize, false);

         // right click menus
         //
         buttonGalleryRightClick = new ButtonX();
         buttonItemOpenImage = new ButtonItem();
         buttonItemSaveImageToThisGallery = new ButtonItem();
         itemContainer2 = new ItemContainer();
         textBoxItemSaveFileName = new TextBoxItem();
         labelItemSave = new LabelItem();
         buttonItemSave = new ButtonItem();
         itemContainer1 = new ItemContainer();
         labelItemSaveFormat = new LabelItem();
         checkBoxItemjpg = new CheckBoxItem();
         checkBoxItemBmp = new CheckBoxItem();
         checkBoxItemTif = new CheckBoxItem();
         checkBoxItemj2k = new CheckBoxItem();
         buttonItemCopySettingsToCamera = new ButtonItem();
         buttonItemChangeDirectory = new ButtonItem();
         buttonItemMakeThisFolderDefaultFolder = new ButtonItem();
         buttonItemSend = new ButtonItem();
         buttonItemSendAsEmail = new ButtonItem();
         buttonItemDelete = new ButtonItem();
         ratingItemSaveQuality = new RatingItem();
         buttonItemExtendedFocus = new ButtonItem();
         buttonItemExtendedExposure = new ButtonItem();
         buttonItemThumbSize = new ButtonItem();
         buttonItemThumbSizeSmall = new ButtonItem();
         buttonItemThumbSizeMedium = new ButtonItem();
         buttonItemThumbSizeLarge = new ButtonItem();
         
         // 
         // buttonGalleryRightClick
         // 
         this.buttonGalleryRightClick.AccessibleRole = System.Windows.Forms.AccessibleRole.PushButton;
         this.buttonGalleryRightClick.ColorTable = DevComponents.DotNetBar.eButtonColor.Office2007WithBackground;
         this.buttonGalleryRightClick.Location = new System.Drawing.Point(270, 79);
         this.buttonGalleryRightClick.Name = "buttonGalleryRightClick";
         this.buttonGalleryRightClick.Size = new System.Drawing.Size(104, 56);
         // The menu button is a child of the browser, so the mouse coordinates passed to
         // showOptions place it relative to the browser's client area.
         this.buttonGalleryRightClick.Parent = thisBrowser;
         this.buttonGalleryRightClick.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemOpenImage,
            this.buttonItemSaveImageToThisGallery,
            this.buttonItemExtendedFocus,
            this.buttonItemExtendedExposure,
            this.buttonItemCopySettingsToCamera,
            this.buttonItemChangeDirectory,
            this.buttonItemMakeThisFolderDefaultFolder,
            this.buttonItemSend,
            this.buttonItemDelete,
            this.buttonItemThumbSize});
         this.buttonGalleryRightClick.TabIndex = 0;
         this.buttonGalleryRightClick.Text = " ";
         // The button itself is never shown; showOptions only expands its popup.
         this.buttonGalleryRightClick.Visible = false;
         // 
         // buttonItemOpenImage
         // 
         this.buttonItemOpenImage.GlobalItem = false;
         this.buttonItemOpenImage.ImagePaddingHorizontal = 8;
         this.buttonItemOpenImage.Name = "buttonItemOpenImage";
         this.buttonItemOpenImage.Image = getImage("folder16");
         this.buttonItemOpenImage.Click += new System.EventHandler(this.buttonItemOpenImage_Click);
         // 
         // buttonItemSaveImageToThisGallery
         // 
         this.buttonItemSaveImageToThisGallery.GlobalItem = false;
         this.buttonItemSaveImageToThisGallery.ImagePaddingHorizontal = 8;
         this.buttonItemSaveImageToThisGallery.Name = "buttonItemSaveImageToThisGallery";
         this.buttonItemSaveImageToThisGallery.Image = getImage("Save_16");
         // The save submenu holds the name box with its Save button, the format check boxes and
         // the quality rating, in that order.
         this.buttonItemSaveImageToThisGallery.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.itemContainer2,
            this.itemContainer1,
            this.ratingItemSaveQuality});
         // 
         // itemContainer2
         // 
         this.itemContainer2.Name = "itemContainer2";
         this.itemContainer2.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.labelItemSave,
            this.textBoxItemSaveFileName,
            this.buttonItemSave});
         // 
         // labelItemSave
         // 
         this.labelItemSave.Name = "labelItemSave";
         // 
         // textBoxItemSaveFileName
         // 
         this.textBoxItemSaveFileName.Caption = "";
         this.textBoxItemSaveFileName.TextBoxWidth = 100;
         this.textBoxItemSaveFileName.Name = "textBoxItemSaveFileName";
         this.textBoxItemSaveFileName.WatermarkColor = System.Drawing.SystemColors.GrayText;
         this.textBoxItemSaveFileName.TextChanged += new System.EventHandler(this.textBoxItemSaveFileName_TextChanged);
         this.textBoxItemSaveFileName.KeyPress += new KeyPressEventHandler(this.textBoxItemSaveFileName_KeyPress);
         // 
         // buttonItemSave
         // 
         this.buttonItemSave.ImagePaddingHorizontal = 8;
         this.buttonItemSave.Name = "buttonItemSave";
         this.buttonItemSave.Click += new System.EventHandler(this.buttonItemSave_Click);
         // 
         // itemContainer1
         // 
         this.itemContainer1.Name = "itemContainer1";
         this.itemContainer1.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.labelItemSaveFormat,
            this.checkBoxItemjpg,
            this.checkBoxItemBmp,
            this.checkBoxItemTif,
            this.checkBoxItemj2k});
         // 
         // labelItemSaveFormat
         // 
         this.labelItemSaveFormat.Name = "labelItemSaveFormat";
         // 
         // checkBoxItemjpg
         // 
         this.checkBoxItemjpg.Name = "checkBoxItemjpg";
         // Jpeg starts checked, matching the Jpeg default that saveHere and saveThere fall back
         // to.
         this.checkBoxItemjpg.Checked = true;
         // AutoCollapseOnClick false keeps the popup open while a format is chosen, so the user
         // can still type a name and press Save.
         this.checkBoxItemjpg.AutoCollapseOnClick = false;
         this.checkBoxItemjpg.Click += new EventHandler(this.checkBoxItemJpg_Click);
         // 
         // checkBoxItemBmp
         // 
         this.checkBoxItemBmp.Name = "checkBoxItemBmp";
         this.checkBoxItemBmp.AutoCollapseOnClick = false;
         this.checkBoxItemBmp.Click += new EventHandler(checkBoxItemBmp_Click);
         // 
         // checkBoxItemTif
         // 
         this.checkBoxItemTif.Name = "checkBoxItemTif";
         this.checkBoxItemTif.AutoCollapseOnClick = false;
         this.checkBoxItemTif.Click += new EventHandler(checkBoxItemTif_Click);
         // 
         // checkBoxItemj2k
         // 
         this.checkBoxItemj2k.Name = "checkBoxItemj2k";
         this.checkBoxItemj2k.AutoCollapseOnClick = false;
         this.checkBoxItemj2k.Click += new EventHandler(checkBoxItemj2k_Click);
         // 
         // buttonItemCopySettingsToCamera
         // 
         this.buttonItemCopySettingsToCamera.GlobalItem = false;
         this.buttonItemCopySettingsToCamera.ImagePaddingHorizontal = 8;
         this.buttonItemCopySettingsToCamera.Name = "buttonItemCopySettingsToCamera";
         this.buttonItemCopySettingsToCamera.Click += new System.EventHandler(this.buttonItemCopySettingsToCamera_Click);
         // 
         // buttonItemExtendedFocus
         // 
         this.buttonItemExtendedFocus.GlobalItem = false;
         this.buttonItemExtendedFocus.ImagePaddingHorizontal = 8;
         this.buttonItemExtendedFocus.Name = "buttonItemExtendedFocus";
         this.buttonItemExtendedFocus.Image = getImage("run16");
         this.buttonItemExtendedFocus.Click += new System.EventHandler(this.buttonItemExtendedFocus_Click);
         // 
         // buttonItemExtendedExposure
         // 
         this.buttonItemExtendedExposure.GlobalItem = false;
         this.buttonItemExtendedExposure.ImagePaddingHorizontal = 8;
         this.buttonItemExtendedExposure.Name = "buttonItemExtendedExposure";
         this.buttonItemExtendedExposure.Image = getImage("run16");
         this.buttonItemExtendedExposure.Click += new System.EventHandler(this.buttonItemExtendedExposure_Click);
         // 
         // buttonItemChangeDirectory
         // 
         this.buttonItemChangeDirectory.GlobalItem = false;
         this.buttonItemChangeDirectory.ImagePaddingHorizontal = 8;
         this.buttonItemChangeDirectory.Name = "buttonItemChangeDirectory";
         this.buttonItemChangeDirectory.Click += new System.EventHandler(this.buttonItemChangeDirectory_Click);
         // 
         // buttonItemMakeThisFolderDefaultFolder
         // 
         this.buttonItemMakeThisFolderDefaultFolder.GlobalItem = false;
         this.buttonItemMakeThisFolderDefaultFolder.ImagePaddingHorizontal = 8;
         this.buttonItemMakeThisFolderDefaultFolder.Name = "buttonItemMakeThisFolderDefaultFolder";
         this.buttonItemMakeThisFolderDefaultFolder.Image = getImage("star16");
         this.buttonItemMakeThisFolderDefaultFolder.Click += new System.EventHandler(this.buttonItemMakeDefaultDirectory_Click);
         // 
         // buttonItemSend
         // 
         this.buttonItemSend.GlobalItem = false;
         this.buttonItemSend.ImagePaddingHorizontal = 8;
         this.buttonItemSend.Name = "buttonItemSend";
         this.buttonItemSend.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemSendAsEmail});
         // 
         // buttonItemSendAsEmail
         // 
         this.buttonItemSendAsEmail.ImagePaddingHorizontal = 8;
         this.buttonItemSendAsEmail.Name = "buttonItemSendAsEmail";
         this.buttonItemSendAsEmail.Click += new System.EventHandler(this.buttonItemSendAsEmail_Click);
         // 
         // buttonItemDelete
         // 
         this.buttonItemDelete.GlobalItem = false;
         this.buttonItemDelete.ImagePaddingHorizontal = 8;
         this.buttonItemDelete.Name = "buttonItemDelete";
         this.buttonItemDelete.Click += new System.EventHandler(this.buttonItemDelete_Click);
         // 
         // ratingItemSaveQuality
         // 
         this.ratingItemSaveQuality.AverageRating = 5D;
         // Starts at the top rating of 5; saveHere passes Rating as the quality factor.
         this.ratingItemSaveQuality.Rating = 5;
         this.ratingItemSaveQuality.Name = "ratingItemSaveQuality";
         this.ratingItemSaveQuality.AutoCollapseOnClick = false;
         this.ratingItemSaveQuality.TextSpacing = 8;
         // 
         // buttonItemThumbSize
         // 
         this.buttonItemThumbSize.GlobalItem = false;
         this.buttonItemThumbSize.ImagePaddingHorizontal = 8;
         this.buttonItemThumbSize.Name = "buttonItemThumbSize";
         this.buttonItemThumbSize.SubItems.AddRange(new DevComponents.DotNetBar.BaseItem[] {
            this.buttonItemThumbSizeSmall,
            this.buttonItemThumbSizeMedium,
            this.buttonItemThumbSizeLarge});
         // 
         // buttonItemThumbSizeSmall
         // 
         this.buttonItemThumbSizeSmall.GlobalItem = false;
         this.buttonItemThumbSizeSmall.ImagePaddingHorizontal = 8;
         this.buttonItemThumbSizeSmall.Name = "buttonItemThumbSizeSmall";
         this.buttonItemThumbSizeSmall.Click += new System.EventHandler(this.buttonItemThumbSizeSmall_Click);
         // 
         // buttonItemThumbSizeMedium
         // 
         this.buttonItemThumbSizeMedium.GlobalItem = false;
         this.buttonItemThumbSizeMedium.ImagePaddingHorizontal = 8;
         this.buttonItemThumbSizeMedium.Name = "buttonItemThumbSizeMedium";
         this.buttonItemThumbSizeMedium.Click += new System.EventHandler(this.buttonItemThumbSizeMedium_Click);
         // 
         // buttonItemThumbSizeLarge
         // 
         this.buttonItemThumbSizeLarge.GlobalItem = false;
         this.buttonItemThumbSizeLarge.ImagePaddingHorizontal = 8;
         this.buttonItemThumbSizeLarge.Name = "buttonItemThumbSizeLarge";
         this.buttonItemThumbSizeLarge.Click += new System.EventHandler(this.buttonItemThumbSizeLarge_Click);

         // All context entries start hidden; updateDropDownMenu decides visibility each time the
         // menu is about to open.
         buttonItemSaveImageToThisGallery.Visible = false;
         buttonItemOpenImage.Visible = false;
         buttonItemSend.Visible = false;
         buttonItemDelete.Visible = false;
         buttonItemExtendedFocus.Visible = false;
         buttonItemExtendedExposure.Visible = false;
         buttonItemCopySettingsToCamera.Visible = false;
         buttonItemCopySettingsToCamera.Visible = false;

         balloonInfo = new BalloonXY();
         balloonInfo.Initialize(thisBrowser);
        
         balloonInfo.SetCaption("");
         balloonInfo.SetText("");

         // The watcher is created only on request; its Path is set later by LoadImages or
         // setBrowserDirectory, so events start once a folder has been chosen.
         if(filesystemwatch)
         {
            this.fileSystemWatcher = new FileSystemWatcher();
            ((System.ComponentModel.ISupportInitialize)(this.fileSystemWatcher)).BeginInit();
            this.fileSystemWatcher.EnableRaisingEvents = true;
            this.fileSystemWatcher.Path = "";
            this.fileSystemWatcher.Filter = browserFilter;
            this.fileSystemWatcher.Renamed += new System.IO.RenamedEventHandler(this.fileSystemWatcher_Renamed);
            this.fileSystemWatcher.Deleted += new System.IO.FileSystemEventHandler(this.fileSystemWatcher_Deleted);
            this.fileSystemWatcher.Created += new System.IO.FileSystemEventHandler(this.fileSystemWatcher_Created);
            this.fileSystemWatcher.Changed += new System.IO.FileSystemEventHandler(this.fileSystemWatcher_Changed);
            ((System.ComponentModel.ISupportInitialize)(this.fileSystemWatcher)).EndInit();
         }

         // Must come after every menu item exists, because it assigns the Text of each one.
         updateUI();

         return this;
      }

      /// <summary>
      /// Loads the whole image through the browser's codecs and appends it as a new thumbnail at
      /// the end of the list. Any failure, such as a file that is still being written or is not a
      /// readable image, is swallowed and nothing is added.
      /// </summary>
      private void Add(String FullPath, ImageTag tag)
      {
         try
         {
            // add to the end of the page

            RasterImageListItem item = new RasterImageListItem();
            
            // Loading happens before the item joins the list, so a load error leaves the list
            // untouched.
            item.Image = thisBrowser.Codecs.Load(FullPath);
            item.Text = Path.GetFileName(FullPath);
            item.FileName = FullPath;
            thisBrowser.Items.Add(item);
            int index = thisBrowser.Items.IndexOf(item);
         }
         catch (Exception ex)
         {
            string msg = ex.Message;
         }
      }

      /// <summary>
      /// Stores the tag, which Add(String) passes on when a watched file is created.
      /// </summary>
      public ThumbGallery nextTag(ImageTag nextTag)
      {
         tag = nextTag;

         return this;
      }

      private void Add(String FullPath)
      {
         Add(FullPath, tag);
      }

      /// <summary>
      /// Removes every thumbnail whose Tag matches, or every thumbnail for All; files on disk are
      /// not touched. Exceptions are swallowed.
      /// </summary>
      private void Delete(ImageTag tag)
      {
         try
         {
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.Items.Count];
            thisBrowser.Items.CopyTo(array, 0);

            // The loop bound is the live item count, while the array is a snapshot of the items.
            for( int i = 0 ; i < thisBrowser.Items.Count ; i ++ )
            {
               if( array[i].Tag == null )
               {
                  // A missing tag is written back as None so the cast below does not fail and
                  // untagged items match None.
                  array[i].Tag = ImageTag.None;
               }

               if( (ImageTag)array[i].Tag == tag || ImageTag.All == tag )
               {
                  int index = thisBrowser.Items.IndexOf(array[i]);
                  thisBrowser.Items.RemoveAt(index);

                  // After each removal the snapshot is copied again and i is set to -1 so the scan
                  // restarts at 0. For example with items A, B, C and only B matching: B is
                  // removed, the array is refreshed to A, C, and the scan starts again from A.
                  thisBrowser.Items.CopyTo(array, 0);
                  i = -1;
               }
            }
         }
         catch (Exception)
         {
         }
      }

      /// <summary>
      /// Called for a watcher Deleted event: removes the first thumbnail whose FileName equals the
      /// deleted path and stops. Paths must match exactly, so a path that differs only in case is
      /// not found.
      /// </summary>
      private void FileDeleted(String FileName)
      {
         try
         {
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.Items.Count];
            thisBrowser.Items.CopyTo(array, 0);
            for( int i = 0 ; i < thisBrowser.Items.Count ; i ++ )
            {
               if(array[i].FileName == FileName)
               {
                  int index = thisBrowser.Items.IndexOf(array[i]);
                  thisBrowser.Items.RemoveAt(index);
                  return;
               }
            }
         }
         catch (Exception)
         {
         }
      }

      /// <summary>
      /// Deletes the file from disk only and ignores any failure; the list changes only if a
      /// watcher reports the deletion.
      /// </summary>
      private void Delete(String fileName)
      {
         try
         {
            File.Delete(fileName);
         }
         catch (Exception)
         {
         }
      }

      /// <summary>
      /// Removes each selected thumbnail and also deletes its file from disk. Any exception, such
      /// as a file that cannot be deleted, stops the remaining deletions and is swallowed; that
      /// file's thumbnail stays.
      /// </summary>
      private void DeleteSelected()
      {
         try
         {
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.SelectedItems.Count];
            thisBrowser.SelectedItems.CopyTo(array, 0);

            // SelectedItems shrinks as items are removed, so after each removal the selection is
            // copied again and the loop restarts at 0 until nothing selected is left.
            for( int i = 0 ; i < thisBrowser.SelectedItems.Count ; i ++ )
            {
               File.Delete(array[i].FileName);
               int index = thisBrowser.Items.IndexOf(array[i]);
               thisBrowser.Items.RemoveAt(index);

               thisBrowser.SelectedItems.CopyTo(array, 0);
               i = -1;
            }
         }
         catch (Exception ex)
         {
            string msg = ex.Message;
         }
      }
      
      /// <summary>
      /// Collects the selected files' paths and passes them to Manager.ExtendedFocus with an empty
      /// output name; any exception is swallowed.
      /// </summary>
      private void ExtendedFocusSelected()
      {
         try
         {
            // copy the list of selected items
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.SelectedItems.Count];
            thisBrowser.SelectedItems.CopyTo(array, 0);

            int count = thisBrowser.SelectedItems.Count;
            string[] fileNames = new string[count];
            // Paths are taken in the order of the selection collection.
            for (int i = 0; i < count; i++)
            {
               fileNames[i] = array[i].FileName;
            }

            string outputName = "";
            Manager.ExtendedFocus(fileNames, outputName);
         }
         catch (Exception ex)
         {
            string msg = ex.Message;
         }
      }

      /// <summary>
      /// Same path collection as ExtendedFocusSelected, handed to Manager.ExtendedExposure instead.
      /// </summary>
      private void ExtendedExposureSelected()
      {
         try
         {
            // copy the list of selected items
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.SelectedItems.Count];
            thisBrowser.SelectedItems.CopyTo(array, 0);

            int count = thisBrowser.SelectedItems.Count;
            string[] fileNames = new string[count];
            for (int i = 0; i < count; i++)
            {
               fileNames[i] = array[i].FileName;
            }

            string outputName = "";
            Manager.ExtendedExposure(fileNames, outputName);
         }
         catch (Exception ex)
         {
            string msg = ex.Message;
         }
      }

      private void fileSystemWatcher_Changed(object sender, System.IO.FileSystemEventArgs e)
      {
         // get the changed file name
         string newFileName = e.FullPath;
         return;
      }

      /// <summary>
      /// The watcher raises its events on a worker thread, so Add is run on the browser's thread
      /// through Invoke; the new file is appended at the end of the list.
      /// </summary>
      private void fileSystemWatcher_Created(object sender, System.IO.FileSystemEventArgs e)
      {
         // A new file name has been saved in the current viewer file
         // get the new active file name
         string newFileName = e.FullPath;
         delegateAdd add = new delegateAdd(Add);
         thisBrowser.Invoke(add, new object[] { newFileName });
         return;
      }

      /// <summary>
      /// Removal is also marshalled through Invoke, so the browser's item list is only changed on
      /// the browser's thread.
      /// </summary>
      private void fileSystemWatcher_Deleted(object sender, System.IO.FileSystemEventArgs e)
      {
         // get deleted file
         string newFileName = e.FullPath;
         delegateDelete delete = new delegateDelete(FileDeleted);
         thisBrowser.Invoke(delete, new object[] { newFileName });
         return;
      }

      private void fileSystemWatcher_Renamed(object sender, System.IO.RenamedEventArgs e)
      {
         // the renamed file
         string oldFileName = e.OldFullPath;

         // get the new active file name
         string newFileName = e.FullPath;

         return;
      }

      /// <summary>
      /// The Delete key removes every selected thumbnail together with its file.
      /// </summary>
      private void thisBrowser_KeyDown(object sender, KeyEventArgs e)
      {
         if (Keys.Delete == e.KeyCode)
         {
            delegateDeleteSelected deleteSelected = new delegateDeleteSelected(DeleteSelected);
            deleteSelected();
         }
      }

      /// <summary>
      /// Adds the browser to the panel and brings it to the front so it sits above the panel's
      /// other child controls.
      /// </summary>
      public ThumbGallery Dock(PanelDockContainer panelDock)
      {
         panelDock.Controls.Add(thisBrowser);
         thisBrowser.BringToFront();

         return this;
      }

      /// <summary>
      /// Keeps the watcher's filter in step with the loader's and loads the current folder anew,
      /// as LoadImages does: a running load is stopped and the list emptied first.
      /// </summary>
      public void SetBrowserFilter(String newBrowserFilter)
      {
         browserFilter = newBrowserFilter;
         if (fileSystemWatcher != null)
         {
            fileSystemWatcher.Filter = browserFilter;
         }
         LoadImages(currentFolder, thumbSize);
      }

      /// <summary>
      /// Shows a folder picker and, on OK, points the watcher at the chosen folder and reloads it;
      /// Cancel leaves the gallery unchanged.
      /// </summary>
      public void setBrowserDirectory()
      {
         FolderBrowserDialog folderBrowserDialog1 = new FolderBrowserDialog();

         folderBrowserDialog1.Description = localizedString2("MainForm_buttonItemFastSaveLocation", "Select Directory");
         folderBrowserDialog1.ShowNewFolderButton = true;
         // Before any folder has been loaded the dialog starts in the demo images folder.
         if (currentFolder == null)
         {
            String imagesDirectory = DemosGlobal.ImagesFolder;
            folderBrowserDialog1.SelectedPath = imagesDirectory;
         }
         else
            folderBrowserDialog1.SelectedPath = currentFolder;

         if (folderBrowserDialog1.ShowDialog() == DialogResult.OK)
         {
            if (fileSystemWatcher != null)
            {
               fileSystemWatcher.Path = folderBrowserDialog1.SelectedPath;
            }

            LoadImages(folderBrowserDialog1.SelectedPath, thumbSize);
         }
         folderBrowserDialog1.Dispose();
      }

      /// <summary>
      /// Loads newDir only when the gallery was created with file watching; otherwise the call
      /// changes nothing.
      /// </summary>
      public void setBrowserDirectory(String newDir)
      {
         if (fileSystemWatcher != null)
         {
            fileSystemWatcher.Path = newDir;
            LoadImages(newDir, thumbSize);
         }
      }

      /// <summary>
      /// Returns null before the first folder load.
      /// </summary>
      public string getBrowserDirectory()
      {
         return currentFolder;
      }
      
      
      /// <summary>
      /// Stops any running load, clears the list and starts an asynchronous load of imageDirectory,
      /// updating the caption, the balloon and the watcher to match. The load continues through
      /// thisBrowser_LoadThumbnail and ends in FinishedLoadingThumbnails. Any exception is
      /// swallowed and the gallery may be left empty.
      /// </summary>
      public void LoadImages(String imageDirectory, int ThumbSize)
      {
         // Sizes are applied without refresh because the folder is loaded below anyway.
         setThumbSize(ThumbSize, false);
         thumbSize = ThumbSize;

         try
         {            
            // A load in progress is cancelled and the message loop is pumped every 100 ms until it
            // has stopped, so the new load does not start while the old one still adds items.
            if (thisBrowser.IsLoadingThumbnails)
            {
               thisBrowser.CancelLoadingThumbnails();
               while (thisBrowser.IsLoadingThumbnails)
               {
                  Application.DoEvents();
                  System.Threading.Thread.Sleep(100);
               }
            }

            // The list is emptied before the new folder's thumbnails arrive so the two folders are
            // never mixed.
            thisBrowser.Items.Clear();

            currentFolder = imageDirectory;
            // Only the first folder loaded is remembered; later loads leave initialFolder as it
            // is.
            if (initialFolder == string.Empty)
            {
               initialFolder = currentFolder;
            }
            if (null != dockContainer)
            {
               dockContainer.Text = ApplicationEnvironment.compactPath(currentFolder);
            }
            balloonInfo.SetCaption(currentFolder);
            balloonInfo.SetText("");

            // Note browser will stop responding to file change events if their path is changed
            if (fileSystemWatcher != null)
            {
               fileSystemWatcher.Path = currentFolder;
            }
            // The flag is cleared so thisBrowser_LoadThumbnail does not cancel the new load
            // straight away.
            cancelLoading = false;

            thisBrowser.LoadThumbnails(currentFolder, browserFilter, RasterThumbnailBrowserLoadFlags.OnlyValidImages);
         }
         catch (Exception ex)
         {
            string s = ex.Message;
         }
         finally
         {
         }
      }

      /// <summary>
      /// Updates the balloon only when the pointer moves onto a different thumbnail or off all
      /// thumbnails, so the file's camera info is not reread on every mouse move.
      /// </summary>
      void thisBrowser_MouseMove(object sender, MouseEventArgs e)
      {         
         // This local shadows the hoveredThumb field; the field keeps the item from the last mouse
         // press.
         RasterImageListItem hoveredThumb = thisBrowser.HitTest(e.X, e.Y);

         if (LastHoveredThumb != hoveredThumb)
         {
            if (null == hoveredThumb)
            {
               balloonInfo.SetCaption("");
               balloonInfo.SetText("");
               balloonInfo.Hide();
            }
            else
            {
               string tempString = string.Empty;
               string cameraName = string.Empty;
               string settingsName = string.Empty;
               uint iCameraId = 0;
               // When the file carries camera info, the balloon text lists the camera name and the
               // readable settings name, one per line, and skips either one that is empty.
               if (Manager.readCameraInfo(hoveredThumb.FileName, out cameraName, out iCameraId, out settingsName))
               {
                  if (cameraName != string.Empty)
                  {
                     tempString += cameraName + "\n";
                  }
                  if (settingsName != string.Empty)
                  {
                     settingsName = Manager.settingsTagToHuman(settingsName);
                     tempString += settingsName + "\n";
                  }
               }

               balloonInfo.SetCaption(hoveredThumb.FileName);
               balloonInfo.SetText(tempString);
               balloonInfo.Show(true);
            }

            LastHoveredThumb = hoveredThumb;
         }
      }

      /// <summary>
      /// Leaving the browser only hides the balloon; LastHoveredThumb is kept, so moving back onto
      /// the same thumbnail does not show the balloon again until the pointer reaches another item.
      /// </summary>
      void thisBrowser_MouseLeave(object sender, EventArgs e)
      {
         balloonInfo.Hide();
      }

      void thisBrowser_DoubleClick(object sender, EventArgs e)
      {
         
      }

      void thisBrowser_MouseDoubleClick(object sender, MouseEventArgs e)
      {
         
      }

      /// <summary>
      /// Runs once for each thumbnail loaded and reports progress in the dock caption. It pumps the
      /// message loop so the UI stays responsive and stops the load when cancelLoading is set.
      /// </summary>
      void thisBrowser_LoadThumbnail(object sender, RasterThumbnailBrowserLoadThumbnailEventArgs e)
      {         
         // update the title bar to indicate loading progress
         if (null != dockContainer)
         {
            // The last item (Index equal to Total - 1) puts the folder path back in the caption.
            if (e.Index == e.Total - 1)
            {
               dockContainer.Text = ApplicationEnvironment.compactPath(currentFolder);
            }
            else
            {
               // Multiplying before dividing keeps the integer percentage from dropping to 0, for
               // example Index 24 of Total 50 gives 100 * 24 / 50 = 48, shown as "48%".
               dockContainer.Text = (100 * e.Index / e.Total).ToString() + "%";
            }
         }
         // give the main applcation a chance to execute
         Application.DoEvents();
         e.Cancel = cancelLoading;
      }

      /// <summary>
      /// Tells Manager whether anything is selected so it can enable or disable opening a gallery
      /// file; errors are ignored.
      /// </summary>
      void thisBrowser_MouseClick(object sender, MouseEventArgs e)
      {
         try
         {
            RasterImageListItemCollection selectedItems = thisBrowser.SelectedItems;
            Manager.canOpenGalleryFile(this, (selectedItems.Count > 0));
         }
         catch { }
      }

      /// <summary>
      /// Besides notifying Manager, keeps currentFileName equal to the last item in the selection,
      /// or null when nothing is selected.
      /// </summary>
      void thisBrowser_SelectedIndexChanged(object sender, EventArgs e)
      {
         try
         {
            RasterImageListItemCollection selectedItems = thisBrowser.SelectedItems;
            Manager.canOpenGalleryFile(this, (selectedItems.Count > 0));
            
            if (selectedItems.Count > 0)
            {
               RasterImageListItem li = selectedItems[selectedItems.Count - 1];
               if (li.FileName != currentFileName)
               {
                  currentFileName = li.FileName;
               }
            }
            else
            {
               currentFileName = null;
            }
         }
         catch { }
      }

      /// <summary>
      /// Turns the thumbnail size menu back on, which setThumbSize turned off when it started a
      /// reload.
      /// </summary>
      void thisBrowser_FinishedLoadingThumbnails(object sender, EventArgs e)
      {
         buttonItemThumbSize.Enabled = true;
      }

      /// <summary>
      /// Opens every selected file through Manager.FileOpenRecentDocument in selection order; an
      /// exception stops the remaining files and is swallowed.
      /// </summary>
      public void openSelected()
      {
         try
         {
            // copy the list of selected items
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.SelectedItems.Count];
            thisBrowser.SelectedItems.CopyTo(array, 0);

            for(int i = 0; i < thisBrowser.SelectedItems.Count; i++) 
            {
               string fileName = array[i].FileName;
               Manager.FileOpenRecentDocument(fileName);
            }
         }
         catch (Exception ex)
         {
            string msg = ex.Message;
         }
      }

      /// <summary>
      /// Owner-draw painting of one thumbnail: a translucent rounded shadow, a rounded gradient
      /// card, the file name in a band at the bottom, and the image fitted into the space above.
      /// Selected items are shifted 4 pixels down and right, darker and italic.
      /// </summary>
      void thisBrowser_DrawItem(object sender, RasterImageListDrawItemEventArgs e)
      {
         RasterImageListItem item = e.Item;
         RasterImageList rasterImageList = item.ImageList;
         Graphics graphics = e.Graphics;

         Rectangle rcItem = rasterImageList.GetItemRectangle(item);
         // Nothing is drawn for an item that has no rectangle.
         if (rcItem.IsEmpty) return;

         // The shadow is inset 4 pixels on each side; for a 116 x 116 cell it is 108 x 108
         // starting 4 pixels in. When selected it moves 4 more pixels and loses 2 pixels, giving
         // 106 x 106 starting 8 pixels in.
         Rectangle rcShadow = Rectangle.FromLTRB(rcItem.Left + 4, rcItem.Top + 4, rcItem.Right - 4, rcItem.Bottom - 4);
         if (item.Selected)
         {
            rcShadow.Offset(4, 4);
            rcShadow.Width -= 2;
            rcShadow.Height -= 2;
         }

         System.Drawing.Drawing2D.GraphicsPath gpShadow = CreateRoundRectanglePath(rcShadow, 10);

         using (gpShadow)
         {
            using (Brush brushShadow = new SolidBrush(Color.FromArgb(128, 0, 0, 0)))
               graphics.FillPath(brushShadow, gpShadow);
         }

         // The card takes the cell minus 8 pixels on the right and bottom, 108 x 108 for a 116
         // cell, so the shadow shows below and to the right of it.
         Rectangle rcBorder = Rectangle.FromLTRB(rcItem.Left, rcItem.Top, rcItem.Right - 4 - 4, rcItem.Bottom - 4 - 4);
         if (item.Selected) rcBorder.Offset(4, 4);
         gpShadow = CreateRoundRectanglePath(rcBorder, 10);

         Color clrTop, clrBottom;
         using (gpShadow)
         {
            clrBottom = ColorBottom;
            clrTop = ColorTop;
            // Selection darkens each channel by 70, clamped at 0; the default top colour (169,
            // 208, 255) becomes (99, 138, 185).
            if (item.Selected)
            {
               clrTop = Color.FromArgb(
                  Math.Max(0, ColorTop.R - 70),
                  Math.Max(0, ColorTop.G - 70),
                  Math.Max(0, ColorTop.B - 70));
               clrBottom = Color.FromArgb(
                  Math.Max(0, ColorBottom.R - 70),
                  Math.Max(0, ColorBottom.G - 70),
                  Math.Max(0, ColorBottom.B - 70));
            }

            using (Brush brushBorder = new System.Drawing.Drawing2D.LinearGradientBrush(rcBorder, clrTop, clrBottom, System.Drawing.Drawing2D.LinearGradientMode.Vertical))
               graphics.FillPath(brushBorder, gpShadow);
         }

         if (rasterImageList.ShowItemText)
         {
            FontStyle fontStyle = FontStyle.Regular;
            if (item.Selected) fontStyle |= FontStyle.Italic;

            using (Font font = new System.Drawing.Font(thisBrowser.Font.FontFamily, thisBrowser.Font.Size, fontStyle))
            {
               // The text band is one line high, measured with "WWW" in the current font plus 4
               // pixels of padding.
               int textHeight = (int)(graphics.MeasureString("WWW", font).Height + 4);
               Rectangle rcText = Rectangle.FromLTRB(rcBorder.Left, rcBorder.Bottom - textHeight,
                   rcBorder.Right, rcBorder.Bottom);

               if (!rcText.IsEmpty)
               {
                  StringFormat format = new StringFormat();
                  format.Alignment = StringAlignment.Center;
                  format.LineAlignment = StringAlignment.Center;
                  format.Trimming = StringTrimming.EllipsisPath;
                  format.FormatFlags = StringFormatFlags.NoWrap;

                  graphics.DrawString(item.Text, font, System.Drawing.Brushes.Black, rcText, format);
                  format.Dispose();

                  // The image area above loses the text band's height so the picture never covers
                  // the name.
                  rcBorder.Height -= rcText.Height;
               }
            }
         }

         if (!rcBorder.IsEmpty)
         {
            // The image may hold several pages; if it is on another page than the item shows, it
            // is switched for the duration of the paint with events disabled and restored in
            // finally.
            int oldPage = -1;
            if (item.Image.Page != item.Page)
            {
               oldPage = item.Image.Page;

               item.Image.DisableEvents();
               item.Image.Page = item.Page;
            }
            try
            {
               Size sizeImage = rasterImageList.ItemImageSize;
               // The image box is centred in the card; with a 108 pixel wide card and a 96 pixel
               // image it starts (108 - 96) / 2 = 6 pixels in.
               Rectangle rcImage = new Rectangle(rcBorder.Left + (rcBorder.Width - sizeImage.Width) / 2,
                  rcBorder.Top + (rcBorder.Height - sizeImage.Height) / 2, sizeImage.Width,
                  sizeImage.Height);

               // The box is then reduced to the image's aspect ratio, so a 200 x 100 image in a 96
               // x 96 box is drawn about 96 x 48.
               rcImage = RasterImageList.GetFixedAspectRatioImageRectangle(item.Image.ImageWidth,
                  item.Image.ImageHeight, rcImage);

               RasterPaintProperties paintProperties = rasterImageList.PaintProperties;

               // Transparent images are painted with the GDI+ engine; this changes the list's
               // shared paint properties, which stay set for later items.
               if (item.Image.Transparent)
                  paintProperties.PaintEngine = RasterPaintEngine.GdiPlus;

               item.Image.Paint(graphics, rcImage, paintProperties);

               // Growing the box by one pixel and drawing Width - 1 by Height - 1 puts a one pixel
               // black frame directly around the image.
               rcImage.Inflate(1, 1);

               graphics.DrawRectangle(System.Drawing.Pens.Black, rcImage.Left, rcImage.Top, rcImage.Width - 1,
                  rcImage.Height - 1);
            }
            finally
            {
               if (oldPage != -1)
               {
                  item.Image.Page = oldPage;
                  item.Image.EnableEvents();
               }
            }
         }
      }
      
      /// <summary>
      /// When true, the next LoadThumbnail event cancels the running load.
      /// </summary>
      private bool cancelLoading;
      /// <summary>
      /// Sizes the browser had before the switch to OwnerDraw, restored for other view styles.
      /// </summary>
      private System.Drawing.Size originalItemSize;
      private System.Drawing.Size originalItemImageSize;
      private System.Drawing.Size originalItemSpacingSize;
      private System.Drawing.Size ownerDrawItemImageSize;
      private System.Drawing.Size ownerDrawItemSize;
      private System.Drawing.Size ownerDrawItemSpacingSize;
      private Leadtools.WinForms.RasterThumbnailBrowser thisBrowser;
      private Leadtools.RasterImage selectUserImage = null;      
      private System.IO.FileSystemWatcher fileSystemWatcher;

      /// <summary>
      /// Places the hidden menu button so its bottom edge is at the click point, refreshes the
      /// entries and expands its popup there.
      /// </summary>
      public void showOptions(int x, int y)
      {
         buttonGalleryRightClick.Left = x;
         buttonGalleryRightClick.Top = y - buttonGalleryRightClick.Height;

         updateDropDownMenu();

         // The button stays invisible; Expanded alone opens the popup.
         buttonGalleryRightClick.Visible = false;
         buttonGalleryRightClick.Expanded = true;
      }

      /// <summary>
      /// Decides which menu entries show and sets their captions from hoveredFileName, the
      /// selection count and the hovered file's camera info. The Open, Send and Delete captions are
      /// built as the localized word, a space and the file name; their click handlers cut that
      /// prefix off again to get the file name back.
      /// </summary>
      private void updateDropDownMenu()
      {
         string dummy;
         bool bCanBeSaved = Manager.canBeSaved(out dummy);

         // Save to gallery appears only when Manager reports that there is an image that can be
         // saved.
         buttonItemSaveImageToThisGallery.Visible = bCanBeSaved;
         buttonItemOpenImage.Text = localizedString2("ThumbBtnOpenText", "Open") + " " + hoveredFileName;
         buttonItemOpenImage.Visible = (hoveredFileName != string.Empty);
         buttonItemSend.Text = localizedString2("ThumbBtnSendText", "Send") + " " + hoveredFileName;
         buttonItemSend.Visible = (hoveredFileName != string.Empty);
         buttonItemDelete.Text = localizedString2("ThumbBtnDeleteText", "Delete") + " " + hoveredFileName;
         buttonItemDelete.Visible = (hoveredFileName != string.Empty);
         // Extended focus needs at least two selected images, extended exposure at least one, and
         // each also needs its allow flag.
         buttonItemExtendedFocus.Visible = ((thisBrowser.SelectedItems.Count > 1) && allowExtendedFocus);
         buttonItemExtendedExposure.Visible = ((thisBrowser.SelectedItems.Count > 0) && allowExtendedExposure);

         buttonItemCopySettingsToCamera.Visible = ((hoveredFileName != string.Empty) && (thisBrowser.SelectedItems.Count < 2));

         bool wasTaggedWithCamera = false;
         // With a thumbnail pressed, the save box is prefilled with its name without extension;
         // with none, the previous text stays.
         if (null != hoveredThumb)
         {
            string fileName = hoveredThumb.FileName;

            textBoxItemSaveFileName.ControlText = Path.GetFileNameWithoutExtension(fileName);
            
            string cameraName;
            string settingsName;
            uint iCameraId;
            wasTaggedWithCamera = Manager.readCameraInfo(hoveredThumb.FileName, out cameraName, out iCameraId, out settingsName);
            // The copy settings entry is enabled only when the camera id stored in the file equals
            // the connected camera's id.
            if (wasTaggedWithCamera)
            {
               if (iCameraId == Manager.connectedCameraId())
               {
                  buttonItemCopySettingsToCamera.Enabled = true;
               }
               else
               {
                  buttonItemCopySettingsToCamera.Enabled = false;
               }
            }
         }
         // This final assignment decides visibility: the entry shows only when the pressed
         // thumbnail's file carries camera info.
         buttonItemCopySettingsToCamera.Visible = wasTaggedWithCamera;
         buttonItemCopySettingsToCamera.Text = localizedString2("ThumbBtnCopySettingsToCameraText", "Copy settings from this image to camera");
      }


      /// <summary>
      /// Gradient colours shared by the background and the thumbnail cards; ChangeColor replaces
      /// them.
      /// </summary>
      Color ColorTop = Color.FromArgb(169, 208, 255);
      Color ColorBottom = Color.FromArgb(227, 239, 255);

      /// <summary>
      /// Records the pressed thumbnail and its name, refreshes the menu, then either opens the
      /// popup on a right click or starts a drag of the first selected file.
      /// </summary>
      private void thisBrowser_MouseDown(object sender, MouseEventArgs e)
      {
         // A press on empty space sets hoveredThumb to null but leaves hoveredFileName at its
         // previous value.
         hoveredThumb = thisBrowser.HitTest(e.X, e.Y);

         if (null != hoveredThumb)
         {
            hoveredFileName = System.IO.Path.GetFileName(hoveredThumb.FileName);
         }

         // With several items selected the name becomes the localized "selected", so the entries
         // read for example "Open selected" and their handlers act on the whole selection.
         if (thisBrowser.SelectedItems.Count > 1)
         {
            hoveredFileName = localizedString2("ThumbSelectedText", "selected");
         }

         updateDropDownMenu();
            
         if (e.Button == MouseButtons.Right)
         {
            showOptions(e.X, e.Y);
         }
         else
         {
            try
            {
               // copy the list of selected items
               RasterImageListItem[] array = new RasterImageListItem[thisBrowser.SelectedItems.Count];
               thisBrowser.SelectedItems.CopyTo(array, 0);

               string[] fileNames = new string[thisBrowser.SelectedItems.Count];

               if (thisBrowser.SelectedItems.Count > 0)
               {
                  // The drag carries only the first selected file's full path as text, with the
                  // Copy effect; another gallery's thisBrowser_DragDrop reads it back as
                  // UnicodeText.
                  thisBrowser.DoDragDrop(array[0].FileName, DragDropEffects.Copy);
               }
            }
            catch (Exception ex)
            {
              string msg = ex.Message;
            }
         }
      }

      /// <summary>
      /// Copies or moves an image and then any companion files: the .ann file with the same base
      /// name and the file named after the image plus ".cam.xml". File errors are not caught here,
      /// so the caller sees them, and an error after the image has been transferred leaves the
      /// companions behind.
      /// </summary>
      private void transferFile( String srcFile, String dstFile, bool copy )
      {
         if (copy)
         {
            File.Copy( srcFile, dstFile );
         }
         else
         {
            File.Move( srcFile, dstFile );
         }

         // Move annotations associated with this image from the local gallery
         // to this gallery
         String srcAnnFile = Path.ChangeExtension(srcFile, ".ann");
         // Companion files are placed in currentFolder under their own names, whatever folder
         // dstFile names.
         if (File.Exists(srcAnnFile))
         {
            dstFile = currentFolder + Path.DirectorySeparatorChar + Path.GetFileName(srcAnnFile);
            if (copy)
            {
               File.Copy(srcAnnFile, dstFile);
            }
            else
            {
               File.Move(srcAnnFile, dstFile);
            }
         }
         
         // Move the EXIF file associated with this image from the local gallery
         // to this gallery
         srcAnnFile = srcFile + ".cam.xml";
         // The camera info file is named after the full image name, for example photo.jpg gives
         // photo.jpg.cam.xml.
         if (File.Exists(srcAnnFile))
         {
            dstFile = currentFolder + Path.DirectorySeparatorChar + Path.GetFileName(srcAnnFile);
            if (copy)
            {
               File.Copy(srcAnnFile, dstFile);
            }
            else
            {
               File.Move(srcAnnFile, dstFile);
            }
         }
      }
      
      /// <summary>
      /// Moves a file dropped from another gallery into this gallery's folder, keeping its name.
      /// Nothing happens when the source is gone or a file of that name is already here, which also
      /// covers a drop onto the gallery the drag started from.
      /// </summary>
      private void thisBrowser_DragDrop(object sender, DragEventArgs e)
      {
         String srcFile = (String)e.Data.GetData(DataFormats.UnicodeText);
         String dstFile = currentFolder + Path.DirectorySeparatorChar + Path.GetFileName(srcFile);
         // With file watching on, the move raises Created here, which adds the thumbnail.
         if(null != srcFile)
         {
            // move from gallery to gallery unless already there
            if (File.Exists(srcFile) && !File.Exists(dstFile))
            {
               transferFile(srcFile, dstFile, false);
            }
         }
      }
      
      /// <summary>
      /// Any drag carrying text is accepted; whether it names a file is checked only on drop.
      /// </summary>
      private void thisBrowser_DragEnter(object sender, DragEventArgs e)
      {
         if (e.Data.GetDataPresent(DataFormats.UnicodeText))
            e.Effect = DragDropEffects.All;
         else
            e.Effect = DragDropEffects.None;
      }

      /// <summary>
      /// In OwnerDraw view the whole client area gets the same vertical gradient as the cards, top
      /// colour above.
      /// </summary>
      private void thisBrowser_PaintBackground(object sender, PaintEventArgs e)
      {
         if (thisBrowser.ViewStyle == RasterImageListViewStyle.OwnerDraw)
         {
            Color clrTop, clrBottom;
            clrTop = ColorTop;
            clrBottom = ColorBottom;
            using (Brush brushBack = new System.Drawing.Drawing2D.LinearGradientBrush(
               thisBrowser.ClientRectangle, clrTop, clrBottom,
               System.Drawing.Drawing2D.LinearGradientMode.Vertical))
               e.Graphics.FillRectangle(brushBack, thisBrowser.ClientRectangle);
         }
      }

      /// <summary>
      /// Builds a closed path of four straight edges joined by quarter arcs of the given radius,
      /// starting along the top edge and going clockwise; the arcs are drawn in squares of twice
      /// the radius, 20 pixels for a radius of 10.
      /// </summary>
      private static System.Drawing.Drawing2D.GraphicsPath CreateRoundRectanglePath(Rectangle rc, float radius)
      {
         System.Drawing.Drawing2D.GraphicsPath gp = new System.Drawing.Drawing2D.GraphicsPath();
         float left = rc.Left;
         float top = rc.Top;
         float width = rc.Width;
         float height = rc.Height;
         float diameter = radius * 2f;

         // The angles are GDI+ degrees measured clockwise from the positive x axis, so 270 is the
         // top, 0 the right, 90 the bottom and 180 the left.
         gp.AddLine(left + radius, top, left + width - diameter, top);
         gp.AddArc(left + width - diameter, top, diameter, diameter, 270, 90);

         gp.AddLine(left + width, top + radius, left + width, top + height - diameter);
         gp.AddArc(left + width - diameter, top + height - diameter, diameter, diameter, 0, 90);

         gp.AddLine(left + width - diameter, top + height, left + radius, top + height);
         gp.AddArc(left, top + height - diameter, diameter, diameter, 90, 90);

         gp.AddLine(left, top + height - diameter, left, top + radius);
         gp.AddArc(left, top, diameter, diameter, 180, 90);

         gp.CloseFigure();

         return gp;
      }

      private void buttonItemExtendedFocus_Click(object sender, EventArgs e)
      {
         ExtendedFocusSelected();
      }
      private void buttonItemExtendedExposure_Click(object sender, EventArgs e)
      {
         ExtendedExposureSelected();
      }

      /// <summary>
      /// Runs after every format click: it re-checks jpeg when the user has unchecked the only
      /// checked format, so one format is always chosen, and enables the quality rating only for
      /// jpeg.
      /// </summary>
      private void CheckStateChanged()
      {
         // jpeg is the fallback when no other format is chosen
         if (!checkBoxItemBmp.Checked && !checkBoxItemj2k.Checked && !checkBoxItemTif.Checked)
         {
            checkBoxItemjpg.Checked = true;
         }
         ratingItemSaveQuality.Enabled = checkBoxItemjpg.Checked;
      }

      /// <summary>
      /// Each format handler clears the other three when its own box becomes checked, so the four
      /// boxes act like radio buttons.
      /// </summary>
      private void checkBoxItemJpg_Click(object sender, EventArgs e)
      {
         if (checkBoxItemjpg.Checked)
         {
            checkBoxItemBmp.Checked = false;
            checkBoxItemj2k.Checked = false;
            checkBoxItemTif.Checked = false;
         }
         CheckStateChanged();
      }

      private void checkBoxItemBmp_Click(object sender, EventArgs e)
      {
         if (checkBoxItemBmp.Checked)
         {
            checkBoxItemjpg.Checked = false;
            checkBoxItemj2k.Checked = false;
            checkBoxItemTif.Checked = false;
         }
         CheckStateChanged();
      }

      private void checkBoxItemTif_Click(object sender, EventArgs e)
      {
         if (checkBoxItemTif.Checked)
         {
            checkBoxItemBmp.Checked = false;
            checkBoxItemj2k.Checked = false;
            checkBoxItemjpg.Checked = false;
         }
         CheckStateChanged();
      }

      private void checkBoxItemj2k_Click(object sender, EventArgs e)
      {
         if (checkBoxItemj2k.Checked)
         {
            checkBoxItemBmp.Checked = false;
            checkBoxItemjpg.Checked = false;
            checkBoxItemTif.Checked = false;
         }
         CheckStateChanged();
      }

      /// <summary>
      /// Rebuilds the path from the menu text set in updateDropDownMenu by cutting off the
      /// localized "Open " prefix. Nothing happens when that name does not exist in currentFolder.
      /// With several thumbnails selected the entry reads "Open selected" and opens them all.
      /// </summary>
      private void buttonItemOpenImage_Click(object sender, EventArgs e)
      {
         if (thisBrowser.SelectedItems.Count > 1)
         {
            openSelected();
            return;
         }
         string buttonText = buttonItemOpenImage.Text;
         string prefix = localizedString2("ThumbBtnOpenText", "Open") + " ";
         string fileName = buttonText.Remove(0, prefix.Length);
         fileName = currentFolder + Path.DirectorySeparatorChar + fileName;
         if (File.Exists(fileName))
         {
            Manager.FileOpenRecentDocument(fileName);
         }
      }

      /// <summary>
      /// The three size entries use 64, 96 and 192 pixels, and each reloads the folder at the new
      /// size.
      /// </summary>
      private void buttonItemThumbSizeSmall_Click(object sender, EventArgs e)
      {
         setThumbSize(64, true);
      }

      private void buttonItemThumbSizeMedium_Click(object sender, EventArgs e)
      {
         setThumbSize(96, true);
      }

      private void buttonItemThumbSizeLarge_Click(object sender, EventArgs e)
      {
         setThumbSize(192, true);
      }

      /// <summary>
      /// Enter in the name box saves right away and closes the popup; Handled keeps the carriage
      /// return out of the text.
      /// </summary>
      private void textBoxItemSaveFileName_KeyPress(object sender, KeyPressEventArgs e)
      {
         if (e.KeyChar == '\r')
         {
            e.Handled = true;
            saveHere();
            buttonGalleryRightClick.Expanded = false;
         }
      }

      /// <summary>
      /// Save can be clicked only when a name has been typed.
      /// </summary>
      private void textBoxItemSaveFileName_TextChanged(object sender, EventArgs e)
      {
         buttonItemSave.Enabled = textBoxItemSaveFileName.ControlText.Length > 0;
      }

      /// <summary>
      /// Saves into the current folder under the typed name, in the checked format, with the rating
      /// as the quality factor and with annotations and extra info included.
      /// </summary>
      private void saveHere()
      {
         string fileName = currentFolder + Path.DirectorySeparatorChar + textBoxItemSaveFileName.ControlText;
         // Any extension the user typed is replaced, so "shot.png" becomes "shot.jpg" unless
         // another format is checked.
         fileName = Path.ChangeExtension(fileName, ".jpg");
         RasterImageFormat format = RasterImageFormat.Jpeg;
         if (checkBoxItemjpg.Checked)
         {
            fileName = Path.ChangeExtension(fileName, ".jpg");
            format = RasterImageFormat.Jpeg;
         }
         if (checkBoxItemBmp.Checked)
         {
            fileName = Path.ChangeExtension(fileName, ".bmp");
            format = RasterImageFormat.Bmp;
         }
         if (checkBoxItemTif.Checked)
         {
            fileName = Path.ChangeExtension(fileName, ".tif");
            format = RasterImageFormat.Tif;
         }
         if (checkBoxItemj2k.Checked)
         {
            fileName = Path.ChangeExtension(fileName, ".j2k");
            format = RasterImageFormat.J2k;
         }
         // The rating starts at 5 and is passed on unchanged as the quality factor.
         int qualityFactor = ratingItemSaveQuality.Rating;
         saveThere(fileName, format, qualityFactor, true, true);
      }

      /// <summary>
      /// Forces fileName's extension to match the format and asks before overwriting, then calls
      /// Manager.SaveAsEx on the browser's thread without closing the image. SaveAsEx's result is
      /// not returned to the caller.
      /// </summary>
      public void saveThere(String fileName, RasterImageFormat format, int qualityFactor, bool saveAnnotations, bool saveExtraInfo)
      {
         // Only Tif, Bmp and J2k keep their formats; for example a Png request is saved as Jpeg
         // with a .jpg extension.
         switch (format)
         {
            case RasterImageFormat.Tif:
               fileName = Path.ChangeExtension(fileName, ".tif");
               break;
            case RasterImageFormat.Bmp:
               fileName = Path.ChangeExtension(fileName, ".bmp");
               break;
            // Jp2 is written as J2k with a .j2k extension.
            case RasterImageFormat.Jp2:
            case RasterImageFormat.J2k:
               format = RasterImageFormat.J2k;
               fileName = Path.ChangeExtension(fileName, ".j2k");
               break;
            default:
               // anything else is saved as jpeg
               format = RasterImageFormat.Jpeg;
               fileName = Path.ChangeExtension(fileName, ".jpg");
               break;
         }

         bool closeImage = false;
         if (File.Exists(fileName))
         {
            string message = localizedString2("OverwriteExistingFile", "");
            string caption = localizedString2("FileAlreadyExist", "");
            // Choosing No returns without saving or deleting anything.
            if (MessageBox.Show(message, caption, MessageBoxButtons.YesNo) == DialogResult.No)
            {
               return;
            }
            try
            {
               File.Delete(fileName);
            }
            catch (Exception)
            {
            }
            // After the existing file is deleted the calling thread waits one second before
            // saving; a delete that failed is ignored and the save is attempted anyway.
            System.Threading.Thread.Sleep(1000);
         }

         // Invoke runs SaveAsEx on the browser's thread and blocks until it returns, so this
         // method may be called from other threads.
         thisBrowser.Invoke(new delegateSaveAsEx(Manager.SaveAsEx), new object[] { fileName, format, qualityFactor, closeImage, saveAnnotations, saveExtraInfo });
      }

      private void buttonItemSave_Click(object sender, EventArgs e)
      {
         saveHere();
      }

      private void ratingItemSaveQuality_RatingChanged(object sender, EventArgs e)
      {
         int rating = ratingItemSaveQuality.Rating;
      }

      /// <summary>
      /// Reads the settings tag stored with the pressed thumbnail's file and hands it to Manager to
      /// apply to the camera. It relies on hoveredThumb being set, which holds whenever the entry
      /// is visible; the returned success flag is not used.
      /// </summary>
      private void buttonItemCopySettingsToCamera_Click(object sender, EventArgs e)
      {
         string cameraName = string.Empty;
         string settingsName = string.Empty;
         uint iCameraId = 0;
         if (Manager.readCameraInfo(hoveredThumb.FileName, out cameraName, out iCameraId, out settingsName))
         {
            if (settingsName != string.Empty)
            {
               bool copied = Manager.settingsTagToCamera(settingsName);
            }
         }
      }

      private void buttonItemChangeDirectory_Click(object sender, EventArgs e)
      {
         setBrowserDirectory();
      }

      /// <summary>
      /// Hands the folder being shown to Manager as the default image directory.
      /// </summary>
      private void buttonItemMakeDefaultDirectory_Click(object sender, EventArgs e)
      {
         Manager.setDefaultImageDirectory(currentFolder);
      }

      /// <summary>
      /// Collects the paths of all selected thumbnails and passes them to
      /// Manager.SendMultipleImages; with nothing selected it does nothing.
      /// </summary>
      private void buttonItemSendAsEmail_Click(object sender, EventArgs e)
      {
         int count = thisBrowser.SelectedItems.Count;
         if (count > 0)
         {
            // copy the list of selected items
            RasterImageListItem[] array = new RasterImageListItem[thisBrowser.SelectedItems.Count];
            thisBrowser.SelectedItems.CopyTo(array, 0);
            List<string> fileNames = new List<string>();
            for (int i = 0; i < count; i++)
            {
               fileNames.Add(array[i].FileName);
            }
            Manager.SendMultipleImages(fileNames);
         }
      }

      /// <summary>
      /// Rebuilds the file path from the Send caption as buttonItemOpenImage_Click does from its
      /// own, then lets the user pick a destination and copies the file there together with its
      /// companion files; copy errors are swallowed.
      /// </summary>
      private void buttonItemSendToOtherDirectory_Click(object sender, EventArgs e)
      {
         string buttonText = buttonItemSend.Text;
         string prefix = localizedString2("ThumbBtnSendText", "Send") + " ";
         string fileName = buttonText.Remove(0, prefix.Length);
         fileName = currentFolder + Path.DirectorySeparatorChar + fileName;
         if (File.Exists(fileName))
         {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.FileName = Path.GetFileName(fileName);
            // The dialog starts in initialFolder, which is updated on OK so the next send starts
            // where the last one went.
            saveFileDialog.InitialDirectory = initialFolder;
            string extension = Path.GetExtension(fileName);
            saveFileDialog.Filter = "(*" + extension + ")|*." + extension;
            saveFileDialog.FilterIndex = 1;
            saveFileDialog.AddExtension = true;
            saveFileDialog.RestoreDirectory = false;
            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
               initialFolder = Path.GetDirectoryName(saveFileDialog.FileName);
               try
               {
                  transferFile(fileName, saveFileDialog.FileName, true);
               }
               catch (Exception ex)
               {
                  string msg = ex.Message;
               }
            }
         }
      }

      /// <summary>
      /// Deletes from disk only. With file watching on, the thumbnail is removed through the
      /// watcher's Deleted event. With several thumbnails selected the entry reads "Delete
      /// selected" and deletes them as the Delete key does.
      /// </summary>
      private void buttonItemDelete_Click(object sender, EventArgs e)
      {
         if (thisBrowser.SelectedItems.Count > 1)
         {
            DeleteSelected();
            return;
         }
         string buttonText = buttonItemDelete.Text;
         string prefix = localizedString2("ThumbBtnDeleteText", "Delete") + " ";
         string fileName = buttonText.Remove(0, prefix.Length);
         fileName = currentFolder + Path.DirectorySeparatorChar + fileName;
         if (File.Exists(fileName))
         {
            File.Delete(fileName);
         }
      }

      /// <summary>
      /// Sets the background and card gradient for a theme name, compared case-insensitively;
      /// unknown names give the blue defaults the fields start with. A null name throws. Refresh
      /// repaints the browser with the new colours.
      /// </summary>
      public void ChangeColor(string colorName)
      {
         switch (colorName.ToLower())
         {
            case "black":
               ColorBottom = Color.FromArgb(205, 208, 213);
               ColorTop = Color.FromArgb(139, 146, 155);
               break;
            case "silver":
               ColorBottom = Color.FromArgb(153, 151, 181);
               ColorTop = Color.FromArgb(242, 242, 249);
               break;
            default:
               // blue
               ColorBottom = Color.FromArgb(227, 239, 255);
               ColorTop = Color.FromArgb(169, 208, 255);
               break;
         }
         thisBrowser.Refresh();
      }

      /// <summary>
      /// Assigns localized captions to every menu entry; it can be called again after a language
      /// change. The Open, Send and Delete captions are rewritten with the pressed file's name each
      /// time the menu opens.
      /// </summary>
      public void updateUI()
      {
         buttonItemOpenImage.Text = localizedString2("ThumbBtnOpenImageText", "Open");
         buttonItemSaveImageToThisGallery.Text = localizedString2("ThumbBtnSaveImageToThisGalleryText", "Save image in this gallery");
         labelItemSave.Text = localizedString2("ThumbBtnSaveAsText", "Save as");
         buttonItemSave.Text = localizedString2("ThumbLabelSaveAsText", "Save");
         labelItemSaveFormat.Text = localizedString2("ThumbBtnSaveFormatText", "Format: ");
         checkBoxItemjpg.Text = localizedString2("Thumb_jpg", "jpg");
         checkBoxItemBmp.Text = localizedString2("Thumb_bmp", "bmp");
         checkBoxItemTif.Text = localizedString2("Thumb_tif", "tif");
         checkBoxItemj2k.Text = localizedString2("Thumb_j2k", "j2k");
         buttonItemCopySettingsToCamera.Text = localizedString2("ThumbBtnCopySettingsToCameraText", "Copy these settings to camera");
         buttonItemExtendedFocus.Text = localizedString2("ThumbBtnExtendedFocusText", "Extended Focus");
         buttonItemExtendedExposure.Text = localizedString2("ThumbBtnExtendedExposureText", "Extended Exposure");
         buttonItemChangeDirectory.Text = localizedString2("ThumbBtnChangeDirectoryText", "Change directory");
         buttonItemMakeThisFolderDefaultFolder.Text = localizedString2("ThumbBtnMakeThisFolderDefaultFolderText", "Make this the default directory");
         buttonItemSend.Text = localizedString2("ThumbBtnSendText", "Send");
         buttonItemSendAsEmail.Text = localizedString2("ThumbBtnSendAsEmailText", "... as email attachment");
         buttonItemDelete.Text = localizedString2("ThumbBtnDeleteText", "Delete") + " ";
         ratingItemSaveQuality.Text = localizedString2("ThumbRtnSaveQualityText", "Quality");
         buttonItemThumbSize.Text = localizedString2("ThumbBtnSize", "Thumbnail size");
         buttonItemThumbSizeSmall.Text = localizedString2("ThumbBtnSizeSmall", "Small");
         buttonItemThumbSizeMedium.Text = localizedString2("ThumbBtnSizeMedium", "Medium");
         buttonItemThumbSizeLarge.Text = localizedString2("ThumbBtnSizeLarge", "Large");
      }
   }
}
