/*
 * A placeholder Device with a fixed identity and no contents. Id reads as 0 and Description as an
 * empty string, while every setter, collection getter and local assign or unassign method throws
 * NotSupportedException.
 */
using System;
using System.Collections.Generic;
using System.Collections;

namespace PCconfigToolApp.Entities
{
    public class EmptyDevice : Device
    {
        /// <summary>
        /// Fixed at 0; assigning any value throws rather than being stored.
        /// </summary>
        public override int Id
        {
            get
            {
                return 0;
            }
            set
            {
                throw new NotSupportedException();
            }
        }
        public override string Description
        {
            get
            {
                return string.Empty;
            }
            set
            {
                throw new NotSupportedException();
            }
        }
        /// <summary>
        /// The relay, DRC relay and group collections throw instead of returning empty lists, so
        /// code that walks a device's collections has to keep this type out first.
        /// </summary>
        public override SortedList<string, Relay> Relays
        {
            get
            {
                throw new NotSupportedException();
            }
        }
        public override SortedList<string, DRCRelay> DRCRelays
        {
            get
            {
                throw new NotSupportedException();
            }
        }
        public override SortedList<string, Group> Groups
        {
            get
            {
                throw new NotSupportedException();
            }
        }
        /// <summary>
        /// Like the collections, each of the six assign and unassign methods throws, so nothing can
        /// be attached to or detached from this device.
        /// </summary>
        public override void AssignRelayLocal(Relay relayToAssign)
        {
            throw new NotSupportedException();
        }
        public override void UnassignRelayLocal(Relay relayToUnassign)
        {
            throw new NotSupportedException();
        }
        public override void AssignDRCRelayLocal(DRCRelay drcRelayToAssign)
        {
            throw new NotSupportedException();
        }
        public override void UnassignDRCRelayLocal(DRCRelay drcRelayToUnassign)
        {
            throw new NotSupportedException();
        }
        public override void AssignGroupLocal(Group groupToAssign)
        {
            throw new NotSupportedException();
        }
        public override void UnassignGroupLocal(Group groupToUnassign)
        {
            throw new NotSupportedException();
        }
    }
}
