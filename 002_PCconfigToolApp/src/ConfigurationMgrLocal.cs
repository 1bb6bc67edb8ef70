/*
 * Helpers for the configuration forms. resizeDataGridCols shares a DataGrid's width among its
 * columns. ComputeHash and VerifyHash make and check salted SHA-1 hashes.
 * validateAndSelectDomainUpDown matches the text typed into a DomainUpDown against its items.
 * availableNodeIdsList and availableNodeIdsCount work out which node IDs from 1 to maxNodes no
 * project node uses yet. The many Get* methods build HandheldUpDownItem lists, mostly in
 * descending key order, so the last item of a list holds its lowest key. That ordering matters to
 * the fallback in validateAndSelectDomainUpDown, which selects the last item.
 */
using System;
using System.Linq;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using PCconfigToolApp.UI;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.Entities;
using System.IO.Ports;
using System.Data;
using System.Text.RegularExpressions;
using PCconfigToolApp.UI.Base;
using System.Security.Cryptography;

namespace PCconfigToolApp
{
   public static class ConfigurationMgrLocal
   {
      // panelSizes is shared among multiple device types, so list it here instead of within each device class
      internal static int[] panelSizes = new int[] { 8, 16, 32, 48 };
      /// <summary>
      /// Like panelSizes, this is a shared internal array rather than a copy, so a caller anywhere
      /// in the assembly that changes an element changes it for every later reader.
      /// </summary>
      internal static int[] aIBoardSizes = new int[] { 8, 16 };
      internal static int[] dsButtonCounts = new int[] { 1, 2, 4, 8, 3 }; // 3 is used when bedside module DS buttons are used

      /// <summary>
      /// columnNotResized is read in step with the GridColumnStyles of the first table style only.
      /// When any flags are passed there must be at least one per column, or the index runs past
      /// the array. Example: grid width 641, four columns, flags {true,false,false,false}, first
      /// column 100 wide: 641 - 41 - 100 = 500, and 500 / 3 gives each of the other three columns
      /// 166.
      /// </summary>
      internal static void resizeDataGridCols(PCconfigToolBaseDataGrid dataGrid, params bool[] columnNotResized)
      {
         int columnsNotResizedWidth = 0;
         int columnsNotResizedCount = 0;
         // These pixels are taken off the grid width before it is shared out, so the resized
         // columns together stay that much narrower than the grid.
         const short VSCROLLBAROFFSET = 41;

         int i = 0;
         // A grid with no table styles has no column styles to size, so nothing changes.
         if (dataGrid.TableStyles.Count != 0)
         {
            // With no flags passed, every column is resized and the fixed width and count stay
            // zero.
            if (columnNotResized.Length > 0)
            {
               foreach (DataGridColumnStyle column in dataGrid.TableStyles[0].GridColumnStyles)
               {
                  if (columnNotResized[i])
                  {
                     columnsNotResizedWidth += column.Width;
                     columnsNotResizedCount += 1;
                  }
                  i += 1;
               }
            }
            var totalColumnsToBeResized = dataGrid.TableStyles[0].GridColumnStyles.Count - columnsNotResizedCount;

            // All columns were not resized, so get out of Dodge!
            if (totalColumnsToBeResized <= 0)
            {
               return;
            }

            var totalColumnsWidth = dataGrid.Width - VSCROLLBAROFFSET - columnsNotResizedWidth;
            // Integer division, so any remainder pixels are left unused rather than given to a
            // column.
            var averageColumnWidth = totalColumnsWidth / totalColumnsToBeResized;

            i = 0;
            // Resize all columns but the ones owned by Grid Columns that have user resize set to false
            foreach (DataGridColumnStyle column in dataGrid.TableStyles[0].GridColumnStyles)
            {
               // With no flags, the short-circuit stops columnNotResized from being indexed at
               // all.
               if ((columnNotResized.Length == 0) || (!columnNotResized[i]))
               {
                  column.Width = averageColumnWidth;
               }
               i += 1;
            }
         }
      }

