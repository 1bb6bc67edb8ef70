namespace PCconfigToolApp.Entities
{
   using System;
   using System.Collections.Generic;
   using PCconfigToolApp.DataAccess;
   using System.Data.SqlServerCe;

   /// <summary>
   /// This class describes the entity and data model of an agenda. Agendas are used in schedules, to make up the 24 hour schedule day.
   /// </summary>
   public class Agenda
   {
      /// <summary>
      /// The maximum number of agenda transitions per agenda
      /// </summary>
      public const int MAX_TRANSITIONS_PER_AGENDA = 24;

      /// <summary>
      /// The maximum number of agendas per schedule
      /// </summary>
      public const int MAX_AGENDAS_PER_SCHEDULE = 23;

      /// <summary>
      /// The collection of transitions contained in the agenda
      /// </summary>
      private SortedList<string, AgendaTransition> transitions;

      /// <summary>
      /// Gets or sets an indication of whether the agenda is freshly created but has no behavior mappings
      /// </summary>
      public bool IsNew { get; set; }

      /// <summary>
      /// Gets or sets the unique identifier for this agenda
      /// </summary>
      public short? Id { get; set; }

      /// <summary>
      /// Gets or sets the schedule in which this agenda belongs to
      /// </summary>
      public int ScheduleId { get; set; }

      /// <summary>
      /// Gets the collection of transitions contained in the agenda
      /// </summary>
      public SortedList<string, AgendaTransition> Transitions
      {
         // Transitions load lazily on first access and are cached until ResetTransitions clears
         // them.
         get
         {
            if (this.transitions == null)
            {
               this.transitions = new SortedList<string, AgendaTransition>();
               // The Time column builds a clock time from the stored hour and minute so absolute
               // entries can be sorted by time.
               string sql = "SELECT AgendaBehaviorId, BehaviorId, \r\n" +
                            "                                          CAST(CONVERT(NCHAR(2),StartHour) + ':' + CONVERT(NCHAR(2),StartMin) AS DATETIME) AS Time,\r\n" +
                            "                                          StartHour, StartMin, SwitchDelay, OccSensorDelay, PhotocellDelay, BlinkwarnBlink, \r\n" +
                            "                                          BlinkwarnOffDuration, BlinkwarnOffOverride, TransitionType, EmbeddedDBEntryNumber\r\n" +
                            "                                   FROM   AgendaBehaviors\r\n" +
                            "                                   WHERE  AgendaBehaviors.AgendaId = @AgendaId";

               // An agenda without an id queries agenda 0, which yields an empty list, but reading
               // any row would then fail on Id.Value.
               using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, new List<SqlCeParameter>() { new SqlCeParameter("@AgendaId", this.Id ?? 0) }))
               {
                  List<AgendaTransition> toSort = new List<AgendaTransition>();
                  while (reader.Read())
                  {
                     toSort.Add(new AgendaTransition() { 
                              Id = (short)reader["AgendaBehaviorId"],
                              AgendaId = (short)this.Id.Value,
                              BehaviorId = (byte)reader["BehaviorId"],
                              Description = Behavior.GetBehaviorDescription((byte)reader["BehaviorId"]),
                              TransitionTime = new Nullable<DateTime>((DateTime)reader["Time"]),
                              StartHour = (byte)reader["StartHour"],
                              StartMin = (byte)reader["StartMin"],
                              SwitchDelay = (byte)reader["SwitchDelay"],
                              OccSensorDelay = (byte)reader["OccSensorDelay"],
                              PhotocellDelay = (byte)reader["PhotocellDelay"],
                              BlinkwarnBlink = (byte)reader["BlinkwarnBlink"],
                              BlinkwarnOffDuration = (byte)reader["BlinkwarnOffDuration"],
                              BlinkwarnOffOverride = (byte)reader["BlinkwarnOffOverride"],
                              TransitionTypeVal = (AgendaTransition.TransitionType)reader["TransitionType"],
                              TransitionTimeDescription = AgendaTransition.GetTransitionTimeDescription((AgendaTransition.TransitionType)reader["TransitionType"], (byte)reader["StartHour"], (byte)reader["StartMin"]),
                              EmbeddedNumber = (byte)reader["EmbeddedDBEntryNumber"]
                           });
                  }
                  reader.Close();

                  // build the key more complicated so it sorts with absolute times mixed in with sunrise/sunset relative entries
                  foreach (AgendaTransition transition in toSort)
                  {
                     if (transition.TransitionTypeVal == AgendaTransition.TransitionType.Absolute)
                     {
                        // The transition id is appended to each key so two transitions at the same
                        // time still get distinct keys; "HH:mm" pads hours so keys sort in clock
                        // order.
                        this.transitions.Add(transition.TransitionTime.Value.ToString("HH:mm") + transition.Id, transition);
                     }
                     else
                     {
                        // Relative entries are keyed by their display text, so they sort by that
                        // text among the absolute times rather than by actual time.
                        this.transitions.Add(transition.TransitionTimeDescription + transition.Id, transition);
                     }
                  }
               }
            }

            return this.transitions;
         }
      }

      /// <summary>
      /// Creates a new agenda
      /// </summary>
      /// <param name="scheduleId">The schedule to which the agenda belongs</param>
      /// <returns>A new instance of the agenda entity</returns>
      public static Agenda Create(byte scheduleId)
      {
         // Existing agenda ids for the schedule feed the next-key search so a free id in the
         // schedule's block is picked.
         string sql = "SELECT AgendaId \r\n" +
                         "                           FROM   Agenda \r\n" +
                         "                           WHERE  ScheduleId = @schedId ORDER BY AgendaId";
         List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@schedId", scheduleId) };
         // Each schedule owns a block of 23 agenda ids: schedule 2 starts at (2-1)*23+1 = 24.
         int minId = ((scheduleId - 1) * Agenda.MAX_AGENDAS_PER_SCHEDULE) + 1;
         int newId = DBMgr.GetNextKey(minId, sql, parms);

         // The panel is told about the agenda before the local row is inserted.
         CommunicationMgr.CreateAgenda((short)newId);
         // Import does the local insert, so creating and importing share one insert path.
         return Agenda.Import(scheduleId, (short)newId);
      }

      /// <summary>
      /// Imports an agenda
      /// </summary>
      /// <param name="scheduleId">The schedule to which the agenda belongs</param>
      /// <param name="agendaId">The agenda id</param>
      /// <returns>A new instance of the agenda entity</returns>
      public static Agenda Import(byte scheduleId, short agendaId)
      {
         // Import writes only the local row and does not contact the panel.
         string sql = "INSERT INTO Agenda (AgendaId, ScheduleId) \r\n" +
                         "                           VALUES (@agendaId, @scheduleId)";
         List<string> keys = new List<string>() { "@agendaId", "@scheduleId" };
         List<object> vals = new List<object>() { agendaId, scheduleId };
         DBMgr.ExecNonQuery(sql, keys, vals);

         // The returned agenda has no schedule id set, so ScheduleId stays zero on this instance.
         return new Agenda()
         {
            Id = agendaId
         };
      }

      /// <summary>
      /// Gets an agenda from the database
      /// </summary>
      /// <param name="agendaId">The unique id of the agenda</param>
      /// <returns>A new instance of the agenda entity</returns>
      public static Agenda GetAgenda(short agendaId)
      {
         Agenda agenda = null;
         string sql = "SELECT AgendaId, ScheduleId \r\n" +
                           "                           FROM   Agenda \r\n" +
                           "                           WHERE  AgendaId = @agendaId";
         List<SqlCeParameter> parms = new List<SqlCeParameter>() { new SqlCeParameter("@agendaId", agendaId) };

         using (SqlCeDataReader reader = DBMgr.GetQueryReader(sql, parms))
         {
            // Only the first matching row is read; null is returned when no agenda has this id.
            if (reader.Read())
            {
               agenda = new Agenda() { 
                  Id = (short)reader["AgendaId"], 
                  ScheduleId = (byte)reader["ScheduleId"],                 
               };
            }
            reader.Close();
         }

         return agenda;
      }

      /// <summary>
      /// Deletes the agenda from the database
      /// </summary>
      public void Delete()
      {
         // Id must be set here; an agenda without an id throws before anything is deleted.
         CommunicationMgr.DeleteAgenda(this.Id.Value);

         string sql = "DELETE Agenda WHERE AgendaId=@AgendaId";
         List<string> keyList = new List<string>() { "@AgendaId" };
         List<object> valList = new List<object>() { this.Id };
         DBMgr.ExecNonQuery(sql, keyList, valList);
      }

      /// <summary>
      /// Clears existing transition entities so they are retrieved from database on next query refresh attempt
      /// </summary>
      public void ResetTransitions()
      {
         // The next read of Transitions reloads from the database.
         this.transitions = null;
      }
   }
}
