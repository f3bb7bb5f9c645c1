/*
 * Static helpers for the demo's Windows Forms UI: filling a combo box with the names of an enum's
 * values, letting the user pick a color in a color dialog, and pulling file paths out of
 * drag-and-drop data. The methods share no state, and each one works only on the arguments it is
 * given.
 */
namespace MainDemo
{
   public sealed class Tools
   {
      /// <summary>
      /// The constructor is private because every member is static, so the class is never
      /// instantiated.
      /// </summary>
      private Tools()
      {
      }

      public static void FillComboBoxWithEnum(System.Windows.Forms.ComboBox theComboBox, System.Type theType, object defaultSelected)
      {
         // Passing null for the exclusion list means every enum value gets added.
         FillComboBoxWithEnum(theComboBox, theType, defaultSelected, null);
      }

      public static void FillComboBoxWithEnum(System.Windows.Forms.ComboBox theComboBox, System.Type theType, object defaultSelected, object[] doNotAdd)
      {
         System.Array myTypes = System.Enum.GetValues(theType);

         bool addItem;
         int loop;
         string type;

         foreach (object enumItem in myTypes)
         {
            addItem = true;

            if (doNotAdd != null)
            {
               loop = 0;
               // An enum value is skipped when its int value matches any entry in doNotAdd, and
               // the scan stops at the first match.
               while (loop < doNotAdd.Length && addItem)
               {
                  if ((int)enumItem == (int)doNotAdd[loop])
                     addItem = false;
                  loop++;
               }
            }

            if (addItem)
            {

               type = Constants.GetNameFromValue(theType, enumItem);

               theComboBox.Items.Add(type);

               // The default is matched by name, so the combo box selects the entry whose text
               // equals the name of defaultSelected.
               if (string.Compare(Constants.GetNameFromValue(theType, defaultSelected), type) == 0)
                  theComboBox.SelectedItem = type;
            }
         }

         // If no added item matched the default, the first item is selected.
         if (theComboBox.SelectedItem == null)
            theComboBox.SelectedIndex = 0;
      }

      //Show a color dialog
      public static bool ShowColorDialog(System.Windows.Forms.IWin32Window owner, ref Leadtools.RasterColor color)
      {
         System.Windows.Forms.ColorDialog dlg = new System.Windows.Forms.ColorDialog();
         dlg.AllowFullOpen = true;
         dlg.AnyColor = true;
         dlg.Color = color.ToGdiPlusColor();

         System.Windows.Forms.DialogResult status = dlg.ShowDialog(owner);
         // The caller's color is replaced only on OK, and the return value says whether that
         // happened.
         if (status == System.Windows.Forms.DialogResult.OK)
            color = Leadtools.RasterColor.FromGdiPlusColor(dlg.Color);

         return (status == System.Windows.Forms.DialogResult.OK);
      }

      //Drag and drop from explorer
      public static bool CanDrop(System.Windows.Forms.IDataObject data)
      {
         return data.GetDataPresent(System.Windows.Forms.DataFormats.Text) ||
            data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop);
      }

      public static string[] GetDropFiles(System.Windows.Forms.IDataObject data)
      {
         // Text is checked before FileDrop, so text data is returned as a one-element array even
         // if files are also present. The method returns null when neither format is present.
         if (data.GetDataPresent(System.Windows.Forms.DataFormats.Text))
         {
            string[] files = new string[1];
            files[0] = data.GetData(System.Windows.Forms.DataFormats.Text) as string;
            return files;
         }
         else if (data.GetDataPresent(System.Windows.Forms.DataFormats.FileDrop))
         {
            string[] files = data.GetData(System.Windows.Forms.DataFormats.FileDrop) as string[];
            return files;
         }

         return null;

      }
   }
}
