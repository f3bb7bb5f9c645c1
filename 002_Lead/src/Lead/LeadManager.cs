using Lead.Objects;
using Lead.UI;
using Leadtools;
using Leadtools.Annotations;
using Leadtools.Codecs;
using Leadtools.ImageProcessing;
using Leadtools.Demos;
using Leadtools.WinForms;
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Reflection;
using System.IO;
using System.Resources;
using System.Xml;
using System.Windows.Forms;

namespace Lead
{
  public partial class LeadManager
  {
    /// <summary>
    /// Annotations go into the image as a TIFF tag only when the format is in the TIFF/CCITT family
    /// and _tiffTags is set. Every other format gets a separate XML annotations file.
    /// </summary>
    private void SaveAnnotations(RasterImageFormat imageFormat, string imageFileName, int pageNumber, AnnContainer container)
    {
        bool saveAsTag;
        switch (imageFormat)
        {
            case RasterImageFormat.Tif:
            case RasterImageFormat.TifLzw:
            case RasterImageFormat.TifJpeg411:
            case RasterImageFormat.TifJpeg422:
            case RasterImageFormat.Ccitt:
            case RasterImageFormat.CcittGroup31Dim:
            case RasterImageFormat.CcittGroup32Dim:
            case RasterImageFormat.CcittGroup4:
            case RasterImageFormat.TifCmyk:
            case RasterImageFormat.TifYcc:
            case RasterImageFormat.TifLzwCmyk:
            case RasterImageFormat.TifLzwYcc:
            case RasterImageFormat.TifPackBits:
            case RasterImageFormat.TifPackBitsCmyk:
            case RasterImageFormat.TifPackbitsYcc:
            case RasterImageFormat.TifUnknown:
            case RasterImageFormat.TifCmp:
            case RasterImageFormat.TifJbig:
            case RasterImageFormat.TifMrc:
            case RasterImageFormat.TifLeadMrc:
            case RasterImageFormat.TifCmw:
            case RasterImageFormat.TifJ2k:
            case RasterImageFormat.TifCustom:
                // Non-TIFF formats have no tag to hold annotations, so they always fall through to
                // the XML file.
                saveAsTag = _tiffTags;
                break;

            default:
                saveAsTag = false;
                break;
        }

        if (saveAsTag)
        {
            try
            {
                // A null from SaveToTag means the container could not be turned into a tag. The
                // user is warned and the tag is not written.
                RasterTagMetadata metadata = _annCodecs.SaveToTag(container, _tagFormat);
                if (metadata != null)
                    _codecs.WriteTag(imageFileName, pageNumber, metadata);
                else
                    Messager.ShowWarning(_mainWindow, _resourceManager.GetString("LeadManager_SaveAnnotationsSaveAsTagsWarning"));
            }
            catch (Exception ex)
            {
                // Exceptions raised through reflection come wrapped in TargetInvocationException.
                // The inner exception is shown because it carries the real message.
                if (ex is TargetInvocationException && ex.InnerException != null)
                    Messager.ShowError(_mainWindow, ex.InnerException);
                else
                    Messager.ShowError(_mainWindow, ex);
            }
        }
        else
        {
            // Attempt to save it as an AnnCodecsFormat.Xml file
            string fileName = GetAnnotationsFileName(imageFileName);
            try
            {
                // Overwrite mode replaces page 1 of the annotations file instead of appending, so
                // saving again does not pile up copies.
                _annCodecs.Save(fileName, container, AnnCodecsFormat.Xml, 1, AnnCodecsSavePageMode.Overwrite);
            }
            catch (Exception ex)
            {
                if (ex is TargetInvocationException && ex.InnerException != null)
                    Messager.ShowError(_mainWindow, ex.InnerException);
                else
                    Messager.ShowError(_mainWindow, ex);
            }
        }
    }

    /// <summary>
    /// Creates a sample ExtraInfo
    /// </summary>
    private ExtraInfo testExtraInfo()
    {
      ExtraInfo extraInfo = new ExtraInfo()
      {
        Copyright = "Copyright",
        Software = "Software",
        ImageDescription = "ImageDescription",
        Model = "Model",
        Make = "Make",
        DateTime = "2009-03-12 12-34-56",
        ExposureTime = "31.45ms",
        DateTimeOriginal = "2009-03-12 12-34-56",
        DateTimeDigitized = "2009-03-12 12-34-56",
        Title = "Title",
        Comment = "Comment",
        Author = "Author",
        Keyword = "Keyword",
        Subject = "Subject",
        DeviceSettingDescription = "DeviceSettingDescription"
      };
      return extraInfo;
    }