      /// <summary>
      /// Always returns the NoResponseFromSystem resource text; errorMessage is overwritten before
      /// it is used.
      /// </summary>
      public static string GetLumaCanErrorMessage()
      {
         string errorMessage = string.Empty;
         errorMessage = CommonResources.NoResponseFromSystem;
         return errorMessage;
      }

      /// <summary>
      /// Appends the salt to the UTF-8 bytes of plainText, hashes them with SHA-1 (20 bytes), and
      /// returns Base64 of the hash followed by the same salt. VerifyHash depends on this layout to
      /// recover the salt. A 5-byte salt gives 25 bytes, which is 36 Base64 characters. A
      /// caller-supplied salt is used as given; an empty array hashes the text alone.
      /// </summary>
      public static string ComputeHash(string plainText, byte[] saltBytes)
      {
         // If salt is not specified, generate it on the fly.
         // Define min and max salt sizes.
         int minSaltSize = 4;
         int maxSaltSize = 8;

         // Generate a random number for the size of the salt.
         Random random;
         int saltSize;

         // Only a null salt triggers generation. Passing the stored salt back in is how VerifyHash
         // reproduces an earlier hash exactly.
         if (saltBytes == null)
         {
            random = new Random();
            // Random.Next treats the upper bound as exclusive, so the generated salt is 4 to 7
            // bytes long.
            saltSize = random.Next(minSaltSize, maxSaltSize);

            // Allocate a byte array, which will hold the salt.
            saltBytes = new byte[saltSize];

            // Initialize a random number generator.
            RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider();

            // Fill the salt with cryptographically strong byte values.
            rng.GetNonZeroBytes(saltBytes);
         }

         // Convert plain text into a byte array.
         byte[] plainTextBytes = System.Text.Encoding.UTF8.GetBytes(plainText);

         // Allocate array, which will hold plain text and salt.
         byte[] plainTextWithSaltBytes = new byte[plainTextBytes.Length + saltBytes.Length];

         // Copy plain text bytes into resulting array.
         int i;
         for (i = 0; i < plainTextBytes.Length; i++)
         {
            plainTextWithSaltBytes[i] = plainTextBytes[i];
         }

         // Append salt bytes to the resulting array.
         for (i = 0; i < saltBytes.Length; i++)
         {
            plainTextWithSaltBytes[plainTextBytes.Length + i] = saltBytes[i];
         }

         // SHA-1 output is 20 bytes; hashSizeInBytes in VerifyHash must stay equal to this length.
         SHA1Managed hash = new SHA1Managed();

         // Compute hash value of our plain text with appended salt.
         byte[] hashBytes = hash.ComputeHash(plainTextWithSaltBytes);

         // Create array which will hold hash and original salt bytes.
         byte[] hashWithSaltBytes = new byte[hashBytes.Length +
                                             saltBytes.Length];

         // Copy hash bytes into resulting array.
         for (i = 0; i < hashBytes.Length; i++)
         {
            hashWithSaltBytes[i] = hashBytes[i];
         }

         // Append salt bytes to the result.
         for (i = 0; i < saltBytes.Length; i++)
         {
            hashWithSaltBytes[hashBytes.Length + i] = saltBytes[i];
         }

         // Convert result into a base64-encoded string.
         string hashValue = Convert.ToBase64String(hashWithSaltBytes);
         return hashValue;
      }

