namespace PCconfigToolApp.Entities
{
   using System;
   using System.Collections.Generic;
   using PCconfigToolApp.DataAccess;
   using System.Data.SqlServerCe;
   using PCconfigToolApp.UI.StringResources;

   /// <summary>
   /// This defines the entity model and access functionality for a behavior transition (in an agenda)
   /// </summary>
   public class AgendaTransition : IEntityListItem
   {
      /// <summary>
      /// Constants to denote the type of transition
      /// </summary>
      public enum TransitionType : byte
      {
         /// <summary>
         /// An absolute time transition
         /// </summary>
         Absolute = 0,

         /// <summary>
         /// An sunrise plus transition
         /// </summary>
         SR_plus = 1,

         /// <summary>
         /// An sunrise minus transition
         /// </summary>
         SR_minus,

         /// <summary>
         /// An sunset plus transition
         /// </summary>
         SS_plus,

         /// <summary>
         /// An sunset minus transition
         /// </summary>
         SS_minus
      }
      /// <summary>
      /// Gets or sets the agenda behavior unique identifier
      /// </summary>
      public int Id { get; set; }

      /// <summary>
      /// Gets or sets the agenda unique identifier
      /// </summary>
      public short AgendaId { get; set; }

      /// <summary>
      /// Gets or sets the behavior unique identifier
      /// </summary>
      public byte BehaviorId { get; set; }

      /// <summary>
      /// Gets or sets the description
      /// </summary>
      public string Description { get; set; }

      /// <summary>
      /// Gets or sets the transition time
      /// </summary>
      public Nullable<DateTime> TransitionTime { get; set; }

      /// <summary>
      /// Gets or sets the transition time's hour
      /// </summary>
      public byte StartHour { get; set; }

      /// <summary>
      /// Gets or sets the transition time's minute
      /// </summary>
      public byte StartMin { get; set; }

      /// <summary>
      /// Gets or sets the delay before the switch action is allowed
      /// </summary>
      public byte SwitchDelay { get; set; }

      /// <summary>
      /// Gets or sets the delay before the occupancy sensor action is allowed
      /// </summary>
      public byte OccSensorDelay { get; set; }

      /// <summary>
      /// Gets or sets the delay before the photocell action is allowed
      /// </summary>
      public byte PhotocellDelay { get; set; }
      
      /// <summary>
      /// Gets or sets the delay before the blinkwarn blink action is allowed
      /// </summary>
      public byte BlinkwarnBlink { get; set; }
      
      /// <summary>
      /// Gets or sets the delay before the blinkwarn off action is allowed
      /// </summary>
      public byte BlinkwarnOffDuration { get; set; }
      
      /// <summary>
      /// Gets or sets the delay before the blinkwarn-off-override action is allowed
      /// </summary>
      public byte BlinkwarnOffOverride { get; set; }

      /// <summary>
      /// Gets or sets the transition type
      /// </summary>
      public TransitionType TransitionTypeVal { get; set; }

      /// <summary>
      /// Gets or sets a textual description of the transition's time
      /// </summary>
      public string TransitionTimeDescription { get; set; }

      /// <summary>
      /// Gets or sets the embedded DB unit's allocated entry number to hold this transition record
      /// </summary>
      public byte EmbeddedNumber { get; set; }

      /// <summary>
      /// Retrieves the transition time desription using the specified time and type
      /// </summary>
      /// <param name="transitionType">The transition type</param>
      /// <param name="transitionHour">The hour of the transition</param>
      /// <param name="transitionMin">The minute of the transition</param>
      /// <returns>The transition time description</returns>
      public static string GetTransitionTimeDescription(TransitionType transitionType, byte transitionHour, byte transitionMin)
      {
         string desc = string.Empty;

         if (transitionType == TransitionType.SR_plus)
         {
            desc += ControlResources.SR_plus;
         }
         else if (transitionType == TransitionType.SR_minus)
         {
            desc += ControlResources.SR_minus;
         }
         else if (transitionType == TransitionType.SS_plus)
         {
            desc += ControlResources.SS_plus;
         }
         else if (transitionType == TransitionType.SS_minus)
         {
            desc += ControlResources.SS_minus;
         }
         else
         {
            // The date part is a fixed placeholder; only the hour and minute are used for display,
            // and an hour above 23 or minute above 59 throws here.
            DateTime dt = new DateTime(1900, 1, 1, transitionHour, transitionMin, 0);

            // With no current project the 12-hour form is used, so 14:05 shows as "2:05 PM".
            if (Project.Current != null && Project.Current.Is24HourClockUsed)
            {
               desc = dt.ToString("H:mm");
            }
            else
            {
               desc = dt.ToString("h:mm tt");
            }
         }

         // append the hour and minutes offset for sunrise/sunset relative transitions
         if (transitionType != TransitionType.Absolute)
         {
            // For relative types the hour and minute are an offset, not a clock time: sunset plus
            // 1 hour 5 minutes gives the sunset-plus text followed by "1:05".
            desc = desc + transitionHour + ":";
            // Minutes below ten are zero-padded so 7 minutes reads "07"; the hour is never padded.
            desc += transitionMin < 10 ? "0" + transitionMin : transitionMin.ToString();
         }

         return desc;
      }

