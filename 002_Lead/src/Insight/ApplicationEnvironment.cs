/*
 * Supplies fixed names, flags and limits for the application, plus helpers that build per-user
 * folder paths, shorten paths for display and read version and build information. The folder
 * helpers share one private builder that puts each folder under a company-named subfolder of a
 * Windows special folder and creates it on disk if it is missing. The path-shortening helpers go
 * through a Windows shell function and fall back to the unchanged path if that call fails. A
 * separate internal class asks the operating system for its version to detect Windows Vista or
 * later.
 */
using System;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Text;
using System.Windows.Forms;

namespace Insight
{
    public static class ApplicationEnvironment
    {
        /// <summary>
        /// Folder and file names below are relative names only; callers combine them with the path
        /// helpers further down.
        /// </summary>
        public const string dirCamera = "Camera";
        public const string fileFactoryCameraConfiguration = "FactoryCameraConfiguration.txt";

        public const string dirCalibration = "Calibration";
        public const string fileOpticsConfiguration = "OpticsConfiguration.txt";
        public const string fileFactoryOpticsConfiguration = "FactoryOpticsConfiguration.txt";
        public const string fileTmpConfiguration = "TmpCalibration.txt";

        public const string dirSettings = "Settings";
        public const string fileExtCameraSettings = ".cam.xml";
        public const string fileApplicationGuiSettings = "ApplicationGui.xml";
        public const string fileApplicationParamSettings = "ApplicationParam.xml";
        public const string fileControllerParamSettings = "ControllerParam.xml";

        public const string dirCounting = "Counting";
        public const string dirImage = "Image";
        public const string dirUser = "User";
        public const string dirVideo = "Video";
        public const string dirWork = "Work";

        public const string dirTemplate = "Template";
        public const string dirMail = "Mail";

        public const string Beta = "ß";
        public const bool isBeta = false;
        public const bool isElvibex = true;

        public const string applicationWideName = " X-Loupe Solution ";
        public const string applicationName = "X-Loupe Solution";

        public const string applicationMake = "Ixverix Technology Co.Ltd ";
        public const string applicationWebText = "www.product.example.";
        public const string applicationWebAddr = "www.product.example";

        public const string Company = "Ixverix Technology";
        public const string DeltaVu = "";
        public const string DeltaNr = "";
        public const string DeltaEx = "";

        public const VendorOEM Vendor = VendorOEM.Vendor_X_Loupe;

        public const bool ShowInterfaceDirectX = false;
        public const bool ShowVendorLink = true;
        public const bool ShowButtonLanguage = false;
        public const bool ShowPixelRgb = true;
        public const bool ShowFullscreenButton = true;

        public const bool ObjectRightClickMenu = false;
        public const bool ShowAviRecording = true;
        public const bool ShowObjectCounting = true;

        public const bool HideAutomation = true;
        public const bool ShowAutomationStageXY = false;
        public const bool ShowAutomationFocus = false;
        public const bool ShowAutomationZoom = false;

        public const bool ShowNews = false;
        public const string applicationNewsAddress = "http://www.vendor.example/IxverixNews/";

        public const bool versionCheck = true;
        public const string versionDownloadFrom = "http://www.vendor.example/InsightNews/versionInSight.xml";
        public const string versionAppName = "Insight";

        public const string applicationNewsFile = "News.txt";

        public const float parameterStep = 0.05f;

        public const int AutoHideAnimationTime = 250;

        public const int UndefinedDpi = 150;
        /// <summary>
        /// Exact length of one inch in meters, so a value in dots per inch divided by it gives dots
        /// per meter, for example 150 / 0.0254 ≈ 5905.5.
        /// </summary>
        public const double meterPerInch = 0.0254;

        public const int runningSettingsLayout = 14;

        public const bool isTrialWithoutDongle = false;
        public const string noLicenseNagFile = "noLicenseNag.bmp";
        public const int MaxDongleTrialCnt = 12;

        /// <summary>
        /// Shell function that shortens a path with an ellipsis so it fits in cchMax characters,
        /// counting the terminating null, and writes the result into pszOut.
        /// </summary>
        [DllImport("shlwapi.dll", CharSet = CharSet.Auto, SetLastError = true)]
        static extern bool PathCompactPathEx([Out] StringBuilder pszOut, string pszSrc, int cchMax, int dwFlags);

        public static string Version()
        {
            string s = Application.ProductVersion;
            while (s.EndsWith(".0"))
                s = s.Remove(s.LastIndexOf(".0"), ".0".Length);
            return s;
        }