    /// <summary>
    /// Maps a 0..5 star rating to a codec value. For example, 0 gives 255, 2 gives 40 and 5 gives
    /// 2. Any value outside 0..5 is returned unchanged.
    /// </summary>
    private int getQualityFactor(int starRatingFactor)
    {
      int jquality = starRatingFactor;
      switch (starRatingFactor)
      {
        case 0: jquality = 255; break;
        case 1: jquality = 100; break;
        case 2: jquality = 40; break;
        case 3: jquality = 10; break;
        case 4: jquality = 5; break;
        case 5: jquality = 2; break;
      }
      return jquality;
    }

    /// <summary>
    /// Only a loaded still image can be saved. A missing control or a live camera feed returns
    /// false and leaves the suggested name empty.
    /// </summary>
    public bool canBeSaved(out string suggestedFileName)
    {
      suggestedFileName = string.Empty;
      AnnotationsControl annotationControl = ActiveAnnotationsControl;
      if (annotationControl == null)
      {
        return false;
      }
      if (annotationControl.ImageSource == ImageSource.CameraLive)
      {
        return false;
      }
      suggestedFileName = "goodname.jpg";
      return true;
    }

    public int getDpi()
    {
      // Assumes an active control with an image. Only the horizontal resolution is read, because
      // setDpi always keeps X and Y equal.
      return ActiveAnnotationsControl.Viewer.Image.XResolution;
    }

    public ExtraInfo getExtraInfo()
    {
      return ActiveAnnotationsControl.ExtraInfo;
    }

    public int getHeight()
    {
      return ActiveAnnotationsControl.Viewer.Image.Height;
    }

    public int getWidth()
    {
      return ActiveAnnotationsControl.Viewer.Image.Width;
    }

    public string getDateTimePictureTaken()  // for pretty directory structure names
    {
      return ActiveAnnotationsControl.ExtraInfo.DateTime;
    }
      
    public string getImageFileName()
    {
      return ActiveAnnotationsControl.ImageFileName;
    }

    //http://www.leadtools.com/SDK/Annotations/annotations-get-values-rulers-and-shapes-in-pixel-unit.htm
    // Given AnnRuler/AnnPolyRuler dpi and unit, you can calculate length in pixel unit by using AnnRulerObject.GetRulerLength static method:
    public bool getCalibrationRulerPixLength(out double lengthPix, out int factorPix)
    {
      AnnotationsControl annotationControl = ActiveAnnotationsControl;
      lengthPix = 1.0;
      factorPix = 1;

      if (annotationControl == null)
        return false;

      AnnAutomation automation = annotationControl.Automation;
      // Looping through all the objects in the Container
      for (int i = 0; i < automation.Container.Objects.Count; i++)
      {
        // Get the current object
        AnnObject annObject = automation.Container.Objects[i];

        // Check if the current object is selected
        if (annObject == automation.CurrentEditObject)
        {
          // Check if the selected object is a ruler (or a descendant of a ruler)
          if (annObject is AnnRulerObject)
          {
            //http://www.leadtools.com/SDK/Annotations/annotations-get-values-rulers-and-shapes-in-pixel-unit.htm
            // first get length in pixel:
            AnnRulerObject ruler = (AnnRulerObject)annObject;

            // The ruler's unit is switched to Pixel only for the length call and then restored.
            // The user's chosen unit on the object is left as it was.
            AnnPoint pointABegin = new AnnPoint(ruler.StartPoint.X, ruler.StartPoint.Y);
            AnnPoint pointAEnd = new AnnPoint(ruler.EndPoint.X, ruler.EndPoint.Y);
            AnnUnit origUnit = ruler.MeasurementUnit;
            ruler.MeasurementUnit = AnnUnit.Pixel;
            AnnUnitConverter converterPix = new AnnUnitConverter();
            AnnLength rulerLength = AnnRulerObject.GetRulerLength(pointABegin, pointAEnd, ruler.MeasurementUnit, converterPix);
            ruler.MeasurementUnit = origUnit;

            lengthPix = rulerLength.Value;

            // extraInfo.factorPix will be the decimal spot
            factorPix = ActiveAnnotationsControl.ExtraInfo.factorPix;
            // A stored factor of 0 is read as 1, so the method never returns a zero factor.
            if (factorPix == 0)
            {
              factorPix = 1;
            }
            // Only the ruler that is the current edit object counts. If no ruler is selected, the
            // method returns false and the outputs keep their defaults of 1.0 and 1.
            return true;
          }
        }
      }
      return false; // no ruler selected
    }

