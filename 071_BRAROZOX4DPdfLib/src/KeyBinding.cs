/*
 * Holds one key binding, which ties a key code, a modifier value and a context number to a list of
 * commands given as one string, two strings or a ready-made list.
 */
namespace BRAROZO.X4D.PdfLib {

//------------------------------------------------------------------------
// KeyBinding
//------------------------------------------------------------------------

   internal class KeyBinding : System.Object
   {
      #region Constructor
      public KeyBinding (int codeA, int modsA, int contextA, string cmd0) {
         code = codeA;
         mods = modsA;
         context = contextA;
         cmds = new GList ();
         cmds.append ((object)cmd0);
      }
    

      public KeyBinding (int codeA, int modsA, int contextA, string cmd0,
              string cmd1) {
         code = codeA;
         mods = modsA;
         context = contextA;
         cmds = new GList ();
         cmds.append ((object)cmd0);
         cmds.append ((object)cmd1);
      }

      /// <summary>
      /// Uses the caller's list as given, with no new list built.
      /// </summary>
      public KeyBinding (int codeA, int modsA, int contextA, GList cmdsA) {
         code = codeA;
         mods = modsA;
         context = contextA;
         cmds = cmdsA;
      }
    #endregion

   

      #region Fields
      public int code;
      public int mods;
      public int context;
      /// <summary>
      /// The two string constructors fill a fresh list with their commands in argument order.
      /// </summary>
      public GList cmds;
    #endregion
   }
}
