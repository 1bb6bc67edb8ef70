namespace PCconfigToolApp.Entities
{
   /// <summary>
   /// This defines the entity model for a device found during a network inventory
   /// </summary>
   public class NetworkInventoryDevice
   {
      /// <summary>
      /// The subnet the device is on
      /// </summary>
      public int Subnet;

      /// <summary>
      /// The device's node identifier
      /// </summary>
      public int NodeId;

      /// <summary>
      /// The device's size
      /// </summary>
      public int Size;

      /// <summary>
      /// The device's type
      /// </summary>
      public int Type;

      /// <summary>
      /// The major part of the device's version
      /// </summary>
      public int MajorVersion;

      /// <summary>
      /// The minor part of the device's version
      /// </summary>
      public int MinorVersion;

      /// <summary>
      /// The maintenance part of the device's version
      /// </summary>
      public int MaintVersion;

      /// <summary>
      /// The application code the device is running
      /// </summary>
      public int RunningAppCode;

      /// <summary>
      /// Whether the device was detected before
      /// </summary>
      public bool PreviouslyDetected;
   }
}