    /*
    Leadtools User Scenario: user wants to change the units of the image.
      - First the user selects a measurement item (in edit mode!). The toolbars will be updated to show Ruler/Shape options. 
      - The user sets the dpi. The measurements will be updated to dpi independent, e.g. instead of 20 mm the other annotaion will be updated to calc 10 mm
      - The user sets the units. The measurements will be updated to dpi independent  in the new unit, e.g. instead of 20 mm the other annotaion will be updated to calc 6
    A selection by the user may change the toolbar menus.
    */
    public void setPreviewDpi(int newDpi) // only on camera, hopefully
    {
      if (ActiveAnnotationsControl != null)
      {
        if (ActiveAnnotationsControl.ImageSource == ImageSource.CameraLive)
        {
          // The resolution is changed only on a live camera image. For loaded images the call is
          // ignored.
          setDpi(newDpi);
        }
      }
    }

    // keep this seperate from camera preview, becuase work differently
    public int getActiveDpi()
    {
      AnnotationsControl annotationControl = ActiveAnnotationsControl;
      return annotationControl.Viewer.Image.XResolution;
    }

    /// <summary>
    /// Returns the resolution from before the change, or 0 when there is no active control. Passing
    /// 0 only queries the current value and changes nothing.
    /// </summary>
    public int setDpi(int newDpi)
    {
      AnnotationsControl annotationControl = ActiveAnnotationsControl;

      // No annotations so leave
      if (null == annotationControl)
      {
        return 0;
      }

      // Get the annotations automation engine
      AnnAutomation automation = annotationControl.Automation;

      // Get the current image resolution. The unit of this resolution is DPI (dots per inch)
      int currentResolution = annotationControl.Viewer.Image.XResolution;

      // ask for current DPI?
      if (newDpi == 0)
        return currentResolution;

      // Begin update of the image in order to avoid flickering
      annotationControl.Viewer.BeginUpdate();

      // Set the new DPI for the image
      annotationControl.Viewer.Image.XResolution = newDpi;
      // X and Y are always set to the same value, so readers that use only XResolution stay
      // consistent.
      annotationControl.Viewer.Image.YResolution = newDpi;

      // End update
      annotationControl.Viewer.EndUpdate();

      // Change the UnitConverter that is the Annotations container.. If the container .. was .. not updated custom measure objects will not be updated
      annotationControl.Automation.Container.UnitConverter.DpiX = annotationControl.Viewer.Image.XResolution;
      // The container's converter must match the image. Otherwise custom measure objects keep
      // measuring with the old DPI.
      annotationControl.Automation.Container.UnitConverter.DpiY = annotationControl.Viewer.Image.YResolution;

      // Looping through all the objects in the Container
      for (int i = 0; i < automation.Container.Objects.Count; i++)
      {
        // Get the current object
        AnnObject annObject = automation.Container.Objects[i];

        // Before we would update the current resolution to the new resolution.. however.. we now handle custom measure objects and they will get updated as soon as we change their new resolution

        // Check if the current object from type JaltatiaCustAnnP3CircleObject:
        if (annObject is JaltatiaCustAnnP3CircleObject)
        {
          // Cast the annObject to a JaltatiaCustAnnP3CircleObject:
          JaltatiaCustAnnP3CircleObject customObj = (JaltatiaCustAnnP3CircleObject)annObject;
          // Change JaltatiaCustAnnP3CircleObject's Dpi to the new resolution:
          customObj.DpiX = customObj.DpiY = newDpi;
        }

        // Check if the current object from type JaltatiaCustAnnTwoP3CircleObject:
        if (annObject is JaltatiaCustAnnTwoP3CircleObject)
        {
          // Cast the annObject to a JaltatiaCustAnnTwoP3CircleObject:
          JaltatiaCustAnnTwoP3CircleObject customObj = (JaltatiaCustAnnTwoP3CircleObject)annObject;
          // Change JaltatiaCustAnnTwoP3CircleObject's Dpi to the new resolution:
          customObj.DpiX = customObj.DpiY = newDpi;
        }

        // Check if the current object from type JaltatiaCustAnnPointLineObject:
        if (annObject is JaltatiaCustAnnPointLineObject)
        {
          // Cast the annObject to a JaltatiaCustAnnPointLineObject:
          JaltatiaCustAnnPointLineObject customObj = (JaltatiaCustAnnPointLineObject)annObject;
          // Change JaltatiaCustAnnPointLineObject's Dpi to the new resolution:
          customObj.DpiX = customObj.DpiY = newDpi;
        }

        // Check if the current object from type JaltatiaCustAnnEllipseObject:
        if (annObject is JaltatiaCustAnnEllipseObject)
        {
          // Cast the annObject to a JaltatiaCustAnnEllipseObject:
          JaltatiaCustAnnEllipseObject customObj = (JaltatiaCustAnnEllipseObject)annObject;
          // Change JaltatiaCustAnnEllipseObject's Dpi to the new resolution:
          customObj.DpiX = customObj.DpiY = newDpi;
        }

        // Check if the current object from type AnnPolyRulerObject:
        if (annObject is AnnPolyRulerObject)
        {
          // Cast the annObject to a AnnPolyRulerObject:
          AnnPolyRulerObject polyRuler = (AnnPolyRulerObject)annObject;
          // Change AnnPolyRulerObject's Dpi to the new resolution:
          polyRuler.DpiX = polyRuler.DpiY = newDpi;
        }

        // Check if the current object from type AnnRulerObject or a descendant of AnnRulerObject:
        if (annObject is AnnRulerObject)
        {
          // Cast the annObject to a AnnRulerObject:
          AnnRulerObject ruler = (AnnRulerObject)annObject;
          // Change AnnRulerObject's Dpi to the new resolution:
          ruler.DpiX = ruler.DpiY = newDpi;
        }

        // Check if the current object type is AnnGroupObject
        if (annObject is AnnGroupObject)
        {
          // Check if the group is selected so that we can access its children (otherwise the group object will be locked!):
          if (annObject == automation.CurrentEditObject)
          {
            // Cast the annObject to AnnGroupObject:
            AnnGroupObject groupObject = (AnnGroupObject)annObject;

            // Looping through the group object's children:
            foreach (AnnObject child in groupObject.Objects)
            {
              // Check if the current child from type AnnRulerObject or a descendant of AnnRulerObject:
              if (child is AnnRulerObject)
              {
                // We would update the ruler object here..
                // We don't do it (we just return the lock on the object here) because the group will be automatically updated when the children are updated (The group listens to the child's ObjectChanged event and update itself based on the children)
              }
            }
          }
        }
      }
      // The caller gets the old DPI, so it can undo the change or compare against it.
      return currentResolution;
    }
    
