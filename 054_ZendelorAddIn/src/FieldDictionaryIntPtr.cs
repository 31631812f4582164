namespace Zendelor.AddIn
{
   /// <summary>
   /// Host item of the older constraint call, whose fields travelled as a dictionary of interface pointers; the type
   /// map names it (CDVSTAHostItemsInitializer). The manager now hands constraints their fields as pointer arrays
   /// (AddInRuntimeEnvironment.FireConstraint), so it never creates one.
   /// </summary>
   public class FieldDictionaryIntPtr
   {
   }
}
