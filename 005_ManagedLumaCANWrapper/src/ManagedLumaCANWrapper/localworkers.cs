/*
 * Copies arrays of DimmerLevelPairType_tag between native memory and a List, one element at a time
 * through Marshal; the Exposed classes call it from their constructors and from CreateUnmanaged.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using ManagedLumaCANWrapper;

namespace ManagedLumaCANWrapper
{
  public class localworkers
  {
    public static void extract_from_unmanaged(System.IntPtr Dataptr,
               uint count, List<DimmerLevelPairType_tag>list)
    {
      for(int i=0; i<(long)count; i++)
      {
        // Elements are 4 bytes (a UInt16 plus two bytes, laid out sequentially), so element 2 is
        // read at Dataptr + 8.
        IntPtr actualdataindex = new IntPtr(Dataptr.ToInt64()+i*Marshal.SizeOf(typeof(DimmerLevelPairType_tag)) );
        DimmerLevelPairType_tag temp = new DimmerLevelPairType_tag();
        temp = (DimmerLevelPairType_tag)Marshal.PtrToStructure(actualdataindex, typeof(DimmerLevelPairType_tag));
        list.Add(temp);
      }
    }
    public static void insert_to_unmanaged(ref IntPtr Dataptr, List<DimmerLevelPairType_tag>list)
    {
      // The caller owns this block and must free it with Marshal.FreeHGlobal.
      Dataptr = Marshal.AllocHGlobal(list.Count*Marshal.SizeOf(typeof(DimmerLevelPairType_tag)) );
      for(int i=0; i<list.Count; i++)
      {
        IntPtr actualdataindex = new IntPtr(Dataptr.ToInt64()+i*Marshal.SizeOf(typeof(DimmerLevelPairType_tag)) );
        Marshal.StructureToPtr(list[i], actualdataindex, true);
      }
    }
  }
}
