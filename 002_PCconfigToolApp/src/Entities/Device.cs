using System;
using System.Linq;
using System.Collections.Generic;
using System.Data.SqlServerCe;
using PrinoNo;
using PCconfigToolApp.DataAccess;

namespace PCconfigToolApp.Entities
{
    public abstract class Device
    {
        //=============================================================================
        // gets or sets id of device
        //=============================================================================
        public virtual int Id { get; set; }

        //=============================================================================
        // gets or sets description of device
        //=============================================================================
        public virtual string Description { get; set; }

        //=============================================================================
        // gets or sets subnet of device
        //=============================================================================
        public virtual byte Subnet { get; set; }

        //=============================================================================
        // gets or sets node id of device
        //=============================================================================
        public virtual byte NodeId { get; set; }

        //=============================================================================
        // gets or sets port of device
        //=============================================================================
        public virtual byte Port { get; set; }

        //=============================================================================
        // gets or sets number of device
        //=============================================================================
        public virtual byte? Number { get; set; }

        //=============================================================================
        // gets or sets type of device
        //=============================================================================
        public virtual DeviceType Type { get; set; }

        //=============================================================================
        // gets or sets device type description
        //=============================================================================
        public virtual string TypeDescription { get; set; }

        //=============================================================================
        // gets or sets user defined id (null if none defined)
        //=============================================================================
        public virtual short? UserDefinedId { get; set; }

        //=============================================================================
        // gets the dimming relays of the device (null if no relays)
        //=============================================================================
        public List<Relay> DimmingRelays
        {
            get
            {
                // Returns a new list on each call. The list is null rather than empty when the
                // device has no relay collection.
                return Relays == null ? null : Relays.Values.Where(relay => Relay.IsDimmingRelayType(relay)).ToList();
            }
        }

        //=============================================================================
        // gets the non-dimming relays of the device (null if no relays)
        //=============================================================================
        public List<Relay> NonDimmingRelays
        {
            get
            {
                return Relays == null ? null : Relays.Values.Where(relay => !Relay.IsDimmingRelayType(relay)).ToList();
            }
        }

        //=============================================================================
        // gets the dimming groups of the device (null if no groups)
        //=============================================================================
        public List<Group> DimmingGroups
        {
            get
            {
                // Groups are split by their IsDimmingGroup flag. As with relays, the list is null
                // when there is no group collection.
                return Groups == null ? null : Groups.Values.Where(grp => grp.IsDimmingGroup).ToList();
            }
        }

        //=============================================================================
        // gets the non-dimming groups of the device (null if no groups)
        //=============================================================================
        public List<Group> NonDimmingGroups
        {
            get
            {
                return Groups == null ? null : Groups.Values.Where(grp => !grp.IsDimmingGroup).ToList();
            }
        }

        //=============================================================================
        // gets relays for the device
        //=============================================================================
        public abstract SortedList<string, Relay> Relays { get; }

        //=============================================================================
        // gets DRC relays for the device
        //=============================================================================
        public abstract SortedList<string, DRCRelay> DRCRelays { get; }

        //=============================================================================
        // gets groups for the device
        //=============================================================================
        public abstract SortedList<string, Group> Groups { get; }

        //=============================================================================
        // adds a relay to the device locally
        //=============================================================================
        public abstract void AssignRelayLocal(Relay relayToAssign);

        //=============================================================================
        // removes a relay from the device locally
        //=============================================================================
        public abstract void UnassignRelayLocal(Relay relayToUnassign);

        //=============================================================================
        // adds a drc relay to the device locally
        //=============================================================================
        public abstract void AssignDRCRelayLocal(DRCRelay drcRelayToAssign);

        //=============================================================================
        // removes a drc relay from the device locally
        //=============================================================================
        public abstract void UnassignDRCRelayLocal(DRCRelay drcRelayToUnassign);

        //=============================================================================
        // adds a group to the device locally
        //=============================================================================
        public abstract void AssignGroupLocal(Group groupToAssign);

        //=============================================================================
        // removes a group from the device locally
        //=============================================================================
        public abstract void UnassignGroupLocal(Group groupToUnassign);

