/*
 * Checks candidate table lines against rule classes compiled at run time from C# source. The
 * constructor reads the rule names configured for the caller's table and search configuration from
 * the "Rules" config node and notes which are flagged bad. PrepareRule compiles each rule source
 * once per process into an assembly on disk and stores it in the static RuleAssemblies dictionary,
 * which all instances share. CustomChecks and CustomCheck scan those assemblies, create matching
 * types as IRule and evaluate them on a line's field values and boxes. A rule is visible to the
 * checks only after PrepareRule has registered its assembly, and named mutexes coordinate
 * directory creation and compilation between processes.
 */
using BRAROZO.X4D.Context.Internal;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Drawing;
using Microsoft.CSharp;
using Zendelor.LibDGraph2.Interop;


namespace DContextEngine.Finders
{
    public class CArithmeticChecks
    {
        #region private vars
        /// <summary>
        /// Supplies TableName and SearchConfiguration, which filter both the configured rule names
        /// and the compiled assembly keys.
        /// </summary>
        protected ITableFinder Caller = null;
        /// <summary>
        /// Holds every configured rule name for the table, as "Rule" or "Config.Rule"; BadRules
        /// holds the subset whose RuleIsBad attribute parses as true.
        /// </summary>
        private HashSet<string> ValidRules=null;
        private HashSet<string> BadRules = null;
        /// <summary>
        /// Used to map compiled class names such as "Cfg__SumCheck" to configured names such as
        /// "Cfg.SumCheck".
        /// </summary>
        private string _SearchConfig;
        #endregion

        /// <summary>
        /// load the rules configured for the table of the caller
        /// </summary>
        /// <param name="CallingTable">TableFinder that calls this function</param>
        /// <param name="SearchConfig">Name of search configuration</param>
        public CArithmeticChecks(ITableFinder CallingTable, string SearchConfig) 
        {
            Caller = CallingTable;
            _SearchConfig = SearchConfig;

            string vTable = Caller.TableName;
            DNode vConfig=Externals.CIDContextConfig("Rules");
            ValidRules = new HashSet<string>();
            BadRules = new HashSet<string>();
            // Without a config node both sets stay empty, so CustomChecks accepts every line with
            // an empty name and CustomCheck rejects every line.
            if (vConfig == null) return;

            foreach (DNode vR in vConfig.Children)
            {
                // The trailing dot keeps table "Invoice" from matching entries of a table
                // "InvoiceLines".
                if (!vR.Type.StartsWith(vTable + ".")) continue;

                string[] vSplt= vR.Type.Split(new char[]{'.'});
                // A three-part name carries a configuration in its middle part, which must equal
                // SearchConfig; two-part names are accepted for any configuration.
                if (vSplt.Length == 3)
                {
                    string vSrchConfig = vSplt[1];
                    if (vSrchConfig != SearchConfig)
                        continue;
                }

                // Strips the table prefix, e.g. "Invoice.Cfg.SumCheck" gives "Cfg.SumCheck" and
                // "Invoice.SumCheck" gives "SumCheck".
                string vRuleName = vR.Type.Substring(vTable.Length + 1);
                ValidRules.Add(vRuleName);
                string vA = vR.get_Attribute("RuleIsBad");
                if (string.IsNullOrEmpty(vA)) continue;
                // bool.Parse accepts only "true" or "false" in any letter case; any other value
                // throws FormatException and aborts construction.
                if (bool.Parse(vA)) BadRules.Add(vRuleName);
            }
        }

