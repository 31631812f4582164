/*
 * Loads a native gsapi interpreter library at run time, binds its exports to delegates and drives
 * one interpreter instance through them. Callers are expected to call Load, optionally
 * CheckRevision, then InitializeInstance and RunScript any number of times, and finally
 * DeinitializeInstance or Dispose, which ends the instance and frees the library. Text the
 * interpreter writes to stdout or stderr passes through static callbacks into Trace and into one
 * static buffer read through Errorstream. Native results come back as ints, zero for success and
 * negatives for errors, and exceptions from the calls become e_Fatal or false.
 */
using System;
using System.Diagnostics;
using System.Runtime.InteropServices;
using System.Text; 

namespace BRAROZO.X4D.PdfLib
{
    /// <summary>
    /// Holds two handles, hInstance for the loaded library and hgsinstance for the interpreter
    /// instance; teardown releases the instance before the library because the instance functions
    /// are code inside that library.
    /// </summary>
    internal class CGS651Wrapper : IDisposable
    {
        [StructLayout(LayoutKind.Sequential)] 
        public struct gsapi_revision
        {
            public System.IntPtr product;
            public System.IntPtr copyright;

            [MarshalAs(UnmanagedType.I4)]
            public Int32 revision;

            [MarshalAs(UnmanagedType.I4)]
            public Int32 revisiondate;
        } 

        /// <summary>
        /// Lowest revision CheckRevision accepts: a reported 651 passes, 649 fails.
        /// </summary>
        private const int minRevisionVersion = 650;
        /// <summary>
        /// Number of characters RunScript hands to each continue call.
        /// </summary>
        private const int maxStringPartLength = 1024;
        /// <summary>
        /// Returned by initializeInstance and deinitializeInstance when a native call throws
        /// instead of returning a code.
        /// </summary>
        private const int e_Fatal = -100; 
        private const int e_Quit = -101; 
        private const int e_InterpreterExit = -102; 
        private const int e_RemapColor = -103; 
        private const int e_ExecStackUnderflow = -104; 
        private const int e_VMreclaim = -105; 
        /// <summary>
        /// RunScript treats this result from a slice as success, so a slice that stops partway
        /// through a statement does not abort the run.
        /// </summary>
        private const int e_NeedInput = -106; 
        private const int e_Info = -110; 

        private revisiondel revision_Func = null;
        private newinstancedel instance_Func = null;
        private deleteinstancedel delete_instance_Func = null;
        private setstdiodel set_stdio_Func = null;
        private setpolldel set_poll_Func = null;
        private initwithargsdel init_with_args_Func = null;
        private runstringbegindel run_string_begin_Func = null;
        private runstringcontinuedel run_string_continue_Func = null;
        private runstringenddel run_string_end_Func = null;
        private runstringdel run_string_Func = null;
        private exitdel exit_Func = null;
        /// <summary>
        /// The stdio and poll delegates stay referenced in fields after being handed to native
        /// code, so the garbage collector cannot collect them while the instance still holds their
        /// function pointers.
        /// </summary>
        private CBstdiodel gsdll_stdindel = null;
        private CBstdiodel gsdll_stdoutdel = null;
        private CBstdiodel gsdll_stderrdel = null;
        /// <summary>
        /// Static, so every wrapper in the process appends to the same buffer; no shown code clears
        /// it, so text piles up across instances and runs.
        /// </summary>
        private static StringBuilder m_errorstream = new StringBuilder();

        public string Errorstream
        {
            // Builds a new string from the whole buffer on each read, with stdout and stderr text
            // mixed in arrival order.
            get { return m_errorstream.ToString(); }
        }

        private static int gsdll_stdin(IntPtr instance, IntPtr buf, int len)
        {
            // Supplies no input: returning 0 reports that zero bytes were read.
            return 0;
        }

        private static int gsdll_stdout(IntPtr instance, IntPtr str, int len)
        {
            try
            { 
                // Reads exactly len bytes as ANSI text instead of scanning for a terminator.
                string sp = Marshal.PtrToStringAnsi(str, len);  

                Trace.Write(sp);
                m_errorstream.Append(sp); 

                // Returning len reports the whole buffer as consumed; the catch also returns len,
                // so a managed failure never shows up as a write error on the native side.
                return len;
            }
            catch(Exception ex)
            {
                Trace.Write(ex.Message + " " + ex.StackTrace);
                return len;
            }
        }