      /// <summary>
      /// Splits the decoded value into the 20-byte hash and the trailing salt, rehashes plainText
      /// with that salt, and compares the two Base64 strings. A string that is not valid Base64
      /// makes FromBase64String throw rather than return false. A value of exactly 20 bytes yields
      /// an empty salt, so it matches only an unsalted hash of the text.
      /// </summary>
      public static bool VerifyHash(string plainText, string hashValue)
      {
         bool hashMatch = true;
         // Convert base64-encoded hash value into a byte array.
         byte[] hashWithSaltBytes = Convert.FromBase64String(hashValue);

         // We must know size of hash (without salt).
         int hashSizeInBytes = 20;

         // Make sure that the specified hash value is long enough.
         if (hashWithSaltBytes.Length < hashSizeInBytes)
         {
            hashMatch = false;
            return hashMatch;
         }

         // Allocate array to hold original salt bytes retrieved from hash.
         byte[] saltBytes = new byte[hashWithSaltBytes.Length - hashSizeInBytes];

         // Copy salt from the end of the hash to the new array.
         for (int i = 0; i < saltBytes.Length; i++)
         {
            saltBytes[i] = hashWithSaltBytes[hashSizeInBytes + i];
         }

         // Compute a new hash string.
         string expectedHashString = ComputeHash(plainText, saltBytes);

         // If the computed hash matches the specified hash,
         // the plain text value must be correct.
         hashMatch = (hashValue == expectedHashString);
         return hashMatch;
      }

