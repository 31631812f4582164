// Classes of the common views that their files use but that are declared in no folder, written from their callers.
using System;
using System.Collections.Generic;
using System.Drawing;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities
{
    /// <summary>Regions of a document image (text, tooltip and box on a page) that a view shows or reports.</summary>
    public class DocImageViewEventArgs : EventArgs
    {
        /// <summary>XToken type ids under which region sets are drawn; custom region highlights use their own.</summary>
        public static class EventSources
        {
            public const int CustomRegionHighlight = 999;
        }

        public class DocumentRegion
        {
            public DocumentRegion(int pageIndex, string text, string tooltipText, Rectangle boundingBox)
            {
                PageIndex = pageIndex; Text = text; TooltipText = tooltipText; BoundingBox = boundingBox;
            }
            public int PageIndex { get; }
            public string Text { get; }
            public string TooltipText { get; }
            public Rectangle BoundingBox { get; }
        }

        public class DocumentRegionCollection : List<DocumentRegion> { }

        public DocImageViewEventArgs(DocumentRegionCollection regions) { Regions = regions; }
        public DocumentRegionCollection Regions { get; }
        /// <summary>How the regions are drawn: fill, border colour, and whether their text is drawn.</summary>
        public Brush Brushes { get; set; }
        public Color PenColor { get; set; } = Color.DarkGreen;
        public bool DrawText { get; set; }
    }

    /// <summary>One bar of the match-result chart: a class as one classifier rated it.</summary>
    public class MatchResultItem : IComparable<MatchResultItem>
    {
        public MatchResultItem(Universe project, string classifierName, int classId, double conf, string colorName, int classifierId)
        {
            ClassifierName = classifierName; ClassId = classId; Conf = conf; ColorName = colorName; ClassifierId = classifierId;
            ClassName = project.GetClassName(classId);
        }
        public string ClassifierName { get; }
        public int ClassifierId { get; }
        public int ClassId { get; }
        public string ClassName { get; }
        public double Conf { get; }
        public string ColorName { get; }
        /// <summary>The summed confidence of the class over all classifiers; the chart lists classes by it.</summary>
        public double Order { get; set; }

        public int CompareTo(MatchResultItem other)
        {
            int c = other.Order.CompareTo(Order);
            if (c == 0) c = ClassId.CompareTo(other.ClassId);
            if (c == 0) c = other.Conf.CompareTo(Conf);
            return c;
        }
    }
}

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    public class ThumbnailSelectedEventArgs : EventArgs
    {
        public ThumbnailSelectedEventArgs(IThumbnailItem item) { Item = item; }
        public IThumbnailItem Item { get; }
    }
}
