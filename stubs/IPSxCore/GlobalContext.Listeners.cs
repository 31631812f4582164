// Stands in for the product core IPSxCore: the event listeners (the designer's field-entry panels) that hear what GlobalContext.SendEvent tells.
using System;
using System.Collections.Generic;

namespace IPSxCore
{
    public partial class GlobalContext
    {
        private static readonly Dictionary<object, Action<string, object>> _listeners = new Dictionary<object, Action<string, object>>();

        /// <summary>The listener's OnEvent(name, parameter) hears every event sent from now on (once, however often it registers).</summary>
        public static void Register(object listener)
        {
            if (listener == null || _listeners.ContainsKey(listener)) return;
            Action<string, object> handler = (name, parameter) => ((dynamic)listener).OnEvent(name, parameter);
            _listeners[listener] = handler;
            Event += handler;
        }

        public static void Unregister(object listener)
        {
            Action<string, object> handler;
            if (listener == null || !_listeners.TryGetValue(listener, out handler)) return;
            _listeners.Remove(listener);
            Event -= handler;
        }
    }

    public static partial class Log
    {
        /// <summary>Starts timing a step of the views (e.g. "UpdateList"); Stop logs how long it took.</summary>
        public static Timer Start(string name)
        {
            return new Timer { Name = name, Watch = System.Diagnostics.Stopwatch.StartNew() };
        }

        public static void Stop(Timer timer)
        {
            if (timer == null || timer.Watch == null) return;
            timer.Watch.Stop();
            TraceInformation("{0}: {1} ms", timer.Name, timer.Watch.ElapsedMilliseconds);
        }
    }

    public partial class Timer
    {
        public string Name { get; set; }
        public System.Diagnostics.Stopwatch Watch { get; set; }
    }

    public partial class ImageDefinitionCollection
    {
        /// <summary>Adds the sample image of that file (already in the Samples folder) and makes it the current one; a file already listed only becomes current.</summary>
        public ImageDefinition AddImage(string file)
        {
            string name = System.IO.Path.GetFileName(file);
            ImageDefinition image = null;
            foreach (var i in this) if (string.Equals(i.DisplayName, name, StringComparison.OrdinalIgnoreCase)) image = i;
            CurrentImage = image ?? new ImageDefinition(file, this);
            return CurrentImage;
        }
    }
}
