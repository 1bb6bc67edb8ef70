/*
 * Gathers static helpers that need no device communication: salted SHA-1 password hashing and
 * checking, a duplicate address check across configured hardware, and lookups that turn relay type
 * numbers and device types into resource strings. ComputeHash and VerifyHash share one layout, a
 * 20-byte SHA-1 digest followed by the salt, encoded as base64. VerifyHash reads the salt back out
 * of that layout and calls ComputeHash again. DuplicateNodeCheck collects every relay panel, AI
 * board and digital switch as a NetworkInventoryDevice and passes them to getDuplicateNodes, then
 * reports each clashing Subnet:NodeId pair in an error dialog. GetAllRelayTypes and
 * PopulateAllRelayTypes build two-column tables from GetRelayTypeDescription.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Security.Cryptography;
using System.Data;
using System.Windows.Forms;
using PCconfigToolApp.UI.StringResources;
using PCconfigToolApp.Entities;
using System.Linq;


namespace PCconfigToolApp
{
    public static class ConfigurationMgrNoComm
    {
        #region Variables
        /// <summary>
        /// Capacity limits exposed as public constants; none of the methods in this class read
        /// them.
        /// </summary>
        public const Int16 MaxAreas = 2048;
        public const byte MaxAreaRelays = 32;
        public const byte MaxAreaDevices = 16;
        public const byte MaxDeviceRelays = 8;
        public const byte MaxDeviceGroups = 1;
        // This gets set before going into the progress bar dialog
        public static Area CurrentArea { get; set; }
        /// <summary>
        /// Public static flags shared by every caller in the process; this class only declares
        /// them, and callers set and clear them around long-running work.
        /// </summary>
        public static bool isCreateProcessing = false;
        public static bool isNetworkInventoryProcessing = false;
        // Flag to avoid concurrent imports
        public static bool isImportProcessing = false;
        // Flag to avoid concurrent exports
        public static bool isExportProcessing = false;
        #endregion

        #region External Methods

        /// <summary>
        /// Returns base64(SHA1(UTF-8 plainText + salt) + salt), so the salt travels with the
        /// digest. When saltBytes is null a fresh salt is made; when it is non-null it is used as
        /// given, and an empty array gives an unsalted digest. Example: a 5-byte salt gives 20 + 5
        /// = 25 bytes, which encode to 36 base64 characters.
        /// </summary>
        public static string ComputeHash(string plainText, byte[] saltBytes)
        {
            // If salt is not specified, generate it on the fly.

            //salt size must be in the range of 4 to 8 bytes
            int minSaltSize = 4;
            // Random.Next excludes its upper bound, so with these values a generated salt is 4, 5,
            // 6 or 7 bytes long.
            int maxSaltSize = 8;

            //Generates a random salt value of the specified range
            if (saltBytes == null)
            {
                // Random only picks the salt length; the salt bytes themselves come from the
                // cryptographic generator below.
                Random rand = new Random();
                int saltSize = rand.Next(minSaltSize, maxSaltSize);
                saltBytes = new byte[saltSize];

                // Initialize a random number generator.
                RNGCryptoServiceProvider rng = new RNGCryptoServiceProvider();

                // Fill the salt with cryptographically strong byte values.
                rng.GetNonZeroBytes(saltBytes);
            }

            // Convert plain text into a byte array.
            byte[] plainTextBytes = Encoding.UTF8.GetBytes(plainText);

            // Allocate array, which will hold plain text and salt.
            byte[] plainTextWithSaltBytes = new byte[plainTextBytes.Length + saltBytes.Length];

            // Copy plain text bytes into resulting array.
            for (int i = 0; i < plainTextBytes.Length; i++)
                plainTextWithSaltBytes[i] = plainTextBytes[i];

            // Append salt bytes to the resulting array.
            for (int i = 0; i < saltBytes.Length; i++)
                plainTextWithSaltBytes[plainTextBytes.Length + i] = saltBytes[i];

            // SHA-1 always yields a 20-byte digest, and VerifyHash relies on that fixed length to
            // find where the salt starts.
            SHA1Managed sha1Managed = new SHA1Managed();
            byte[] hash = sha1Managed.ComputeHash(plainTextWithSaltBytes);

            // Create array which will hold hash and original salt bytes.
            byte[] hashWithSaltBytes = new byte[hash.Length + saltBytes.Length];

            // Copy hash bytes into resulting array.
            for (int i = 0; i < hash.Length; i++)
                hashWithSaltBytes[i] = hash[i];

            // Append salt bytes to the result.
            for (int i = 0; i < saltBytes.Length; i++)
                hashWithSaltBytes[hash.Length + i] = saltBytes[i];

            // Convert result into a base64-encoded string.
            string hashValue = Convert.ToBase64String(hashWithSaltBytes);

            // Return the result.
            return hashValue;
        }

        /// <summary>
        /// Builds one list of every configured node across three hardware collections, finds the
        /// addresses used by more than one node, and shows them in one error dialog. Nothing is
        /// returned or changed. If there are no duplicates, no dialog appears.
        /// </summary>
        public static void DuplicateNodeCheck()
        {
            
            // All nodes are marked PreviouslyDetected = false, so getDuplicateNodes reports every
            // member of each clashing address group, not just the new ones.
            System.Collections.Generic.List<NetworkInventoryDevice> allNodes = new System.Collections.Generic.List<NetworkInventoryDevice>();

            System.Collections.Generic.List<RelayPanel> relayPanels = RelayPanel.GetAllRelayPanels();

            foreach (RelayPanel rp in relayPanels)
            {
                // The Type codes 1, 6 and 3 only tag each entry with its source collection; the
                // duplicate test compares Subnet and NodeId alone, so nodes of different kinds
                // still clash when they share an address.
                allNodes.Add(new NetworkInventoryDevice { Subnet = rp.Subnet, NodeId = rp.NodeId, Type = 1, PreviouslyDetected=false});
            }

            System.Collections.Generic.List<AIBoard> AIBoards = AIBoard.GetAllAIBoards();

            foreach (AIBoard ai in AIBoards)
            {
                allNodes.Add(new NetworkInventoryDevice { Subnet = ai.Subnet, NodeId = ai.NodeId, Type = 6, PreviouslyDetected = false });
            }

            System.Collections.Generic.List<DigitalSwitch> DigitalSwitches = DigitalSwitch.GetAllDigitalSwitches();

            foreach (DigitalSwitch digitalSwitch in DigitalSwitches)
            {
                allNodes.Add(new NetworkInventoryDevice { Subnet = digitalSwitch.Subnet, NodeId = digitalSwitch.NodeId, Type = 3, PreviouslyDetected = false });
            }
            
            //find duplicate nodes
            System.Collections.Generic.List<NetworkInventoryDevice> duplicateNodes = getDuplicateNodes(allNodes);

            //keep one entry per duplicated address
            System.Collections.Generic.List<NetworkInventoryDevice> duplicateNodesWired = new System.Collections.Generic.List<NetworkInventoryDevice>();

            // getDuplicateNodes returns entries sorted by Subnet then NodeId, so members of one
            // address are adjacent. Comparing each entry with the one before keeps the first of
            // each run. Example: 1:5, 1:5, 2:7, 2:7 reduces to 1:5, 2:7.
            NetworkInventoryDevice previousNode = null;
            foreach (NetworkInventoryDevice node in duplicateNodes)
            {
                if (previousNode != null)
                {
                    if (node.Subnet != previousNode.Subnet || node.NodeId != previousNode.NodeId)
                    {
                        duplicateNodesWired.Add(node);
                    }
                }
                else
                {
                    duplicateNodesWired.Add(node);
                }

                previousNode = node;
            }

            if (duplicateNodesWired.Count > 0)
            {
                // Joins the kept addresses as "Subnet:NodeId" separated by commas. Example:
                // "Duplicate nodes 1:5, 2:7 detected."
                string dupWarning = duplicateNodesWired[0].Subnet + ":" + duplicateNodesWired[0].NodeId;
                for (int i = 1; i < duplicateNodesWired.Count; i++)
                {
                    dupWarning = dupWarning + ", " + duplicateNodesWired[i].Subnet + ":" + duplicateNodesWired[i].NodeId;
                }

                dupWarning = "Duplicate nodes " + dupWarning + " detected.";
                System.Windows.Forms.MessageBox.Show(dupWarning, System.String.Empty, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, System.Windows.Forms.MessageBoxDefaultButton.Button1);
            }

        }

        /// <summary>
        /// Compares a hash of the specified plain text value to a given hash
        /// value. Plain text is hashed with the same salt value as the original
        /// hash.
        /// </summary>
        /// <param name="plainText">
        /// Plain text to be verified against the specified hash. The function
        /// does not check whether this parameter is null.
        /// </param>
        /// <param name="hashValue">
        /// Base64-encoded hash value produced by ComputeHash function. This value
        /// includes the original salt value.
        /// </param>
        ///
        /// <returns>
        /// If computed hash mathes the specified hash the function the return
        /// value is true; otherwise, the function returns false.
        /// </returns>
        public static bool VerifyHash(string plainText, string hashValue)
        {
            // Convert.FromBase64String throws a FormatException for text that is not valid base64;
            // that exception is not caught here.
            bool verify = true;

            // Convert base64-encoded hash value into a byte array.
            byte[] hashWithSaltBytes = Convert.FromBase64String(hashValue);

            // We must know size of hash (without salt).
            // SHA1 hashes are 20 bytes long.
            int hashSizeInBits = 20;

            // Make sure that the specified hash value is long enough.
            if (hashWithSaltBytes.Length < hashSizeInBits)
            {
                // A value shorter than 20 bytes cannot hold a full SHA-1 digest, so it fails
                // without hashing anything.
                verify = false;
                return verify;
            }

            // Allocate array to hold original salt bytes retrieved from hash.
            byte[] saltBytes = new byte[hashWithSaltBytes.Length - hashSizeInBits];

            // Copy salt from the end of the hash to the new array.
            for (int i = 0; i < saltBytes.Length; i++)
                saltBytes[i] = hashWithSaltBytes[hashSizeInBits + i];

            // Compute a new hash string.
            string expectedHashString = ComputeHash(plainText, saltBytes);

            // If the computed hash matches the specified hash,
            // the plain text value must be correct.
            verify = (hashValue == expectedHashString);
            // The check hashes plainText again with the salt taken from bytes 20 onward and
            // compares the two base64 strings exactly. A stored value of exactly 20 bytes gives an
            // empty salt, which matches an unsalted ComputeHash result.
            return verify;
        }

        /// <summary>
        /// Maps a relay type number to its resource string. Only 0 to 24, 31, 33, 36 and 255 are
        /// known. Any other number returns the literal "Relay Type Not Found", which both table
        /// builders below filter out by that exact text.
        /// </summary>
        public static string GetRelayTypeDescription(int relayTypeId)
        { 
            
            string relayTypeDescription = System.String.Empty;

            switch (relayTypeId)
            {
                case 0:
                    relayTypeDescription = ConfigResources.RelayType0;
                    break;
                case 1:
                    relayTypeDescription = ConfigResources.RelayType01;
                    break;
                case 2:
                    relayTypeDescription = ConfigResources.RelayType02;
                    break;
                case 3:
                    relayTypeDescription = ConfigResources.RelayType03;
                    break;
                case 4:
                    relayTypeDescription = ConfigResources.RelayType04;
                    break;
                case 5:
                    relayTypeDescription = ConfigResources.RelayType05;
                    break;
                case 6:
                    relayTypeDescription = ConfigResources.RelayType06;
                    break;
                case 7:
                    relayTypeDescription = ConfigResources.RelayType07;
                    break;
                case 8:
                    relayTypeDescription = ConfigResources.RelayType08;
                    break;
                case 9:
                    relayTypeDescription = ConfigResources.RelayType09;
                    break;
                case 10:
                    relayTypeDescription = ConfigResources.RelayType10;
                    break;
                case 11:
                    relayTypeDescription = ConfigResources.RelayType11;
                    break;
                case 12:
                    relayTypeDescription = ConfigResources.RelayType12;
                    break;
                case 13:
                    relayTypeDescription = ConfigResources.RelayType13;
                    break;
                case 14:
                    relayTypeDescription = ConfigResources.RelayType14;
                    break;
                case 15:
                    relayTypeDescription = ConfigResources.RelayType15;
                    break;
                case 16:
                    relayTypeDescription = ConfigResources.RelayType16;
                    break;
                case 17:
                    relayTypeDescription = ConfigResources.RelayType17;
                    break;
                case 18:
                    relayTypeDescription = ConfigResources.RelayType18;
                    break;
                case 19:
                    relayTypeDescription = ConfigResources.RelayType19;
                    break;
                case 20:
                    relayTypeDescription = ConfigResources.RelayType20;
                    break;
                case 21:
                    relayTypeDescription = ConfigResources.RelayType21;
                    break;
                case 22:
                    relayTypeDescription = ConfigResources.RelayType22;
                    break;
                case 23:
                    relayTypeDescription = ConfigResources.RelayType23;
                    break;
                case 24:
                    relayTypeDescription = ConfigResources.RelayType24;
                    break;
                case 31:
                    relayTypeDescription = ConfigResources.RelayType31;
                    break;
                case 33:
                    relayTypeDescription = ConfigResources.RelayType33;
                    break;
                case 36:
                    relayTypeDescription = ConfigResources.RelayType36;
                    break;
                case 255:
                    relayTypeDescription = ConfigResources.RelayType255;
                    break;
                default:
                    relayTypeDescription = "Relay Type Not Found";
                    break;
            }//switch

            return relayTypeDescription;
        }
        /// <summary>
        /// Returns one row per known relay type, holding its description text and its number.
        /// </summary>
        public static System.Data.DataTable GetAllRelayTypes()
        {
            System.Data.DataTable dt = new System.Data.DataTable();

            dt.Columns.Add("Text");
            dt.Columns.Add("Numeric");

            // The loop stops at 254, so type 255 never appears in this table even though
            // GetRelayTypeDescription knows it.
            for(int i = 0; i < 255; i++)
            {
                System.Data.DataRow row = dt.NewRow();
                row["Text"] = GetRelayTypeDescription((byte)i);
                row["Numeric"] = (System.Int32)i;

                // Skips unknown numbers and any type whose resource text, after trimming, is
                // "UNDEFINED". Both columns are created as string columns, so Numeric holds the
                // number as text.
                if (row["Text"].ToString().Trim() != "Relay Type Not Found" && row["Text"].ToString().Trim() != "UNDEFINED")
                {
                    dt.Rows.Add(row);
                }
            }

            // The sort applies only to DefaultView; dt.Rows stays in numeric order, so consumers
            // see alphabetical order only when bound to or reading the view.
            dt.DefaultView.Sort = "Text asc";

            return dt;
        }
        /// <summary>
        /// Same as GetAllRelayTypes, but also drops any type whose description matches a row
        /// already added, so the first, lowest number wins. Example: if types 7 and 20 share one
        /// text, only 7 is listed.
        /// </summary>
        public static System.Data.DataTable PopulateAllRelayTypes()
        {
           System.Data.DataTable dt = new System.Data.DataTable();

            dt.Columns.Add("Text");
            dt.Columns.Add("Numeric");

            for(int i = 0; i < 255; i++)
            {
                string description = GetRelayTypeDescription((byte)i);

                bool duplicate = false;
                // Linear scan of every row added so far, giving quadratic work over at most 255
                // candidates. Filtered-out texts never enter dt, so they are never treated as
                // duplicates.
                foreach(System.Data.DataRow checkRow in dt.Rows)
                {
                    // The cell holds the description string, and object.Equals dispatches to
                    // string equality, so this is an exact, case-sensitive text match.
                    if (checkRow["Text"].Equals(description))
                    {
                        duplicate = true;
                    }
                }
                if (!duplicate)
                {
                    System.Data.DataRow row = dt.NewRow();
                    row["Text"] = description;
                    row["Numeric"] = (System.Int32)i;
                    if(row["Text"].ToString().Trim() != "Relay Type Not Found" && row["Text"].ToString().Trim() != "UNDEFINED")
                    {
                        dt.Rows.Add(row);
                    }
                   
                }
            }
            dt.DefaultView.Sort = "Text asc";

            return dt;
        }

        /// <summary>
        /// Returns the resource string for each named DeviceType, tested in turn. Any value not
        /// listed, including values added to the enum later, falls through to
        /// ConfigResources.Undefined.
        /// </summary>
        public static string GetDeviceTypeDescription(DeviceType type)
        {

            if (type == DeviceType.OccupancySensor)
            {

                return ConfigResources.OccupancySensor;
                
            }
            else if (type == DeviceType.ClosedLoopPhotocell)
            {
                return ConfigResources.ClosedLoopPhotocell;
                
            }
            else if (type == DeviceType.OpenLoopPhotocell)
            {
                return ConfigResources.OpenLoopPhotocell;
                
            }
            else if (type == DeviceType.TriggerPointPhotocell)
            {
                return ConfigResources.TriggerPointPhotocell;
                
            }
            else if (type == DeviceType.MomentaryContactLVSwitchButton)
            {
                return ConfigResources.MomentaryContactLVSwitchButton;
             
            }
            else if (type == DeviceType.MaintainedLVSwitchButton)
            {
                return ConfigResources.MaintainedLVSwitchButton;
                
            }
            else if (type == DeviceType.OnOffLVSwitchButton)
            {
                return ConfigResources.OnOffLVSwitchButton;
                
            }
            else if (type == DeviceType.OnOnlyLVSwitchButton)
            {
                return ConfigResources.OnOnlyLVSwitchButton;
         
            }
            else if (type == DeviceType.OffOnlyLVSwitchButton)
            {
                return ConfigResources.OffOnlyLVSwitchButton;
                
            }
            else if (type == DeviceType.BrightenLVSwitchButton)
            {
                return ConfigResources.BrightenLVSwitchButton;
                
            }
            else if (type == DeviceType.DimLVSwitchButton)
            {
                return ConfigResources.DimLVSwitchButton;
                
            }
            else if (type == DeviceType.MomentaryDSButton)
            {
                return ConfigResources.MomentaryDSButton;
                
            }
            else if (type == DeviceType.OnOnlyDSButton)
            {
                return ConfigResources.OnOnlyDSButton;
                
            }
            else if (type == DeviceType.OffOnlyDSButton)
            {
                return ConfigResources.OffOnlyDSButton;
                
            }
            else if (type == DeviceType.BrightenDSButton)
            {
                return ConfigResources.BrightenDSButton;
                
            }
            else if (type == DeviceType.DimDSButton)
            {
                return ConfigResources.DimDSButton;
                
            }
            else if (type == DeviceType.KeySwitchButton)
            {
                return ConfigResources.KeySwitchButton;
                
            }
            else if (type == DeviceType.LoadShedTrigger)
            {
                return ConfigResources.LoadShedTrigger;
                
            }
            else
  
            {
                return ConfigResources.Undefined;
            }

        }//function
        #endregion

        #region Internal Methods

        /// <summary>
        /// Returns every node that shares its Subnet and NodeId with at least one other node,
        /// leaving out entries with PreviouslyDetected set. The result is sorted by Subnet, NodeId,
        /// then PreviouslyDetected. Reassigning the parameter with ToList makes a new list, so the
        /// caller's list is not reordered.
        /// </summary>
        public static List<NetworkInventoryDevice> getDuplicateNodes(List<NetworkInventoryDevice> allNodes)
        {
            List<NetworkInventoryDevice> duplicateNodes = new List<NetworkInventoryDevice>();

            // false sorts before true, so within one address the undetected entries come first,
            // followed by the previously detected ones.
            allNodes = allNodes.OrderBy(NetworkInventoryDevice => NetworkInventoryDevice.Subnet).ThenBy(NetworkInventoryDevice => NetworkInventoryDevice.NodeId).ThenBy(NetworkInventoryDevice => NetworkInventoryDevice.PreviouslyDetected).ToList();

            // Counts how many entries in a row share the current address, and is reset to 1 when a
            // new address starts.
            Int16 lastSeenCount = 0;
            NetworkInventoryDevice lastSeenDevice = null;
            foreach (NetworkInventoryDevice current in allNodes)
            {
                if (lastSeenDevice != null)
                {
                    if (current.Subnet == lastSeenDevice.Subnet && current.NodeId == lastSeenDevice.NodeId)
                    {
                        lastSeenCount++;
                        // At the second match the first entry of the run is added once, unless it
                        // was previously detected; from then on only the current entry is added.
                        // Example: three undetected nodes at 0:5 give count 2, which adds the
                        // first and second, and count 3, which adds the third.
                        if (lastSeenCount == 2 && !lastSeenDevice.PreviouslyDetected)
                        {
                            duplicateNodes.Add(lastSeenDevice);
                        }
                        // A previously detected node still counts toward the run but is never
                        // reported, so a lone new node that clashes with one previously detected
                        // node is the only entry returned for that address.
                        if (!current.PreviouslyDetected)
                        {
                            duplicateNodes.Add(current);
                        }
                    }
                    else
                    {
                        lastSeenCount = 1;
                    }
                }
                else
                {
                    lastSeenCount = 1;
                }
               
                lastSeenDevice = current;

            }
           
            return duplicateNodes;
        }

        #endregion

        #region Generic Common excatped from various classes

        #region LumaCAN Message accesss thru LumaCAN object

        /// <summary>
        /// Always returns the NoResponseFromSystem resource text; nothing is queried.
        /// </summary>
        public static string GetLumaCanErrorMessage()
        {
            string s = String.Empty;
            
                s = CommonResources.NoResponseFromSystem;

            return s;
        }

        #endregion

        // copy cons translations for device types in English only
        public static string[] EnglishDeviceTypeDesc = new string[] { "", "OS ", "OL Photo ", "CL Photo ", "TP Photo ",
                                                            "MCont LV ", "Maint LV ", "OnOff LV ", "On LV ", "Bright LV ", "Dim LV ", "Off LV ",
                                                            "Moment DS ", "On at Target ", "Bright DS ", "Dim DS ", "Off DS ", "Key SW ",
                                                            "LS Trigger " };

        #endregion
    }
}
