/*
 * Persists and reads DRC SmartPack rows in a SQL Server CE database, along with their relays, the
 * groups whose channel ranges reach those relays, and their channel-number entries. Create and
 * GetAllSmartPacks are the two ways to get an instance with a valid Id, and every instance member
 * then queries or updates rows by that Id. Stored channel numbers are zero-based, while
 * PortChannelNumber holds the stored value plus one. Delete also writes to the device through
 * CommunicationMgr before removing the pack's rows. The only shared state is the static lock used
 * by Create and the per-instance relay list reused by DRCRelays.
 */
namespace PCconfigToolApp.Entities {
  using System;
  using System.Collections.Generic;
  using System.Data.SqlServerCe;
  using System.Windows.Forms;

  using PCconfigToolApp.DataAccess;

  public class DRCSmartPack : RelayPanel, IDisposable {
    #region Fields
    /// <summary>
    /// Backs PortChannelNumber, which holds the one-based channel (stored ChannelNumber plus one),
    /// so 1 corresponds to a stored channel of 0.
    /// </summary>
    public int portChannelNumber = 1;
    public byte portResponseReduction = 50;
    public byte portSystemPriority = 8;
    /// <summary>
    /// Static, so Create calls from any instance in this process take the next key and insert one
    /// at a time.
    /// </summary>
    private static object syncLock = new Object();
    /// <summary>
    /// DRCRelays clears and refills this single list on every read, so any list it returned earlier
    /// changes on the next read.
    /// </summary>
    private List<DRCRelay> dRCRelays = new List<DRCRelay>();
    #endregion Fields

    /// <summary>
    /// Initializes a new instance of the DRCSmartPack class.
    /// </summary>
    public DRCSmartPack() {
    }

    #region Properties
    public bool DeviceConfiguredFlag { get; set; }

    public int PortChannelNumber {
      get {
        return this.portChannelNumber;
      }
      set {
        this.portChannelNumber = value;
      }
    }

    public byte FirmwareVersionMajor { get; set; }
    public byte FirmwareVersionMinor { get; set; }
    public byte FirmwareVersionMaint { get; set; }
    public byte PortResposneReduction { get; set; }
    public byte PortDefaultBehaviorValue { get; set; }
    public byte PortSystemPriority { get; set; }
    /// <summary>
    /// Kept apart from the inherited Description; Save writes only Description to the
    /// DRCSmartPackDescription column.
    /// </summary>
    public string DRCSmartPackDescription { get; set; }
    public bool DRCSmartPackDescriptionConfigured { get; set; }
    #endregion Properties
    
    #region Methods

    /// <summary>
    /// Returns an instance carrying only Id, Subnet, NodeId and Description; the size, channel,
    /// firmware and user id go only to the database row.
    /// </summary>
    public static DRCSmartPack Create(byte subnet, byte nodeId, byte Size, short? userDefinedId, int channelNumber, byte firmwareVersionMajor, byte firmwareVersionMinor, byte firmwareVersionMaint) {
      lock (syncLock) {
        Logger.LogMessage("Creating DRC SmartPack");
        string description = string.Empty;
        // Builds the description from the address, so subnet 2 and node 15 give "DRD07@2:15".
        description = "DRD07@" + subnet + ":" + nodeId;
        Logger.LogMessage(description +  "Size: " + Size.ToString() + "major: " + firmwareVersionMajor.ToString() + "minor: " + firmwareVersionMinor.ToString() + "maint: " + firmwareVersionMaint.ToString());
        int panelId = DBMgr.GetNextKey(1, "SELECT DRCSmartPackId FROM DRCSmartPack ORDER BY DRCSmartPackId", new List<SqlCeParameter>());
        DRCSmartPack smartPack = new DRCSmartPack { Id = panelId, Subnet = subnet, NodeId = nodeId, Description = description };
        // The stored DRCSmartPackSize is one more than the Size argument, so 7 is stored as 8. In
        // an unchecked context a Size of 255 wraps to 0.
        Size++;
        string sql = @"INSERT INTO DRCSmartPack (DRCSmartPackId, UserDefinedId, LumacanSubnet, LumacanNodeId, ChannelNumber, 
                                                          DRCSmartPackDescription, DRCSmartPackSize, 
                                                          FirmwareVersionMajor, FirmwareVersionMinor, FirmwareVersionMaint)
                               VALUES(@drcSmartPackId, @userDefinedId, @lumacansubnet, @lumancannodeid, @channelNumber, @drcSmartPackDescription, 
                                      @drcSmartPackSize, @FirmwareVersionMajor, @FirmwareVersionMinor, @FirmwareVersionMaint)";
        List<string> params1 = new List<string> { "@drcSmartPackId", "@userDefinedId", "@lumacansubnet", "@lumancannodeid", "@channelNumber", "@drcSmartPackDescription", "@drcSmartPackSize", "@FirmwareVersionMajor", "@FirmwareVersionMinor", "@FirmwareVersionMaint" };
        // Values must stay in the same order as the names in params1, since each value is matched
        // to the name at the same position.
        List<object> values = new List<object> { panelId, userDefinedId, subnet, nodeId, channelNumber, description, Size, firmwareVersionMajor, firmwareVersionMinor, firmwareVersionMaint };
        DBMgr.ExecNonQuery(sql, params1, values);
        return smartPack;
      }
    }

