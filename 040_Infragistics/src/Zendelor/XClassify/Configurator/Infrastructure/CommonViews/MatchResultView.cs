/*
 * Shows match result items as an embedded local report whose chart height grows with the number of
 * distinct classes. The interface calls are forwarded to the presenter, which calls back ShowData
 * or ResetViewToEmpty. Both marshal to the UI thread with BeginInvoke when needed. The presenter's
 * OnViewReady runs once, from whichever comes later: presenter injection or OnLoad. Each ShowData
 * reloads the report definition from the assembly resource, rewrites its chart height and binds
 * the list again.
 */
using Microsoft.Practices.CompositeUI;
using Microsoft.Practices.CompositeUI.SmartParts;
using System.Diagnostics;
using Microsoft.Practices.ObjectBuilder;

using Microsoft.Practices.CompositeUI.EventBroker;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;
using Microsoft.Practices.CompositeUI.Utility;
using System.Xml;
using System.Xml.XPath;
using System;
using System.IO;
using System.Reflection;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using SearchResultItem = Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities.SearchResultItem;
using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{

    [SmartPart]
    public partial class MatchResultView : System.Windows.Forms.UserControl, IMatchResultView
    {
        #region TraceServices
        /// <summary>
        /// Set only through the TraceService setter and used without a null check in the Presenter
        /// setter and OnLoad, so the trace service must be injected before either runs.
        /// </summary>
        ITraceService _t;
        string TraceSwitchName { get { return "CommonViews"; } }    // the name assigned to this specific service class
        string TraceObjectName { get { return "MatchResultView::"; } }
        [ServiceDependency]
        public ITraceService TraceService
        {
            set { _t = value.CreateChild(TraceSwitchName, TraceObjectName); }
        }
        #endregion

        #region MVP
        /// <summary>
        /// These two flags together make OnViewReady run once, whichever of the Presenter setter
        /// and OnLoad comes second.
        /// </summary>
        bool _presenter_informed = false;
        bool _view_loaded = false;
        MatchResultPresenter _presenter;
        #endregion


        public MatchResultView()
        {
            InitializeComponent();
        }

        [CreateNew]
        public MatchResultPresenter Presenter
        {
            set
            {
                _t.trace("Presenter:set");
                _presenter = value;
                _presenter.View = this;
                // Reached only when OnLoad has already run without a presenter, so this is the
                // last point where the presenter can be told the view is ready.
                if (_presenter_informed == false && _view_loaded)
                {
                    _presenter.OnViewReady();
                    _presenter_informed = true;
                }
            }
        }




        protected override void OnLoad(EventArgs e)
        {
            _t.trace("OnLoad");
            base.OnLoad(e); 
            // With no presenter yet, only a warning is traced; _view_loaded below then lets the
            // setter send OnViewReady later.
            if (_presenter == null)
            {
                _t.trace("OnLoad", TraceEventType.Warning, "_presenter is null");
            }
            else 
            {
                if (_presenter_informed == false)
                {
                    _presenter.OnViewReady();
                    _presenter_informed = true;
                }
            }

            reportViewer1.Size = this.ClientSize;

            // Set after the notify check so that a later Presenter setter sees the loaded view and
            // sends OnViewReady itself.
            _view_loaded = true;
       }

        /// <summary>
        /// Moves forward in document order through Report, Body, ReportItems, Chart and Height in
        /// the 2005 report-definition namespace, so the first Chart's Height is rewritten. The
        /// returned MemoryStream is left at its end, and the caller rewinds it before loading.
        /// </summary>
        System.IO.Stream prepareReportCharts(string reportResourceStreamName, int itemCount)
        {
            Stream relatedRdlcStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(reportResourceStreamName);
            XmlDocument xmlDocument = new XmlDocument();
            xmlDocument.Load(relatedRdlcStream);
            relatedRdlcStream.Dispose();
            XPathNavigator reportHeightNavigator = xmlDocument.CreateNavigator();
            reportHeightNavigator.MoveToFollowing("Report", @"http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition");
            reportHeightNavigator.MoveToFollowing("Body", @"http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition");
            reportHeightNavigator.MoveToFollowing("ReportItems", @"http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition");
            reportHeightNavigator.MoveToFollowing("Chart", @"http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition");
            reportHeightNavigator.MoveToFollowing("Height", @"http://schemas.microsoft.com/sqlserver/reporting/2005/01/reportdefinition");

            // Two centimetres per distinct class: for example, three classes give 6.0, written as
            // "6.00cm".
            double height = 2.0 * itemCount;       // cm
            
            // The en-US format keeps a dot as the decimal separator whatever the current culture
            // is, so the written size does not depend on the machine's locale.
            System.Globalization.NumberFormatInfo numberFormatInfo = new System.Globalization.CultureInfo("en-US", false).NumberFormat;
            string chartHeight = height.ToString("F", numberFormatInfo) + "cm";
            _t.trace("prepareReportCharts", "items=" + itemCount + "chart height " + reportHeightNavigator.Value + " => " + chartHeight);
            reportHeightNavigator.SetValue(chartHeight);

            Stream modifiedReportStream = new MemoryStream();
            xmlDocument.Save(modifiedReportStream);

            return modifiedReportStream;
        }


        #region IMatchResultView implementation


        void IMatchResultView.ResetViewToEmpty()
        {
            if (this.InvokeRequired == true)
            {
                // BeginInvoke returns at once, so the reset happens later on the UI thread.
                BeginInvoke(new ResetViewToEmptyDelegate(InnerResetViewToEmpty));
            }
            else 
            {
                InnerResetViewToEmpty();
            }
        }     
        delegate void ResetViewToEmptyDelegate();
        void InnerResetViewToEmpty()
        {
            // Only the data is dropped; the report definition loaded by the last ShowData stays,
            // and the refresh draws it with no rows.
            MatchResultItemBindingSource.DataSource = null;
            this.reportViewer1.RefreshReport();
        }

        void IMatchResultView.ShowData(System.Collections.Generic.List<Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.MatchResultItem> list)
        {
            if (this.InvokeRequired == true)
            {
                BeginInvoke(new ShowDataDelegate(innerShowData), list);
            }
            else
            {
                innerShowData(list);
            }
        }
        delegate void ShowDataDelegate(System.Collections.Generic.List<Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.MatchResultItem> list);
        void innerShowData(System.Collections.Generic.List<Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.MatchResultItem> list)
        {
            // Distinct ClassIds size the chart: for example, items with ClassIds 4, 7 and 4 give a
            // count of 2 and a 4 cm chart.
            System.Collections.Generic.List<int> classIdList = new System.Collections.Generic.List<int>();
            foreach (Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities.MatchResultItem item in list)
            {
                if (classIdList.Contains(item.ClassId) == false)
                    classIdList.Add(item.ClassId);
            }

            string rdlcResourceName = "Zendelor.XClassify.Configurator.Infrastructure.CommonViews.Views.MatchResult.MatchResult1.rdlc";
            System.IO.Stream rdlcStream = prepareReportCharts(rdlcResourceName, classIdList.Count);
            // Reset discards the loaded definition and its data sources, so the data source has to
            // be added again after loading. The name must match the dataset name in the report.
            this.reportViewer1.Reset();
            // prepareReportCharts leaves the stream at its end after saving.
            rdlcStream.Position = 0;
            this.reportViewer1.LocalReport.LoadReportDefinition(rdlcStream);
            this.MatchResultItemBindingSource.DataSource = list;
            this.reportViewer1.LocalReport.DataSources.Add(new Microsoft.Reporting.WinForms.ReportDataSource("MatchResultView_MatchResultItem", MatchResultItemBindingSource));
            this.reportViewer1.RefreshReport();
        }     


        /// <summary>
        /// These forwards need the presenter to have been injected already; otherwise _presenter is
        /// null.
        /// </summary>
        void IMatchResultView.SetIgnoreResultTimeStamp(bool value)
        {
            _presenter.OnSetIgnoreResultTimeStamp(value);
        }

        void IMatchResultView.SetDocument(Universe project, string imagePath)
        {
            _presenter.OnSetDocument(project, imagePath);
        }

        void IMatchResultView.SetDocument(Universe project, int docId)
        {
            _presenter.OnSetDocument(project, docId);
        }
        #endregion

    }
}