      public static List<HandheldUpDownItem> GetPartialOnOffLevelPercentageItems()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys run from 50 down to 1 and equal the percentage shown, so the last item is 1%.
         for (int i = 50; i >= 1; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, i+"%"));
         }
         return list;
      }

      /// <summary>
      /// Each form is looked up by name in KeypadMgr.OpenForms, so a form that is not open is
      /// simply skipped. The list and detail forms are closed before AreaListForm.
      /// </summary>
      public static void CloseAreaForms()
      {
         if (KeypadMgr.OpenForms.ContainsKey("AreaRelayListForm"))
         {
            KeypadMgr.OpenForms["AreaRelayListForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaGroupListForm"))
         {
            KeypadMgr.OpenForms["AreaGroupListForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaSwitchListForm"))
         {
            KeypadMgr.OpenForms["AreaSwitchListForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaOccSensorListForm"))
         {
            KeypadMgr.OpenForms["AreaOccSensorListForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaPhotocellListForm"))
         {
            KeypadMgr.OpenForms["AreaPhotocellListForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaDetailForm"))
         {
            KeypadMgr.OpenForms["AreaDetailForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaLoadShedTriggerListForm"))
         {
            KeypadMgr.OpenForms["AreaLoadShedTriggerListForm"].Close();
         }
         if (KeypadMgr.OpenForms.ContainsKey("AreaListForm"))
         {
            KeypadMgr.OpenForms["AreaListForm"].Close();
         }
      }

      /// <summary>
      /// Keys 0 to 2 in ascending order, unlike most lists here, so the last item is the highest
      /// key.
      /// </summary>
      public static List<HandheldUpDownItem> GetEthernetModes()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         list.Add(new HandheldUpDownItem((short)0, "Disabled"));
         list.Add(new HandheldUpDownItem((short)1, "LC Bridging Off"));
         list.Add(new HandheldUpDownItem((short)2, "LC Bridging On"));
         return list;
      }

      public static List<HandheldUpDownItem> GetEmergencyActions()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys run 2, 1, 0, with labels taken from resources.
         list.Add(new HandheldUpDownItem((short)2, CommonResources.EmergencyActionValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.EmergencyActionValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.EmergencyActionValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetLoadShedDimmingPercents()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 50 down to 15, then 0, so values 1 to 14 are never offered and 0% is the last
         // item.
         for (int i = 50; i >= 15; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, i + "%"));
         }
         list.Add(new HandheldUpDownItem((short)0, "0%"));
         return list;
      }

      public static List<HandheldUpDownItem> GetLoadShedNonDimmingActions()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         list.Add(new HandheldUpDownItem((short)0, CommonResources.Off));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.On));
         return list;
      }

      public static List<HandheldUpDownItem> GetLoadShedPhotoTargetPercents()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // 101 items from 100% down to 0%; each key equals its percentage.
         for (int i = 100; i >= 0; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, i + "%"));
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetMonths()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Ascending keys 1 to 12, each labelled with its plain number.
         for (int i = 1; i < 13; i++)
         {
            list.Add(new HandheldUpDownItem((short)i, i.ToString()));
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetWeeks()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         list.Add(new HandheldUpDownItem((short)1, "1st"));
         list.Add(new HandheldUpDownItem((short)2, "2nd"));
         list.Add(new HandheldUpDownItem((short)3, "3rd"));
         list.Add(new HandheldUpDownItem((short)4, "4th"));
         // Key 5 stands for the last week, whatever its ordinal.
         list.Add(new HandheldUpDownItem((short)5, "last"));
         return list;
      }

      public static List<HandheldUpDownItem> GetBlinkWarnTimes()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 254 down to 5 count tenths of a second; key 25 is shown as 2.5 followed by the
         // seconds abbreviation. The decimal separator in the label follows the current culture.
         for (int i = 254; i > 4; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, (i * 0.1) + " " + CommonResources.SecondsAbbreviation));
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetBlinkWarnDelays()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 254 down to 1, each equal to the minutes shown.
         for (int i = 254; i > 0; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, i + " " + CommonResources.MinutesAbbreviation));
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetBlinkWarnOverrides()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Builds the same keys and labels as GetBlinkWarnDelays.
         for (int i = 254; i > 0; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, i + " " + CommonResources.MinutesAbbreviation));
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetBTMBlinkWarnOverridesLuma2()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 13 down to 0, each paired with the resource label of the same number.
         list.Add(new HandheldUpDownItem((short)13, CommonResources.BlinkOffOvrdValue13));
         list.Add(new HandheldUpDownItem((short)12, CommonResources.BlinkOffOvrdValue12));
         list.Add(new HandheldUpDownItem((short)11, CommonResources.BlinkOffOvrdValue11));
         list.Add(new HandheldUpDownItem((short)10, CommonResources.BlinkOffOvrdValue10));
         list.Add(new HandheldUpDownItem((short)9, CommonResources.BlinkOffOvrdValue9));
         list.Add(new HandheldUpDownItem((short)8, CommonResources.BlinkOffOvrdValue8));
         list.Add(new HandheldUpDownItem((short)7, CommonResources.BlinkOffOvrdValue7));
         list.Add(new HandheldUpDownItem((short)6, CommonResources.BlinkOffOvrdValue6));
         list.Add(new HandheldUpDownItem((short)5, CommonResources.BlinkOffOvrdValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.BlinkOffOvrdValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.BlinkOffOvrdValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.BlinkOffOvrdValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.BlinkOffOvrdValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.BlinkOffOvrdValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetDaysOfWeek()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keyed by DayOfWeek through the HandheldUpDownItem overload that takes one, in ascending
         // order from Sunday, so the last item is Saturday.
         list.Add(new HandheldUpDownItem(DayOfWeek.Sunday, "Sunday"));
         list.Add(new HandheldUpDownItem(DayOfWeek.Monday, "Monday"));
         list.Add(new HandheldUpDownItem(DayOfWeek.Tuesday, "Tuesday"));
         list.Add(new HandheldUpDownItem(DayOfWeek.Wednesday, "Wednesday"));
         list.Add(new HandheldUpDownItem(DayOfWeek.Thursday, "Thursday"));
         list.Add(new HandheldUpDownItem(DayOfWeek.Friday, "Friday"));
         list.Add(new HandheldUpDownItem(DayOfWeek.Saturday, "Saturday"));
         return list;
      }

      public static List<HandheldUpDownItem> GetHoursOfDay()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys are 24-hour values; 0 is shown as 12AM and 12 as 12PM.
         list.Add(new HandheldUpDownItem((short)0, "12AM"));
         list.Add(new HandheldUpDownItem((short)1, "1AM"));
         list.Add(new HandheldUpDownItem((short)2, "2AM"));
         list.Add(new HandheldUpDownItem((short)3, "3AM"));
         list.Add(new HandheldUpDownItem((short)4, "4AM"));
         list.Add(new HandheldUpDownItem((short)5, "5AM"));
         list.Add(new HandheldUpDownItem((short)6, "6AM"));
         list.Add(new HandheldUpDownItem((short)7, "7AM"));
         list.Add(new HandheldUpDownItem((short)8, "8AM"));
         list.Add(new HandheldUpDownItem((short)9, "9AM"));
         list.Add(new HandheldUpDownItem((short)10, "10AM"));
         list.Add(new HandheldUpDownItem((short)11, "11AM"));
         list.Add(new HandheldUpDownItem((short)12, "12PM"));
         list.Add(new HandheldUpDownItem((short)13, "1PM"));
         list.Add(new HandheldUpDownItem((short)14, "2PM"));
         list.Add(new HandheldUpDownItem((short)15, "3PM"));
         list.Add(new HandheldUpDownItem((short)16, "4PM"));
         list.Add(new HandheldUpDownItem((short)17, "5PM"));
         list.Add(new HandheldUpDownItem((short)18, "6PM"));
         list.Add(new HandheldUpDownItem((short)19, "7PM"));
         list.Add(new HandheldUpDownItem((short)20, "8PM"));
         list.Add(new HandheldUpDownItem((short)21, "9PM"));
         list.Add(new HandheldUpDownItem((short)22, "10PM"));
         list.Add(new HandheldUpDownItem((short)23, "11PM"));
         return list;
      }

      /// <summary>
      /// Returns true when an item was selected, either by match or by fallback. It returns false
      /// only after showing message, and in that case leaves the selection unchanged. Every item
      /// must be a HandheldUpDownItem, or the cast in the loop throws.
      /// </summary>
      public static bool validateAndSelectDomainUpDown(DomainUpDown domainUpDown, string message)
      {
         bool numFound = false;
         // Extract the set of number(s) found in the DomainUpDown text portion of the control
         string dudText = Regex.Match(domainUpDown.Text, @"(?:\d+\.\d+)|(?:\.\d+)|(?:\d+)?").Value;

         // Go through the items to check and see if a match is found with what is currently in the DomainUpDown text field.
         for (int idx = domainUpDown.Items.Count-1; idx >= 0; idx--)
         {
            HandheldUpDownItem item = (HandheldUpDownItem)domainUpDown.Items[idx];
            string itemText = Regex.Match(item.Text, @"(?:\d+\.\d+)|(?:\.\d+)|(?:\d+)?").Value;

            // A number is on both sides
            if (!itemText.Equals("") && !dudText.Equals(""))
            {
               // If a number is shared by itemText and dudText, set numFound = true and get out of Dodge
               if (Convert.ToDouble(itemText).CompareTo(Convert.ToDouble(dudText)) == 0)
               {
                  domainUpDown.SelectedIndex = idx;
                  domainUpDown.Text = item.Text;
                  numFound = true;
                  break;
               }
            }
            // No number is on both sides, compare the texts
            else
            {
               if (item.Text == domainUpDown.Text)
               {
                  domainUpDown.SelectedIndex = idx;
                  domainUpDown.Text = item.Text;
                  numFound = true;
                  break;
               }
            }
         }

         // If a match was not found and there is no number in the DomainUpDown text field, select the last item
         //  (skipping "Infinite"); otherwise show the error message and report false for validity.
         if (!numFound)
         {
            // Text with no leading number, such as a typo, is not an error; it resets the control
            // to its lowest entry. This needs at least one item, or two when the last item is
            // "Infinite".
            if (dudText.Equals(""))
            {
               domainUpDown.SelectedIndex = domainUpDown.Items.Count - 1;
               if (domainUpDown.Items[domainUpDown.SelectedIndex].ToString().Equals("Infinite"))
               {
                  domainUpDown.SelectedIndex = domainUpDown.Items.Count - 2;
               }
               domainUpDown.Text = domainUpDown.Items[domainUpDown.SelectedIndex].ToString();
               numFound = true;
            }
            else
            {
               // Centres the box on the main form before it is shown.
               MessageBoxHelper.PrepToCenterMessageBoxOnForm(KeypadMgr.mainForm);
               MessageBox.Show(message, string.Empty, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1);
            }
         }

         return numFound;
      }

      public static List<HandheldUpDownItem> GetInitialLevelPercentageItems()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 100 down to 1, equal to the percentage shown.
         for (int i = 100; i >= 1; i--)
         {
            list.Add(new HandheldUpDownItem((short)i, i + "%"));
         }
         return list;
      }

      /// <summary>
      /// Appends to the control's existing Items without clearing them. It offers every ID from
      /// maxNodes (253) down to 1 that no project node uses, plus currentNodeSelected even if that
      /// ID is taken (-1 means none). It selects currentNodeSelected's entry when it was added,
      /// otherwise the last (lowest) entry. Example with used IDs {3, 1} and current 3: items 253
      /// to 4, then 3, then 2; index 250 is selected.
      /// </summary>
      public static void availableNodeIdsList(DomainUpDown domainUpDownNodeIds, short currentNodeSelected)
      {
         // sort first to subnet then by node id
         List<ILumaCanDevice> nodes = Project.GetProjectNodes();
         nodes = nodes.OrderBy(ILumaCanDevice => ILumaCanDevice.Subnet).ThenBy(ILumaCanDevice => ILumaCanDevice.NodeId).ToList();
         
         // Get rid of duplicate node IDs
         List<ILumaCanDevice> dupeFreeNodes = new List<ILumaCanDevice>();
         ILumaCanDevice prevNode = null;
         foreach(ILumaCanDevice lum in nodes)
         {
            if(prevNode != null)
            {
               // After the sort, equal (Subnet, NodeId) pairs sit next to each other, so comparing
               // with the previous node drops repeats.
               if(lum.Subnet != prevNode.Subnet || lum.NodeId != prevNode.NodeId)
               {
                  dupeFreeNodes.Add(lum);
               }
            }
            else
            {
               dupeFreeNodes.Add(lum);
            }
            
            prevNode = lum;
         }

         // convert remaining nodes to a list of int for the next step
         List<int> nodeIdSorted = new List<int>();
         foreach (ILumaCanDevice idx in dupeFreeNodes)
         {
            nodeIdSorted.Add((int)idx.NodeId);
         }
         // sort node ids descending
         nodeIdSorted.Sort((x,y) => y.CompareTo(x));
         // Distinct keeps the first occurrence of each value in order, so the list stays
         // descending. An ID used on any subnet counts as taken.
         nodeIdSorted = nodeIdSorted.Distinct().ToList();

         List<HandheldUpDownItem> items = new List<HandheldUpDownItem>(); //making available nodeIds 
         //filling all available node ids 
         for (int index = maxNodes; index >= 1; index--)
         {
            items.Add(new HandheldUpDownItem((short)index,index.ToString()));
         }

         int currentNodeIndex = -1;
         if (nodeIdSorted.Count > 0)  //iterate through node ids in project and only add in available node ids 
         {
            int sortedIdIndex = 0;
            foreach (HandheldUpDownItem item in items)
            {
               // Both lists descend, so one pass suffices: the used-ID pointer moves only on a
               // match. This depends on every used ID lying within 1 to maxNodes.
               if ((sortedIdIndex >= nodeIdSorted.Count) || (item.ShortKey != nodeIdSorted[sortedIdIndex]))
               {
                  domainUpDownNodeIds.Items.Add(item);
               }
               else
               {
                  // A taken ID is let back in only when it is the node being edited, so its
                  // current value stays selectable.
                  if (currentNodeSelected != -1 && currentNodeSelected == item.ShortKey)
                  {
                     domainUpDownNodeIds.Items.Add(item);
                     currentNodeIndex = domainUpDownNodeIds.Items.Count - 1;
                  }
                  sortedIdIndex += 1;
               }                    
            }
         }
         else //if project doesnt have any nodes, add all node ids 
         {
            foreach (HandheldUpDownItem item in items)
            {
               domainUpDownNodeIds.Items.Add(item);
            }
         }
         if (currentNodeIndex == -1)
         {
            domainUpDownNodeIds.SelectedIndex = domainUpDownNodeIds.Items.Count - 1; //set so displaying the lowest value in the list  
         }
         else
         {
            domainUpDownNodeIds.SelectedIndex = currentNodeIndex;
         }

      }

      /// <summary>
      /// Counts IDs from 1 to maxNodes that no project node uses on any subnet; with no nodes it is
      /// maxNodes itself. Example: used IDs {5, 5, 9} collapse to {9, 5}, giving 253 - 2 = 251.
      /// </summary>
      public static int availableNodeIdsCount()
      {
         int count = 0;
         List<ILumaCanDevice> nodes = Project.GetProjectNodes();
         
         if (nodes.Count == 0)
         {
            count = maxNodes;
         }
         else
         {
            // convert nodes to a list of int for the next step
            List<int> nodeIdSorted = new List<int>();
            foreach (ILumaCanDevice idx in nodes)
            {
               nodeIdSorted.Add((int)idx.NodeId);
            }
            // sort node ids descending
            nodeIdSorted.Sort((x, y) => y.CompareTo(x));
            // Distinct here also folds nodes that share an ID on different subnets, so each used
            // ID is subtracted once.
            nodeIdSorted = nodeIdSorted.Distinct().ToList();

            List<int> items = new List<int>(); //making available nodeIds 
            //filling all available node ids 
            for (int index = maxNodes; index >= 1; index--)
            {
               items.Add(index);
            }

            // count remaining nodes after removing ones used in project
            int sortedIdIndex = 0;
            foreach(int item in items)
            {
               // Same lockstep walk as in availableNodeIdsList; with no used IDs left, every
               // remaining candidate counts.
               if ((sortedIdIndex >= nodeIdSorted.Count) || (item != nodeIdSorted[sortedIdIndex]))
               {
                  count += 1;
               }
               else
               {
                  sortedIdIndex += 1;
               }
            }
         }

         return count;
      }
     
      /// <summary>
      /// Versions other than 2 and 3 get an empty list.
      /// </summary>
      public static List<HandheldUpDownItem> GetSwitchButtonDelays(short ProjectLumicanVersion) 
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         if (ProjectLumicanVersion == 2)
         {
            // For version 2 the key is twice the minutes shown: 127 minutes is key 254, and 10
            // minutes is key 20.
            for (int i = 127; i >= 1; i--)
            {
               string text = i+" "+CommonResources.MinutesAbbreviation;
               list.Add(new HandheldUpDownItem((short)(i*2), text));
            }
         }
         else if (ProjectLumicanVersion == 3)
         {
            // For version 3 the key equals the minutes shown, 254 down to 1.
            for (int i = 254; i >= 1; i--)
            {
               string text = i + " " + CommonResources.MinutesAbbreviation;
               list.Add(new HandheldUpDownItem((short)i, text));
            }
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetDelays()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         for (int i = 254; i >= 0; i--)
         {
            // Each key step is half a minute. Key 7 gives 7/2 = 3 and (7%2)*5 = 5, so "3.5". Key 0
            // gives "0.0". The dot is a literal, not the culture's separator.
            string text = (i/2) + "." + ((i%2) * 5) + " " + CommonResources.MinutesAbbreviation;
            list.Add(new HandheldUpDownItem((short)i, text));
         }
         return list;
      }

      public static List<HandheldUpDownItem> GetOccDelays()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 7 down to 0 with resource labels of the same number.
         list.Add(new HandheldUpDownItem((short)7, CommonResources.OccSensorDelayValue7));
         list.Add(new HandheldUpDownItem((short)6, CommonResources.OccSensorDelayValue6));
         list.Add(new HandheldUpDownItem((short)5, CommonResources.OccSensorDelayValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.OccSensorDelayValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.OccSensorDelayValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.OccSensorDelayValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.OccSensorDelayValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.OccSensorDelayValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetPCDelays()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 5 down to 0 with resource labels of the same number.
         list.Add(new HandheldUpDownItem((short)5, CommonResources.PhotocellDelayValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.PhotocellDelayValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.PhotocellDelayValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.PhotocellDelayValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.PhotocellDelayValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.PhotocellDelayValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetBTMBlinkWarnTimes()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 6 down to 0; the Luma2 variant below offers only 3 down to 0 with the same labels.
         list.Add(new HandheldUpDownItem((short)6, CommonResources.BlinkTimeValue6));
         list.Add(new HandheldUpDownItem((short)5, CommonResources.BlinkTimeValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.BlinkTimeValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.BlinkTimeValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.BlinkTimeValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.BlinkTimeValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.BlinkTimeValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetBTMBlinkWarnTimesLuma2()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         list.Add(new HandheldUpDownItem((short)3, CommonResources.BlinkTimeValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.BlinkTimeValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.BlinkTimeValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.BlinkTimeValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetBTMBlinkWarnDelays()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // Keys 14 down to 0; the Luma2 variant below offers only 9 down to 0 with the same
         // labels.
         list.Add(new HandheldUpDownItem((short)14, CommonResources.BlinkDelayValue14));
         list.Add(new HandheldUpDownItem((short)13, CommonResources.BlinkDelayValue13));
         list.Add(new HandheldUpDownItem((short)12, CommonResources.BlinkDelayValue12));
         list.Add(new HandheldUpDownItem((short)11, CommonResources.BlinkDelayValue11));
         list.Add(new HandheldUpDownItem((short)10, CommonResources.BlinkDelayValue10));
         list.Add(new HandheldUpDownItem((short)9, CommonResources.BlinkDelayValue9));
         list.Add(new HandheldUpDownItem((short)8, CommonResources.BlinkDelayValue8));
         list.Add(new HandheldUpDownItem((short)7, CommonResources.BlinkDelayValue7));
         list.Add(new HandheldUpDownItem((short)6, CommonResources.BlinkDelayValue6));
         list.Add(new HandheldUpDownItem((short)5, CommonResources.BlinkDelayValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.BlinkDelayValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.BlinkDelayValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.BlinkDelayValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.BlinkDelayValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.BlinkDelayValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetBTMBlinkWarnDelaysLuma2()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         list.Add(new HandheldUpDownItem((short)9, CommonResources.BlinkDelayValue9));
         list.Add(new HandheldUpDownItem((short)8, CommonResources.BlinkDelayValue8));
         list.Add(new HandheldUpDownItem((short)7, CommonResources.BlinkDelayValue7));
         list.Add(new HandheldUpDownItem((short)6, CommonResources.BlinkDelayValue6));
         list.Add(new HandheldUpDownItem((short)5, CommonResources.BlinkDelayValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.BlinkDelayValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.BlinkDelayValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.BlinkDelayValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.BlinkDelayValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.BlinkDelayValue0));
         return list;
      }

      public static List<HandheldUpDownItem> GetSwitchDelays()
      {
         List<HandheldUpDownItem> list = new List<HandheldUpDownItem>();
         // "Infinite" carries key 14 and comes first, so keys 8 to 13 are never offered. The other
         // keys run 7 down to 0.
         list.Add(new HandheldUpDownItem((short)14, "Infinite"));
         list.Add(new HandheldUpDownItem((short)7, CommonResources.SwitchDelayValue7));
         list.Add(new HandheldUpDownItem((short)6, CommonResources.SwitchDelayValue6));
         list.Add(new HandheldUpDownItem((short)5, CommonResources.SwitchDelayValue5));
         list.Add(new HandheldUpDownItem((short)4, CommonResources.SwitchDelayValue4));
         list.Add(new HandheldUpDownItem((short)3, CommonResources.SwitchDelayValue3));
         list.Add(new HandheldUpDownItem((short)2, CommonResources.SwitchDelayValue2));
         list.Add(new HandheldUpDownItem((short)1, CommonResources.SwitchDelayValue1));
         list.Add(new HandheldUpDownItem((short)0, CommonResources.SwitchDelayValue0));
         return list;
      }

      //making available nodeIds 
      private static int maxNodes = 253;
   }
}