    /// <summary>
    /// Loads this pack's relays ordered by channel and replaces the pack's relay list with them. A reader
    /// that comes back null gives no rows.
    /// </summary>
    public List<DRCRelay> DRCRelays {
      get {
        // The inner join drops relays whose DRCSmartPackId has no matching pack row, and ORDER BY
        // gives the list in channel order.
        string sql = @"SELECT   DRCRelayId, DRCRelay.DRCSmartPackId, DRCSubnet, DRCNodeId, DRCRelayChannel, DRCRelayDescription, 
                                            BlinkWarnEnabled, BlinkOvrd, BlinkTime, 
                                            BlinkDelay, AnalogOperationEnabled, DimmingMax, DimmingCutOff, DimmingMin, PartialOn, PartialOff, 
                                            DemandResponseEnabled, DRSignal1, DRSignal2, DRSignal3, UseSystemDefaults
                                   FROM     DRCRelay INNER JOIN 
                                            DRCSmartPack ON DRCSmartPack.DRCSmartPackId = DRCRelay.DRCSmartPackId
                                   WHERE    DRCRelay.DRCSmartPackId=@panelId
                                   ORDER BY DRCRelayChannel";
        List<SqlCeParameter> params1 = new List<SqlCeParameter> { new SqlCeParameter("@panelId", this.Id) };
        this.dRCRelays.Clear();
        using (SqlCeDataReader relayReader = DBMgr.GetQueryReader(sql, params1)) {
          while (relayReader != null && relayReader.Read()) {
            Logger.LogMessage("Retrieving DRCRelay Info DRCSmartPack.DRCRelays.Count : " + dRCRelays.Count);
            // Null columns fall back to fixed defaults: blink warning on, blink override 4, blink
            // time 5, delay 1, analog off, dimming maximum 100, cut-off and minimum 0, partial on
            // and off 50.
            this.dRCRelays.Add(new DRCRelay {
              Id = (short)relayReader["DRCRelayId"],
              DRCSmartPackId = (short)relayReader["DRCSmartPackId"],
              Subnet = (byte)relayReader["DRCSubnet"],
              NodeId = (byte)relayReader["DRCNodeId"],
              Channel = (int)relayReader["DRCRelayChannel"],
              Description = relayReader["DRCRelayDescription"] == DBNull.Value ? string.Empty : ((string)relayReader["DRCRelayDescription"]).Trim(),
              BlinkWarnEnabled = relayReader["BlinkWarnEnabled"] == DBNull.Value ? true : (bool)relayReader["BlinkWarnEnabled"],
              BlinkOverrideTime = relayReader["BlinkOvrd"] == DBNull.Value ? (byte)4 : (byte)relayReader["BlinkOvrd"],
              BlinkTime = relayReader["BlinkTime"] == DBNull.Value ? (byte)5 : (byte)relayReader["BlinkTime"],
              BlinkDelayTime = relayReader["BlinkDelay"] == DBNull.Value ? (byte)1 : (byte)relayReader["BlinkDelay"],
              DeviceOperationConfiguration = relayReader["AnalogOperationEnabled"] == DBNull.Value ? false : (bool)relayReader["AnalogOperationEnabled"],
              PortDimmingMaxLevel = relayReader["DimmingMax"] == DBNull.Value ? (byte)100 : (byte)relayReader["DimmingMax"],
              PortDimmingCutOffLevel = relayReader["DimmingCutOff"] == DBNull.Value ? (byte)0 : (byte)relayReader["DimmingCutOff"],
              PortDimmingMinLevel = relayReader["DimmingMin"] == DBNull.Value ? (byte)0 : (byte)relayReader["DimmingMin"],
              PortPartialOnLevel = relayReader["PartialOn"] == DBNull.Value ? (byte)50 : (byte)relayReader["PartialOn"],
              PortPartialOffLevel = relayReader["PartialOff"] == DBNull.Value ? (byte)50 : (byte)relayReader["PartialOff"]
            });
            Logger.LogMessage("DRCRelay Added");
          }
          if (relayReader != null) {
            relayReader.Close();
          }
        }
        Logger.LogMessage("this.drcRelays.Size : " + dRCRelays.Count);
        return this.dRCRelays;
      }
    }

