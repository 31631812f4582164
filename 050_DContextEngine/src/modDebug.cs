/*
 * Debug and error logging gated by the bit flags in gDebug, plus helpers that format values and
 * bounding boxes as text, append field and line collections to files, and measure process CPU
 * time. Bit 1 enables log_debug, bit 2 log_debug2 and log_p_debug2, bit 4 log_debug3, and bit 8
 * the file dumps, while log_error writes regardless of the flags. All log output goes through
 * Externals.LogMessage under the source name Context, and log_error also writes to Logger.
 */
using System;
using Zendelor.DCore.Interop;
using Zendelor.DRID.Interop;
using System.Diagnostics;
using System.IO;

namespace DContextEngine
{
    static class modDebug
    {
        /// <summary>
        /// Bit mask read on every call; 0 turns off all debug output, and 5 enables bits 1 and 4.
        /// </summary>
        public static int gDebug;
        

        public struct Reporttype
        {
            public int v0;
            public double v1;
            public bool v2;
            public double v3;
        }


        // This function accepts a message and error location to give back to the client
        //    it ensures that this module-level component is the originator of the error
        static public bool log_error(string FunctionName, string msg)
        {
            // Writes the message to Logger and as an error-category entry; the return value is
            // false in every case.
            Logger.Log(FunctionName + ":" + msg);

            Externals.LogMessage(ELogMsgSource._eLogMsgSourceModule, ELogMsgCategory._eLogMsgCategoryError, "Context", FunctionName, msg, null);
            return false;
        }

        static public void log_debug(string msg)
        {
            // Frame 1 is the direct caller; the name passed on is that caller's declaring type
            // (ReflectedType.FullName), not its method name.
            StackTrace myCurrentStack = new System.Diagnostics.StackTrace();

            int FrameId=1;

            string FunctionName = myCurrentStack.GetFrame(FrameId).GetMethod().ReflectedType.FullName;

            log_debug(FunctionName,msg);
        }

        // Logs the message and passes the given result through
        static public int log_debug(string msg, int result)

        {
            // Same caller lookup as log_debug(msg), and result is returned untouched, letting a
            // call wrap a return value.
            StackTrace myCurrentStack = new System.Diagnostics.StackTrace();

            int FrameId = 1;

            string FunctionName = myCurrentStack.GetFrame(FrameId).GetMethod().ReflectedType.FullName;

            log_debug(FunctionName, msg);
            
            return result;
        }

