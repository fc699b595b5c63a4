/*
 * Holds every value and setting that a label render reads: the printed fields, sizes in dots, font
 * sizes, per-field print switches, the debug outline switch and the two colors. Every property
 * setter goes through SetValue, which stores the new value and raises Changed only when it differs
 * from the stored one, so setting the same value again is silent. The text fields and flags have
 * sample defaults, but the dot sizes, font sizes, barcode size and margin, and description width
 * stay zero until set. The layouts read these properties directly each time they render.
 */
using System;
using SkiaSharp;

namespace Valtatia.RetailMobility.LabelLayout
{
	internal class LabelParams
	{
		/// <summary>
		/// Raised with this instance as sender and empty args after a stored value actually
		/// changes, so handlers must re-read the properties they need.
		/// </summary>
		public event EventHandler Changed;

		protected string m_strStockCode = "123456";
		public string StockCode
		{
			get { return m_strStockCode; }
			set { this.SetValue(ref this.m_strStockCode, value); }
		}

		protected string m_strDescription = "Product description goes here.";
		public string Description
		{
			get { return m_strDescription; }
			set { this.SetValue(ref this.m_strDescription, value); }
		}

		protected string m_strConditionCode = "O";
		public string ConditionCode
		{
			get { return m_strConditionCode; }
			set { this.SetValue(ref this.m_strConditionCode, value); }
		}

		protected decimal m_decPrice = 999.99m;
		public decimal Price
		{
			get { return m_decPrice; }
			set { this.SetValue(ref this.m_decPrice, value); }
		}

		protected string m_strInfoFlags = "*";
		public string InfoFlags
		{
			get { return m_strInfoFlags; }
			set { this.SetValue(ref this.m_strInfoFlags, value); }
		}

		/// <summary>
		/// Taken from the clock when the instance is built, not at render time; both layouts print
		/// it as yyyyMMdd.
		/// </summary>
		protected DateTime m_dtPrintDate = DateTime.Now;
		public DateTime PrintDate
		{
			get { return m_dtPrintDate; }
			set { this.SetValue(ref this.m_dtPrintDate, value); }
		}

		/// <summary>
		/// Gap in dots added after each fixed-width field of the bottom row (stock code, condition,
		/// date) in both layouts.
		/// </summary>
		protected int m_intStockLineSeparatorWidth = 20;
		public int StockLineSeparatorWidth
		{
			get { return m_intStockLineSeparatorWidth; }
			set { this.SetValue(ref this.m_intStockLineSeparatorWidth, value); }
		}

		/// <summary>
		/// Width and height in dots become the size of the rendered bitmap, and every position in
		/// the layouts is measured against them.
		/// </summary>
		protected int m_intLabelWidthDots;
		public int LabelWidthDots
		{
			get { return m_intLabelWidthDots; }
			set { this.SetValue(ref this.m_intLabelWidthDots, value); }
		}

		protected int m_intLabelHeightDots;
		public int LabelHeightDots
		{
			get { return m_intLabelHeightDots; }
			set { this.SetValue(ref this.m_intLabelHeightDots, value); }
		}

		protected float m_sngLabelCodeFontSize;
		public float LabelCodeFontSize
		{
			get { return m_sngLabelCodeFontSize; }
			set { this.SetValue(ref this.m_sngLabelCodeFontSize, value); }
		}

		protected float m_sngLabelDescriptionFontSize;
		public float LabelDescriptionFontSize
		{
			get { return m_sngLabelDescriptionFontSize; }
			set { this.SetValue(ref this.m_sngLabelDescriptionFontSize, value); }
		}

		/// <summary>
		/// Bold price font for the whole-dollar part; the cents and the "$" sign are drawn bold at
		/// half this size.
		/// </summary>
		protected float m_sngLabelPriceFontSize;
		public float LabelPriceFontSize
		{
			get { return m_sngLabelPriceFontSize; }
			set { this.SetValue(ref this.m_sngLabelPriceFontSize, value); }
		}