        //=============================================================================
        // string to be used when assigning the device to an area
        //=============================================================================
        public string deviceArea = string.Empty;

        //=============================================================================
        // returns an area for the device if one is found, null otherwise
        //=============================================================================
        public Area GetArea(short deviceId, string typeString)
        {
            // Only the first row read is used. If several areas match, which one is returned
            // depends on the row order the query returns.
            Area foundArea = null;

            // set up the parameters
            List<SqlCeParameter> parameters = new List<SqlCeParameter>
            {
                new SqlCeParameter("@DeviceId", deviceId)
            };

            // set up one parameter per device type
            List<string> typeParameterNames = new List<string>();
            // The type string is split on commas, and surrounding spaces and single quotes are
            // removed from each item. A null string is treated as empty.
            foreach (string typeValue in (typeString ?? string.Empty).Split(','))
            {
                // An input of "'3', 'A'" gives the parameters @DeviceType0 = 3 (an int) and
                // @DeviceType1 = "A" (a string).
                string trimmedValue = typeValue.Trim().Trim('\'');
                // Empty items, such as those from ",," or an empty input, are skipped. They add no
                // parameter.
                if (trimmedValue.Length == 0)
                {
                    continue;
                }
                // Parameter names are numbered by the count of names added so far, so the names
                // stay unique and in order even when items are skipped.
                string parameterName = "@DeviceType" + typeParameterNames.Count;
                typeParameterNames.Add(parameterName);
                int numericValue;
                // Values that parse as integers are bound as int, and all other values as strings.
                parameters.Add(int.TryParse(trimmedValue, out numericValue) ? new SqlCeParameter(parameterName, numericValue) : new SqlCeParameter(parameterName, trimmedValue));
            }

            // set up the query string
            string queryString = @"SELECT a.AreaId, a.AreaDescription 
                           From AreaDevices ad, Area a
                           Where ad.areaid = a.areaid
                             and ad.DeviceId = @DeviceId
                             and ad.DeviceType IN (" + (typeParameterNames.Count > 0 ? string.Join(", ", typeParameterNames) : "NULL") + ")";

            // get query reader
            using (SqlCeDataReader areaReader = DBMgr.GetQueryReader(queryString, parameters))
            {
                // read a row
                if (areaReader.Read())
                {
                    // assign an area
                    foundArea = new Area() 
                    {
                        Id = (short)areaReader["AreaId"],
                        Description = (areaReader["AreaDescription"] == DBNull.Value ? string.Empty : ((string)areaReader["AreaDescription"]).Trim())
                    };
                }

                // close the reader
                areaReader.Close();
            }
            
            // return the area
            return foundArea;
        }