        public static void log_debug(string FunctionName, string msg)
        {
            try
            {
                // Only bit 1 of gDebug is tested, so other set bits do not enable this output.
                if ((gDebug & 1) == 1)
                {
                    Externals.LogMessage(ELogMsgSource._eLogMsgSourceModule, ELogMsgCategory._eLogMsgCategoryDebug, "Context", FunctionName, msg, null);
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
        }

        
        public static void log_debug2(string FunctionName, string msg)
        {
            try
            {
                // Only bit 2 is tested here, the same bit that log_p_debug2 checks.
                if ((gDebug & 2) == 2)
                {
                    Externals.LogMessage(ELogMsgSource._eLogMsgSourceModule, ELogMsgCategory._eLogMsgCategoryDebug, "Context", FunctionName, msg, null);
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
        }

        public static void log_debug3(string FunctionName, string msg)
        {
            try
            {
                // Only bit 4 is tested here.
                if ((gDebug & 4) == 4)
                {
                    Externals.LogMessage(ELogMsgSource._eLogMsgSourceModule, ELogMsgCategory._eLogMsgCategoryDebug, "Context", FunctionName, msg, null);
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
        }

        public static void log_p_debug2(bool bOutput, string FunctionName, string msg)
        {
            try
            {
                // The non-short-circuit & evaluates both operands; output needs bit 2 set and
                // bOutput true.
                if (((gDebug & 2) == 2) & bOutput)
                {
                    Externals.LogMessage(ELogMsgSource._eLogMsgSourceModule, ELogMsgCategory._eLogMsgCategoryDebug, "Context", FunctionName, msg, null);
                }
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
        }

        // Ersetzt alle nicht druckbaren Zeichen und das Zeichen "?" durch ein Leerzeichen.

        static public string Printable(string Str)
        {
            try
            {
                // The output keeps the input length; a, tab, b, ? becomes a, space, b, space.
                int i;
                string Printable_result = "";

                for (i = 0; i < Str.Length; i++)
                {
                    if (!(Str[i] >= 32 && Str[i] <= 126) || Str[i] == '?')
                    {
                        Printable_result = Printable_result + " ";
                    }
                    else
                    {
                        Printable_result = Printable_result + Str.Substring(i, 1);
                    }
                }
                return Printable_result;

            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }


        /****** IValue Debug Function */
        static public string PrintIValue(IValue val)
        {
            try
            {
                // Layout is ('text';left,top,right,bottom;sheet index) with a leading space.
                return " ('" + val.Text + "';" + val.BoundingBox.Left + "," + val.BoundingBox.Top + "," + val.BoundingBox.Right + "," + val.BoundingBox.Bottom + ";" + val.SheetIndex + ")";
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
        }

        static public string PrintRowBBox(IRow row)
        {
            try
            {
                // Same layout as PrintIValue without the text part.
                return " (" + row.BoundingBox.Left + "," + row.BoundingBox.Top + "," + row.BoundingBox.Right + "," + row.BoundingBox.Bottom + ";" + row.SheetIndex + ")";
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
        }
      

        /// <summary>
        /// Appends fields grouped into visual lines: a field whose Bottom exceeds the current limit
        /// starts a new line, and the limit becomes its Bottom plus LineHeight. With LineHeight 10
        /// and bottoms 50, 55, 70, the limit starts at 60, so 50 and 55 share a line and 70 starts
        /// the next with limit 80. Fields must hold at least one entry, since Fields[0] is read
        /// first.
        /// </summary>
        internal static void DumpFields(VarArray<@field> Fields, int LineHeight)
        {
            try
            {
                StreamWriter outFile;
                int i;

                // Bit 8 gates all three dump methods; each opens its file in append mode, so
                // output accumulates across calls.
                if (!((gDebug & 8) == 8)) return;

                outFile = new StreamWriter("c:\\dump_fields.txt", true);
                outFile.WriteLine("==== Dump field collection (" + System.DateTime.Now + ") ====");

                int fow = Fields[0].Bottom + LineHeight;
                @field fd;
                string text = "";
                for (i = 0; i <= Fields.Count - 1; i++)
                {
                    fd = Fields[i];
                    if (fd.Bottom > fow)
                    {
                        outFile.WriteLine(text);
                        fow = fd.Bottom + LineHeight;
                        text = "";
                    }
                    text = text + "'" + Printable(fd.value) + "' ";
                }
                // Writes the last group, which the loop never writes itself.
                outFile.WriteLine(text);

                outFile.WriteLine("========================================");
                outFile.Close();
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }
          
        }

        /// <summary>
        /// Writes each line index and, under it, every field's id, printable value and bounding
        /// box; the value is labelled IBANCandidate for every field.
        /// </summary>
        internal static void DumpLines(VarArray<Line> Lines, int Linedist)
        {
            try
            {
                StreamWriter outFile;

                if (!((gDebug & 8) == 8)) return;

                outFile = new StreamWriter("c:\\dump_line_coll.txt", true);
                outFile.WriteLine("==== Dump line collection (" + System.DateTime.Now + "), Linedist=" + Linedist + " ====");


                for (int i = 0; i <= Lines.Count - 1; i++)
                {
                    Line currLine = Lines[i];
                    outFile.WriteLine("Line " + i);
                    for (int j = 0; j <= currLine.fields.Count - 1; j++)
                    {
                        @field currField = currLine.fields[j];
                        outFile.WriteLine("    Field " + j + " (id=" + currField.Id + "): IBANCandidate=" + Printable(currField.value) + ", bbox=(" + currField.Left + "," + currField.Top + "," + currField.Right + "," + currField.Bottom + ")");
                    }
                }
                outFile.WriteLine("========================================");
                outFile.Close();
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }

        /// <summary>
        /// Appends one row of quoted, printable field values with no header or timestamp.
        /// </summary>
        internal static void DumpLine(Line Line)
        {
            try
            {
                StreamWriter outFile;
                int i;

                if (!((gDebug & 8) == 8)) return;

                outFile = new StreamWriter("c:\\dump_lines.txt", true);

                for (i = 0; i <= Line.fields.Count - 1; i++)
                {
                    outFile.Write("'" + Printable(Line.fields[i].value) + "' ");
                }
                outFile.WriteLine();

                outFile.Close();
            }
            catch (Exception _exception)
            {
                string mStackTrace = _exception.StackTrace;
                throw;
            }

        }

        //'================================time measurment==========================
        //'Description:	measures the processor time used between creation and Stop
        internal class TimeCounter
        {
            /// <summary>
            /// Both times are the whole process's total processor time, so work on other threads is
            /// counted too. Until Stop runs, UsedTime is zero because StopTime starts equal to
            /// StartTime.
            /// </summary>
            private TimeSpan StartTime, StopTime;
            private bool _Active;

            public TimeCounter()
            {
                _Active = true;
                StartTime = Process.GetCurrentProcess().TotalProcessorTime;
                StopTime = StartTime;
            }

            /// <summary>
            /// Can be called again; each call moves StopTime forward against the same StartTime.
            /// </summary>
            public void Stop()
            {
                StopTime = Process.GetCurrentProcess().TotalProcessorTime;
                _Active = false;
            }

            public TimeSpan UsedTime
            {
                get { return (StopTime - StartTime); }
            }

            public bool IsActive
            {
                get { return _Active; }
            }
        }
    }
}