      /// <summary>
      /// Creates an agenda behavior
      /// </summary>
      /// <param name="agendaId">The agenda id</param>
      /// <param name="startHour">The start hour</param>
      /// <param name="startMin">The start minute</param>
      /// <param name="behaviorId">The behavior id</param>
      /// <param name="transitionType">The type of transition</param>
      /// <param name="overrides">Any overrides associated with the agenda behavior</param>
      /// <returns>A new instance of the agenda behavior entity</returns>
      public static AgendaTransition Create(short agendaId, byte startHour, byte startMin, byte behaviorId, TransitionType transitionType, int[] overrides)
      {
         // Each agenda owns a block of 24 transition ids, matching the per-agenda transition
         // limit: agenda 3 starts at (3-1)*24+1 = 49.
         int minId = ((agendaId - 1) * 24) + 1;
         string sql = "SELECT AgendaBehaviorId \r\n" +
                         "                                           FROM   AgendaBehaviors \r\n" +
                         "                                           WHERE  AgendaBehaviorId >= @nextKey ORDER BY AgendaBehaviorId";
         List<SqlCeParameter> parmList = new List<SqlCeParameter>() { 
               new SqlCeParameter("@nextKey", minId) 
            };

         int newId = DBMgr.GetNextKey(minId, sql, parmList);

         // get the next embedded device entry number 
         minId = 1;
         // Entry numbers are numbered separately within each agenda, starting at 1, and are the
         // slot the panel uses for this record.
         sql = "SELECT EmbeddedDBEntryNumber FROM AgendaBehaviors WHERE AgendaId = @AgendaId ORDER BY EmbeddedDBEntryNumber";
         parmList = new List<SqlCeParameter>() { 
            new SqlCeParameter("@AgendaId", agendaId) 
            };
         byte embeddedEntryNumber = (byte)DBMgr.GetNextKey(minId, sql, parmList);

         // The switch delay as given is stored locally, while a zero is sent to the panel as 255;
         // saving it first keeps the database value at zero.
         int savedSwitchDelay = overrides[1];

         // This writes back into the caller's array, so the caller sees 255 afterwards.
         if (overrides[1] == 0)
         {
            overrides[1] = 255;
         }

         // During an import the panel is not updated; only the local record is written.
         if (!ConfigurationMgr.isImportProcessing)
         {
            CommunicationMgr.UpdateAgendaTransition(agendaId, (short)newId, startHour, startMin, behaviorId, overrides, (byte)transitionType, embeddedEntryNumber);
         }

         sql = "INSERT INTO AgendaBehaviors (AgendaBehaviorId, AgendaId, BehaviorId, StartHour, \r\n" +
                 "                                                        StartMin, SwitchDelay, OccSensorDelay, PhotocellDelay, \r\n" +
                 "                                                        BlinkwarnBlink, BlinkwarnOffDuration, BlinkwarnOffOverride, \r\n" +
                 "                                                        TransitionType, EmbeddedDBEntryNumber)\r\n" +
                 "                           VALUES (@agendaBehaviorId, @agendaId, @behaviorId, @startHour, @startMin, \r\n" +
                 "                                   @SwitchDelay, @OccSensorDelay, @PhotocellDelay, @BlinkwarnBlink, \r\n" +
                 "                                   @BlinkwarnOffDuration, @BlinkwarnOffOverride, @TransitionType,\r\n" +
                 "                                   @EmbeddedDBEntryNumber)";
         // The key and value lists are matched by position, so their order must stay aligned.
         List<string> keyList = new List<string>() { "agendaBehaviorId", "@agendaId", "@behaviorId", "@startHour", "@startMin", 
               "@SwitchDelay", "@OccSensorDelay", "@PhotocellDelay", "@BlinkwarnBlink", "@BlinkwarnOffDuration", 
               "@BlinkwarnOffOverride", "@TransitionType", "@EmbeddedDBEntryNumber" };
         // The overrides array order is occupancy, switch, blinkwarn blink, photocell, blinkwarn
         // off override, blinkwarn off duration, which differs from the column order here.
         List<object> valList = new List<object> { newId, agendaId, behaviorId, startHour, startMin, savedSwitchDelay, 
               overrides[0], overrides[3], overrides[2], overrides[5], overrides[4], transitionType, embeddedEntryNumber };

         DBMgr.ExecNonQuery(sql, keyList, valList);

         return new AgendaTransition()
         {
            Id = (short)newId,
            AgendaId = agendaId,
            StartHour = startHour,
            StartMin = startMin,
            TransitionTime = new Nullable<DateTime>(new DateTime(1900, 1, 1, startHour, startMin, 0, 0)),
            BehaviorId = behaviorId,
            Description = Behavior.GetBehaviorDescription(behaviorId),
            SwitchDelay = (byte)(savedSwitchDelay),
            OccSensorDelay = (byte)overrides[0],
            PhotocellDelay = (byte)overrides[3],
            BlinkwarnBlink = (byte)overrides[2],
            BlinkwarnOffDuration = (byte)overrides[5],
            BlinkwarnOffOverride = (byte)overrides[4],
            TransitionTypeVal = transitionType,
            TransitionTimeDescription = GetTransitionTimeDescription(transitionType, startHour, startMin),
            EmbeddedNumber = embeddedEntryNumber
         };
      }

