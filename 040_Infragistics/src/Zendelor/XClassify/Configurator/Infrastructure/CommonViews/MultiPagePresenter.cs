/*
 * Relays a thumbnail chosen in the view to a work-item-scoped event publication, and applies page
 * selections published elsewhere to the view on the UI thread. Errors go through the "Default
 * Policy" exception policy and a message box. ShowException, however, only traces exceptions whose
 * message mentions BackgroundWorker until TestEnableExceptions has been called.
 */
using System;
using System.Diagnostics;
using Microsoft.Practices.CompositeUI.SmartParts;
using Microsoft.Practices.CompositeUI.Utility;
using Microsoft.Practices.CompositeUI.EventBroker;
using Zendelor.XClassify.Configurator.XClassifyProject.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface;

using Zendelor.XClassify.Configurator.Infrastructure.CommonViews.BusinessEntities;
using Zendelor.XClassify.Configurator.Infrastructure.Interface.Services;

namespace Zendelor.XClassify.Configurator.Infrastructure.CommonViews
{
    public class MultiPagePresenter : Presenter<IMultiPageView>
    {
        /// <summary>
        /// The ThumbnailSelectedEvent used to broadcast the selected MultiPageThumbnailItem object.
        /// </summary>
        [EventPublication("event://CommonViews/ThumbnailSelected", PublicationScope.WorkItem)]
        public event EventHandler<DataEventArgs<ThumbnailSelectedEventArgs>> ThumbnailSelectedEvent;



        protected override string TraceSwitchName { get { return "CommonViews"; } }
        protected override string TraceObjectName { get { return  "MultiPagePresenter::"; } }

        /// <summary>
        /// False until TestEnableExceptions sets it, and nothing shown sets it back.
        /// </summary>
        bool _enableExceptions = false;

        public override void OnViewReady()
        {
            _t.trace("OnViewReady");
            base.OnViewReady();
        }

        public void OnCloseView()
        {
            base.CloseView();
        }


        internal void ShowException(string csFunction, Exception ex)
        {
            // For example, with the flag false, a message containing "BackgroundWorker" is traced
            // at Error level only, with no policy handling and no dialog.
            if (_enableExceptions == false && ex.Message.Contains("BackgroundWorker") == true)
            {
                _t.trace(csFunction, TraceEventType.Error,  "exception occurs: " + ex.ToString());
                return;
            }

            // All other exceptions go to the policy and then to a message box that names
            // csFunction.
            bool rethrow = ExceptionPolicy.HandleException(ex, "Default Policy");
            MessageBoxService.ShowException(ex, csFunction);
        }


        internal void OnThumbnailSelected(IThumbnailItem item)
        {
            // item.Title is read first, so a null item throws here before any event is raised.
            _t.trace("OnThumbnailSelected", "item " + item.Title);
            // With no subscriber wired by the event broker, the delegate is null and nothing is
            // raised.
            if (this.ThumbnailSelectedEvent != null)
            {
                this.ThumbnailSelectedEvent(this, new DataEventArgs<ThumbnailSelectedEventArgs>(new ThumbnailSelectedEventArgs(item)));
            }
        }

        internal void TestEnableExceptions()
        {
            _enableExceptions = true;
        }



        /// <summary>
        /// ThreadOption.UserInterface makes the broker call this on the UI thread, so
        /// View.SelectPage can touch controls directly.
        /// </summary>
        [EventSubscription("event://CommonViews/PageSelected", ThreadOption.UserInterface)]
        public void PageSelectedHandler(object sender, DataEventArgs<int> e)
        {
            try
            {
                _t.trace("PageSelectedHandler", "pageIndex=" + e.Data);
                this.View.SelectPage(e.Data);
            }
            catch (Exception ex)
            {
                // The exception is handled here and is not passed on. It is reported under the
                // TraceObjectName prefix.
                bool rethrow = ExceptionPolicy.HandleException(ex, "Default Policy");
                MessageBoxService.ShowException(ex, TraceObjectName + "PageSelectedHandler");
            }
        }
		

    }
}