        /// <summary>
        /// Evaluate the compiled rules of the table for a line
        /// </summary>
        public bool CustomChecks(object[] fields, Rectangle[] Boxes, ref string ShortName, bool MustCheck)
        {
            int vRulesChecked = 0;
            // With no configured rules at all the line is accepted and ShortName is set to an
            // empty string.
            if (ValidRules.Count == 0)
                if (BadRules.Count == 0)
                {
                    ShortName = "";
                    return true;
                }
            bool hasConfig=!string.IsNullOrEmpty(_SearchConfig);
            // Assembly keys look like "Table.Config.Name" or "Table.Name"; the first part must
            // match the table, and when the caller has a search configuration the key needs at
            // least three parts with that configuration second.
            foreach (string vKey in RuleAssemblies.Keys)
            {
                string[] vSplt = vKey.Split(new char[] { '.' });
                if (Caller.TableName != vSplt[0]) continue;
                if (!string.IsNullOrEmpty(Caller.SearchConfiguration))
                {
                    if (vSplt.Length < 3) continue;
                    if (vSplt[1] != Caller.SearchConfiguration) continue;
                }
                
                Assembly vA = RuleAssemblies[vKey];
                Module[] vMods=vA.GetModules();
                foreach (Module mod in vMods)
                {
                    Type[] vClasses = mod.GetTypes();
                    foreach(Type s in vClasses)
                    {
                        string _Type = s.FullName;
                        ShortName = s.Name;
                        // With a configuration, "Cfg__SumCheck" becomes "Cfg.SumCheck", and names
                        // holding "__" for any other configuration are skipped; without one the
                        // class name is used unchanged.
                        if (hasConfig)
                        {
                            if (ShortName.StartsWith(_SearchConfig + "__"))
                                ShortName = _SearchConfig + "." + ShortName.Substring(_SearchConfig.Length + 2);
                            else
                                if (ShortName.Contains("__"))
                                    continue;
                        }
                        // This first pass evaluates only rules that are both configured and
                        // flagged bad.
                        if (!BadRules.Contains(ShortName)) continue;
                        if (!ValidRules.Contains(ShortName)) continue;
                        // A new instance is created for each evaluation; a type that does not
                        // implement IRule makes the cast throw.
                        IRule Rule = (IRule)vA.CreateInstance(_Type);
                        try
                        {
                            vRulesChecked++;
                            // A bad rule returning false rejects the line at once, leaving
                            // ShortName set to that rule's name.
                            if (!Rule.EvalRule(fields, Boxes))
                            {
                                Logger.Log(ShortName);
                                return false; //leave immediately if there is a bad rule
                            }
                        }
                        catch (System.Exception e)
                        {
                            // The exception is rethrown, so a rule that throws aborts the whole
                            // check instead of counting as passed or failed.
                            string msg = e.StackTrace;
                            throw;
                        }
                    }
                }
            }
            vRulesChecked = 0; // only good rules count towards the checks below
            // This second pass repeats the same key and name filtering but evaluates only
            // configured rules that are not flagged bad.
            foreach (string vKey in RuleAssemblies.Keys)
            {
                string[] vSplt = vKey.Split(new char[] { '.' });
                if (Caller.TableName != vSplt[0]) continue;
                if (!string.IsNullOrEmpty(Caller.SearchConfiguration))
                {
                    if (vSplt.Length < 3) continue;
                    if (vSplt[1] != Caller.SearchConfiguration) continue;
                }
                
                Assembly vA = RuleAssemblies[vKey];
                Module[] vMods = vA.GetModules();
                foreach (Module mod in vMods)
                {
                    Type[] vClasses = mod.GetTypes();
                    foreach (Type s in vClasses)
                    {
                        string _Type = s.FullName;
                        ShortName = s.Name;
                        if (hasConfig)
                        {
                            if (ShortName.StartsWith(_SearchConfig + "__"))
                                ShortName = _SearchConfig + "." + ShortName.Substring(_SearchConfig.Length + 2);
                            else
                                if (ShortName.Contains("__"))
                                    continue;
                        }
                        if (!ValidRules.Contains(ShortName)) continue;
                        if (BadRules.Contains(ShortName)) continue;
                        IRule Rule = (IRule)vA.CreateInstance(_Type);
                        try
                        {
                            vRulesChecked++;
                            // The first good rule returning true accepts the line, with ShortName
                            // naming that rule.
                            if (Rule.EvalRule(fields, Boxes))
                            {
                                Logger.Log(ShortName);
                                return true; //leave immediately if there is a good rule
                            }
                        }
                        catch (System.Exception e)
                        {
                            string msg = e.StackTrace;
                            throw;
                        }
                    }
                }
            }
            // With MustCheck set, the absence of any good rule returning true rejects the line.
            if (MustCheck)
            {
                ShortName = null;
                return false;
            }
            //Something has to check, but not for BAD
            //GOOD is optionally
            
            //either we have not found a single (desired) rule in our dll, 
            //or we have found a positive (unbad) rule that was not true
            //in both cases, this candidate is no longer acceptable
            if (vRulesChecked > 0)
            {
                ShortName=null;
                return false;
            }

            //check if we have a _NOT referenced_ good rule for this table
            //does not have to hold true, but might make sense
            if (ValidRules.Count - BadRules.Count > 0)
            {
                // Reached only when no good rule ran; if good rules are configured but none was
                // found compiled, e.g. 3 valid and 1 bad leaves 2, the line is still rejected.
                ShortName = null;
                return false;
            }
            // For table "Invoice" and configuration "A" this gives "Unchecked - no rule defined
            // for table Invoice with configuration A!", and the line is accepted.
            ShortName = "Unchecked - no rule defined for table " + Caller.TableName;
            if (hasConfig) ShortName += " with configuration " + _SearchConfig;
            ShortName += "!";
            return true;
        }