    /// <summary>
    /// getMeasurementData :
    ///   Get measurement data from the current selected image)
    /// </summary>
    public List<measData> getMeasurementData()
    {
      // Builds one entry per measurable object, in container order. A polyline adds two entries,
      // area first and then perimeter.
      AnnotationsControl annotationControl = ActiveAnnotationsControl;
      List<measData> MDlist = new List<measData>();
      if (null == annotationControl)
      {
        return MDlist;
      }

      AnnRulerObject ruler = null;
      bool found = false;
      string ms_val = string.Empty;
      string ms_unit = string.Empty;

      // Looping through all the objects in the Container
      for (int i = 0; i < ActiveAnnotationsControl.Automation.Container.Objects.Count; i++)
      {
        // Get the current object
        AnnObject annObject = ActiveAnnotationsControl.Automation.Container.Objects[i];
        // The ruler and the found flag are reset for each object. This stops the previous object's
        // value from being reported again. ms_val and ms_unit are not reset, but they are only
        // read when found is set.
        ruler = null;
        found = false;

        // Check if the current object is from Ruler i.e. AnnRulerObject:
        if (annObject is AnnRulerObject)
        {
          ruler = (AnnRulerObject)annObject;
        }

        // Custom measure objects report through their embedded ruler, so they share the ruler
        // branch further down.
        if (annObject is JaltatiaCustAnnP3CircleObject)
        {
          ruler = ((JaltatiaCustAnnP3CircleObject)annObject).Ruler;
        }

        if (annObject is JaltatiaCustAnnTwoP3CircleObject)
        {
          ruler = ((JaltatiaCustAnnTwoP3CircleObject)annObject).Ruler;
        }

        if (annObject is JaltatiaCustAnnPointLineObject)
        {
          ruler = ((JaltatiaCustAnnPointLineObject)annObject).Ruler;
        }

        if (annObject is JaltatiaCustAnnEllipseObject)
        {
          JaltatiaCustAnnEllipseObject ellipobj = ((JaltatiaCustAnnEllipseObject)annObject);
          float num = ellipobj.Area;
          int precision = ellipobj.Precision;          
          // The "F" format with the object's precision fixes the number of decimals. For example,
          // an area of 3.14159 with precision 2 gives "3.14".
          ms_val = num.ToString("F" + precision.ToString());
          ms_unit = ellipobj.UnitAbbreviation;
          found = true;
        }

        if (annObject is AnnPolyRulerObject)
        {
          // just skip this since we get individual lines
        }
        else if (annObject is AnnPolylineObject) // Polygons are also lines
        {
          string perimeter;
          string perimeterUnit;
          string area;
          string areaUnit;
          // Area and perimeter come from the decimals and unit packed into the object's Tag, not
          // from any ruler setting.
          if (getSemiCustom(annObject, out area, out areaUnit, out perimeter, out perimeterUnit))
          {
            measData md = new measData();
            md.Comment = "";
            md.Value = area;
            md.Unit = areaUnit;
            MDlist.Add(md);
            md = new measData();
            md.Comment = "";
            md.Value = perimeter;
            md.Unit = perimeterUnit;
            MDlist.Add(md);
          }
          // The polyline's entries were added directly above, so found is cleared to stop a third,
          // generic entry.
          found = false; // not handled here, occurs after since name is actually area, and there can be three in a polygon
        }

        if (annObject is AnnPolyRulerObject)
        {
          AnnPolyRulerObject polyRuler = (AnnPolyRulerObject)annObject;
          RasterCollection<AnnPoint> points = polyRuler.Points;

          AnnUnit rulerUnit = polyRuler.MeasurementUnit;
          int precision = polyRuler.Precision;
          AnnUnitConverter converter = new AnnUnitConverter();
          // If the object's DPI cannot be read, the image's resolution is used instead.
          try
          {
            converter.DpiX = polyRuler.DpiX;
            converter.DpiY = polyRuler.DpiY;
          }
          catch
          {
            // Get the current image resolution
            converter.DpiX = (float)annotationControl.Viewer.Image.XResolution;
            converter.DpiY = (float)annotationControl.Viewer.Image.YResolution;
          }
          float num = 0;
          // The length is the sum of the segments between consecutive points. With fewer than two
          // points it stays 0.
          for (int k = 1; k < points.Count; k++)
          {
            AnnPoint startPoint = new AnnPoint(points[k - 1].X, points[k - 1].Y);
            AnnPoint endPoint = new AnnPoint(points[k].X, points[k].Y);

            AnnLength length = AnnRulerObject.GetRulerLength(startPoint, endPoint, rulerUnit, converter);
            num += length.Value;
          }
          ms_unit = polyRuler.UnitAbbreviation;
          ms_val = num.ToString("F" + precision.ToString());
          found = true;
        }

        // Protractor

        if (annObject is AnnProtractorObject)
        {
          AnnProtractorObject protradObj = (AnnProtractorObject)annObject;

          float num = protradObj.ProtractorAngle;
          int precision = protradObj.AnglePrecision;
          ms_val = num.ToString("F" + precision.ToString());
          ms_unit = protradObj.AngularUnitAbbreviation;
          found = true;
        }

        // Distance between the two vertex lines
        if (annObject is TwoLineObject)
        {
          TwoLineObject twoLineObj = (TwoLineObject)annObject;
          float num = twoLineObj.ProtractorAngle;
          int precision = twoLineObj.AnglePrecision;
          ms_val = num.ToString("F" + precision.ToString());
          ms_unit = twoLineObj.AngularUnitAbbreviation;
          found = true;
        }

        // Handle ruler, ruler, ruler
        if (null != ruler)
        {

          AnnPoint startPoint = new AnnPoint(ruler.StartPoint.X, ruler.StartPoint.Y);
          AnnPoint endPoint = new AnnPoint(ruler.EndPoint.X, ruler.EndPoint.Y);
          AnnUnit rulerUnit = ruler.MeasurementUnit;
          string rulerUnitString = ruler.UnitAbbreviation;
          int precision = ruler.Precision;

          AnnUnitConverter converter = new AnnUnitConverter();


          try
          {
            converter.DpiX = ruler.DpiX;
            converter.DpiY = ruler.DpiY;
          }
          catch
          {
            // Get the current image resolution
            converter.DpiX = (float)annotationControl.Viewer.Image.XResolution;
            converter.DpiY = (float)annotationControl.Viewer.Image.YResolution;
          }
          // The length is given in the ruler's own unit, using the converter's DPI.
          AnnLength length = AnnRulerObject.GetRulerLength(startPoint, endPoint, rulerUnit, converter);
          float num = length.Value;
          ms_val = num.ToString("F" + precision.ToString());
          ms_unit = rulerUnitString;
          found = true;
        }

        if (found)
        {
          measData md = new measData();
          md.Comment = "";
          md.Value = ms_val;
          md.Unit = ms_unit;
          MDlist.Add(md);
        }
      }
      return MDlist;
    }