      /// <summary>
      /// Saves the current state of data back to the database
      /// </summary>
      public void Save()
      {
         // The description is rebuilt first so it matches the hour, minute and type being saved.
         this.TransitionTimeDescription = GetTransitionTimeDescription(this.TransitionTypeVal, this.StartHour, this.StartMin);

         // This array follows the same slot order that Create expects, since the panel update
         // reads it by position.
         int[] overrides = new int[6] { 
            this.OccSensorDelay, 
            this.SwitchDelay, 
            this.BlinkwarnBlink, 
            this.PhotocellDelay, 
            this.BlinkwarnOffOverride, 
            this.BlinkwarnOffDuration
         };
         
         // Unlike Create, the switch delay goes to the panel unchanged here, so a zero is not
         // turned into 255, and this is sent even during import processing.
         CommunicationMgr.UpdateAgendaTransition(AgendaId, (short)this.Id, this.StartHour, this.StartMin, this.BehaviorId, overrides, (byte)this.TransitionTypeVal, this.EmbeddedNumber);

         string sql = "UPDATE AgendaBehaviors\r\n" +
                            "                           SET    BehaviorId = @BehaviorId,\r\n" +
                            "                                  StartHour = @StartHour,\r\n" +
                            "                                  StartMin = @StartMin,                            \r\n" +
                            "                                  SwitchDelay = @SwitchDelay, \r\n" +
                            "                                  OccSensorDelay = @OccSensorDelay, \r\n" +
                            "                                  PhotocellDelay = @PhotocellDelay, \r\n" +
                            "                                  BlinkwarnBlink = @BlinkwarnBlink, \r\n" +
                            "                                  BlinkwarnOffDuration = @BlinkwarnOffDuration, \r\n" +
                            "                                  BlinkwarnOffOverride = @BlinkwarnOffOverride,\r\n" +
                            "                                  TransitionType = @transitionType\r\n" +
                            "                           WHERE  AgendaBehaviorId = @agendaBehaviorId";
         List<string> keyList = new List<string>() { "@behaviorId",
                                 "@startHour",
                                 "@startMin",
                                 "@SwitchDelay", 
                                 "@OccSensorDelay", 
                                 "@PhotocellDelay", 
                                 "@BlinkwarnBlink", 
                                 "@BlinkwarnOffDuration",
                                 "@BlinkwarnOffOverride", 
                                 "@agendaBehaviorId",
                                 "@transitionType" };
         List<object> valList = new List<object> { this.BehaviorId, 
                                                   this.StartHour, 
                                                   this.StartMin, 
                                                   this.SwitchDelay, 
                                                   this.OccSensorDelay, 
                                                   this.PhotocellDelay, 
                                                   this.BlinkwarnBlink, 
                                                   this.BlinkwarnOffDuration,
                                                   this.BlinkwarnOffOverride, 
                                                   this.Id,
                                                   (byte)this.TransitionTypeVal };
         DBMgr.ExecNonQuery(sql, keyList, valList);
      }

      /// <summary>
      /// Deletes the agenda behavior from the database.
      /// </summary>
      public void Delete()
      {
         // The panel entry is removed before the local row so both are keyed by the same id.
         CommunicationMgr.DeleteAgendaTransition((short)this.Id);
         string sql = "DELETE AgendaBehaviors WHERE AgendaBehaviorId = @id";
         List<string> keyList = new List<string>() { "@id" };
         List<object> valList = new List<object>() { this.Id };
         DBMgr.ExecNonQuery(sql, keyList, valList);
      }
   }
}