        private static int gsdll_stderr(IntPtr instance, IntPtr str, int len)
        {
            try
            {
                // Same conversion as stdout, so both streams end up in the one buffer.
                string sp = Marshal.PtrToStringAnsi(str, len); 

                Trace.Write(sp); 
                m_errorstream.Append(sp); 
                return len;
            }
            catch (Exception ex)
            {
                Trace.Write(ex.Message + " " + ex.StackTrace);
                return len;
            }
        }

        private CBpolldel gsdll_polldel = null;

        private static int gsdll_poll(IntPtr instance)
        {
            // Always returns 0 and does nothing else.
            return 0;
        }

        /// <summary>
        /// Receives the exit code out-parameter of each run-string call and is overwritten by the
        /// next one.
        /// </summary>
        private int m_ecode = 0;
        /// <summary>
        /// Library module handle from LoadLibrary; it wraps zero until Load runs.
        /// </summary>
        private SafeTokenHandle hInstance = new SafeTokenHandle(IntPtr.Zero);
        /// <summary>
        /// Interpreter instance handle created in initializeInstance and used by every run call.
        /// </summary>
        private SafeTokenHandle hgsinstance = new SafeTokenHandle(IntPtr.Zero);
         
        public CGS651Wrapper() { }

        ~CGS651Wrapper()
        {
            // The finalizer path runs the same native teardown as Dispose, because Dispose(false)
            // does not branch on its argument.
            Dispose(false);
        }

        /// <summary>
        /// Makes Dispose run teardown at most once; later calls do nothing.
        /// </summary>
        bool m_disposed = false; 

        public bool Load(string fileName)
        {
            return loadLib(fileName);
        }

        /// <summary>
        /// argc goes to the native call as given, separately from argv, and the native side takes
        /// it as the count of argv entries.
        /// </summary>
        public int InitializeInstance(int argc, string[] argv)
        {
            return initializeInstance(argc, argv);
        }

        public int DeinitializeInstance()
        {
            return deinitializeInstance();
        }

        /// <summary>
        /// The run begins, then continues with slices, then ends. Any nonzero result, other than
        /// e_NeedInput from a slice, stops the sequence and is returned, so the end call is
        /// skipped after a failure.
        /// </summary>
        public int RunScript(string script)
        {
            int result = 0; 
            result = processStringStart();
            if (result != 0)
                return result;
            int length = script.Length; 
            // Example: a 2500-character script sends slices of 1024 and 1024, then 452 in the
            // final call; exactly 1024 characters skips the loop and goes in one call, and an
            // empty script sends one zero-length slice.
            while (maxStringPartLength < length)
            { 
                // The whole remainder is marshalled, but the length argument caps what the native
                // side reads to its first 1024 characters.
                result = processStringContinue(script, maxStringPartLength);
                if (result != 0 && result != e_NeedInput)
                    return result;
                length -= maxStringPartLength; 
                // Drops the slice just sent so the next pass starts at the following character.
                script = script.Substring(maxStringPartLength); 
            }
            result = processStringContinue(script, (uint)length);
            if (result != 0 && result != e_NeedInput)
                return result; 
            return processStringEnd(); 
        }
         
