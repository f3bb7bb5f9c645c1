/*
 * Builds a list of video codecs by asking a native library for codec details one index at a time,
 * and keeps that list in a shared static field. GetIcInfo pins three 256-character buffers, calls
 * icInfo, and turns the zero-terminated results into strings with strTrimming. getCodecList keeps
 * querying rising indexes until the native side reports a zero handler, storing each successful
 * answer. refreshListCodec replaces the cached list, and getFccHandler and findIndexCodec read it,
 * so a refresh has to come first. The remaining imports expose codec state handling directly to
 * callers.
 */
namespace Insight
{
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    public static class ICCodec
    {
        #region ICCInfo: VCM Structure
        const string sLib = "dpaviapi.dll"; 
        public struct INFO_T
        {
            public int fccHandler;
            public string Name;
            public string Description;
            public string Driver;
            /// <summary>
            /// Position that was passed to icInfo when this entry was queried, so it can be handed
            /// back to the native calls that take an index.
            /// </summary>
            public int index;
        };
        #endregion

        #region DLLImport definition
        /// <summary>
        /// Shared cache, null until refreshListCodec runs; each refresh replaces the whole list
        /// rather than editing it.
        /// </summary>
        static List<INFO_T> listCodec;

        [DllImport(sLib)]
        static unsafe extern int icInfo(int i, int biWidth, int biHeight, int biBitCount, int biCompression, int* fccHandler, char* name, char* description, char* driver, bool debugOn);
   
        [DllImport(sLib)]
        public extern static int icGetStateFromIndex(int index, int fccHandler, out System.IntPtr pState);

        [DllImport(sLib)]
        public extern static int icGetStateFromFccHandler(int fccHandler, out System.IntPtr pState, System.IntPtr hWindow);

        [DllImport(sLib)]
        public extern static void icFreeState(System.IntPtr pState);

        [DllImport(sLib)]
        public extern static int icGetState(int fccHandler, out System.IntPtr pState, bool debugOn);
        #endregion 

        #region mmioFOURCC
        /// <summary>
        /// Packs four characters with c1 in the most significant byte, keeping only the low 8 bits
        /// of each, so ('A','B','C','D') gives 0x41424344.
        /// </summary>
        public static long mmioFOURCC(char c1, char c2, char c3, char c4)
        {
            long ch = 0;

            // The shift is done as int, and masking with a long constant widens it and keeps bits
            // 24 to 31 as a positive value.
            ch += (c1 << 24) & 0xFF000000L;
            ch += (c2 << 16) & 0x00FF0000;
            ch += (c3 << 8) & 0x0000FF00;
            ch += (c4 & 0x000000FF);

            return ch;
        }
        #endregion

        #region Helpers
        /// <summary>
        /// Returns true only when icInfo returns 0, and only then fills the three strings;
        /// otherwise they stay empty.
        /// </summary>
        static unsafe bool GetIcInfo(int i, int biWidth, int biHeight, int biBitCount, int biCompression, out int fccHandler, out string sName, out string sDescription, out string sDriver, bool debugOn)
        {
            fccHandler = 0;
            sName = string.Empty;
            sDescription = string.Empty;
            sDriver = string.Empty;

            char[] name = new char[256];
            char[] description = new char[256];
            char[] driver = new char[256];
            int fccHdler = 0;
            int hr = 0;

            // The buffers are pinned so the native call can write into them without the garbage
            // collector moving them.
            fixed (char* pName = name)
            {
                fixed (char* pDescription = description)
                {
                    fixed (char* pDriver = driver)
                    {
                        hr = icInfo(i, biWidth, biHeight, biBitCount, biCompression, &fccHdler, pName, pDescription, pDriver, debugOn);

                        // The handler is copied out whatever the result code, so the enumeration
                        // loop can still stop on a zero handler after a failed call.
                        fccHandler = fccHdler;

                        if (hr == 0)
                        {
                            sName = strTrimming(name);
                            sDescription = strTrimming(description);
                            sDriver = strTrimming(driver);
                        }
                    }
                }
            }

            return (hr == 0);
        }
        #endregion

        #region MULTITHREAD issue
        public static List<INFO_T> refreshListCodec(int biWidth, int biHeight, int biBitCount)
        {
            int biCompression = 0;
            // Always queries with compression 0 and debug output off.
            listCodec = getCodecList(biWidth, biHeight, biBitCount, biCompression, false);

           return listCodec;
        }

        public static List<INFO_T> getListCodec()
        {
            return listCodec;
        }
        
        /// <summary>
        /// Returns 0 when no list has been built; an index outside the list makes the List indexer
        /// throw.
        /// </summary>
        public static ulong getFccHandler(int index)
        {
            if (listCodec != null)
                return (ulong)listCodec[index].fccHandler;
            return 0;
        }

        /// <summary>
        /// Returns the position of the first entry with a matching handler, or -1 when none
        /// matches; listCodec must already be filled.
        /// </summary>
        public static int findIndexCodec(uint fccHandlerToLookFor)
        {
            for(int k = 0; k<listCodec.Count; k++)
            {
                if(listCodec[k].fccHandler == fccHandlerToLookFor)
                {
                    return k;
                }
            }

            return -1;
        }
        #endregion

        /// <summary>
        /// Cuts the array at the first zero character; setting i to 99999 ends the loop. With no
        /// zero, all 256 characters are kept.
        /// </summary>
        static string strTrimming(char[] cStr)
        {
            string sResult = string.Empty; 

            int length = cStr.Length;
            int maxLength = length;
            int i;
            for (i = 0; i < length; i++)
            {
                if(cStr[i] == 0)
                {
                    maxLength = i;
                    i = 99999;
                }
            }

            sResult = new string(cStr, 0, maxLength);

            return sResult; 
        }

        public static List<INFO_T> getCodecList(int biWidth, int biHeight, int biBitCount, int biCompression, bool debugOn )
        {
            INFO_T codecInfo;
            codecInfo = new INFO_T();

            List<INFO_T> list = new List<INFO_T>();
            string sName = string.Empty;
            string sDescription = string.Empty;
            string sDriver = string.Empty;
            int index = 0;

            // Starts non-zero so the loop runs at least once; bResult starts false so nothing is
            // stored on that first pass.
            int handler = 1;
            bool bResult = false;

            while (handler != 0)
            {
                // Stores the result of the previous pass, so the final zero-handler query is never
                // added to the list. index has already moved one past the index that was queried.
                if (bResult)
                {
                    codecInfo.fccHandler = handler;
                    codecInfo.Name = sName;
                    codecInfo.Description = sDescription;
                    codecInfo.Driver = sDriver;
                    codecInfo.index = index - 1;
                    list.Add(codecInfo);
                }

                // A failed query with a non-zero handler is skipped on the next pass, but the
                // index still advances, so stored indexes can have gaps.
                bResult = GetIcInfo(index, biWidth, biHeight, biBitCount, biCompression, out handler, out sName, out sDescription, out sDriver, debugOn);
                index++;
            }

            return list;
        }
    }
}
