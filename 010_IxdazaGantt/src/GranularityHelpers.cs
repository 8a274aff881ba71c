using System;

namespace Ixdaza.Gantt
{
	/// <summary>
	/// Provides methods and constants for performing operations with Granularities
	/// </summary>
	public sealed class GranularityHelpers
	{
		private delegate int RoundingFunction (int d, int m);

		/// <summary>
		/// Integer rounding of d to a multiple of m. Example with m=900: Ceil(1000)=1800,
		/// Floor(1000)=900, Near(1000)=900. It assumes d is at least 0 and m above 0.
		/// </summary>
		private static int CeilMultiple(int d, int m)
		{
			return ((d + m - 1) / m) * m;
		}

		private static int FloorMultiple (int d, int m)
		{
			return ((d) / m) * m;
		}

		private static int NearMultiple (int d, int m)
		{
			return ((d + m / 2) / m) * m;
		}

		/// <summary>
		/// Returns how many Granularities fit into a day
		/// </summary>
		/// <param name="granularity">The unit to check (time steps)</param>
		/// <returns></returns>
        public static double GetDayFactor(Granularities granularity)
		{
			// The numeric value of a Granularities member is taken as the number of its steps per
			// day.
			return (int)granularity;
		}

		/// <summary>
		/// Returns what part of a day equals one of the supplied Granularity Unit
		/// </summary>
		/// <param name="granularity"></param>
		/// <returns></returns>
        public static double GetDayQuotient(Granularities granularity)
		{
            return 1.0 / (double)(int)granularity;
		}

		/// <summary>
		/// Maps a rounding mode to the multiple rounding routine. Any other mode throws.
		/// </summary>
		private static GranularityHelpers.RoundingFunction GetRoundingFunction (GranularityRoundingModes roundingMode)
		{
			switch (roundingMode)
			{
				case GranularityRoundingModes.Floor : 
					return FloorMultiple;
				case GranularityRoundingModes.Ceiling : 
					return CeilMultiple ;
				case GranularityRoundingModes.Round: 
					return NearMultiple ;
				default :
					throw new Exception("unknown rounding type");
			}
		}

		///<summary>
		///Rounds the supplied DateTime value to match the supplied Granularity.
		///</summary>
		///<param name="dt">The original DateTime value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<param name="roundingMode">The mode to use while rounding.</param> 
		///<returns>A rounded DateTime value.</returns>
        public static System.DateTime RoundDate(System.DateTime dt, Granularities granularity, GranularityRoundingModes roundingMode)
		{
            // MinValue and MaxValue act as open-range markers and are returned as they are.
            if ((dt == System.DateTime.MinValue) || (dt == System.DateTime.MaxValue))
			{
				return dt;
			}

            // Rounds the seconds since midnight to the step length 86400/granularity. Example: a
            // step of 96 per day is 900 s, and 10:07:40 floors to 10:00. Ceiling or Round near
            // midnight can move the result to the next day. Sub-second parts are dropped.
            return dt.Date.AddSeconds(GetRoundingFunction(roundingMode) (dt.Hour * 3600 + dt.Minute * 60 + dt.Second, 86400 / (int)granularity));
		}

		///<summary>
		///Returns a DateTime value rounded to the next smaller value of the Granularity.
		///</summary>
		///<param name="dt">The original DateTime value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<returns>A rounded DateTime value.</returns>
        public static System.DateTime FloorDate(System.DateTime dt, Granularities granularity)
		{
			return RoundDate (dt, granularity, GranularityRoundingModes.Floor);
		}

		///<summary>
		///Returns a DateTime value rounded to the next larger value of the Granularity.
		///</summary>
		///<param name="dt">The original DateTime value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<returns>A rounded DateTime value.</returns>
        public static System.DateTime CeilDate(System.DateTime dt, Granularities granularity)
		{
			return RoundDate (dt, granularity, GranularityRoundingModes.Ceiling);
		}

		///<summary>
		///Returns a DateTime value rounded to the next smaller or larger value of the Granularity.
		///</summary>
		///<param name="dt">The original DateTime value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<returns>A rounded DateTime value.</returns>
        public static System.DateTime RoundDate(System.DateTime dt, Granularities granularity)
		{
			return RoundDate (dt, granularity, GranularityRoundingModes.Round);
		}