        /// <summary>
        /// Resolves each export in turn and returns false at the first one missing; delegates bound
        /// before that stay assigned and the library stays loaded until deinitializeInstance frees
        /// it.
        /// </summary>
        private bool loadLib(string filename)
        {
            IntPtr ptr = IntPtr.Zero; 

            hInstance = new SafeTokenHandle(NativeMethods.LoadLibrary(filename));
            if (hInstance.IsInvalid)
                return false;  

            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_revision");
            if (ptr == IntPtr.Zero)
                return false; 
            revision_Func = (revisiondel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(revisiondel));

            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_new_instance");
            if (ptr == IntPtr.Zero)
                return false; 
            instance_Func = (newinstancedel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(newinstancedel));

            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_delete_instance");
            if (ptr == IntPtr.Zero)
                return false; 
            delete_instance_Func = (deleteinstancedel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(deleteinstancedel));
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_set_stdio");
            if (ptr == IntPtr.Zero)
                return false; 
            set_stdio_Func = (setstdiodel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(setstdiodel));

            // Callback delegates are created here and only handed to native code later, when
            // initializeInstance calls gsapi_set_stdio and gsapi_set_poll.
            gsdll_stderrdel = new CBstdiodel(gsdll_stderr);
            gsdll_stdindel = new CBstdiodel(gsdll_stdin);
            gsdll_stdoutdel = new CBstdiodel(gsdll_stdout); 
 
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_set_poll");
            if (ptr == IntPtr.Zero)
                return false; 
            set_poll_Func = (setpolldel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(setpolldel));

            gsdll_polldel = new CBpolldel(gsdll_poll);
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_init_with_args");
            if (ptr == IntPtr.Zero)
                return false; 
            init_with_args_Func = (initwithargsdel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(initwithargsdel));
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_run_string_begin");
            if (ptr == IntPtr.Zero)
                return false; 
            run_string_begin_Func = (runstringbegindel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(runstringbegindel));
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_run_string_continue");
            if (ptr == IntPtr.Zero)
                return false; 
            run_string_continue_Func = (runstringcontinuedel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(runstringcontinuedel));
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_run_string_end");
            if (ptr == IntPtr.Zero)
                return false; 
            run_string_end_Func = (runstringenddel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(runstringenddel));
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_run_string");
            if (ptr == IntPtr.Zero)
                return false; 
            run_string_Func = (runstringdel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(runstringdel));
             
            ptr = NativeMethods.GetProcAddress(hInstance.DangerousGetHandle(), "gsapi_exit");
            if (ptr == IntPtr.Zero)
                return false; 
            exit_Func = (exitdel)Marshal.GetDelegateForFunctionPointer(ptr, typeof(exitdel));

            // Reached only when all eleven exports resolved.
            return true;
        }

        public bool CheckRevision()
        {
            gsapi_revision vInfo = new gsapi_revision(); 
            // The record size lets the native side check the struct it is filling.
            int nSize = Marshal.SizeOf(vInfo); 
            
            try
            {
                // Any nonzero result counts as failure. A call before a successful Load hits a
                // null delegate, and the catch turns that exception into false.
                if (revision_Func(ref vInfo, nSize) == 0)
                {
                    return vInfo.revision >= minRevisionVersion;
                }
                else
                    return false;
            }
            catch
            {
                return false;
            }
            
        }

        /// <summary>
        /// Creates the instance, attaches the stdio and poll callbacks, then starts the interpreter
        /// with the arguments, so output printed during startup already reaches the callbacks. A
        /// negative result returns at once and skips the later steps, while a positive one does not
        /// stop the chain. Exceptions, including a null delegate before Load, become e_Fatal.
        /// </summary>
        private int initializeInstance(int argc, string[] argv)
        {
            int result = 0;

            try
            {
                IntPtr instance = IntPtr.Zero;
                result = instance_Func(out instance, IntPtr.Zero);
                if (result < 0)
                    return result; 
                // Wrapped right after creation, so deinitializeInstance can still exit and delete
                // the instance if a later setup step fails.
                hgsinstance = new SafeTokenHandle(instance);
                result = set_stdio_Func(hgsinstance.DangerousGetHandle(), gsdll_stdindel, gsdll_stdoutdel, gsdll_stderrdel);
                if (result < 0)
                    return result; 
                result = set_poll_Func(hgsinstance.DangerousGetHandle(), gsdll_polldel);
                if (result < 0)
                    return result; 
                result = init_with_args_Func(hgsinstance.DangerousGetHandle(), argc, argv);
            }
            catch
            {
                return e_Fatal;
            }
            return result;
        }