    //----------------------------------------------

    private int getTagDecimals(int tag)
    {
      // The low field of the Tag, selected by tagNibbleMask, holds the decimal count for the
      // polygon label.
      return (tag & tagNibbleMask);
    }
    private int setTagDecimals(int tag, int decimals)
    {
      // Only the decimals field is replaced. Values wider than the mask are cut to fit, and the
      // other Tag bits are kept.
      return (tag & ~tagNibbleMask | (decimals & tagNibbleMask));
    }
    private int getTagUnit(int tag)
    {
      // The unit field sits in the mask-sized field just above the decimals, shifted left by 4.
      return ((tag >> 4) & tagNibbleMask);
    }
    private int setTagUnit(int tag, int unit)
    {
      // Only the unit field is replaced. The decimals and the flag bits elsewhere in the Tag are
      // left unchanged.
      return (tag & ~(tagNibbleMask << 4) | ((unit & tagNibbleMask) << 4));
    }
    public string getTagStrUnit(int unit, bool bSqr)
    {
      //workaround private function
      string units = "";
      // Micrometer, millimeter, centimeter and inch have their own text. Any other unit shows the
      // micrometer text.
      switch ((AnnUnit)unit)
      {
        case AnnUnit.Micrometer:
        default:
          units = _resourceManager.GetString("LeadManager_UnitMicrometer");
          break;
        case AnnUnit.Millimeter:
          units = _resourceManager.GetString("LeadManager_UnitMillimeter");
          break;
        case AnnUnit.Centimeter:
          units = _resourceManager.GetString("LeadManager_UnitCentimeter");
          break;
        case AnnUnit.Inch:
          units = _resourceManager.GetString("LeadManager_UnitInch");
          break;
      }
      // For area units, the square suffix is appended to the unit text.
      if (bSqr)
        units += _resourceManager.GetString("MeasurementSquare");
      return units;
    }

#pragma warning restore 1591
    /// <summary>
    /// Computes polygon area and perimeter in the unit stored in the Tag. The closing edge from the
    /// last point back to the first is always added. Returns false when the DPI is 0.
    /// </summary>
    private bool getSemiCustom(AnnObject annObj, out double fArea, out string sAreaUnit, out double fPerimeter, out string sPerimeterUnit)
    {
      fArea = fPerimeter = 0;
      sAreaUnit = sPerimeterUnit = "";
      int iDpi = getActiveDpi();
      if (iDpi == 0)
        return false;// no DPI?

      if (annObj is AnnPolylineObject)
      {
        int iUnit = getTagUnit(((AnnPolylineObject)annObj).Tag);
        long nCount = ((AnnPolylineObject)annObj).Points.Count;
        float area = 0f;
        float per = 0;
        // Assumes the polygon has at least one point.
        AnnPoint point = ((AnnPolylineObject)annObj).Points[0];
        float x0 = point.X;
        float y0 = point.Y;
        for (int i = 1; i < nCount; i++)
        {
          point = ((AnnPolylineObject)annObj).Points[i];
          float x1 = point.X;
          float y1 = point.Y;

          // (x21 + x22) / u * ((y22 - y21) / u) / 2 
          float lineLen = (float)Math.Sqrt((x1 - x0) * (x1 - x0) + (y1 - y0) * (y1 - y0));
          per += lineLen;
          // Each edge adds a trapezoid strip, with coordinates divided by the DPI, so the sum is
          // in square inches. For example, at 200 DPI a 200x200 pixel square gives 1 square inch
          // and a perimeter of 4 inches.
          float a = (x0 + x1) / iDpi * ((y1 - y0) / iDpi) / 2;
          area += a;

          // last->this
          x0 = x1;
          y0 = y1;
        }
        // close the box
        point = ((AnnPolylineObject)annObj).Points[0];
        float x1b = point.X;
        float y1b = point.Y;

        // (x21 + x22) / u * ((y22 - y21) / u) / 2 
        float lineLenb = (float)Math.Sqrt((x1b - x0) * (x1b - x0) + (y1b - y0) * (y1b - y0));
        per += lineLenb;
        // The perimeter is summed in pixels and divided by the DPI once, which gives inches.
        per /= iDpi;
        float ab = (x0 + x1b) / iDpi * ((y1b - y0) / iDpi) / 2;
        area += ab;
        // at this point, area is in inchSqr and per is inches, we want to forien to the user unit preference        
        area = Math.Abs(area);

        // setup convertor
        AnnUnitConverter convertor = new AnnUnitConverter((float)iDpi, (float)iDpi);
        fPerimeter = convertor.ConvertHorizontal(per, AnnUnit.Inch, (AnnUnit)iUnit);
        sPerimeterUnit = getTagStrUnit(iUnit, false);

        // The converter works only on lengths, so the area is converted as the side of a square
        // and then squared again. For example, 1 square inch becomes 1 inch, then 25.4 mm, then
        // 645.16 mm².
        double metre = Math.Sqrt(area);
        metre = convertor.ConvertHorizontal((float)metre, AnnUnit.Inch, (AnnUnit)iUnit);
        fArea = metre * metre;
        sAreaUnit = getTagStrUnit(iUnit, true);

        return true;
      }
      return false;
    }

