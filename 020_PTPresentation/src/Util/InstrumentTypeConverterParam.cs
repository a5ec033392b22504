/*
 * Declares an enum with two members, name and image.
 */
using BridgeTraderInterfaces;

namespace PTPresentation.Util
{
	public enum InstrumentTypeConverterParam
	{
		name,
		image
	}
		
}