        public bool CustomCheck(object[] fields, Rectangle[] Boxes, string CheckName, bool MustCheck)
        {
            int vRulesChecked = 0;
            // Unlike CustomChecks, an empty rule set makes this single check fail.
            if (ValidRules.Count == 0)
                return false;
            
            // Keys are filtered by table only; the search configuration is not compared here.
            foreach (string vKey in RuleAssemblies.Keys)
            {
                string[] vSplt = vKey.Split(new char[] { '.' });
                if (Caller.TableName != vSplt[0]) continue;
                Assembly vA = RuleAssemblies[vKey];
                Module[] vMods=vA.GetModules();
                foreach (Module mod in vMods)
                {
                    Type[] vClasses = mod.GetTypes();
                    foreach (Type s in vClasses)
                    {
                        if (s.Name != CheckName)
                            continue;
                        
                        string _Type = s.FullName;
                        // The lookup key is the class name with a leading dot, so CheckName
                        // "SumCheck" passes only if ValidRules holds ".SumCheck".
                        string _Rule="."+s.Name;
                        if (!ValidRules.Contains(_Rule))
                            continue;
                        IRule Rule = (IRule)vA.CreateInstance(_Type);
                        try
                        {
                            vRulesChecked++;
                            // A true result accepts at once; a false one only counts as a checked
                            // rule.
                            if (Rule.EvalRule(fields, Boxes))
                            {
                                Logger.Log(_Rule);
                                return true; //leave immediately if there is a good rule
                            }
                        }
                        catch (System.Exception e)
                        {
                            string msg = e.StackTrace;
                            throw;
                        }
                        // After evaluating the matching type the scan of this module stops and
                        // continues with the next module.
                        break;
                    }
                }
            }

            if (MustCheck)
                return false;

            //either we have not found a single (desired) rule in our dll, 
            //or we have found a positive (unbad) rule that was not true
            //in both cases, this candidate is no longer acceptable
            if (vRulesChecked > 0) return false;

            // Reached when no matching rule was found and evaluated; the line is accepted.
            return true;
        }
        
