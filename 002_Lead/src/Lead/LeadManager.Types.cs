/*
 * Declares the shared types through which the image viewer's parts talk to each other.
 * ILeadManagers is the command surface for viewing, editing and annotating images. IMainWindow is
 * the channel back to the host window for status, localization, progress, saving, printing and
 * camera requests. ImageSource marks where an image came from, with single-bit kinds plus masks
 * that group them. ExtraInfo carries metadata strings by value, and Tags numbers most of those
 * fields.
 */
using System;
using System.Xml.Serialization;
using System.Resources;

using System.Collections.Generic;

using Leadtools;
using Leadtools.Annotations;

using Leadtools.Codecs;
using Leadtools.ImageProcessing.Color;
using Leadtools.ImageProcessing.Core;

using Leadtools.WinForms;
using System.Windows.Forms;
using System.Drawing;

using System.Drawing.Drawing2D;

using DevComponents.DotNetBar;

using Insight;
using Lead.UI;
using Leadtools.ImageProcessing.Effects;

namespace Lead 
{
    /// <summary>
    /// As a struct it is copied on every pass or return, so changing the value that
    /// createStillExtraInfo returns, or the one given to invokeCreateCameraAnnotationForm, leaves
    /// the other side's copy unchanged. A default instance has every string null and factorPix 0.
    /// </summary>
    public struct ExtraInfo
    {
        public string Copyright;
        public string Software;
        public string ImageDescription;
        public string Model;
        public string Make;
        public string DateTime;
        public string ExposureTime;
        public string DateTimeOriginal;
        public string DateTimeDigitized;
        public string Title;
        public string Comment;
        public string Author;
        public string Keyword;
        public string Subject;
        public string DeviceSettingDescription;
        public int factorPix;
    }

    /// <summary>
    /// Most commands take no argument or one string that picks the variant, as with SizeMode,
    /// Rotate, Flip or Zoom(string) next to Zoom(bool). The interface also exposes the annotation
    /// automation manager, the pan viewer and getters for the dpi and default folder settings.
    /// </summary>
    public interface ILeadManagers
    {
        IMainWindow MainWindow { get; set; }
        void FileOpen();
        AnnAutomationManager AutomationManager { get; }
        AnnPanViewer PanViewer { get; }
        void SetStatusBarText(string text);
        void Zoom(bool zoomIn);
        bool AntiAlias { get; set; }
        void CurrentDesignerChanged();
        void LoadAnnotations(string fileName, AnnContainer annContainer);

        void Save();
		void SaveAs();
		void SaveFormat();
		void Print();
		void PrintPreview();
		void Redo();
		void Undo();
		void Paste();
		void Cut();
		void Copy();
		void Delete();
		void SelectAll();
		void SelectNone();
		void SizeMode(string mode);
		void Zoom(string percentage);
		void InteractiveMode(string mode);
		void PaintProperties();
		void Flip(string orienatation);
		void Rotate(string degree);
		void UserMode(string mode);
		void CurrentObject(string currObj);
		void Realize();
		void Align(string align);
		void FlipAnn(string orientation);
		void Group(string group);
		void Lock(string loc);
		void ResetRotatePoints();
		bool RotateMode { get; set; }
		void Properties();
		
        bool? CheckEnabled(string name);
		void UseDpi();
        void Region(string mode);
		void Resize(string method);
		void Info();
        void Effect(string effectName);
		void ShutDown();
        void SetActive(AnnotationsControl annotationsControl);

        bool UseDpiGet();
        string DefaultFolderGet();
        /// <summary>
        /// Supplies the label that JaltatiaCustAnnPointLineObject puts on its ruler when the
        /// measurement unit is Micron.
        /// </summary>
        string getMicron_workaround();
    }

    /// <summary>
    /// Extending IWin32Window lets the host window be passed wherever WinForms expects an owner
    /// window handle.
    /// </summary>
    public interface IMainWindow : System.Windows.Forms.IWin32Window
    {
        void Show(AnnotationsControl child, bool changeSelection);
        void UpdateLineStyle(System.Drawing.Drawing2D.DashStyle dashstyle, float weight);
        void UpdateCommands();
        void UpdateCommandsEx();
        void updateColorFont(System.Drawing.Color newColor);
        void updateColorLine(System.Drawing.Color newColor);
        void updateColorFill(System.Drawing.Color newColor);
        System.Collections.Generic.List<AnnotationsControl> OpenControls { get; }