		/// <summary>
		/// Layout1 uses this as the width reserved for the vertical barcode; Layout2 passes it on
		/// to the horizontal barcode builder.
		/// </summary>
		protected int m_intLabelBarcodeSize;
		public int LabelBarcodeSize
		{
			get { return m_intLabelBarcodeSize; }
			set { this.SetValue(ref this.m_intLabelBarcodeSize, value); }
		}

		/// <summary>
		/// Read only by Layout1, as the gap between the barcode and the text columns.
		/// </summary>
		protected int m_intLabelBarcodeMargin;
		public int LabelBarcodeMargin
		{
			get { return m_intLabelBarcodeMargin; }
			set { this.SetValue(ref this.m_intLabelBarcodeMargin, value); }
		}

		/// <summary>
		/// Upper limit on the description column width; both layouts clamp the space left beside
		/// the price to this value.
		/// </summary>
		protected int m_intLabelDescriptionWidth;
		public int LabelDescriptionWidth
		{
			get { return m_intLabelDescriptionWidth; }
			set { this.SetValue(ref this.m_intLabelDescriptionWidth, value); }
		}

		protected bool m_blnIsPrintDesc = true;
		public bool IsPrintDesc
		{
			get { return m_blnIsPrintDesc; }
			set { this.SetValue(ref this.m_blnIsPrintDesc, value); }
		}

		protected bool m_blnIsPrintPlu = true;
		public bool IsPrintPlu
		{
			get { return m_blnIsPrintPlu; }
			set { this.SetValue(ref this.m_blnIsPrintPlu, value); }
		}

		protected bool m_blnIsPrintCond = true;
		public bool IsPrintCond
		{
			get { return m_blnIsPrintCond; }
			set { this.SetValue(ref this.m_blnIsPrintCond, value); }
		}

		protected bool m_blnIsPrintFlags = true;
		public bool IsPrintFlags
		{
			get { return m_blnIsPrintFlags; }
			set { this.SetValue(ref this.m_blnIsPrintFlags, value); }
		}

		protected bool m_blnIsPrintDate = true;
		public bool IsPrintDate
		{
			get { return m_blnIsPrintDate; }
			set { this.SetValue(ref this.m_blnIsPrintDate, value); }
		}
		
		protected bool m_blnIsPrintBarcode = true;
		public bool IsPrintBarcode
		{
			get { return m_blnIsPrintBarcode; }
			set { this.SetValue(ref this.m_blnIsPrintBarcode, value); }
		}

		/// <summary>
		/// When true, every text rectangle, and the barcode rectangle in Layout2, is outlined in
		/// green.
		/// </summary>
		protected bool m_blnEnableDebugBounds = false;
		public bool EnableDebugBounds
		{
			get { return m_blnEnableDebugBounds; }
			set { this.SetValue(ref this.m_blnEnableDebugBounds, value); }
		}

		protected SKColor m_cForeColor = SKColors.Black;
		public SKColor ForeColor
		{
			get { return m_cForeColor; }
			set { this.SetValue(ref this.m_cForeColor, value); }
		}

		protected SKColor m_cBackColor = SKColors.White;
		public SKColor BackColor
		{
			get { return m_cBackColor; }
			set { this.SetValue(ref this.m_cBackColor, value); }
		}
	
		/// <summary>
		/// Object.Equals compares strings by content and boxed value types by value, so assigning
		/// an equal decimal, color or string raises nothing; the store happens before Changed, so
		/// handlers see the new value. Returns whether anything changed.
		/// </summary>
		private bool SetValue<T>(ref T tStore, T tValue)
		{
			if (!Object.Equals(tStore, tValue))
			{
				tStore = tValue;
				this.Changed?.Invoke(this, EventArgs.Empty);
				return true;
			}
			return false;
		}
	}
}
