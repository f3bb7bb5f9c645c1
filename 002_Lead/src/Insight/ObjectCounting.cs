/*
 * Counts objects in the active viewer's image. It first turns a copy of the pixels into a mask
 * with one byte per pixel, can then smooth that mask with LEADTOOLS minimum and maximum filters,
 * and finds connected objects with a stack-based scanline flood fill. In countObjects, each
 * unvisited mask pixel of value 1 starts three passes over its object: processBlob for area,
 * centre and angle, processBlobM1 for a spread value called M1, and a last processBlob that paints
 * the object into the colour buffer. Each pass re-marks the object's pixels with a higher byte
 * value, so the passes must run in that order and no object is counted twice. Kept objects get
 * text labels, and the painted buffer either replaces the image or opens as a new document.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Drawing;
using System.Xml.Serialization;
using System.Resources;
using System.Windows.Forms;

using Lead;
using Lead.UI;

using Leadtools;
using Leadtools.ImageProcessing;
using Leadtools.ImageProcessing.Core;
using Leadtools.ImageProcessing.Color;
using Leadtools.ImageProcessing.Effects;
using Leadtools.Annotations;

using DevComponents.DotNetBar;

using Insight.Mule;

namespace Insight
{
    public class ObjectCounting
    {
        /// <summary>
        /// Of these codes, countObjects and countObjectsThreaded return only NoError, ImageProblem,
        /// ThreadStartProblem or ThreadAlreadyRunning.
        /// </summary>
        public enum errorCode
        {
            NoError = 0,
            LibraryError,
            FileNotFound,
            TooFewFiles,
            CouldInitEndSession,
            CouldNotStartSession,
            CouldNotContinueSession,
            CouldNotEndSession,
            ThreadAlreadyRunning,
            ThreadNotRunning,
            ThreadStartProblem,
            FileFormatProblem,
            MismatchingDPI,
            MemoryProblem,
            ImageProblem
        };

        /// <summary>
        /// Scratch record for the object being measured. countObjects resets its marks at every new
        /// seed pixel, and processBlob and processBlobM1 read from it and write their results back
        /// through ref.
        /// </summary>
        TBlob blobData;
        /// <summary>
        /// Pixel position with h as the row index and w as the column index. Buffers are addressed
        /// as h * width + w.
        /// </summary>
        private struct Point
        {
            public int h;
            public int w;
        }
        /// <summary>
        /// Per-object results. countObjects stores a copy in its list before the painting pass
        /// overwrites this data.
        /// </summary>
        private struct TBlob
        {
            /// <summary>
            /// When false, processBlob only counts the area and writes zero for the centre, central
            /// moments and angle.
            /// </summary>
            public bool calculateMoments;

            /// <summary>
            /// Color.Transparent means processBlob leaves the colour buffer untouched.
            /// </summary>
            public Color colorMark;
            /// <summary>
            /// processBlob and processBlobM1 follow pixels equal to trackPixValue and overwrite
            /// each one with visitedPixValue.
            /// </summary>
            public Byte trackPixValue;
            public Byte visitedPixValue;

            public ulong m00;    // area of blob
            /// <summary>
            /// m01 sums row indices, m10 sums column indices, m11 sums column times row, m20 sums
            /// squared columns and m02 sums squared rows, all over the object's pixels.
            /// </summary>
            public ulong m01;
            public ulong m10;
            public ulong m11;
            public ulong m20;
            public ulong m02;

            // mass center of blob
            public ulong xc;
            public ulong yc;

            /// <summary>
            /// Central second moments: mean squared column, mean squared row and mean product, each
            /// minus the product of the truncated centres.
            /// </summary>
            public ulong mx;
            public ulong my;
            public ulong mxy;

            /// <summary>
            /// Spread of the pixels around the centre, scaled by 100 and divided by the squared
            /// area, as computed in processBlobM1.
            /// </summary>
            public ulong M1;

            /// <summary>
            /// Orientation in whole degrees, truncated toward zero.
            /// </summary>
            public long angle;

            /// <summary>
            /// Set when any pixel lies next to the zeroed frame of the mask.
            /// </summary>
            public bool touchBorder;
        };
        /// <summary>
        /// All counting settings. The fields are public so that XmlSerializer can read and write
        /// the whole struct in readFromFile and writeToFile.
        /// </summary>
        public struct TCounting
        {
            public bool unSupervisedThresholding;
            public bool morphology;
            public int[] sizeShrinkWhite;
            public int[] sizeExpandWhite;
            public bool objectIsDarkerThanBackground;
            public bool discardBorderTouchingObjects;
            public bool createNewImage;
            public bool randomObjectColor;
            public bool oneObjectColor;
            public bool discardBySize;
            /// <summary>
            /// These two fields and the minimum are not pixel counts. awarp maps each of them to a
            /// percentage of the image area before they are compared with an object's area.
            /// </summary>
            public UInt64 minimumAreaPctUnWarped;
            public UInt64 maximumAreaPctUnWarped;
            /// <summary>
            /// The M1 limits apply only when this is set; otherwise countObjects widens them to the
            /// full ulong range.
            /// </summary>
            public bool discardByM1;
            public UInt64 minimumM1;
            public UInt64 maximumM1;
            public bool showExtraInfo;
            public ThresholdDialog.TThresholdInfo thresholdInfo;
        };
        public TCounting countData;


        /// <summary>
        /// Starts in colour mode with every threshold at 128. All other counting options keep their
        /// default values, so morphology, size and M1 filtering are off.
        /// </summary>
        public ObjectCounting()
        {
            countData = new TCounting();
            countData.thresholdInfo = new ThresholdDialog.TThresholdInfo();
            countData.thresholdInfo.isColor = true;
            countData.thresholdInfo.isInverted = false;
            countData.thresholdInfo.thrRed = 128;
            countData.thresholdInfo.thrGreen = 128;
            countData.thresholdInfo.thrBlue = 128;
            countData.thresholdInfo.thrMono = 128;

        }

        public ObjectCounting(bool isColor, int thrRed, int thrGreen, int thrBlue, int thrMono, bool isInverted)
        {
            countData = new TCounting();
            countData.thresholdInfo = new ThresholdDialog.TThresholdInfo();
            countData.thresholdInfo.isColor = isColor;
            countData.thresholdInfo.isInverted = isInverted;
            countData.thresholdInfo.thrRed = thrRed;
            countData.thresholdInfo.thrGreen = thrGreen;
            countData.thresholdInfo.thrBlue = thrBlue;
            countData.thresholdInfo.thrMono = thrMono;
        }

        /// <summary>
        /// The final assignment replaces the fresh struct as a whole, so every setting,
        /// thresholdInfo included, comes from countingInfo.
        /// </summary>
        public ObjectCounting(TCounting countingInfo)
        {
            countData = new TCounting();
            countData.thresholdInfo = new ThresholdDialog.TThresholdInfo();
            countData = countingInfo;
        }

        ~ObjectCounting()
        {

        }

        /// <summary>
        /// Computes minval + maxval * (inval / maxinval)^(1 / gamma).
        /// </summary>
        float warp(float minval, float maxval, float gamma, float inval, float maxinval)
        {
            double outval;
            outval = minval + maxval * Math.Pow((double)(inval / maxinval), 1.0 / gamma);
            return (float)outval;
        }
        /// <summary>
        /// With gamma 0.25 the exponent is 4, so 50 maps to 100 * 0.5^4 = 6.25 and 100 maps to 100.
        /// Small inputs give very small area percentages.
        /// </summary>
        public float awarp(float inval)
        {
            return warp(0, 100, 0.25f, inval, 100.0f);
        }

        string localizedString1(string strId)
        {
            return Lead.LeadManager.Manager.localizedString2(strId, ":-?");
        }

        public ThresholdDialog.TThresholdInfo getCountThresholdSetting()
        {
            return countData.thresholdInfo;
        }

        /// <summary>
        /// Scanline flood fill from (wStart, hStart) over pixels equal to trackPixValue. It returns
        /// the area and stores the moments, centre, angle and border flag in blobData. It reads
        /// neighbours at w-1, w+1, h-1 and h+1 without bounds checks, so the mask needs a frame of
        /// non-track pixels, which zeroBoundaryPixels provides.
        /// </summary>
        ulong processBlob(byte[] img8, byte[] img24, int width, int height, int wStart, int hStart, ref TBlob blobData)
        {
            Point cur = new Point();
            Stack<Point> stk = new Stack<Point>();

            Color colorMark = blobData.colorMark;
            // Colour bytes are written in blue, green, red order, three bytes per pixel.
            bool paintBlob = (colorMark != Color.Transparent);
            bool calcCenterMoments = blobData.calculateMoments;

            Byte track = blobData.trackPixValue;
            Byte stamp = blobData.visitedPixValue;

            // second moments
            ulong m00 = 0;
            ulong m01 = 0, m10 = 0, m11 = 0, m02 = 0, m20 = 0;

            ulong mx = 0, my = 0, mxy = 0;


            bool touchBorder = false;

            cur.w = wStart;
            cur.h = hStart;

            stk.Push(cur);

            while (stk.Count > 0)
            {
                cur = stk.Pop();


                int w, h;
                byte u, ut, dt, uut, udt;

                w = cur.w;
                h = cur.h;

                ut = 0;
                dt = 0;
                uut = 0;
                udt = 0;


                // left boundary
                u = img8[h * width + w];
                // Walks left to the start of the current run. The w + 1 below steps back onto the
                // first pixel of that run.
                while (u == track)
                {
                    w = w - 1;
                    u = img8[h * width + w];
                }
                // pixel to the right
                w = w + 1;
                u = img8[h * width + w];

                // iterate while left pixel is set
                while (u == track)
                {
                    if (paintBlob)
                    {
                        img24[3 * (h * width + w) + 0] = colorMark.B;
                        img24[3 * (h * width + w) + 1] = colorMark.G;
                        img24[3 * (h * width + w) + 2] = colorMark.R;
                    }

                    // check upper pixel
                    ut = img8[(h - 1) * width + w]; // upper pixel
                    // left-hand upper pixel
                    if (uut != ut && ut == track)
                    {
                        cur.w = w;
                        cur.h = h - 1;
                        stk.Push(cur);
                    }
                    uut = ut;

                    // check lower pixel
                    dt = img8[(h + 1) * width + w]; // lower pixel
                    //left lower pixel
                    if (udt != dt && dt == track)
                    {
                        cur.w = w;
                        cur.h = h + 1;
                        stk.Push(cur);
                    }
                    udt = dt;

                    // clear the pixel (replace with stamp)
                    img8[h * width + w] = stamp;

                    // update the center moments.
                    m00 += 1;
                    if (calcCenterMoments)
                    {
                        m01 += (UInt64)h;
                        m10 += (UInt64)w;

                        m11 += (UInt64)(w * h);
                        m02 += (UInt64)(h * h);
                        m20 += (UInt64)(w * w);
                    }

                    // Rows and columns 1 and size minus 2 are the outermost ones that can still
                    // hold object pixels after the frame is zeroed. For a width of 640, that means
                    // columns 1 and 638.
                    if (w == 1 || w == width - 2 || h == 1 || h == height - 2)
                    {
                        touchBorder = true;
                    }
                    w = w + 1;
                    u = img8[h * width + w];

                }   //while ( u == track ...

            } // while ( stk.Count > 

            // Calculate the center. 
            UInt64 xc2, yc2;
            long angle;
            double temp;
            temp = 0;
            xc2 = 0;
            yc2 = 0;
            angle = 0;
            if (calcCenterMoments)
            {
                // The centre uses integer division. An object with pixels in columns 3 and 4 has
                // m10 = 7 and m00 = 2, so xc2 = 3.
                try
                {
                    xc2 = m10 / m00;
                    yc2 = m01 / m00;
                    mx = m20 / m00 - xc2 * xc2;
                    my = m02 / m00 - yc2 * yc2;
                    mxy = m11 / m00 - xc2 * yc2;

                    // Blob orientation in degrees from its second central moments. The moments use
                    // integer division, so xc2 and yc2 are truncated centres. A round blob (mx equal
                    // to my, no cross moment) has no direction and gets 0.
                    temp = (mx == my && mxy == 0) ? 0 : Math.Atan(2.0 * (long)mxy / ((long)mx - (long)my)) / 2;
                    // The arctangent halves to within ±45°. When the row spread my is larger than
                    // mx, the angle is moved by 90°, added with a cross moment and subtracted
                    // without one. A vertical bar with mxy = 0 therefore gets -90.
                    if (mx < my)
                    {
                        if (mxy != 0)
                        {
                            temp = temp + Math.PI / 2;
                        }
                        else
                        {
                            temp = temp - Math.PI / 2;
                        }
                    }
                    angle = (Int64)(temp * 180 / Math.PI);

                }
                catch (Exception)
                {

                }
            }

            blobData.touchBorder = touchBorder;

            blobData.m00 = m00;
            blobData.m01 = m01;
            blobData.m10 = m10;
            blobData.m11 = m11;
            blobData.m02 = m02;
            blobData.m20 = m20;

            blobData.xc = xc2;
            blobData.yc = yc2;

            blobData.mx = mx;
            blobData.my = my;
            blobData.mxy = mxy;

            blobData.angle = angle;


            // The area is also in blobData.m00. countObjects filters on that field, not on this
            // return value.
            return m00;
        }

        void processShrink(byte[] img8, int width, int height)
        {
            byte[] img8cpy = new byte[width * height];
            img8.CopyTo(img8cpy, 0);

            byte maxv;

            for (int w = 0; w < width; w++)
            {
                for (int h = 0; h < height; h++)
                {

                    maxv = img8[h * width + w];
                }
            }
            img8cpy.CopyTo(img8, 0);
        } //ObjectCounting.processShrink(

        /// <summary>
        /// Second flood fill over the same object, following the stamp that processBlob left
        /// behind. It needs xc, yc and m00 from that earlier pass, so it must run after processBlob
        /// for the same seed.
        /// </summary>
        ulong processBlobM1(byte[] img8, int width, int height, int wStart, int hStart, ref TBlob blobData)
        {
            Point cur = new Point();
            Stack<Point> stk = new Stack<Point>();

            Byte track = blobData.trackPixValue;
            Byte stamp = blobData.visitedPixValue;

            // second moments
            ulong m00 = 0; // the blob area.
            ulong m11 = 0, m02 = 0;

            ulong xc = blobData.xc;
            ulong yc = blobData.yc;

            cur.w = wStart;
            cur.h = hStart;

            stk.Push(cur);

            while (stk.Count > 0)
            {
                cur = stk.Pop();


                int w, h;
                byte u, ut, dt, uut, udt;
                w = cur.w;
                h = cur.h;
                ut = 0;
                dt = 0;
                uut = 0;
                udt = 0;

                // left boundary
                u = img8[h * width + w];
                while (u == track)
                {
                    w = w - 1;
                    u = img8[h * width + w];
                }
                // pixel to the right
                w = w + 1;
                u = img8[h * width + w];

                // iterate while left pixel is set
                while (u == track)
                {
                    // check upper pixel
                    ut = img8[(h - 1) * width + w]; // upper pixel
                    if (uut != ut && ut == track)
                    {
                        cur.w = w;
                        cur.h = h - 1;
                        stk.Push(cur);
                    }
                    uut = ut;

                    // check lower pixel
                    dt = img8[(h + 1) * width + w]; // lower pixel
                    if (udt != dt && dt == track)
                    {
                        cur.w = w;
                        cur.h = h + 1;
                        stk.Push(cur);
                    }
                    udt = dt;

                    img8[h * width + w] = stamp;

                    // update the center moments.
                    m11 += ((UInt64)h - yc) * ((UInt64)h - yc);
                    m02 += ((UInt64)w - xc) * ((UInt64)w - xc);

                    w = w + 1;
                    u = img8[h * width + w];
                }
            }
            // The area comes from the first pass and is not recounted here.
            m00 = blobData.m00;
            double m11c, m02c;
            UInt64 m1;
            m11c = 0;
            m02c = 0;
            m1 = 0;
            try
            {
                m11c = (double)m02 / (m00 * m00);
                m02c = (double)m11 / (m00 * m00);

                // For a filled 10 by 10 square, the truncated centre is 4 pixels from its first
                // row and column. The squared deviations per axis add up to 85 * 10 = 850, so M1 =
                // 100 * 1700 / 10000 = 17.
                m1 = (UInt64)(100 * (m11c + m02c));
                blobData.M1 = m1;
            }
            catch (Exception)
            {

            }

            return m00;
        }


        /// <summary>
        /// Writes 1 into img8 for every pixel of img24 that passes the threshold and 0 for all
        /// others, then flips the whole mask when isInverted is set. img24 holds blue, green and
        /// red bytes per pixel.
        /// </summary>
        void Thresholding24to8(byte[] img8, byte[] img24, int width, int height, ThresholdDialog.TThresholdInfo thrSetting)
        {
            byte red, green, blue;

            int refThrMono = -1;
            int refThrRed = -1, refThrGreen = -1, refThrBlue = -1;
            bool aboveRed = false, aboveGreen = false, aboveBlue = false;

            // The unused mode keeps its thresholds at -1, and no byte sum or channel can be at or
            // below -1. For that reason only one of the two tests below can ever fill a pixel.
            if (!thrSetting.isColor)
            {
                refThrMono = 3 * thrSetting.thrMono;
            }
            else
            {
                refThrRed = thrSetting.thrRed;
                refThrGreen = thrSetting.thrGreen;
                refThrBlue = thrSetting.thrBlue;
                aboveRed = thrSetting.aboveThrRed;
                aboveGreen = thrSetting.aboveThrGreen;
                aboveBlue = thrSetting.aboveThrBlue;
            }


            for (int w = 0; w < width; w++)
            {
                for (int h = 0; h < height; h++)
                {
                    blue = img24[3 * (h * width + w) + 0];
                    green = img24[3 * (h * width + w) + 1];
                    red = img24[3 * (h * width + w) + 2];

                    bool filled;

                    filled = false;
                    // Mono mode compares the sum of the three channels with three times the
                    // threshold. At thrMono 128 the limit is 384, so the pixel (100, 100, 100),
                    // with a sum of 300, is filled. Byte addition happens in int, so sums up to
                    // 765 do not wrap.
                    if ((red + green + blue) <= refThrMono)
                    {
                        filled = true;
                    }
                    // else,  if it's a color thresholding ....
                    if (((red <= refThrRed && !aboveRed) || (red >= refThrRed && aboveRed))
                        && ((green <= refThrGreen && !aboveGreen) || (green >= refThrGreen && aboveGreen))
                        && (((blue <= refThrBlue) && !aboveBlue) || ((blue >= refThrBlue) && aboveBlue)))
                    {
                        filled = true;
                    }

                    img8[h * width + w] = (byte)(filled ? 1 : 0);
                }
            }

            if (thrSetting.isInverted)
            {
                for (int w = 0; w < width; w++)
                {
                    for (int h = 0; h < height; h++)
                    {
                        byte cur = img8[h * width + w];
                        img8[h * width + w] = (byte)(cur != 0 ? 0 : 1);
                    }
                }
            }

        }

        // just for debug ...
        void buffer8to24(byte[] img8, byte[] img24, int width, int height)
        {
            // Writes aqua where the mask holds 1 and black everywhere else.
            byte red = 0, green = 0, blue = 0, plane8;

            for (int w = 0; w < width; w++)
            {
                for (int h = 0; h < height; h++)
                {
                    plane8 = img8[h * width + w];
                    if (plane8 == 1)
                    {
                        red = Color.Aqua.R;
                        green = Color.Aqua.G;
                        blue = Color.Aqua.B;
                    }
                    else
                    {
                        red = 0;
                        green = 0;
                        blue = 0;
                    }
                    img24[3 * (h * width + w) + 0] = red;
                    img24[3 * (h * width + w) + 1] = green;
                    img24[3 * (h * width + w) + 2] = blue;
                }
            }

        }
        // invert the image (1 to 0 ...)
        void Invert8(byte[] img8, int width, int height)
        {
            // Maps 0 to 1 and every other value to 0, so a mask of 0s and 1s is swapped.
            byte cur;
            for (int w = 0; w < width; w++)
            {
                for (int h = 0; h < height; h++)
                {
                    cur = img8[h * width + w];

                    img8[h * width + w] = (cur == 0 ? (byte)1 : (byte)0);
                }
            }
        }

        /// <summary>
        /// Tests whether val lies inside the range [min, max], ends included. If min is greater
        /// than max, the test turns into an outside test: with min 10 and max 5, the value 3 passes
        /// and 7 fails.
        /// </summary>
        bool checkAgainstLimits(UInt64 val, UInt64 min, UInt64 max)
        {

            bool block;

            block = (val >= min && val <= max);

            if (min > max)
            {
                block = (val >= min || val <= max);
            }
            return block;
        }

        /// <summary>
        /// Clears the first and last row and column. The flood fills rely on this frame to stop
        /// without bounds checks, and the counting loop never seeds there.
        /// </summary>
        void zeroBoundaryPixels(byte[] img8, int width, int height)
        {
            for (int w = 0; w < width; w++)
            {
                img8[w] = 0;
                img8[(height - 1) * width + w] = 0;
            }
            for (int h = 0; h < height; h++)
            {
                img8[h * width] = 0;
                img8[h * width + (width - 1)] = 0;
            }
        }

        /// <summary>
        /// Runs the whole count on the active viewer's image. The steps are: binarise a copy into
        /// img8, apply optional morphology, clear the frame, find and filter objects, paint the
        /// colour buffer, then add one label per kept object and a total label. It returns
        /// ImageProblem when no image is shown, and NoError otherwise.
        /// </summary>
        public errorCode countObjects()
        {
            RasterImage anImage;

            Leadtools.RasterImage actImage = Lead.LeadManager._leadManager.ActiveAnnotationsControl?.Viewer.Image;

            if (null == actImage)
            {
                return errorCode.ImageProblem;
            }
            anImage = actImage;
            Point cur = new Point();
            List<TBlob> blobs = new List<TBlob>();


            //clone the existing image ...
            RasterImage tempImage = new RasterImage(anImage);

            // These dimensions size both buffers: width * height bytes for the mask, and three
            // times that for colour.
            int width = tempImage.Width;
            int height = tempImage.Height;



            showProgress(1, localizedString1("cnt_Segmentation"), eProgressItemType.Marquee);

            // used for output in color image.
            int img24Sz = 3 * width * height;
            byte[] img24 = new byte[img24Sz];
            // The colour buffer comes from the original image and not from the copy. Painting
            // later writes into this buffer.
            anImage.GetRowColumn(0, 0, img24, 0, img24Sz);


            int img8Sz = width * height;
            byte[] img8 = new byte[img8Sz];
            // Unsupervised mode relies on the optimised one-bit reduction to split pixels into two
            // classes. It then goes back to 8 bits so that each pixel is read into img8 as one
            // byte. Only mask value 1 is counted as object.
            if (countData.unSupervisedThresholding)
            {
                ColorResolutionCommand colorCommand = new ColorResolutionCommand(ColorResolutionCommandMode.InPlace, 1, RasterByteOrder.Rgb, RasterDitheringMethod.None, ColorResolutionCommandPaletteFlags.Optimized, null);
                colorCommand.Run(tempImage);
                colorCommand = new ColorResolutionCommand(ColorResolutionCommandMode.InPlace, 8, RasterByteOrder.Rgb, RasterDitheringMethod.None, ColorResolutionCommandPaletteFlags.Optimized, null);
                colorCommand.Run(tempImage);

                tempImage.GetRowColumn(0, 0, img8, 0, img8Sz);

                if (countData.objectIsDarkerThanBackground)
                {
                    Invert8(img8, width, height);
                }
            }
            else
            {
                // The copy is brought to 8 bits here too, so the mask can be written back into it
                // for morphology. The mask itself comes from the manual thresholds.
                ColorResolutionCommand colorCommand = new ColorResolutionCommand(ColorResolutionCommandMode.InPlace, 8, RasterByteOrder.Rgb, RasterDitheringMethod.None, ColorResolutionCommandPaletteFlags.Optimized, null);
                colorCommand.Run(tempImage);

                Thresholding24to8(img8, img24, width, height, countData.thresholdInfo);
            }
            int blobsCnt = 0;

            if (countData.morphology)
            {
                showProgress(1, localizedString1("cnt_Morphing"), eProgressItemType.Marquee);

                //put the temporary binary image back into the pipeline
                tempImage.SetRowColumn(0, 0, img8, 0, img8Sz);

                // For round i of five, the MinimumCommand uses sizeExpandWhite[i] and the
                // MaximumCommand uses sizeShrinkWhite[i], each only when that entry exists and is
                // positive. Both arrays must be non-null whenever morphology is on.
                MaximumCommand max2 = new MaximumCommand(16);
                MinimumCommand min2 = new MinimumCommand(16);
                for (int i = 0; i < 5; i++)
                {

                    //Sizing benefits from shrink and fill white only ...
                    if ((countData.sizeExpandWhite.Length > i) && countData.sizeExpandWhite[i] > 0)
                    {
                        min2.Dimension = countData.sizeExpandWhite[i];
                        min2.Run(tempImage);
                    }
                    // Erosion
                    if ((countData.sizeShrinkWhite.Length > i) && countData.sizeShrinkWhite[i] > 0)
                    {
                        max2.Dimension = countData.sizeShrinkWhite[i];
                        max2.Run(tempImage);
                    }

                }

                // The filtered copy replaces the mask before counting.
                tempImage.GetRowColumn(0, 0, img8, 0, img8Sz);

            }
            // we always want to borders to be blank ?
            zeroBoundaryPixels(img8, width, height);

            showProgress(1, localizedString1("cnt_Counting"), eProgressItemType.Marquee);
            // random generator for the object colors.
            Random rndGen = new Random(12);

            blobData.calculateMoments = true;
            // Example: a setting of 50 warps to 6.25%, so a 640 by 480 image of 307200 pixels gets
            // a limit of 6.25 * 307200 / 100 = 19200 pixels.
            UInt64 minSz = (UInt64)(awarp((float)countData.minimumAreaPctUnWarped) * width * height) / 100;

            UInt64 maxSz = (UInt64)(awarp((float)countData.maximumAreaPctUnWarped) * width * height) / 100;
            // Without size filtering, the limits span every possible area.
            if (!countData.discardBySize)
            {
                minSz = 0;
                maxSz = UInt64.MaxValue;
            }

            UInt64 minM1, maxM1;
            minM1 = countData.minimumM1;
            maxM1 = countData.maximumM1;
            if (!countData.discardByM1)
            {
                minM1 = 0;
                maxM1 = UInt64.MaxValue;
            }

            // Rows and columns start at 1 because the frame was cleared. Pixels already visited
            // hold 2 or more, so only untouched object pixels start a new object.
            for (int h = 1; h < (height - 1); h++)
            {
                for (int w = 1; w < (width - 1); w++)
                {

                    byte plane8 = img8[h * width + w];

                    // For each new object, the first pass follows 1 and stamps 2, the M1 pass
                    // follows 2 and stamps 3, and the painting pass follows 3 and stamps 4. A
                    // rejected object skips the M1 pass and is painted from 2 to 3.
                    if (plane8 == 1)
                    {
                        blobData.colorMark = Color.Transparent;
                        blobData.calculateMoments = true;
                        blobData.trackPixValue = 1;
                        blobData.visitedPixValue = 2;
                        blobData.touchBorder = false;
                        UInt64 blbSz = processBlob(img8, img24, width, height, w, h, ref blobData);

                        blobData.calculateMoments = false;

                        //each passing needs new marks
                        blobData.trackPixValue = blobData.visitedPixValue;
                        // The next pass follows the value just stamped and stamps one higher.
                        blobData.visitedPixValue = blobData.visitedPixValue = (byte)(blobData.visitedPixValue + 1);
                        bool takeIt;
                        takeIt = true;
                        takeIt &= checkAgainstLimits(blobData.m00, minSz, maxSz);
                        // The border flag can reject an object only when
                        // discardBorderTouchingObjects is set.
                        blobData.touchBorder &= countData.discardBorderTouchingObjects;
                        takeIt &= !blobData.touchBorder;


                        if (takeIt)
                        {
                            // M1 is computed only for objects that passed the size and border
                            // checks, so rejected objects cost one pass fewer.
                            processBlobM1(img8, width, height, w, h, ref blobData);

                            //each passing needs new marks
                            blobData.trackPixValue = blobData.visitedPixValue;
                            blobData.visitedPixValue = blobData.visitedPixValue = (byte)(blobData.visitedPixValue + 1);

                            // Only within limits are kept.
                            takeIt &= checkAgainstLimits(blobData.M1, minM1, maxM1);
                        }

                        if (takeIt)
                        {
                            blobsCnt++;

                            cur.h = (int)blobData.yc;
                            cur.w = (int)blobData.xc;

                            // TBlob is a struct, so the list keeps a copy with the first-pass
                            // centre, angle and M1. The painting pass below overwrites blobData,
                            // but it does not change that copy.
                            blobs.Add(blobData);
                            blobData.colorMark = Color.Transparent;
                            // The generator is seeded with a fixed value, so the same image gets
                            // the same colours on every run. Each channel falls between 64 and
                            // 254.
                            if (countData.randomObjectColor)
                            {
                                blobData.colorMark = Color.FromArgb(rndGen.Next(64, 255), rndGen.Next(64, 255), rndGen.Next(64, 255));

                            }
                            // This check comes after the random colour, so oneObjectColor wins
                            // when both options are set.
                            if (countData.oneObjectColor)
                            {
                                blobData.colorMark = Color.SteelBlue;
                            }
                        }
                        else
                        {
                            // Rejected objects are painted light pink only when some colouring is
                            // on. Otherwise they stay transparent, and their colour pixels are
                            // left as they were.
                            blobData.colorMark = Color.Transparent;
                            if (countData.randomObjectColor || countData.oneObjectColor)
                            {
                                blobData.colorMark = Color.LightPink;

                            }
                        }
                        // This final pass is still needed when nothing is painted. It stamps the
                        // object once more so the scan does not treat it as new.
                        processBlob(img8, img24, width, height, w, h, ref blobData);
                    } //if (plane8 == 1) ....

                }
            } //for (int h=1 ..
            // Create new image .... and display it ....
            string dispHeader;
            string dispText;
            int bitsPerPixel;

            dispText = localizedString1("cnt_ObjectCount") + " : " + blobsCnt.ToString(); ;

            // A new document gets the painted buffer, with the count in its title. Otherwise the
            // buffer is written back into the shown image.
            if (countData.createNewImage)
            {
                dispHeader = localizedString1("cnt_ObjectCount");

                bitsPerPixel = actImage.BitsPerPixel;

                Lead.ExtraInfo ei = Lead.LeadManager.Manager._mainWindow.createStillExtraInfo();
                ei.Comment = dispHeader;

                bool cameraInputsAI;
                cameraInputsAI = false;

                int ppi;
                // The mean of the two resolutions is used; for example, 300 and 200 give 250.
                ppi = (actImage.XResolution + actImage.YResolution) / 2;

                // The new document is bottom-left like a camera frame, so a top-left image hands
                // it its rows bottom first.
                if (actImage.ViewPerspective == RasterViewPerspective.TopLeft)
                {
                    byte[] row = new byte[3 * width];
                    for (int top = 0, bottom = height - 1; top < bottom; top++, bottom--)
                    {
                        Buffer.BlockCopy(img24, 3 * width * top, row, 0, row.Length);
                        Buffer.BlockCopy(img24, 3 * width * bottom, img24, 3 * width * top, row.Length);
                        Buffer.BlockCopy(row, 0, img24, 3 * width * bottom, row.Length);
                    }
                }

                // The pointer to img24 is valid only inside this fixed block, while the call below
                // runs.
                unsafe
                {
                    fixed (byte* pin = img24)
                    {
                        Lead.LeadManager.Manager._mainWindow.invokeCreateCameraAnnotationForm(width, height, dispHeader + " " + blobsCnt.ToString(), bitsPerPixel, (IntPtr)(pin), ppi, ei, ImageSource.Count, cameraInputsAI);
                    }
                }
            }
            else
            {
                // Writes the painted buffer back over the shown image's pixels.
                actImage.SetRowColumn(0, 0, img24, 0, img24Sz);
            }


            // Add text ....
            int blobIdx = 1;
            int xC, yC;
            string blobStrId;
            double temp;

            foreach (TBlob curBlob in blobs)
            {
                xC = (int)curBlob.xc;
                // In bottom-left images such as camera frames the label's y is flipped against the
                // row index: a centre in row 10 of a 480-row image gives 470.
                yC = (actImage.ViewPerspective == RasterViewPerspective.BottomLeft) ? height - (int)curBlob.yc : (int)curBlob.yc;
                blobStrId = "#" + blobIdx.ToString();
                if (countData.showExtraInfo)
                {
                    // RA is the object's share of the image area. For example, 19200 pixels in a
                    // 640 by 480 image give 6.25%.
                    temp = (double)(100 * curBlob.m00) / ((double)(width * height));
                    blobStrId += "\n RA[" + String.Format("{0:0.00}", temp) + "%]";
                    temp = (double)curBlob.angle;
                    blobStrId += "\n D[" + String.Format("{0:0.0}", temp) + "']";
                    temp = (double)curBlob.M1;
                    blobStrId += "\n M1[" + String.Format("{0:0.0}", temp) + "]";
                }
                // Each label is placed at the object's truncated centre with a 200 by 200 box.
                Lead.LeadManager.Manager._mainWindow.invokeAddTextObject(xC, yC, 200, 200, false, blobStrId, Color.Transparent);

                blobIdx++;
            }

            //Place image count as text ....
            int textHeight, xCent, yCent;
            // The total label uses a 256 by 96 box kept one pixel from the left and bottom edges.
            // With a height of 480, its centre is (129, 431).
            textHeight = 96;
            int textWidth;
            textWidth = 256;
            xCent = 1 + textWidth / 2;
            yCent = height - textHeight / 2 - 1;
            Lead.LeadManager.Manager._mainWindow.invokeAddTextObject(xCent, yCent, textWidth, textHeight, true, dispText, Color.FromArgb(100, Color.Black));

            Thread.Sleep(500); //Give it time to react ....

            return errorCode.NoError;
        }


        /// <summary>
        /// The dialog receives the current thresholds by ref, but they are replaced only when it
        /// closes with OK.
        /// </summary>
        public void countThresholdDialog()
        {
            Lead.UI.AnnotationsControl annCtrl = Lead.LeadManager.Manager.getActiveAnnotationsControl();
            ResourceManager resourceMgr = Lead.LeadManager.Manager._mainWindow.getResourceManager();
            if ((annCtrl != null) && (resourceMgr != null))
            {
                ThresholdDialog thrDialog = new ThresholdDialog(annCtrl.Viewer.Image, resourceMgr,
                    ref countData.thresholdInfo);

                if (thrDialog.ShowDialog() == DialogResult.OK)
                {
                    countData.thresholdInfo = thrDialog.getInfoThr();
                }
            }

        }

        /// <summary>
        /// All progress display passes through the main window. Value 0 with Standard mode is used
        /// afterwards to clear it.
        /// </summary>
        void showProgress(int iValue, string strCap, DevComponents.DotNetBar.eProgressItemType progressType)
        {
            Lead.LeadManager.Manager._mainWindow.progress(strCap, iValue, progressType);
            return;
        }

        /// <summary>
        /// Worker-thread body. The progress is reset only when countObjects returns, and the
        /// returned error code is discarded.
        /// </summary>
        void sessionThreaded()
        {
            try
            {
                errorCode errCode;
                errCode = countObjects();

                showProgress(0, "", eProgressItemType.Standard);
            }
            catch (ThreadAbortException abortEx)
            {
                string errMsg;
                errMsg = abortEx.Message;
            }
        }

        Thread tSession = null;

        /// <summary>
        /// Starts countObjects on a new thread and returns right away. tSession is only ever
        /// assigned here and never cleared, so every later call on the same instance returns
        /// ThreadAlreadyRunning.
        /// </summary>
        public errorCode countObjectsThreaded()
        {
            if (tSession == null)
            {
                try
                {
                    tSession = new Thread(new ThreadStart(sessionThreaded));
                    tSession.Start();
                }
                catch (ThreadAbortException abortEx)
                {
                    string errMsg;
                    errMsg = abortEx.Message;
                    return errorCode.ThreadStartProblem;
                }
                return errorCode.NoError;
            }
            else
                return errorCode.ThreadAlreadyRunning;
        }

        /// <summary>
        /// Returns false when the file is missing or deserialisation throws; cnt then holds a
        /// default TCounting. It returns true only after a complete read.
        /// </summary>
        public bool readFromFile(string fileName, out TCounting cnt)
        {

            cnt = new TCounting();
            if (!File.Exists(fileName))
            {
                return false;
            }

            try
            {

                XmlSerializer cRestore = new XmlSerializer(typeof(TCounting));
                if (File.Exists(fileName))
                {
                    using (TextReader reader = new StreamReader(fileName))
                    {
                        cnt = (TCounting)cRestore.Deserialize(reader);
                    }
                    return true;
                }
            }
            catch (Exception)
            {

            }
            return false;
        }

        /// <summary>
        /// Writes the settings as XML and closes the writer before returning true. Any exception
        /// makes the method return false.
        /// </summary>
        public bool writeToFile(string fileName, TCounting cnt)
        {
            string errMsg;
            try
            {

                XmlSerializer cSave = new XmlSerializer(typeof(TCounting));

                TextWriter datasetWriter = new StreamWriter(fileName);
                cSave.Serialize(datasetWriter, cnt);

                datasetWriter.Close();

                return true;
            }
            catch (Exception writeEx)
            {
                errMsg = writeEx.Message;
            }

            return false;
        }
    } //class ObjectCounting ...
} //namespace Insight