        void ExtendedFocus(string[] srcFiles, string dstFile);
        void ExtendedExposure(string[] srcFiles, string dstFile);
        string settingsTagToHuman(string settingsTag);
        bool settingsTagToCamera(string settingsTag);

        //Insight
        int CloseImageBySourceType(ImageSource imgSource);        
        void LiveWindowIsClosing();
        void imageMouseClick(int x, int y, int width, int bpp, ImageSource imageSrc);
        void imageMouseMove(int x, int y, ImageSource imageSrc, RasterColor rcPix);
        uint connectedCameraId();
        uint settingsTagToCameraId(string settingsTag);
        void doneImageAcquisition(ImageSource imgSrc);
        void imageFastSave();
        string localizedString2(string strId, string strUs);
        string localizedString1(string strId);
        System.Drawing.Image getImage(string desc);
        void setDefaultImageDirectory(string newDefaultFolder);
        void insertCalibrationBar();
        Leadtools.Annotations.AnnFont getFont();
        System.Drawing.Color getForeColor();
        int getDecimals();
        Leadtools.Annotations.AnnUnit getUnit();
        void canOpenGalleryFile(ThumbGallery tg, bool canOpen);
        void progress(string caption, int percentageCompleted, DevComponents.DotNetBar.eProgressItemType progressType);
        void saveThere(string fileName, RasterImageFormat format, int qualityFactor, bool saveAnnotations, bool saveExtraInfo);
        void debugPrint(string dbg);
        LeadManager getLeadManager();
        ExtraInfo createStillExtraInfo();
        void invokeCreateCameraAnnotationForm(
            int width, int height, string captionName, int bitsPerPixel, IntPtr byteRow, int dpi,
            ExtraInfo extraInfo, ImageSource imgSrc, bool showBehind);

        ResourceManager getResourceManager();
        void invokeAddTextObject(int x, int y, int width, int height, bool border, string textString, System.Drawing.Color brush);
        bool updateGuiDpiFromFile(int dpi);
        string compactPath(string fullPath);

        //SaveAs is really low level imageSave
        void imageSaveAs();
        void imageEmail();
        void imagePrint();

    }

    /// <summary>
    /// Each kind is its own bit, so kinds can be combined and tested with bitwise AND. The enum has
    /// no Flags attribute, so a combination without its own name prints as a plain number.
    /// </summary>
    public enum ImageSource
    {
        None = 0,
        FileBmp = 0x0001,
        FileJpg = 0x0002,
        FileTif = 0x0004,
        FileJ2k = 0x0008,
        /// <summary>
        /// FileAll is Bmp|Jpg|Tif|J2k = 1+2+4+8 = 0x0f, so (source &amp; FileAll) != 0 holds for
        /// any file image and fails for Pasted or camera images.
        /// </summary>
        FileAll = 0x000f,
        Pasted = 0x0020,
        CameraStill = 0x0040,
        CameraLive = 0x0080,
        /// <summary>
        /// CameraAll = CameraStill|CameraLive = 0x40+0x80 = 0xc0.
        /// </summary>
        CameraAll = 0x00c0,
        Sum = 0x0100,
        Count = 0x0200,
        ExtendedFocus = 0x0800,
        ExtendedExposure = 0x1000,
        ExtendedField = 0x2000,
        /// <summary>
        /// ExtendedAll = 0x800+0x1000+0x2000 = 0x3800, the three Extended kinds together.
        /// </summary>
        ExtendedAll = 0x3800,
        Closing = 0x800000,
        /// <summary>
        /// All sets the low 24 bits, so it also covers Closing (0x800000).
        /// </summary>
        All = 0xffffff
    };

    enum Tags
    {
        Model = 0x0110,
        ImageDescription = 0x010E,
        Make = 0x010F,
        DateTime = 0x0132,
        ExposureTime = 0x829A,
        DateTimeOriginal = 0x9003,
        DateTimeDigitized = 0x9004,
        Title = 0x9C9B,
        Comment = 0x9C9C,
        Author = 0x9C9D,
        Keyword = 0x9C9E,
        Subject = 0x9C9F,
        DeviceSettingDescription = 0xA40B
    }

}