    private bool getSemiCustom(AnnObject annObj, out string sArea, out string sAreaUnit, out string sPerimeter, out string sPerimeterUnit)
    {
      sPerimeter = sArea = sPerimeterUnit = sAreaUnit = "";
      if (annObj is AnnPolylineObject)
      {
        // The decimal count comes from the object's Tag, so each polygon keeps its own precision.
        int Decimals = getTagDecimals(((AnnPolylineObject)annObj).Tag);
        double fArea, fPerimeter;
        if (getSemiCustom(annObj, out fArea, out sAreaUnit, out fPerimeter, out sPerimeterUnit))
        {
          sArea = fArea.ToString("F" + Decimals.ToString());
          sPerimeter = fPerimeter.ToString("F" + Decimals.ToString());
          return true;
        }
      }
      return false;
    }

    // called from UI to setup the custom thing and keep it up to date
    public bool updateSemiCustom(AnnObject annObj)
    {
      // A zero DPI would break the inch conversion, so nothing is updated.
      int iDpi = getActiveDpi();
      if (iDpi == 0)
        return false;// no DPI?

      if (annObj is AnnPolyRulerObject)
      {
        return false;
      }


      if (annObj is AnnPolylineObject)
      {
        // sync settings the first time only, i.e. allow user to set after that
        if ((((AnnPolylineObject)annObj).Tag & tagInitDone) != tagInitDone)
        {
          // okay, we are now init the first time, set extra params
          ((AnnPolylineObject)annObj).Tag |= tagInitDone | tagShowArea | tagShowPeri;

          int decimal_points = _mainWindow.getDecimals();
          ((AnnPolylineObject)annObj).Tag = setTagDecimals(((AnnPolylineObject)annObj).Tag, decimal_points);
          int cur_unit = (int)Unit;
          ((AnnPolylineObject)annObj).Tag = setTagUnit(((AnnPolylineObject)annObj).Tag, cur_unit);

          // from UI 
          ((AnnPolylineObject)annObj).NameOffset = new AnnPoint(0, 0);// to be no bigger than the box!
          ((AnnPolylineObject)annObj).NameFont = _mainWindow.getFont();
          ((AnnPolylineObject)annObj).NameBackColor = System.Drawing.Color.Transparent;//give null trouble!
          ((AnnPolylineObject)annObj).NameForeColor = _mainWindow.getForeColor();
          ((AnnPolylineObject)annObj).NameVisible = true;
        }

        string sArea, sPerimeter, sAreaUnit, sPerimeterUnit;
        if (getSemiCustom(annObj, out sArea, out sAreaUnit, out sPerimeter, out sPerimeterUnit))
        {
          ((AnnPolylineObject)annObj).Name = "";
          if ((((AnnPolylineObject)annObj).Tag & tagShowArea) == tagShowArea)
          {
            ((AnnPolylineObject)annObj).Name += _resourceManager.GetString("LeadManager_MeasAreaIs") + sArea + sAreaUnit + " ";
          }
          if ((((AnnPolylineObject)annObj).Tag & tagShowPeri) == tagShowPeri)
          {
            ((AnnPolylineObject)annObj).Name += _resourceManager.GetString("LeadManager_MeasPerimeterIs") + sPerimeter + sPerimeterUnit;
          }
          return true;
        }
      }
      return false;
    }

