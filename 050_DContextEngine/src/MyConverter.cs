namespace DContextEngine
{
	internal static class MyConverter
	{
		internal static int ToInt32(string s)
		{
			int functionReturnValue = 0;

			try {
                int ToControl;
                ToControl = System.Convert.ToInt32(s);
                functionReturnValue = ToControl;
				return functionReturnValue;
			} catch {
                return 0;
			}
		}
        
		internal static double ToDouble(string s)
		{
			double functionReturnValue = 0;
			
			try {
                double ToControl;
                // Parsing goes through modBase.tDblVal rather than Convert, so the accepted number
                // formats are those of that helper.
                ToControl = modBase.tDblVal(s);
                functionReturnValue = ToControl;
				return functionReturnValue;
            } catch {
                return 0;
			}
		}
		
        internal static bool IsInt32(string s) {
            try {
                // Convert.ToInt32 returns 0 for a null string, so IsInt32(null) is true.
                System.Convert.ToInt32(s);
                return true;
            } catch {
                return false;
            }
        }
	}
}