		///<summary>
		///Rounds the supplied TimeSpan value to match the supplied Granularity.
		///</summary>
		///<param name="ts">The original TimeSpan value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<param name="roundingMode">The mode to use while rounding.</param> 
		///<returns>A rounded TimeSpan value.</returns>
        public static System.TimeSpan RoundTimeSpan(System.TimeSpan ts, Granularities granularity, GranularityRoundingModes roundingMode)
		{
			// Zero and the extreme values are returned unchanged. This also keeps Abs from
			// overflowing on MinValue.
			if((ts == System.TimeSpan.MinValue) || (ts == System.TimeSpan.MaxValue) || (ts == System.TimeSpan.Zero))
			{
				return ts;
			}

            if (ts > System.TimeSpan.Zero)
			{
				// Minute steps are rounded in seconds. All other granularities work in whole
				// minutes, so seconds are dropped before rounding.
				if (granularity == Granularities.Minute)
				{
					return System.TimeSpan.FromSeconds(GetRoundingFunction (roundingMode) (ts.Days * 86400 + ts.Hours * 3600 + ts.Minutes * 60 + ts.Seconds, 86400 / (int) granularity));
				}
				else
				{
                    return System.TimeSpan.FromMinutes(GetRoundingFunction(roundingMode)(ts.Days * 1440 +ts.Hours * 60 + ts.Minutes, 1440 / (int) granularity));
				}
			}
			else
			{
				// Negative spans are rounded by absolute size and then negated. Floor therefore
				// moves toward zero here, not downward.
				if (granularity == Granularities.Minute)
				{
					return System.TimeSpan.FromSeconds(GetRoundingFunction (roundingMode) (System.Math.Abs(ts.Days) * 86400 + System.Math.Abs(ts.Hours) * 3600 + System.Math.Abs(ts.Minutes) * 60 + System.Math.Abs(ts.Seconds), 86400 / (int) granularity) * -1);
				}
				else
				{
                    return System.TimeSpan.FromMinutes(GetRoundingFunction(roundingMode)(System.Math.Abs(ts.Days) * 1440 + System.Math.Abs(ts.Hours) * 60 + System.Math.Abs(ts.Minutes), 1440 / (int)granularity) * -1);
				}
			}

        }

		///<summary>
		///Returns a TimeSpan value rounded to the next smaller value of the Granularity.
		///</summary>
		///<param name="ts">The original TimeSpan value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<returns>A rounded TimeSpan value.</returns>
        public static System.TimeSpan FloorTimeSpan(System.TimeSpan ts, Granularities granularity)
		{
			return RoundTimeSpan (ts, granularity, GranularityRoundingModes.Floor);
		}

		///<summary>
		///Returns a TimeSpan value rounded to the next larger value of the Granularity.
		///</summary>
		///<param name="ts">The original TimeSpan value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<returns>A rounded TimeSpan value.</returns>
        public static System.TimeSpan CeilTimeSpan(System.TimeSpan ts, Granularities granularity)
		{
			return RoundTimeSpan (ts, granularity, GranularityRoundingModes.Ceiling);
		}

		///<summary>
		///Returns a TimeSpan value rounded to the next smaller or larger value of the Granularity.
		///</summary>
		///<param name="ts">The original TimeSpan value.</param>
		///<param name="granularity">The Granularity unit to use.</param> 
		///<returns>A rounded TimeSpan value.</returns>
        public static System.TimeSpan RoundTimeSpan(System.TimeSpan ts, Granularities granularity)
		{
			return RoundTimeSpan (ts, granularity, GranularityRoundingModes.Round);
		}

		/// <summary>
		/// Supplies the smallest TimeSpan value that can be represented by the supplied Granularity.
		/// </summary>
		/// <param name="granularity">The Granularity.</param>
		/// <returns>A TimeSpan value.</returns>
        public static System.TimeSpan MinTimespanForGranularity (Granularities granularity)
		{
            // The span of one step, for example 1/24 day for a value of 24.
            return System.TimeSpan.FromDays(GetDayQuotient(granularity));
		}
	}
}
