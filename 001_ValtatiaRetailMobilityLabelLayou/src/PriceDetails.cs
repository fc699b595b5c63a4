/*
 * Rounds a price to two decimals (midpoint to even) and splits it into dollars and cents plus the
 * text the layouts draw; 12.5 gives "12." and "50", and 12 gives "12" and empty cents text.
 */
using System;

namespace Valtatia.RetailMobility.LabelLayout
{
	internal class PriceDetails
	{
		public Decimal Price;
		public Int32 Dollars;
		public Int32 Cents;

		public String DollarsText
		{
			get { return (this.Cents != 0) ? this.Dollars.ToString() + "." : this.Dollars.ToString(); }
		}

		public String CentsText
		{
			get { return (this.Cents != 0) ? this.Cents.ToString("00") : String.Empty; }
		}

		public PriceDetails(Decimal decPrice)
		{
			this.Price = Decimal.Round(decPrice, 2);

			this.Dollars = unchecked((Int32) this.Price);
			this.Cents = (Int32) ((this.Price - Convert.ToDecimal(this.Dollars)) * 100);
		}
	}
}
