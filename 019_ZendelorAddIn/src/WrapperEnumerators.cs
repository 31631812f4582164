// Enumerators of the wrapper lists, which each list's GetEnumerator returns (the Import/Export ones as in
// 032_ZendelorAddIn's filter-list files, whose lists 019 declares itself).
namespace Zendelor.AddIn.DCore
{
    [System.CLSCompliant(true)]
    public class TableLayoutEnumerator : WrappingEnumerator
    {
        public TableLayoutEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (TableLayoutColumn)item; }
    }

    [System.CLSCompliant(true)]
    public class ClientListEnumerator : WrappingEnumerator
    {
        public ClientListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (ClientListItem)item; }
    }

    [System.CLSCompliant(true)]
    public class QueueInfoListEnumerator : WrappingEnumerator
    {
        public QueueInfoListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (QueueInfoListItem)item; }
    }

    [System.CLSCompliant(true)]
    public class RowElementsEnumerator : WrappingEnumerator
    {
        public RowElementsEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (RowElement)item; }
    }

    [System.CLSCompliant(true)]
    public class RevalidateRegionListEnumerator : WrappingEnumerator
    {
        public RevalidateRegionListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (Zendelor.AddIn.DRID.Region)item; }
    }
}

namespace Zendelor.AddIn.Export
{
    [System.CLSCompliant(true)]
    public class ExportFilterListEnumerator : WrappingEnumerator
    {
        public ExportFilterListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (ExportFilterListItem)item; }
    }

    [System.CLSCompliant(true)]
    public class ExportFilterSignalListEnumerator : WrappingEnumerator
    {
        public ExportFilterSignalListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (ExportFilterSignalListItem)item; }
    }
}

namespace Zendelor.AddIn.Import
{
    [System.CLSCompliant(true)]
    public class ImportFilterListEnumerator : WrappingEnumerator
    {
        public ImportFilterListEnumerator(System.Collections.IEnumerator Enumerator) : base(Enumerator) { }

        protected override object Wrap(object item) { return (ImportFilterListItem)item; }
    }
}

