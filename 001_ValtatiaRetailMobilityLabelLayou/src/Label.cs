/*
 * Wraps a set of label settings and produces a SkiaSharp bitmap of the label. Every public setting
 * forwards to one LabelParams instance, and that instance is handed to whichever layout class
 * LayoutSelection picks. The rendered bitmap is cached on first request. The cache is dropped
 * whenever LabelParams raises Changed or the layout selection changes, so the next request renders
 * again. Disposing the label disposes the cached bitmap.
 */
using Valtatia.RetailMobility.LabelLayout.Layouts;
using System;
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout
{
    public class Label : IDisposable
    {
        /// <summary>
        /// None of these properties store anything locally; each reads or writes the matching
        /// member of m_lpParams, so the cache is reset only if LabelParams raises Changed for that
        /// setting.
        /// </summary>
        public string StockCode
        {
            get { return m_lpParams.StockCode; }
            set { m_lpParams.StockCode = value; }
        }

        public string Description
        {
            get { return m_lpParams.Description; }
            set { m_lpParams.Description = value; }
        }

        public string ConditionCode
        {
            get { return m_lpParams.ConditionCode; }
            set { m_lpParams.ConditionCode = value; }
        }

        public decimal Price
        {
            get { return m_lpParams.Price; }
            set { m_lpParams.Price = value; }
        }

        public string InfoFlags
        {
            get { return m_lpParams.InfoFlags; }
            set { m_lpParams.InfoFlags = value; }
        }

        public DateTime PrintDate
        {
            get { return m_lpParams.PrintDate; }
            set { m_lpParams.PrintDate = value; }
        }

        public int StockLineSeparatorWidth
        {
            get { return m_lpParams.StockLineSeparatorWidth; }
            set { m_lpParams.StockLineSeparatorWidth = value; }
        }

        public int LabelWidthDots
        {
            get { return m_lpParams.LabelWidthDots; }
            set { m_lpParams.LabelWidthDots = value; }
        }

        public int LabelHeightDots
        {
            get { return m_lpParams.LabelHeightDots; }
            set { m_lpParams.LabelHeightDots = value; }
        }

        public float LabelCodeFontSize
        {
            get { return m_lpParams.LabelCodeFontSize; }
            set { m_lpParams.LabelCodeFontSize = value; }
        }

        public float LabelDescriptionFontSize
        {
            get { return m_lpParams.LabelDescriptionFontSize; }
            set { m_lpParams.LabelDescriptionFontSize = value; }
        }

        public float LabelPriceFontSize
        {
            get { return m_lpParams.LabelPriceFontSize; }
            set { m_lpParams.LabelPriceFontSize = value; }
        }

        public int LabelBarcodeSize
        {
            get { return m_lpParams.LabelBarcodeSize; }
            set { m_lpParams.LabelBarcodeSize = value; }
        }

        public int LabelBarcodeMargin
        {
            get { return m_lpParams.LabelBarcodeMargin; }
            set { m_lpParams.LabelBarcodeMargin = value; }
        }

        public int LabelDescriptionWidth
        {
            get { return m_lpParams.LabelDescriptionWidth; }
            set { m_lpParams.LabelDescriptionWidth = value; }
        }

        public bool IsPrintDesc
        {
            get { return m_lpParams.IsPrintDesc; }
            set { m_lpParams.IsPrintDesc = value; }
        }

        public bool IsPrintPlu
        {
            get { return m_lpParams.IsPrintPlu; }
            set { m_lpParams.IsPrintPlu = value; }
        }

        public bool IsPrintCond
        {
            get { return m_lpParams.IsPrintCond; }
            set { m_lpParams.IsPrintCond = value; }
        }

        public bool IsPrintFlags
        {
            get { return m_lpParams.IsPrintFlags; }
            set { m_lpParams.IsPrintFlags = value; }
        }

        public bool IsPrintDate
        {
            get { return m_lpParams.IsPrintDate; }
            set { m_lpParams.IsPrintDate = value; }
        }

        public bool IsPrintBarcode
        {
            get { return m_lpParams.IsPrintBarcode; }
            set { m_lpParams.IsPrintBarcode = value; }
        }

        public bool EnableDebugBounds
        {
            get { return m_lpParams.EnableDebugBounds; }
            set { m_lpParams.EnableDebugBounds = value; }
        }

        public SKColor ForeColor
        {
            get { return m_lpParams.ForeColor; }
            set { m_lpParams.ForeColor = value; }
        }

        public SKColor BackColor
        {
            get { return m_lpParams.BackColor; }
            set { m_lpParams.BackColor = value; }
        }


        /// <summary>
        /// Single parameter object for the label's lifetime; it is passed to the layout
        /// constructors, and its Changed event is subscribed in the constructor.
        /// </summary>
        private readonly LabelParams m_lpParams = new LabelParams();

        /// <summary>
        /// Cached render; null until GetLabelBitmap first runs and again after ResetBitmap or
        /// Dispose.
        /// </summary>
        private SKBitmap m_bLabelBitmap;

        private bool m_blnDisposed;

        private LayoutSelectionEnum m_lseLayout;


        /// <summary>
        /// Layout choice is held here rather than in LabelParams, so its setter must reset the
        /// cache itself.
        /// </summary>
        public LayoutSelectionEnum LayoutSelection
        {
            get { return m_lseLayout;}
            set 
            {
                // Assigning the current value again keeps the cached bitmap instead of forcing a
                // re-render.
                if(!Equals(m_lseLayout, value))
                {
                    m_lseLayout = value;
                    ResetBitmap();
                }
            }
        }

        public Label()
        {
            // Ties cache invalidation to parameter changes; without this, GetLabelBitmap would
            // keep returning a bitmap drawn with old settings.
            m_lpParams.Changed += (sender, e) => 
            {
                ResetBitmap();
            };
        }

        /// <summary>
        /// Disposes, not just forgets, the cached bitmap; a bitmap returned earlier by
        /// GetLabelBitmap is this same instance, so it becomes disposed here too.
        /// </summary>
        private void ResetBitmap()
        {
            if(m_bLabelBitmap != null)
            {
                m_bLabelBitmap.Dispose();
                m_bLabelBitmap = null;
            }
        }

        /// <summary>
        /// Renders only when the cache is empty; repeated calls with no change in between return
        /// the same instance, which the label still owns and will dispose.
        /// </summary>
        public SKBitmap GetLabelBitmap()
        {
            if(m_bLabelBitmap == null)
            {
                m_bLabelBitmap = RenderBitmap();
            }

            return m_bLabelBitmap;
        }

        private SKBitmap RenderBitmap()
        {
            LayoutBase lbExport;

            // Any value other than Layout2, including the enum's default, renders with Layout1.
            switch (LayoutSelection)
            {
                case LayoutSelectionEnum.Layout2:
                    lbExport = new Layout2(m_lpParams);
                    break;
                default:
                    lbExport = new Layout1(m_lpParams);
                    break;
            }

            // A new layout object is built for each render, so it always sees the current contents
            // of m_lpParams.
            return lbExport.RenderBitmap();
        }


        protected virtual void Dispose(bool disposing)
        {
            if(!m_blnDisposed)
            {
                // When disposing is false the bitmap is left alone, and only the flag is set.
                if(disposing && m_bLabelBitmap != null)
                {
                    m_bLabelBitmap.Dispose();
                    m_bLabelBitmap = null;

                }
            }

            // Set outside the check, so repeated Dispose calls are harmless no-ops.
            m_blnDisposed = true;
        }

        public void Dispose()
        {
            Dispose(disposing: true);
            // Dispose(true) has already released the bitmap, so finalization is suppressed.
            GC.SuppressFinalize(this);
        }
    }
}