    // called at the start of each image, or so
    public bool updateAllSemiCustom()
    {
      // Assumes an active control. Only polylines are refreshed, and the method always returns
      // true.
      AnnotationsControl annotationControl = ActiveAnnotationsControl;
      AnnAutomation automation = annotationControl.Automation;
      for (int i = 0; i < automation.Container.Objects.Count; ++i)
      {
        AnnObject annObject = automation.Container.Objects[i];
        if (annObject is AnnPolylineObject)
        {
          updateSemiCustom(annObject);
        }
      }

      return true;
    }

    /// <summary>
    /// SaveAsEx : this is the external save that saves your current image
    /// </summary>
    public bool SaveAsEx(String fileName, RasterImageFormat format, int starRatingFactor, bool closeImage, bool saveAnnotations, bool saveExtraInfo)
    {
      // Any exception during the save returns false. In that case the image is not closed and the
      // commands are not refreshed.
      AnnotationsControl annotationControl = ActiveAnnotationsControl;
      // A live camera frame is never saved.
      if (annotationControl.ImageSource == ImageSource.CameraLive)
      {
        return false; //we can't be saving a camera image!
      }
      RasterCodecs codecs = null;
      try
      {
        // This raster codec will be used to save the image
        codecs = new RasterCodecs();
        switch (format)
        {
          case RasterImageFormat.Tif:
          case RasterImageFormat.Bmp:
          case RasterImageFormat.TifJpeg411:
            break;

          case RasterImageFormat.Jpeg:
          case RasterImageFormat.Jpeg411:
          case RasterImageFormat.Jpeg422:
            {
              // Change JPEG save quality
              // For actual save quality, 1-100
              codecs.Options.Jpeg.Save.QualityFactor = getQualityFactor(starRatingFactor);
            }
            break;

          case RasterImageFormat.Jp2:
          case RasterImageFormat.J2k:
            {
              // Change JPEG2000 save quality
              // Compression Ratio, range [1.0, 255.0]; 
              codecs.Options.Jpeg2000.Save.CompressionRatio = (float)getQualityFactor(starRatingFactor);
            }
            break;

          default:
            break;
        }

        // Call the Save method to save the current image using the specified options
        codecs.Save(annotationControl.Viewer.Image, fileName, format, 24);

        // The objects have been saved to the file
        annotationControl.Automation.ObjectsDirty = false;

        // The image has been saved to the file
        annotationControl.Automation.ImageDirty = false;

        // The saved file, in its format, becomes the document's file, and its caption
        annotationControl.ImageFileName = fileName;
        annotationControl.Viewer.Image.OriginalFormat = format;
        annotationControl.Text = _mainWindow.compactPath(fileName);

        // Save the extra info
        if (saveExtraInfo)
        {
          // Extra info and annotations are written after the image exists, because both write to
          // or beside the saved file.
          SaveExtraInfo(fileName, codecs, annotationControl.ExtraInfo);
        }

        // Save the annotation object
        if (saveAnnotations)
        {
          SaveAnnotations(format, fileName, annotationControl.Viewer.Image.Page, annotationControl.Automation.Container);
        }
      }
      catch (Exception ex)
      {
        string msg = ex.Message;
        return false;
      }
      finally
      {
        if (codecs != null)
          codecs.Dispose();
      }

      if (closeImage)
      {
        // The control is marked Closing first, because the main window closes images by that
        // source type.
        annotationControl.ImageSource = ImageSource.Closing;
        _mainWindow.CloseImageBySourceType(ImageSource.Closing);
      }
      _mainWindow.UpdateCommandsEx();// loadAndAnnotate
      return true;
    }

