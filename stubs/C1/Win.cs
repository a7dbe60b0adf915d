// Stand-in for the ComponentOne-style reporting library (C1), which cannot be had here.
// It holds only the members the project calls. The preview pane keeps its paging and zoom
// state and reports changes; it draws nothing, since no renderer is rebuilt here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;

namespace C1.Win.C1Preview
{
    /// <summary>Preview actions; the project only casts stored numbers to this type and names no member.</summary>
    public enum C1PreviewActionFlags
    {
    }

    /// <summary>Numbered as the preview window reads a mode from its number.</summary>
    public enum ZoomModeEnum
    {
        ActualSize = 0,
        PageWidth = 1,
        TextWidth = 2,
        WholePage = 3,
        Custom = 4
    }

    public enum PageLayoutEnum
    {
        SinglePage,
        TwoUp
    }

    public class C1PreviewPane : Control, INotifyPropertyChanged
    {
        private readonly List<object> mPages = new List<object>();
        private int mStartPageIdx;
        private double mZoomFactor = 1.0;
        private ZoomModeEnum mZoomMode;
        private PageLayoutEnum mPageLayout;
        private bool mContinuous;

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>The document shown.</summary>
        public object Document { get; set; }

        /// <summary>The pages shown; empty here, as nothing is rendered.</summary>
        public IList Pages { get { return mPages; } }

        public int StartPageIdx
        {
            get { return mStartPageIdx; }
            set { if (mStartPageIdx != value) { mStartPageIdx = value; OnPropertyChanged("StartPageIdx"); } }
        }

        public double ZoomFactor
        {
            get { return mZoomFactor; }
            set { if (mZoomFactor != value) { mZoomFactor = value; OnPropertyChanged("ZoomFactor"); } }
        }

        public ZoomModeEnum ZoomMode
        {
            get { return mZoomMode; }
            set { if (mZoomMode != value) { mZoomMode = value; OnPropertyChanged("ZoomMode"); } }
        }

        public PageLayoutEnum PageLayout
        {
            get { return mPageLayout; }
            set { if (mPageLayout != value) { mPageLayout = value; OnPropertyChanged("PageLayout"); } }
        }

        public bool Continuous
        {
            get { return mContinuous; }
            set { if (mContinuous != value) { mContinuous = value; OnPropertyChanged("Continuous"); } }
        }

        /// <summary>Always false: there is no background rendering.</summary>
        public bool Busy { get { return false; } }

        public bool DoZoomIn()
        {
            ZoomFactor = ZoomFactor * 1.25;
            return true;
        }

        public bool DoZoomOut()
        {
            ZoomFactor = ZoomFactor / 1.25;
            return true;
        }

        public bool DoScrollTop()
        {
            StartPageIdx = 0;
            return true;
        }

        public bool DoScrollBottom()
        {
            StartPageIdx = Math.Max(0, mPages.Count - 1);
            return true;
        }

        public bool DoGoPreviousPage()
        {
            if (StartPageIdx <= 0) return false;
            StartPageIdx = StartPageIdx - 1;
            return true;
        }

        public bool DoGoNextPage()
        {
            if (StartPageIdx >= mPages.Count - 1) return false;
            StartPageIdx = StartPageIdx + 1;
            return true;
        }

        private void OnPropertyChanged(string propertyName)
        {
            PropertyChanged?.Invoke(this, new PropertyChangedEventArgs(propertyName));
        }
    }
}
