/*
 * Keeps one list of X4DViewer instances for the whole process, created by the static constructor
 * before the first register or unregister call.
 */
namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.DocumentImage2
{
    using System.Collections.Generic;

    public static class GlobalX4DViewerList
    {
        static GlobalX4DViewerList()
        {
            X4DViewerList = new List<X4DViewer>();
        }
        
        public static void RegisterX4DViewer(X4DViewer x4dviewer)
        {
            // There is no duplicate check, so a viewer registered twice is listed twice.
            X4DViewerList.Add(x4dviewer);
        }

        public static void UnRegisterX4DViewer(X4DViewer x4dviewer)
        {
            for (int i = 0; i < X4DViewerList.Count; i++)
            {
                if (X4DViewerList[i] == x4dviewer)
                {
                    X4DViewerList.RemoveAt(i);
                    // Stepping back after RemoveAt rechecks the element that moved into slot i, so
                    // every occurrence is removed, adjacent duplicates included.
                    i--;
                }
            }
        }

        public static List<X4DViewer> X4DViewerList;
    }
}