        /// <summary>
        /// Each teardown step has its own try, so a failure in one never skips the rest: exit runs
        /// before delete, and both run before the library is freed. Returns exit's result, e_Fatal
        /// if exit threw, or 0 when there was no instance.
        /// </summary>
        private int deinitializeInstance()
        {
            int result = 0; 
            if (hgsinstance.IsInvalid)
                result = 0;
            else
            {
                try
                {
                    result = exit_Func(hgsinstance.DangerousGetHandle());
                }
                catch
                {
                    result = e_Fatal;
                }
                 
                try
                {
                    delete_instance_Func(hgsinstance.DangerousGetHandle());
                }
                catch { }
                 
                try
                {
                    hgsinstance.Dispose();
                }
                catch { }
            }
             
            // Frees the library and nulls the delegates even when there was no instance, so after
            // this the wrapper needs Load again before any other call.
            try
            {
                if (!(hInstance.IsInvalid))
                {
                    NativeMethods.FreeLibrary(hInstance.DangerousGetHandle());
                    hInstance.Dispose();
                }

                revision_Func = null;
                instance_Func = null;
                delete_instance_Func = null;
                set_stdio_Func = null;
                set_poll_Func = null;
                init_with_args_Func = null;
                run_string_begin_Func = null;
                run_string_continue_Func = null;
                run_string_end_Func = null;
                run_string_Func = null;
                exit_Func = null;
            }
            catch { }
            return result;
        }

        private int processStringStart()
        {
            // Each run call passes 0 as user_error and writes its exit code into m_ecode.
            return run_string_begin_Func(hgsinstance.DangerousGetHandle(), 0, out m_ecode);
        }

        private int processStringContinue(string str, uint length)
        {
            return run_string_continue_Func(hgsinstance.DangerousGetHandle(), str, length, 0, out m_ecode);
        }

        private int processStringEnd()
        {
            return run_string_end_Func(hgsinstance.DangerousGetHandle(), 0, out m_ecode);
        }

        /// <summary>
        /// The exported functions are bound with StdCall; the callback delegates CBstdiodel and
        /// CBpolldel carry no attribute, so they get the default convention.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int revisiondel(ref gsapi_revision pr, int len);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int newinstancedel(out IntPtr pinstance, IntPtr caller_handle);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int deleteinstancedel(IntPtr pinstance);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int setstdiodel(IntPtr pinstance, CBstdiodel stdin, CBstdiodel stdout, CBstdiodel stderr);

        /// <summary>
        /// bufPtr points at len bytes the interpreter is writing, or at the buffer to fill for
        /// stdin; the return value is the count handled.
        /// </summary>
        internal delegate int CBstdiodel(IntPtr caller_handle, IntPtr bufPtr, [MarshalAs( UnmanagedType.I4)] int len);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int setpolldel(IntPtr pinstance, CBpolldel poll);

        internal delegate int CBpolldel(IntPtr caller_handle);

        /// <summary>
        /// argv is marshalled as a native array of ANSI string pointers, and the native side reads
        /// argc of them.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.StdCall, CharSet = CharSet.Ansi)]
        internal delegate int initwithargsdel(IntPtr pinstance, 
                                              [MarshalAs(UnmanagedType.I4)] int argc, 
                                              [MarshalAs(UnmanagedType.LPArray, ArraySubType = UnmanagedType.LPStr)] string[] argv);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int runstringbegindel(IntPtr pinstance, 
                                                [MarshalAs(UnmanagedType.I4)] int user_error,
                                                [MarshalAs(UnmanagedType.I4)] out int exitcode);

        /// <summary>
        /// str is marshalled as an ANSI string, and len says how many of its characters the native
        /// side reads.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int runstringcontinuedel(IntPtr pinstance,
                                                   [MarshalAs(UnmanagedType.LPStr)] 
                                                   string str,
                                                   [MarshalAs(UnmanagedType.U4)] 
                                                   uint len,
                                                   [MarshalAs(UnmanagedType.I4)] 
                                                   Int32 user_error,
                                                   [MarshalAs(UnmanagedType.I4)] 
                                                   out Int32 exitcode);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int runstringdel(IntPtr pinstance,
                                           [MarshalAs(UnmanagedType.LPStr)] 
                                           string str,
                                           [MarshalAs(UnmanagedType.I4)] 
                                           Int32 user_error,
                                           [MarshalAs(UnmanagedType.I4)] 
                                           out Int32 exitcode);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int runstringenddel(IntPtr pinstance,
                                              [MarshalAs(UnmanagedType.I4)] 
                                              Int32 user_error,
                                              [MarshalAs(UnmanagedType.I4)] 
                                              out Int32 exitcode);

        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int exitdel(IntPtr pinstance);
         
        public void Dispose()
        {
            Dispose(true);
            // Teardown already ran, so the finalizer has nothing left to do and is suppressed.
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (!this.m_disposed) 
            {

                deinitializeInstance();

                m_disposed = true;
            }
        }
    }
}
