namespace PCconfigToolApp.Entities
{
   using System;

   using System.Collections.Generic;
   using PCconfigToolApp.DataAccess;

   /// <summary>
   /// This defines the entity model and data access for the various cities' astronomical data reflected in the system's database
   /// </summary>   
   public class City
   {
      /// <summary>
      /// The city's unique identifier
      /// </summary>
      public short CityId { get; set; }

      /// <summary>
      /// The name of the city the data reflects
      /// </summary>
      public string CityName { get; set; }

      /// <summary>
      /// The latitude of the city
      /// </summary>
      public short Latitude { get; set; }

      /// <summary>
      /// The time of the date's sunrise (hour precision)
      /// </summary>
      public byte SunriseHour { get; set; }

      /// <summary>
      /// The time of the date's sunrise (minute precision)
      /// </summary>
      public byte SunriseMinute { get; set; }

      /// <summary>
      /// The time of the date's sunset (hour precision)
      /// </summary>
      public byte SunsetHour { get; set; }

      /// <summary>
      /// The time of the date's sunset (minute precision)
      /// </summary>
      public byte SunsetMinute { get; set; }

      /// <summary>
      /// The date the sunrise and sunset times apply to
      /// </summary>
      public DateTime SRSSDate { get; set; }

      /// <summary>
      /// Retrieves all cities in the database ordered by city name
      /// </summary>
      /// <returns>A listing of all available city entities from the database</returns>
      public static List<City> GetAllCities()
      {
         List<City> cities = new List<City>();
         // The column list must keep these names because each row is read back by column name, not
         // by position.
         string sql = "SELECT   CityId, CityName, Latitude, SunriseHour, SunriseMinute, SunsetHour, \r\n" +
                      "                                    SunsetMinute, SRSSDate\r\n" +
                      "                           FROM     CityAstronomicalData\r\n" +
                      "                           ORDER BY CityName";


         // An empty parameter list is passed since the query takes no filter; every city row is
         // returned.
         using (var reader = DBMgr.GetSystemQueryReader(sql, new List<System.Data.SqlServerCe.SqlCeParameter>()))
         {
            while (reader.Read())
            {
               // The casts expect the exact column types (smallint, tinyint, datetime); a column
               // of another type or a NULL value throws an invalid cast here.
               cities.Add(new City() {
                              CityId = (short)reader["CityId"],
                              CityName = (string)reader["CityName"],
                              Latitude = (short)reader["Latitude"],
                              SunriseHour = (byte)reader["SunriseHour"],
                              SunriseMinute = (byte)reader["SunriseMinute"],
                              SunsetHour = (byte)reader["SunsetHour"],
                              SunsetMinute = (byte)reader["SunsetMinute"],
                              SRSSDate = (DateTime)reader["SRSSDate"]
                           });
            }

            reader.Close();
         }

         // An empty database yields an empty list, never null.
         return cities;
      }
   }
}
