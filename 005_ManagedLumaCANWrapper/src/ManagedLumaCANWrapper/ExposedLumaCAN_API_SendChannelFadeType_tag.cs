/*
 * Converts channel-command parameter structs between two forms. The native form is a fixed record
 * plus a pointer and count for a DimmerLevelPairType_tag array; the managed form holds the same
 * fields with the array as a List. Each class's constructor taking a _tag copies the scalar fields
 * and expands the array with localworkers.extract_from_unmanaged. CreateUnmanaged goes the other
 * way: it copies the fields back and writes the list into a newly allocated global-heap block with
 * localworkers.insert_to_unmanaged. The packed flag byte bitvector1 is copied unchanged both ways,
 * and the uint properties read or write single bit fields inside it.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using ManagedLumaCANWrapper;

namespace ManagedLumaCANWrapper
{
  /// <summary>
  /// Managed form of a channel fade command: priority, fade, the target channel list and four
  /// one-bit flags. Use the parameterless constructor to build one for sending, or pass a received
  /// tag to read one.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelFadeType
  {
    /// <summary>
    /// Holds the block allocated by the latest CreateUnmanaged call, or IntPtr.Zero; the finalizer
    /// frees whatever it holds.
    /// </summary>
    IntPtr unmanaged_data; //need to save marshaled data locations for later deallocation
    /// <summary>
    /// Flags packed into one byte: bit 0 absOrRel, bit 1 fadeType, bit 2 waitForGo, bit 3
    /// precedence. Bits 4 to 7 are not exposed here but still travel through both conversions
    /// unchanged.
    /// </summary>
    byte bitvector1;
    public byte priority;
    public uint fade;
    /// <summary>
    /// Starts empty; the _tag constructor appends the received entries, so right after construction
    /// its Count equals the native channelListCount.
    /// </summary>
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public ExposedLumaCAN_API_SendChannelFadeType()
    {
      unmanaged_data = IntPtr.Zero;
    }
    /// <summary>
    /// Copies a received tag. The channel array is read, not adopted: entries are copied into
    /// channelList and the native pointer is neither stored nor freed, so the caller still owns
    /// that memory.
    /// </summary>
    public ExposedLumaCAN_API_SendChannelFadeType(LumaCAN_API_SendChannelFadeType_tag paramPtr)
    {
      unmanaged_data = IntPtr.Zero;
      bitvector1 = paramPtr.bitvector1;
      priority = paramPtr.priority;
      fade = paramPtr.fade;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
              paramPtr.channelListCount, channelList);

    }
    /// <summary>
    /// Frees the channel block from CreateUnmanaged when the garbage collector finalizes this
    /// object. The returned tag's channelListPtr therefore stays valid only while this object is
    /// reachable, and native code must be done with it before then.
    /// </summary>
    ~ExposedLumaCAN_API_SendChannelFadeType()
    {
      if(unmanaged_data != System.IntPtr.Zero)
      {
          Marshal.FreeHGlobal(unmanaged_data);
      }
    }
    /// <summary>
    /// Builds the native struct for sending. Example: with two channels the list is written to an
    /// 8-byte block (two 4-byte entries), channelListPtr points at it and channelListCount is 2.
    /// </summary>
    public LumaCAN_API_SendChannelFadeType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelFadeType_tag localdata = new LumaCAN_API_SendChannelFadeType_tag();
      localdata.bitvector1 = bitvector1;
      localdata.priority = priority;
      localdata.fade = fade;
      // With an empty list nothing is allocated, channelListPtr keeps its default of IntPtr.Zero
      // and the count is 0, so the finalizer later has nothing to free.
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);


      // Recorded so the finalizer can release the block; this has to come after the allocation,
      // because insert_to_unmanaged sets the pointer through ref.
      this.unmanaged_data = localdata.channelListPtr;
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
    /// <summary>
    /// Bit 0 of bitvector1. Each setter clears its own bit with an inverted mask, then ORs in only
    /// the lowest bit of the value, so assigning 2 stores 0 and the other flags stay untouched.
    /// </summary>
    public uint absOrRel
    {
      get {return (uint) ((this.bitvector1 & 1));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFE) | ((byte)value & 1));}
    }
    /// <summary>
    /// Example: with bitvector1 = 0x0D, setting fadeType = 1 gives (0x0D &amp; 0xFD) | (1 * 2) =
    /// 0x0F, and reading it back gives (0x0F &amp; 2) / 2 = 1.
    /// </summary>
    public uint fadeType
    {
      get {return (uint) (((this.bitvector1 & 2)/2));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFD) | (((byte)value & 1) * 2));}
    }
    public uint waitForGo
    {
      get {return (uint) (((this.bitvector1 & 4)/4));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFB) | (((byte)value & 1) * 4));}
    }
    public uint precedence
    {
      get {return (uint) (((this.bitvector1 & 8)/8));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xF7) | (((byte)value & 1) * 8));}
    }
  }

  /// <summary>
  /// Timed-off command: the fade fields plus four byte-sized times and three more flags. Its
  /// conversions follow the fade class's pattern, with the four extra bytes copied both ways.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelTimedOffType
  {
    IntPtr unmanaged_data;
    byte bitvector1;
    public byte priority;
    public uint fade;
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public byte timedDelayed;
    public byte overrideTime;
    public byte blinkTime;
    public byte warningTime;
    public ExposedLumaCAN_API_SendChannelTimedOffType()
    {
      unmanaged_data = IntPtr.Zero;
    }
    public ExposedLumaCAN_API_SendChannelTimedOffType(LumaCAN_API_SendChannelTimedOffType_tag paramPtr)
    {
      unmanaged_data = IntPtr.Zero;
      bitvector1 = paramPtr.bitvector1;
      blinkTime = paramPtr.blinkTime;
      priority = paramPtr.priority;
      fade = paramPtr.fade;
      overrideTime = paramPtr.overrideTime;
      warningTime = paramPtr.warningTime;
      timedDelayed = paramPtr.timedDelayed;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
               paramPtr.channelListCount, channelList);
    }
    ~ExposedLumaCAN_API_SendChannelTimedOffType()
    {
      if(unmanaged_data != System.IntPtr.Zero)
      {
          Marshal.FreeHGlobal(unmanaged_data);
      }
    }
    public LumaCAN_API_SendChannelTimedOffType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelTimedOffType_tag localdata = new LumaCAN_API_SendChannelTimedOffType_tag();
      localdata.bitvector1 = bitvector1;
      localdata.priority = priority;
      localdata.fade = fade;
      localdata.blinkTime = blinkTime;
      localdata.overrideTime = overrideTime;
      localdata.warningTime = warningTime;
      localdata.timedDelayed = timedDelayed;
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);


      this.unmanaged_data = localdata.channelListPtr;
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
    public uint absOrRel
    {
      get {return (uint) ((this.bitvector1 & 1));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFE) | ((byte)value & 1));}
    }
    public uint fadeType
    {
      get {return (uint) (((this.bitvector1 & 2)/2));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFD) | (((byte)value & 1) * 2));}
    }
    public uint waitForGo
    {
      get {return (uint) (((this.bitvector1 & 4)/4));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFB) | (((byte)value & 1) * 4));}
    }
    public uint precedence
    {
      get {return (uint) (((this.bitvector1 & 8)/8));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xF7) | (((byte)value & 1) * 8));}
    }
    /// <summary>
    /// The flags continue upward: initialState is bit 4 (mask 16), delayedState bit 5 and delayedBW
    /// bit 6. Bit 7 has no property and is only carried along.
    /// </summary>
    public uint initialState
    {
      get {return (uint) (((this.bitvector1 & 16)/16));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xEF) | (((byte)value & 1) * 16));}
    }
    public uint delayedState
    {
      get {return (uint) (((this.bitvector1 & 32)/32));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xDF) | (((byte)value & 1) * 32));}
    }
    public uint delayedBW
    {
      get {return (uint) (((this.bitvector1 & 64)/64));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xBF) | (((byte)value & 1) * 64));}
    }
  }

  /// <summary>
  /// Blink-warn command; unlike the other classes, its only flag property is a two-bit field.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelBlinkWarnType
  {
    IntPtr unmanaged_data;
    byte bitvector1;
    public byte priority;
    public uint fade;
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public byte overrideTime;
    public byte blinkTime;
    public byte warningTime;
    public ExposedLumaCAN_API_SendChannelBlinkWarnType()
    {
      unmanaged_data = IntPtr.Zero;
    }
    public ExposedLumaCAN_API_SendChannelBlinkWarnType(LumaCAN_API_SendChannelBlinkWarnType_tag paramPtr)
    {
      unmanaged_data = IntPtr.Zero;
      bitvector1 = paramPtr.bitvector1;
      blinkTime = paramPtr.blinkTime;
      priority = paramPtr.priority;
      fade = paramPtr.fade;
      overrideTime = paramPtr.overrideTime;
      warningTime = paramPtr.warningTime;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
               paramPtr.channelListCount, channelList);
    }
    ~ExposedLumaCAN_API_SendChannelBlinkWarnType()
    {
      if(unmanaged_data != System.IntPtr.Zero)
      {
          Marshal.FreeHGlobal(unmanaged_data);
      }
    }
    public LumaCAN_API_SendChannelBlinkWarnType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelBlinkWarnType_tag localdata = new LumaCAN_API_SendChannelBlinkWarnType_tag();
      localdata.bitvector1 = bitvector1;
      localdata.priority = priority;
      localdata.fade = fade;
      localdata.blinkTime = blinkTime;
      localdata.overrideTime = overrideTime;
      localdata.warningTime = warningTime;
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);


      this.unmanaged_data = localdata.channelListPtr;
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
    /// <summary>
    /// Uses bits 0 and 1 and holds 0 to 3. The setter keeps only those bits, so assigning 5 stores
    /// 1 and leaves bits 2 to 7 as they were.
    /// </summary>
    public uint blinkWarnMessageType
    {
      get {return (uint) ((this.bitvector1 & 3));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFC) | ((byte)value & 3));}
    }
  }

  /// <summary>
  /// Relinquish command: same fields and conversions as the fade class, but bit 0 is exposed only
  /// as reserved1 and there is no precedence flag.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelRelinquishType
  {
    IntPtr unmanaged_data; //need to save marshaled data locations for later deallocation
    byte bitvector1;
    public byte priority;
    public uint fade;
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public ExposedLumaCAN_API_SendChannelRelinquishType()
    {
      unmanaged_data = IntPtr.Zero;
    }
    public ExposedLumaCAN_API_SendChannelRelinquishType(LumaCAN_API_SendChannelRelinquishType_tag paramPtr)
    {
      unmanaged_data = IntPtr.Zero;
      bitvector1 = paramPtr.bitvector1;
      priority = paramPtr.priority;
      fade = paramPtr.fade;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
               paramPtr.channelListCount, channelList);
    }
    ~ExposedLumaCAN_API_SendChannelRelinquishType()
    {
      if(unmanaged_data != System.IntPtr.Zero)
      {
          Marshal.FreeHGlobal(unmanaged_data);
      }
    }
    public LumaCAN_API_SendChannelRelinquishType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelRelinquishType_tag localdata = new LumaCAN_API_SendChannelRelinquishType_tag();
      localdata.bitvector1 = bitvector1;
      localdata.priority = priority;
      localdata.fade = fade;
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);


      this.unmanaged_data = localdata.channelListPtr;
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
    public uint reserved1
    {
      get {return (uint) ((this.bitvector1 & 1));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFE) | ((byte)value & 1));}
    }
    public uint fadeType
    {
      get {return (uint) (((this.bitvector1 & 2)/2));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFD) | (((byte)value & 1) * 2));}
    }
    public uint waitForGo
    {
      get {return (uint) (((this.bitvector1 & 4)/4));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFB) | (((byte)value & 1) * 4));}
    }
  }

  /// <summary>
  /// Status query: only the flag byte and the channel list cross over, and bit 0 is
  /// channelStatusType.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelStatusQueryType
  {
    IntPtr unmanaged_data;
    byte bitvector1;
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public ExposedLumaCAN_API_SendChannelStatusQueryType()
    {
      unmanaged_data = IntPtr.Zero;
    }
    public ExposedLumaCAN_API_SendChannelStatusQueryType(LumaCAN_API_SendChannelStatusQueryType_tag paramPtr)
    {
      unmanaged_data = IntPtr.Zero;
      bitvector1 = paramPtr.bitvector1;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
               paramPtr.channelListCount, channelList);
    }
    ~ExposedLumaCAN_API_SendChannelStatusQueryType()
    {
      if(unmanaged_data != System.IntPtr.Zero)
      {
          Marshal.FreeHGlobal(unmanaged_data);
      }
    }
    public LumaCAN_API_SendChannelStatusQueryType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelStatusQueryType_tag localdata = new LumaCAN_API_SendChannelStatusQueryType_tag();
      localdata.bitvector1 = bitvector1;
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);


      this.unmanaged_data = localdata.channelListPtr;
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
    public uint channelStatusType
    {
      get {return (uint) ((this.bitvector1 & 1));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFE) | ((byte)value & 1));}
    }
  }

  /// <summary>
  /// Status response: bitvector1 is public here, so callers may also set the whole byte directly.
  /// There is only the _tag constructor, so instances come from received data.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelStatusResponseType
  {
    public byte bitvector1;
    public byte priority;
    public uint fade;
    public byte isMoreChannel;
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public ExposedLumaCAN_API_SendChannelStatusResponseType(LumaCAN_API_SendChannelStatusResponseType_tag paramPtr)
    {
      bitvector1 = paramPtr.bitvector1;
      priority = paramPtr.priority;
      fade = paramPtr.fade;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
               paramPtr.channelListCount, channelList);
    }
    /// <summary>
    /// Same conversion as in the other classes, but no field records the allocated block and there
    /// is no finalizer, so nothing in this class releases the memory channelListPtr points to.
    /// </summary>
    public LumaCAN_API_SendChannelStatusResponseType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelStatusResponseType_tag localdata = new LumaCAN_API_SendChannelStatusResponseType_tag();
      localdata.bitvector1 = bitvector1;
      localdata.priority = priority;
      localdata.fade = fade;
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);

  
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
    public uint channelStatusType
    {
      get {return (uint) ((this.bitvector1 & 1));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFE) | ((byte)value & 1));}
    }
    public uint fadeType
    {
      get {return (uint) (((this.bitvector1 & 2)/2));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xFD) | (((byte)value & 1) * 2));}
    }
    /// <summary>
    /// Two-bit field at bits 2 and 3 (mask 12): the getter divides by 4 to shift it down and the
    /// setter multiplies by 4. Example: setting 3 on 0x01 gives (0x01 &amp; 0xF3) | 12 = 0x0D.
    /// </summary>
    public uint blinkwarnStatus
    {
      get {return (uint) (((this.bitvector1 & 12)/4));}
      set { this.bitvector1 = (byte)((this.bitvector1 & 0xF3) | (((byte)value & 3) * 4));}
    }
  }

  /// <summary>
  /// Blink command: it has no flag byte, only blinkTime, priority and the channel list.
  /// </summary>
  public class ExposedLumaCAN_API_SendChannelBlinkType
  {
    IntPtr unmanaged_data;
    public byte blinkTime;
    public byte priority;
    public List<DimmerLevelPairType_tag >channelList = new List<DimmerLevelPairType_tag>();
    public ExposedLumaCAN_API_SendChannelBlinkType()
    {
      unmanaged_data = IntPtr.Zero;
    }
    public ExposedLumaCAN_API_SendChannelBlinkType(LumaCAN_API_SendChannelBlinkType_tag paramPtr)
    {
      unmanaged_data = IntPtr.Zero;
      blinkTime = paramPtr.blinkTime;
      priority = paramPtr.priority;
      //next init the structures that are pointed to by this structure
      localworkers.extract_from_unmanaged(paramPtr.channelListPtr, 
               paramPtr.channelListCount, channelList);
    }
    /// <summary>
    /// As with the status response, the block written for channelListPtr is not recorded, and no
    /// finalizer frees it.
    /// </summary>
    public LumaCAN_API_SendChannelBlinkType_tag CreateUnmanaged()
    {
      LumaCAN_API_SendChannelBlinkType_tag localdata = new LumaCAN_API_SendChannelBlinkType_tag();
      localdata.priority = priority;
      localdata.blinkTime = blinkTime;
      if(channelList.Count > 0)
        localworkers.insert_to_unmanaged(ref localdata.channelListPtr, channelList);

  
      localdata.channelListCount = (uint)channelList.Count;
      return localdata;
    }
  }
}