        public static string PathSep()
        {
            return Path.DirectorySeparatorChar.ToString();
        }

        /// <summary>
        /// Builds the special folder, then the company name, then the optional subfolder, with an
        /// optional trailing separator. The folder is created if it does not exist, so every call
        /// may touch the disk. An empty dirName yields the company folder itself.
        /// </summary>
        static string AppPath(Environment.SpecialFolder specialFolder, string dirName, Boolean addEndSeperator)
        {
            string workPath = Environment.GetFolderPath(specialFolder);
            workPath = workPath + Path.DirectorySeparatorChar + ApplicationEnvironment.Company;
            if ("" != dirName)
                workPath = workPath + Path.DirectorySeparatorChar + dirName;

            if (addEndSeperator)
                workPath = workPath + Path.DirectorySeparatorChar;
            if (!Directory.Exists(workPath))
                Directory.CreateDirectory(workPath);
            return workPath;
        }

        public static string PathApplicationData(string dirName, Boolean addEndSeperator)
        {
            return AppPath(Environment.SpecialFolder.ApplicationData, dirName, addEndSeperator);
        }

        public static string PathMyDocuments(string dirName, Boolean addEndSeperator)
        {
            return AppPath(Environment.SpecialFolder.Personal, dirName, addEndSeperator);
        }

        /// <summary>
        /// Unlike the other path helpers this one neither adds the company folder nor creates
        /// anything.
        /// </summary>
        public static string PathExe(Boolean addEndSeperator)
        {
            string workPath = Path.GetDirectoryName(Application.ExecutablePath);
            if (addEndSeperator)
                workPath = workPath + Path.DirectorySeparatorChar;
            return workPath;
        }

        public static String compactPathEx(String fullPath, int charCnt)
        {
            // 260 characters is the standard Windows maximum path length, so the buffer can hold
            // any result the shell function writes.
            StringBuilder szOut = new StringBuilder(260);

            // charCnt + 1 reserves room for the terminating null, so the visible text is at most
            // charCnt characters. If the call reports failure the full path is returned unchanged.
            if (PathCompactPathEx(szOut, fullPath, charCnt + 1, 0))
                return szOut.ToString();
            return fullPath;
        }

        /// <summary>
        /// Produces fixed-width text by padding the shortened path with spaces up to charCnt. A
        /// shortened path that is already charCnt or longer is returned without padding. Any
        /// exception thrown along the way gives the placeholder "???" instead.
        /// </summary>
        public static String compactPathExPadded(String fullPath, int charCnt)
        {
            string s;

            try
            {
                s = compactPathEx(fullPath, charCnt);
                while (s.Length < charCnt)
                    s += " ";
            }
            catch (Exception)
            {
                s = "???";
            }
            return s;
        }

        public static String compactPath(String fullPath)
        {
            return compactPathEx(fullPath, 22);
        }

        /// <summary>
        /// Uses the last write time of the running assembly file, formatted with the current
        /// culture's default date and time format.
        /// </summary>
        public static String BuildDate()
        {
            string s = new FileInfo(Assembly.GetExecutingAssembly().Location).LastWriteTime.ToString();
            return s;
        }
    }

    internal static class WinOS
    {
        /// <summary>
        /// Field order and sizes follow the Windows OSVERSIONINFO structure, and szCSDVersion is
        /// marshaled as a fixed 128-character inline buffer.
        /// </summary>
        public struct OSVERSIONINFO
        {
            public int dwOSVersionInfoSize;
            public int dwMajorVersion;
            public int dwMinorVersion;
            public int dwBuildNumber;
            public int dwPlatformId;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 128)]
            public string szCSDVersion;
        }

        [DllImport("kernel32.Dll")] public static extern short GetVersionEx(ref OSVERSIONINFO o);
        public static bool isVista()
        {
            OSVERSIONINFO OSV;
            OSV = new OSVERSIONINFO();

            // GetVersionEx needs the structure size in its first field before the call, so it
            // knows which structure layout to fill.
            OSV.dwOSVersionInfoSize = Marshal.SizeOf(typeof(OSVERSIONINFO));
            GetVersionEx(ref OSV);

            // Platform ID 2 denotes the Windows NT family, and major version 6 or higher covers
            // Vista and every later release.
            if ((OSV.dwPlatformId == 2)
                 && (OSV.dwMajorVersion >= 6))
                return true;
            else
                return false;
        }
    }
}