        //=============================================================================
        // assign a relay to the device
        //=============================================================================
        public virtual void AssignRelay(Relay relayToAssign)
        {
            // if we're not in the middle of an import
            if (!ConfigurationMgr.isImportProcessing)
            {
                // get whether the relay is dimming
                bool isRelayDimming = Relay.IsDimmingRelayType(relayToAssign);

                // create a list of relay channels
                List<short> relayChannels = new List<short>();

                // go through all the existing relays for the device
                foreach (Relay relay in Relays.Values)
                {
                    // if the relay is the type we're assigning to the device
                    if (Relay.IsDimmingRelayType(relay) == isRelayDimming)
                    {
                        // add the relay channel to the list
                        relayChannels.Add((short)relay.Channel);
                    }
                }

                // go through all the existing drc relays for the device
                foreach (DRCRelay drcRelay in DRCRelays.Values)
                {
                    // if the drc relay is the type we're assigning to the device
                    if (drcRelay.DeviceOperationConfiguration == isRelayDimming)
                    {
                        // add the drc relay channel to the list
                        relayChannels.Add((short)drcRelay.Channel);
                    }
                }

                // add the relay channel to the list
                relayChannels.Add((short)relayToAssign.Channel);

                // create the list of bytes to send to the device
                List<byte> valuesToSend = new List<byte>();

                // add the size of the list of relays
                valuesToSend.Add((byte)relayChannels.Count);

                // go through all the relays
                foreach (short relayChannel in relayChannels)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(relayChannel);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }
                
                // get the device addresses to send to
                byte[] deviceAddressedToSend, deviceAddressedToSend2;
                // Dimming lists go under 60 with a sub-index, and non-dimming lists go to flat
                // addresses 10 and 11. Both lists share the same payload layout: a one-byte count,
                // then each channel as two bytes, high byte first.
                if (isRelayDimming)
                {
                    // Dimming addresses carry a sixth byte as a sub-index under 60: sub-index 1
                    // gets the mode byte, and sub-index 2 gets the channel list. The chained
                    // assignment is overwritten by the next line, so each address stays separate.
                    deviceAddressedToSend = deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)1 };
                    deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)2 };
                }
                else
                {
                    // For non-dimming relays, 10 is the mode address and 11 is the list address.
                    // Unassigning uses the same addresses.
                    deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)10 };
                    deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)11 };
                }

                // write the data for the update
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, new byte[] { (byte)0 });
                // The first write sends 0 to the mode address, and only then is the full list
                // written. A list of 3 channels, 5, 6 and 300, is sent as 03 00 05 00 06 01 2C.
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, valuesToSend.ToArray());
            }

            // add the relay to the device
            AssignRelayLocal(relayToAssign);
        }

        //=============================================================================
        // unassigns a relay from the device
        //=============================================================================
        public virtual void UnassignRelay(Relay relayToUnassign)
        {
            // get whether the relay is dimming
            bool isRelayDimming = Relay.IsDimmingRelayType(relayToUnassign);

            // create a list of relay channels
            List<short> relayChannels = new List<short>();

            // go through all the existing relays for the device
            foreach (Relay relay in Relays.Values)
            {
                // if the relay is the type we're assigning to the device
                if (Relay.IsDimmingRelayType(relay) == isRelayDimming)
                {
                    // add the relay channel to the list
                    relayChannels.Add((short)relay.Channel);
                }
            }

            // go through all the existing drc relays for the device
            foreach (DRCRelay drcRelay in DRCRelays.Values)
            {
                // if the drc relay is the type we're assigning to the device
                if (drcRelay.DeviceOperationConfiguration == isRelayDimming)
                {
                    // add the drc relay channel to the list
                    relayChannels.Add((short)drcRelay.Channel);
                }
            }

            // remove the channel from the list
            relayChannels.Remove((short)relayToUnassign.Channel);

            // create the list of bytes to send to the device
            List<byte> valuesToSend = new List<byte>();

            // add the size of the list of relays
            valuesToSend.Add((byte)relayChannels.Count);

            // go through all the relays
            foreach (short relayChannel in relayChannels)
            {
                // convert the short to 2 bytes
                byte[] source = BitConverter.GetBytes(relayChannel);

                // add the high byte
                valuesToSend.Add(source[1]);

                // add the low byte
                valuesToSend.Add(source[0]);
            }

            // get the device address to send to

            byte[] deviceAddressedToSend;
            // Unassigning writes only the list address and sends no mode byte first. The list it
            // writes is the one left after the removed channel has been taken out.
            if (isRelayDimming)
            {
                deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)2 };
            }
            else
            {
                deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)11 };
            }

            // write the data for the update
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, valuesToSend.ToArray());

            // remove the channel from the device
            UnassignRelayLocal(relayToUnassign);
        }

        //=============================================================================
        // assign a drc relay to the device
        //=============================================================================
        public virtual void AssignDRCRelay(DRCRelay drcRelayToAssign)
        {
            // if we're not in the middle of an import
            if (!ConfigurationMgr.isImportProcessing)
            {
                // get whether the drc relay is dimming
                bool isRelayDimming = drcRelayToAssign.DeviceOperationConfiguration;

                // create a list of relay channels
                List<short> relayChannels = new List<short>();

                // go through all the existing relays for the device
                foreach (DRCRelay drcRelay in DRCRelays.Values)
                {
                    // if the drc relay is the type we're assigning to the device
                    if (drcRelay.DeviceOperationConfiguration == isRelayDimming)
                    {
                        // add the drc relay channel to the list
                        relayChannels.Add((short)drcRelay.Channel);
                    }
                }

                // go through all the existing regular relays for the device
                foreach (Relay relay in Relays.Values)
                {
                    // if the regular relay is the type we're assigning to the device
                    if (Relay.IsDimmingRelayType(relay) == isRelayDimming)
                    {
                        // add the regular relay channel to the list
                        relayChannels.Add((short)relay.Channel);
                    }
                }

                // add the relay channel to the list
                relayChannels.Add((short)drcRelayToAssign.Channel);

                // create the list of bytes to send to the device
                List<byte> valuesToSend = new List<byte>();

                // add the size of the list of relays
                valuesToSend.Add((byte)relayChannels.Count);

                // go through all the relays
                foreach (short relayChannel in relayChannels)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(relayChannel);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }

                // get the device addresses to send to
                byte[] deviceAddressedToSend, deviceAddressedToSend2;
                if (isRelayDimming)
                {
                    // The mode and list sub-indexes are the same as in AssignRelay, because DRC
                    // and regular relay channels share one list on the device.
                    deviceAddressedToSend = deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)1 };
                    deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)2 };
                }
                else
                {
                    deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)10 };
                    deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)11 };
                }

                // write the data for the update
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, new byte[] { (byte)0 });
                // The mode byte is sent first, then the combined list of DRC and regular channels.
                // DRC channels come first in this list, while AssignRelay puts regular relays
                // first.
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, valuesToSend.ToArray());
            }

            // add the drc relay to the device
            AssignDRCRelayLocal(drcRelayToAssign);
       }

        //=============================================================================
        // unassigns a drc relay from the device
        //=============================================================================
        public virtual void UnassignDRCRelay(DRCRelay drcRelayToUnassign)
        {
            // get whether the drc relay is dimming
            bool isRelayDimming = Relay.IsDimmingRelayType(drcRelayToUnassign);

            // create a list of relay channels
            List<short> relayChannels = new List<short>();

            // go through all the existing relays for the device
            foreach (Relay relay in Relays.Values)
            {
                // if the relay is the type we're assigning to the device
                if (Relay.IsDimmingRelayType(relay) == isRelayDimming)
                {
                    // add the relay channel to the list
                    relayChannels.Add((short)relay.Channel);
                }
            }

            // go through all the existing drc relays for the device
            foreach (DRCRelay drcRelay in DRCRelays.Values)
            {
                // if the drc relay is the type we're assigning to the device
                if (Relay.IsDimmingRelayType(drcRelay) == isRelayDimming)
                {
                    // add the drc relay channel to the list
                    relayChannels.Add((short)drcRelay.Channel);
                }
            }

            // remove the channel from the list
            relayChannels.Remove((short)drcRelayToUnassign.Channel);

            // create the list of bytes to send to the device
            List<byte> valuesToSend = new List<byte>();

            // add the size of the list of relays
            valuesToSend.Add((byte)relayChannels.Count);

            // go through all the relays
            foreach (short relayChannel in relayChannels)
            {
                // convert the short to 2 bytes
                byte[] source = BitConverter.GetBytes(relayChannel);

                // add the high byte
                valuesToSend.Add(source[1]);

                // add the low byte
                valuesToSend.Add(source[0]);
            }

            // get the device address to send to
            byte[] deviceAddressedToSend;
            // Both the dimming flag and the filter on existing DRC relays here come from
            // Relay.IsDimmingRelayType. AssignDRCRelay and ExportRelaysAndGroups use
            // DeviceOperationConfiguration instead. If the two disagree for a DRC relay, the list
            // sent here is built from a different set of channels.
            if (isRelayDimming)
            {
                deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)2 };
            }
            else
            {
                deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)11 };
            }

            // write the data for the update
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, valuesToSend.ToArray());

            // remove the channel from the device
            UnassignDRCRelayLocal(drcRelayToUnassign);
        }

        //=============================================================================
        // clears all channels and groups in the device
        //=============================================================================
        public virtual void ClearChannelsAndGroups()
        {
            // create addresses for writing
            byte[] deviceAddressedToSend1 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)1 };
            // Sub-index 3 under 60 is the dimming group list. Its cleared form is two zero bytes,
            // while the relay list is cleared with a single zero count byte.
            byte[] deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)3 };
            byte[] deviceAddressedToSend3 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)2 };

            // send updated relay and group lists for dimming to device
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend1, new byte[] { (byte)0 });
            // These writes reset the dimming mode to 0, empty the group list and empty the relay
            // list, in that order.
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, new byte[] { (byte)0, (byte)0 });
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend3, new byte[] { (byte)0 });

            // create addresses for writing
            deviceAddressedToSend1 = new byte[] { Subnet, NodeId, 0, Port, (byte)10 };
            // For non-dimming, 12 is the group list, 10 is the mode and 11 is the relay list. This
            // mirrors the dimming sub-indexes 3, 1 and 2 under 60.
            deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)12 };
            deviceAddressedToSend3 = new byte[] { Subnet, NodeId, 0, Port, (byte)11 };

            // send updated relay and group lists for non dimming to device
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend1, new byte[] { (byte)0 });
            // The group list is cleared with two zero bytes, matching what UnassignGroup sends.
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, new byte[] { (byte)0, (byte)0 });
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend3, new byte[] { (byte)0 });
        }

        //=============================================================================
        // assign a group to the device
        //=============================================================================
        public virtual void AssignGroup(Group groupToAssign)
        {
            // if we're not in the middle of an import
            if (!ConfigurationMgr.isImportProcessing)
            {
                // create a list of group ids
                List<short> groupIds = new List<short>();

                // go through the existing groups for the device
                foreach (Group grp in Groups.Values)
                {
                    // if the group has the same dimming type as the one being assigned
                    if (grp.IsDimmingGroup == groupToAssign.IsDimmingGroup)
                    {
                        // add the group id to the list
                        groupIds.Add((short)grp.Id);
                    }
                }

                // add the group id to the list
                groupIds.Add((short)groupToAssign.Id);

                // create the list of bytes to send to the device
                List<byte> valuesToSend = new List<byte>();

                // go through all the group ids
                foreach (short groupId in groupIds)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(groupId);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }

                // get the device addresses to send to
                byte[] deviceAddressedToSend, deviceAddressedToSend2;
                // Group payloads have no count prefix, unlike relay lists: each id is just two
                // bytes, high byte first. Groups 2 and 7 are sent as 00 02 00 07.
                if (groupToAssign.IsDimmingGroup)
                {
                    deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)1 };
                    deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)3 };
                }
                else
                {
                    deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)10 };
                    deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)12 };
                }

                // write the data for the update
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, new byte[] { (byte)1 });
                // The group list write comes after a mode byte of 1, while relay lists are
                // preceded by 0.
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, valuesToSend.ToArray());
            }

            // add the group to the device
            AssignGroupLocal(groupToAssign);
        }
        
        //=============================================================================
        // unassigns a group from the device
        //=============================================================================
        public virtual void UnassignGroup(Group groupToUnassign)
        {
            // create the list of bytes to send to the device
            List<byte> valuesToSend = new List<byte>();

            // go through the remaining groups of the same dimming type
            foreach (Group grp in Groups.Values)
            {
                if (grp.IsDimmingGroup == groupToUnassign.IsDimmingGroup && (short)grp.Id != (short)groupToUnassign.Id)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes((short)grp.Id);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }
            }

            // an empty group list is sent as two zero bytes
            if (valuesToSend.Count == 0)
            {
                valuesToSend.Add((byte)0);
                valuesToSend.Add((byte)0);
            }

            // get the device address to send to
            byte[] deviceAddressedToSend;
            // This sends the remaining groups of the same dimming type, or two zero bytes when
            // none remain. The local record removes only the one group.
            if (groupToUnassign.IsDimmingGroup)
            {
                // This is the same address as the group list that AssignGroup writes for dimming
                // groups.
                deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)3 };
            }
            else
            {
                deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)12 };
            }

            // write the data for the update
            CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, valuesToSend.ToArray());

            // remove the group from the device
            UnassignGroupLocal(groupToUnassign);
        }
 
        //=============================================================================
        // exports the whole relay and group configuration to the device
        //=============================================================================
        public virtual void ExportRelaysAndGroups()
        {
            // The export rebuilds all four lists from the local state only, so it does not depend
            // on what the device currently holds.
            List<short> groupIdsDimming = new List<short>();
            List<short> groupIdsNonDimming = new List<short>();
            List<short> relayChannelsDimming = new List<short>();
            List<short> relayChannelsNonDimming = new List<short>();
            foreach (Group grp in Groups.Values)
            {
                if (grp.IsDimmingGroup)
                {
                    groupIdsDimming.Add((short)grp.Id);
                }
                else
                {
                    groupIdsNonDimming.Add((short)grp.Id);
                }
            }
            foreach (Relay relay in Relays.Values)
            {
                if (Relay.IsDimmingRelayType(relay))
                {
                    relayChannelsDimming.Add((short)relay.Channel);
                }
                else
                {
                    relayChannelsNonDimming.Add((short)relay.Channel);
                }
            }
            foreach (DRCRelay drcRelay in DRCRelays.Values)
            {
                if (drcRelay.DeviceOperationConfiguration)
                {
                    relayChannelsDimming.Add((short)drcRelay.Channel);
                }
                else
                {
                    relayChannelsNonDimming.Add((short)drcRelay.Channel);
                }
            }

            // Each list is written only if it is non-empty. An empty list sends nothing, so this
            // step does not clear entries already on the device.
            if (groupIdsDimming.Count > 0)
            {
                List<byte> valuesToSend = new List<byte>();
                foreach (short groupId in groupIdsDimming)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(groupId);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }
                // These are the same addresses and the same mode byte of 1 as AssignGroup uses for
                // dimming groups.
                byte[] deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)1 };
                byte[] deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)3 };
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, new byte[] { (byte)1 });
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, valuesToSend.ToArray());
            }

            if (groupIdsNonDimming.Count > 0)
            {
                List<byte> valuesToSend = new List<byte>();
                foreach (short groupId in groupIdsNonDimming)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(groupId);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }
                // This overload takes the sub-property as an enum value. Property 10 with 1,
                // followed by 12, matches the non-dimming group writes in AssignGroup.
                CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, (LumaCANTranslate.SystemConfigDBSubProps)10, new byte[]{1});
                CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, (LumaCANTranslate.SystemConfigDBSubProps)12, valuesToSend.ToArray());
            }

            // Relay lists carry a one-byte count. A count of more than 255 channels wraps when
            // cast to byte.
            if (relayChannelsDimming.Count > 0)
            {
                List<byte> valuesToSend = new List<byte>();
                valuesToSend.Add((byte)relayChannelsDimming.Count);
                foreach (short relayChannel in relayChannelsDimming)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(relayChannel);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }
                byte[] deviceAddressedToSend = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)1 };
                byte[] deviceAddressedToSend2 = new byte[] { Subnet, NodeId, 0, Port, (byte)60, (byte)2 };
                // The mode byte 0 is sent first, then the dimming relay list on sub-index 2.
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend, new byte[] { (byte)0 });
                CommunicationMgr.WriteDeviceConfigValue(deviceAddressedToSend2, valuesToSend.ToArray());
            }

            if (relayChannelsNonDimming.Count > 0)
            {
                List<byte> valuesToSend = new List<byte>();
                valuesToSend.Add((byte)relayChannelsNonDimming.Count);
                foreach (short relayChannel in relayChannelsNonDimming)
                {
                    // convert the short to 2 bytes
                    byte[] source = BitConverter.GetBytes(relayChannel);

                    // add the high byte
                    valuesToSend.Add(source[1]);

                    // add the low byte
                    valuesToSend.Add(source[0]);
                }
                // Property 10 with 0, followed by 11, matches the non-dimming relay writes in
                // AssignRelay.
                CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, (LumaCANTranslate.SystemConfigDBSubProps)10, new byte[] { (byte)0 });
                CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, (LumaCANTranslate.SystemConfigDBSubProps)11, valuesToSend.ToArray());
            }
        }
        
        //=============================================================================
        // sends the update timestamp to the device
        //=============================================================================
        public virtual void UpdateTimestamp()
        {
            // Property 1 receives the bytes produced by CommunicationMgr.GetTimeBytes.
            CommunicationMgr.WriteDeviceConfigValue(Subnet, NodeId, 0, Port, (LumaCANTranslate.SystemConfigDBSubProps)1, CommunicationMgr.GetTimeBytes());
        }
    }
}
