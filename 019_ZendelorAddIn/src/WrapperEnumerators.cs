// Enumerators of the wrapper lists, which each list's GetEnumerator returns (the Import/Export ones as in
// 032_ZendelorAddIn's filter-list files, whose lists 019 declares itself).
namespace Zendelor.AddIn.DCore
{
    [System.CLSCompliant(true)]
    public class TableLayoutEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public TableLayoutEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (TableLayoutColumn)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }

    [System.CLSCompliant(true)]
    public class ClientListEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public ClientListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (ClientListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }

    [System.CLSCompliant(true)]
    public class QueueInfoListEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public QueueInfoListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (QueueInfoListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }

    [System.CLSCompliant(true)]
    public class RowElementsEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public RowElementsEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (RowElement)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }

    [System.CLSCompliant(true)]
    public class RevalidateRegionListEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public RevalidateRegionListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (Zendelor.AddIn.DRID.Region)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }
}

namespace Zendelor.AddIn.Export
{
    [System.CLSCompliant(true)]
    public class ExportFilterListEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public ExportFilterListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (ExportFilterListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }

    [System.CLSCompliant(true)]
    public class ExportFilterSignalListEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public ExportFilterSignalListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (ExportFilterSignalListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }
}

namespace Zendelor.AddIn.Import
{
    [System.CLSCompliant(true)]
    public class ImportFilterListEnumerator : System.Collections.IEnumerator
    {
        System.Collections.IEnumerator m_Enumerator;

        public ImportFilterListEnumerator(System.Collections.IEnumerator Enumerator)
        {
            m_Enumerator = Enumerator;
        }

        public object Current
        {
            get { return (ImportFilterListItem)m_Enumerator.Current; }
        }

        public bool MoveNext()
        {
            return m_Enumerator.MoveNext();
        }

        public void Reset()
        {
            m_Enumerator.Reset();
        }
    }
}

