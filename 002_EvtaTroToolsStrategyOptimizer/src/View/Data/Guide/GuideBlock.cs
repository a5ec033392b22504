/*
 * Pairs a caption with its text; TextHeight is not set here and starts at 0.
 */
namespace EvtaTro.Tools.StrategyOptimizer.View.Data.Guide
{
	public class GuideBlock
	{
		public GuideBlock(string caption, string text)
		{
			Caption = caption;
			Text = text;
		}

	public string Caption { get; set; }

	public string Text { get; set; }

	public int TextHeight { get; set; }
	}
}