    /// <summary>
    /// SaveAsNew: traditional save as.
    /// </summary>
    public string SaveAsNew(bool saveImage, bool saveAnnotations, String fileNameSuggestion, bool saveExtraInfo)
    {
      // make sure fileNameSuggestion is a file name only
      try
      {
        // Any folder part is removed, so the dialog starts in _defaultFolder.
        fileNameSuggestion = System.IO.Path.GetFileName(fileNameSuggestion);
      }
      catch (System.Exception )
      {
        fileNameSuggestion = "";
      }
      this.superSaver = new ImageFileSaver();
      this.superSaver.InitialDirectory = this._defaultFolder;
      try
      {
        this.superSaverAnn = ActiveAnnotationsControl;

        // Selecting the annotations saving option is valid only when there is an Annotation.Container
        if (this.superSaver.showSaveDialog(_mainWindow, this._codecs, this.superSaverAnn.Viewer.Image, _mainWindow.localizedString1("saveDialogCaption"), fileNameSuggestion))
        {
          String fileName = this.superSaver.FileName;
          RasterImageFormat format = this.superSaver.Format;
          int qualityFactor = this.superSaver.QualityFactor;
          _mainWindow.saveThere(fileName, format, qualityFactor, saveAnnotations, saveExtraInfo);

          // Returns the chosen folder. A cancelled dialog or any exception returns an empty
          // string.
          return Path.GetDirectoryName(fileName);
        }

        // It is important to let the GetDirectoryName generate exceptions
        // so they can be caught after. For example, when the user cancels a dialog, we will not
        // want to change the DefaultFolder
      }
      catch (System.Exception) { ; }
      _mainWindow.UpdateCommands();
      return "";
    }

    /// <summary>
    /// SaveAs: subheading for disk, since could be other flavors
    /// </summary>
    public string SaveAs(bool saveImage, bool saveAnnotations, String initialDirectory)
    {
      // do a save and modify the default dir so it's a good suggestion
      string oldFolder = this._defaultFolder;
      this._defaultFolder = initialDirectory;

      // and get the suggested name
      string proposed = getImageFileName();
      // A name shorter than 2 characters counts as missing, and the control's caption is used
      // instead.
      if (proposed.Length < 2) // levy if no image name to transfer
      {
        proposed = ActiveAnnotationsControl.Text; // basically should be the date
      }

      initialDirectory = SaveAsNew(saveImage, saveAnnotations, proposed, true);
      // The default folder moves only after a successful save. On cancel, it stays at
      // initialDirectory, not the earlier oldFolder.
      if (initialDirectory != "")
      {
        this._defaultFolder = initialDirectory;
      }

      return this._defaultFolder;
    }   
  }
}