    /// <summary>
    /// Returns a new instance per row, ordered by subnet then node, with an empty list if the
    /// reader is null.
    /// </summary>
    public static List<DRCSmartPack> GetAllSmartPacks() {
      List<DRCSmartPack> smartPacks = new List<DRCSmartPack>();
      string sql = @"SELECT DRCSmartPackId, UserDefinedId, LumacanSubnet, LumacanNodeId, ChannelNumber,
	                              Convert(nchar, LumacanSubnet) + ':' + Convert(nchar, LumacanNodeId) AS LumaCANAddress, 
                                  DRCSmartPackDescription, DRCSmartPackSize, FirmwareVersionMajor, FirmwareVersionMinor, FirmwareVersionMaint
                            FROM  DRCSmartPack
                            ORDER BY LumacanSubnet, LumacanNodeId";
      using (SqlCeDataReader rs = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>())) {
        while (rs != null && rs.Read()) {
          smartPacks.Add(new DRCSmartPack {
            Id = (short)rs["DRCSmartPackId"],
            Description = rs["DRCSmartPackDescription"] == DBNull.Value ? string.Empty : ((string)rs["DRCSmartPackDescription"]).Trim(),
            Size = (Byte)rs["DRCSmartPackSize"],
            PortChannelNumber = (int)rs["ChannelNumber"] + 1,
            StartingChannelNumber = (int)rs["ChannelNumber"],
            ChannelNumberRange = ((int)rs["ChannelNumber"] + 1).ToString() + " - " + ((int)rs["ChannelNumber"] + (Byte)rs["DRCSmartPackSize"]).ToString(),
            Subnet = (byte)rs["LumacanSubnet"],
            NodeId = (byte)rs["LumacanNodeId"],
            LumaCANAddress = (string)rs["LumaCANAddress"],
            FirmwareVersionMajor = rs["FirmwareVersionMajor"] == DBNull.Value ? (byte)0 : (byte)rs["FirmwareVersionMajor"],
            FirmwareVersionMinor = rs["FirmwareVersionMinor"] == DBNull.Value ? (byte)0 : (byte)rs["FirmwareVersionMinor"],
            FirmwareVersionMaint = rs["FirmwareVersionMaint"] == DBNull.Value ? (byte)0 : (byte)rs["FirmwareVersionMaint"]
          });
        }
        if (rs != null) {
          rs.Close();
        }
      }
      return smartPacks;
    }

    /// <summary>
    /// The channel is the zero-based value written to ChannelNumber; channel 32 leaves
    /// PortChannelNumber at 33.
    /// </summary>
    public void NetworkInventoryUpdate(int channel) {
      Logger.LogMessage(string.Concat(new object[] { "DRCSmartpack channel number ", channel, "being updated for ", this.Id }));
      string sql = @"UPDATE DRCSmartPack
                           SET    ChannelNumber = @channel
                           WHERE  DRCSmartPackId = @drcSmartPackId";
      List<string> params1 = new List<string> { "@channel", "@drcSmartPackId" };
      List<object> values = new List<object> { channel, this.Id };
      DBMgr.ExecNonQuery(sql, params1, values);
      // Keeps the in-memory value in step with what GetAllSmartPacks would compute from the row
      // just written.
      this.PortChannelNumber = channel + 1;
      ChannelInfo channelInfo = new ChannelInfo();
      // Passes the same channel as both the second and third arguments, keyed by this pack's
      // NodeId.
      channelInfo.SaveChannelNumber(this.NodeId, channel, channel);
      Logger.LogMessage("DRCSmartPack.PortChannelNumber : " + this.PortChannelNumber);
    }

    /// <summary>
    /// Returns each group once, ordered by description, when at least one of the pack's relays
    /// falls inside a group range; a range of 10 to 20 matches a relay on channel 12.
    /// </summary>
    public static List<Group> GetAllChannelGroups(int SmartPackId) {
      List<Group> groups = new List<Group>();
      string sql = @"Select distinct gr.GroupDescription, gr.GroupId
                            FROM  Groups gr, GroupChannelRange gc, DRCSmartPack sp, DRCRelay r
                            WHERE gr.groupid = gc.groupid
                              and sp.DRCSmartPackId = r.DRCSmartPackId
                              and r.DRCRelayChannel >= gc.RangeStart 
                              and r.DRCRelayChannel <= gc.RangeStop
                              and sp.DRCSmartPackId = @smartPackId 
                            ORDER BY gr.GroupDescription 
                        ";
      
      List<SqlCeParameter> params1 = new List<SqlCeParameter> { new SqlCeParameter("@smartPackId", SmartPackId) };

      using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, params1)) {
        // Unlike the other readers here, this loop does not check for a null reader before calling
        // Read.
        while (reader.Read()) {
          groups.Add(new Group {
            Description = reader["GroupDescription"] == DBNull.Value ? string.Empty : ((string)reader["GroupDescription"]).Trim(),
            Id = (short)reader["GroupId"]
          });
        }
        reader.Close();
      }
      return groups;
    }
    /// <summary>
    /// Writes only the inherited Description; all other columns of the row keep their values.
    /// </summary>
    public void Save() {
      string sql = @"UPDATE DRCSmartPack 
                           SET    DRCSmartPackDescription = @description
                           WHERE  DRCSmartPackId = @smartPackId";
      List<string> params1 = new List<string> { "@description", "@smartPackId" };
      List<object> values = new List<object> { this.Description, this.Id };
      DBMgr.ExecNonQuery(sql, params1, values);
    }

    /// <summary>
    /// The device write comes first, so an exception from it leaves the pack, relay and channel
    /// rows in place.
    /// </summary>
    public void Delete() {
      
      // Sends a single zero byte for the DRCSmartPackCount sub-property to the device at this
      // pack's subnet and node.
      CommunicationMgr.WriteSysConfigMetadataProp(this.Subnet, this.NodeId, 0, 0, PrinoNo.LumaCANTranslate.SystemConfigMetaDBSubProps.DRCSmartPackCount, new byte[] { 0 });
      string sqlDelRelay = @"DELETE DRCSmartPack WHERE DRCSmartPackId = @id";
      DBMgr.ExecNonQuery(sqlDelRelay, new List<string> { "@id" }, new List<object> { this.Id });
      // Relay rows are removed by pack Id after the pack row, and the channel entry by NodeId.
      DRCRelay.Delete(this.Id);
      ChannelInfo.DeleteEntry(this.NodeId);
    }

    /// <summary>
    /// Holds no resources, so disposing does nothing, and instances stay usable after Dispose.
    /// </summary>
    public void Dispose() {
    }
    #endregion Methods
  }
}
