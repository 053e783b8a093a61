/*
 * Holds the despeckle settings (black level, white level and filter type) in static fields, so
 * every instance reads and writes the same values. The defaults are 7, 248 and the adaptive
 * filter.
 */
namespace TorneTro
{
	public class PTGGFXFilters
	{
		public PTGGFXFilters()
		{
		}

		public int BlackLevel
		{
			get
			{
				return PTGGFXFilters.black_level;
			}
			set
			{
				PTGGFXFilters.black_level = value;
			}
		}

		public PTGGFXFilters.FENRIZADespeckleFilterTypes DespeckleFilterType
		{
			get
			{
				return (PTGGFXFilters.FENRIZADespeckleFilterTypes)PTGGFXFilters.filter_type;
			}
			set
			{
				PTGGFXFilters.filter_type = (int)value;
			}
		}

		public int WhiteLevel
		{
			get
			{
				return PTGGFXFilters.white_level;
			}
			set
			{
				PTGGFXFilters.white_level = value;
			}
		}

		private static int black_level = 7;

		private static int white_level = 248;

		private static int filter_type = (int)PTGGFXFilters.FENRIZADespeckleFilterTypes.DespeckleFilter_Adpative;

		public enum FENRIZADespeckleFilterTypes
		{
			DespeckleFilter_Adpative = 1,
			/// <summary>
			/// Gets the value 2, following the adaptive filter's 1.
			/// </summary>
			DespeckleFilter_Recursive
		}
	}
}
