/*
 * Declares two sequential records keyed by a 16-bit dimmer number: one holds current and target
 * minimum and maximum levels, the other a single target and current level.
 */
using System;
using System.Runtime.InteropServices;


[StructLayout(LayoutKind.Sequential)]
public struct GroupLevelResponsePairType_tag
{
    public System.UInt16 dimmer;
    public System.Byte currentMinLevel;
    public System.Byte currentMaxLevel;
    public System.Byte targetMinLevel;
    public System.Byte targetMaxLevel;


}



[StructLayout(LayoutKind.Sequential)]
public struct DimmerLevelPairType_tag
{
    public System.UInt16 dimmer;
    public System.Byte targetLevel;
    public System.Byte currentLevel;


}
