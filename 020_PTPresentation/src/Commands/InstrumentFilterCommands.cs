/*
 * Holds one static routed command, RadioButtonClicked; the private constructor stops instances.
 */
using System.Windows.Input;

namespace PTPresentation.Commands
{
	public class InstrumentFilterCommands
	{
		private InstrumentFilterCommands()
		{
		}

		public static readonly RoutedCommand RadioButtonClicked = new RoutedCommand();
	}
}