        /// <summary>
        /// Static, so each Table[.Config].ClassName key is compiled or loaded once per process and
        /// seen by every instance.
        /// </summary>
        static internal Dictionary<string, Assembly> RuleAssemblies = new Dictionary<string, Assembly>();
        internal void PrepareRule(string SourceCode, string GeneratorCode)
        {
            string name = "";
            // The class name is the text between "internal class " (15 characters with the space)
            // and the next colon, e.g. "internal class SumCheck:IRule" gives "SumCheck"; source
            // without either marker is ignored.
            int idx = SourceCode.IndexOf("internal class");
            if (idx < 0) return;
            idx += 15;
            int idx2 = SourceCode.IndexOf(':', idx);
            if (idx2 < 0) return;
            name = SourceCode.Substring(idx, idx2 - idx);
           
            string _Type = Caller.TableName;
            
            if (!string.IsNullOrEmpty(Caller.SearchConfiguration))
                _Type += "." + Caller.SearchConfiguration;
            _Type += "." + name;
            
            // An already registered key returns at once, which also ends the retry recursion
            // below.
            if (RuleAssemblies.Keys.Contains(_Type)) return;
            
            string vProgName = Externals.ClientName;

            // The assembly name appends GeneratorCode to the key, so the file name differs per
            // generator.
            string _AssemblyName = _Type + "." + GeneratorCode;
            bool TempFiles = false;
            CSharpCodeProvider provider = new CSharpCodeProvider(new Dictionary<string, string>() { { "CompilerVersion", "v3.5" } });
            System.CodeDom.Compiler.CompilerParameters parms = new System.CodeDom.Compiler.CompilerParameters();
            // Referencing the running assembly lets the rule source implement IRule;
            // System.Drawing and System.Core are added for Rectangle and LINQ use.
            parms.ReferencedAssemblies.Add(Assembly.GetExecutingAssembly().Location);
            parms.ReferencedAssemblies.Add("System.Drawing.dll");
            parms.ReferencedAssemblies.Add("System.Core.dll");
            // The assembly is written to disk with debug information, so later runs and other
            // processes can load the same file.
            parms.GenerateInMemory = false;
            parms.IncludeDebugInformation = true;

            // LogDir property of externals has a trailing "\LOG\..." -> Remove that
            string logOutputDir = Externals.GetExtendedProperty("LogDir").ToString();
            // Trailing backslashes are trimmed before taking the parent, e.g. "D:\App\LOG\"
            // becomes "D:\App\ContextTempFiles" and then gets the client name or mapping id
            // appended.
            logOutputDir = logOutputDir.TrimEnd(new char[] { '\\' });
            logOutputDir = System.IO.Path.GetDirectoryName(logOutputDir);
            logOutputDir = System.IO.Path.Combine(logOutputDir, @"ContextTempFiles");

            if (string.IsNullOrEmpty(vProgName))
                logOutputDir = System.IO.Path.Combine(logOutputDir, Externals.MappingId.ToString());
            else
                logOutputDir = System.IO.Path.Combine(logOutputDir, vProgName);

            // Only the process that creates the named mutex makes the directory and waits until it
            // exists; others sleep 100 ms and check again.
            while (!System.IO.Directory.Exists(logOutputDir))
            {
                bool creator = false;
                string mutexName = @"CtxMutex_" + vProgName;
                Mutex mut = new System.Threading.Mutex(true, mutexName, out creator);
                if (creator)
                {
                    System.IO.Directory.CreateDirectory(logOutputDir);
                    while (!System.IO.Directory.Exists(logOutputDir)) System.Threading.Thread.Sleep(100);
                    mut.Close();
                }
                else System.Threading.Thread.Sleep(100);
            }

            string linkAssemblyName = Path.Combine(logOutputDir, _AssemblyName + ".dll");
            string sourceFileName = Path.Combine(logOutputDir, _AssemblyName + ".cs");

            parms.OutputAssembly = linkAssemblyName;

            // An existing DLL is loaded as is, without recompiling, even when the source has
            // changed.
            if (File.Exists(linkAssemblyName))
            {
                Assembly vAs = Assembly.LoadFile(linkAssemblyName);
                RuleAssemblies.Add(_Type, vAs);
            }
            else
            {
                bool createdNew = false;
                // A per-assembly named mutex ensures only one process compiles a given rule at a
                // time.
                Mutex mut = new Mutex(true, _AssemblyName, out createdNew);
                if (!createdNew)
                {
                    // Another process is compiling: wait up to 30 seconds for its mutex, release
                    // it, then retry, which usually finds the finished DLL.
                    if (mut.WaitOne(30000)) mut.ReleaseMutex();
                    PrepareRule(SourceCode, GeneratorCode);
                }
                else
                {
                    // The false flag tells the temp file collection not to keep the compiler's
                    // temporary files in that directory.
                    parms.TempFiles = new System.CodeDom.Compiler.TempFileCollection(logOutputDir, TempFiles);
                    StreamWriter sw = new StreamWriter(sourceFileName, false);
                    sw.Write(SourceCode);
                    sw.Close();
                    // The source is compiled from the .cs file just written, and the mutex is
                    // released right after compilation, whatever the outcome.
                    System.CodeDom.Compiler.CompilerResults Result = provider.CompileAssemblyFromFile(parms, sourceFileName);
                    mut.ReleaseMutex();
                    mut.Close();
                    // On any compiler error nothing is registered and the first error's line and
                    // text are thrown, so the next call tries to compile again.
                    if (Result.Errors.Count == 0)
                    {
                        RuleAssemblies.Add(_Type, Result.CompiledAssembly);
                        modDebug.log_debug3("PrepareRule:", "\r\n" + SourceCode);
                    }
                    else
                        throw new System.Exception("Cannot compile rules, error in line " + Result.Errors[0].Line + " of rule " + name + "\r\nErrorText:\r\n" + Result.Errors[0].ErrorText);
                }
            } //new assembly, eval rule code
        }
    }
}
