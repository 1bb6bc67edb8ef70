/*
 * Delegate signatures for parse callbacks, argument-less callbacks and raw frame transmission with
 * a one-byte length.
 */
using System;

public delegate e_returnType_tag ParseFunctionType(ref ObvavanCAN_ApplicationCallbackTypes_tag tempPtr, IntPtr dataPtr, byte len);
public delegate void SimpleFctnPtr();
public delegate void Transmit_Layer1Msg(int Identifier, IntPtr Data, byte Length);
